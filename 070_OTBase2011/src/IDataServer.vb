''' <summary>
''' Exposes one settable Boolean switch, UIDetectorFeatureEnabled, through COM.
''' </summary>
<System.Runtime.InteropServices.Guid("17E06601-94FE-436A-8C67-CB8CC1E9141E")> _
Public Interface IDataServer

#Region " Properties "

    Property UIDetectorFeatureEnabled() As Boolean

#End Region 'Properties

End Interface
