Imports System.Runtime.Serialization
Imports System.Reflection

''' <summary>
''' This class is required to allow the renaming of assemblies after older versions of them have been
''' persisted to disk prior to the change.
''' </summary>
''' <remarks></remarks>
Friend NotInheritable Class CDeserializationBinder
    Inherits SerializationBinder

    Public Overrides Function BindToType(ByVal assemblyName As String,
                                         ByVal typeName As String) As Type
        Dim sNewAssemblyName As String = System.Reflection.Assembly.GetExecutingAssembly().FullName
        ' Any other assembly whose name starts with OS is mapped into this assembly, with the
        ' type's leading namespace swapped, so OSOld.Charts.CFoo becomes OSUtility.Charts.CFoo.
        If Not assemblyName.ToUpper().StartsWith("OSUtility".ToUpper()) AndAlso
            assemblyName.ToUpper().StartsWith("OS".ToUpper()) Then
            assemblyName = sNewAssemblyName
            typeName = typeName.Substring(typeName.IndexOf("."))
            typeName = "OSUtility" & typeName
        ElseIf assemblyName.ToUpper().StartsWith("OSUtility".ToUpper()) Then
            ' Older OSUtility builds bind to the running version.
            assemblyName = sNewAssemblyName
        End If

        ' Type.GetType returns Nothing when the type can't be found.
        Return Type.GetType(String.Format("{0}, {1}", typeName,
                            assemblyName))
    End Function
End Class
