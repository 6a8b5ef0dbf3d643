Imports System.Reflection
Imports System.Runtime.InteropServices
Imports System.Runtime.CompilerServices

' Information about this assembly is defined by the following
' attributes. 
'
' change them to the information which is associated with the assembly
' you compile.

<Assembly: AssemblyTitle("OSGuppyTwo.dalbenia")> 

<Assembly: AssemblyDescription("")>

'The assembly version has following format:
'
' Major.Minor.Build.Revision
'
' You can specify all values by your own or you can
' build default build and revision numbers with the '*'
' character (the default):

<Assembly: AssemblyVersion("19.2.41.0")>

<Assembly: CLSCompliant(True)> 

<Assembly: GuidAttribute("1D23DBB0-B048-4023-81E9-E735687989A7")> 
