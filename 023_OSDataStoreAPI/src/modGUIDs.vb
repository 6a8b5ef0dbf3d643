Friend Module modGUIDs
  ''' <summary>
  ''' Changing any of these ids breaks existing COM registrations and clients bound to the old
  ''' value.
  ''' </summary>
  Friend Const ASSEMBLY_GUID As String = "FBA49081-5726-4C2A-B951-6581766FED4B"
  ''' <summary>
  ''' Every class and interface id must be unique; reusing one for another type makes registrations
  ''' collide.
  ''' </summary>
  Friend Const CResultsMgrClassId = "E1BA3115-6EFC-4019-B7D4-EEEE59384537"
  Friend Const CResultsMgrInterfaceId = "45DC75DC-3AA4-4668-864D-A4B8BC63055C"

  ''' <summary>
  ''' COM Class Id for the CDataStoreLib class
  ''' </summary>
  ''' <remarks>When a new GUID is required for a class, use Tools.CreateGUID (VS) or
  ''' guidgen (VC) to create a real random GUID; when copying an existing class to
  ''' create a new class, replace all occurences of the existing ClassId with a
  ''' new GUID</remarks>
  Friend Const CDataStoreLibClassId = "0225BCCC-3BB8-4CA3-86BB-1F6B24B2D7FE"

  ''' <summary>
  ''' COM Interface Id for the _CDataStoreLib interface
  ''' </summary>
  ''' <remarks>When a new GUID is required for an interface, use Tools.CreateGUID (VS) or
  ''' guidgen (VC) to create a real random GUID; never copy an existing interface to
  ''' create a new interface, always create a new id.</remarks>
  Friend Const CDataStoreLibInterfaceId = "21A02470-E455-4708-A88E-21FF0C0257DA"
End Module
