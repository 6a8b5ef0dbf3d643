''' <summary>
''' Serializable attribute for enums, structures and classes that records an identifier and an
''' optional name. Both are set once in the constructor and exposed read-only, and an omitted name
''' stays Nothing.
''' </summary>
<AttributeUsage(AttributeTargets.Enum Or AttributeTargets.Struct Or AttributeTargets.Class), Serializable()> _
Public Class OTConfigurationAttribute : Inherits Attribute

#Region " Properties "
  Dim m_Id As String
  Public ReadOnly Property Id() As String
    Get
      Return m_Id
    End Get
  End Property

  Dim m_Name As String
  Public ReadOnly Property Name() As String
    Get
      Return m_Name
    End Get
  End Property
#End Region


  Public Sub New(ByVal oId As String, Optional ByVal oName As String = vbNullString)
    'Can't use property as long as we support AttributeUsage allowMultiple=true
    m_Id = oId
    m_Name = oName
  End Sub
End Class
