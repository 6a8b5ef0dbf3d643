Imports EldeLin.modOTError
Imports EldeLin.modLocalize
Imports System.Text.RegularExpressions
Imports System.Runtime.InteropServices
Imports EldeLin

''' <summary>
''' Holds the most recent compile result and loaded assembly. The instance members pass
''' moAssembly and msNameSpace to the Shared helpers, which can also be used on any assembly.
''' </summary>
Public Class CVBCompiler

#Region "Class Static"

	Const mnREFLECTIONFLAGS As Reflection.BindingFlags = Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public

	'Namespace of the project being compiled
	Private msNameSpace As String

	'Project being compiled
	Private mnCompileType As enuVBACompileProject

	'Places where the compiled methods reside
	Private masDLLPaths() As String

	''' <summary>
	''' A compiler for one project: sNameSpace (made a safe name) is the root namespace of its assemblies.
	''' </summary>
	Public Sub New(ByVal sNameSpace As String, ByVal nCompileType As enuVBACompileProject)
		msNameSpace = SafeNameSpaceName(sNameSpace)
		mnCompileType = nCompileType
		masDLLPaths = New String() {}
	End Sub

#End Region 'Class Static

#Region "Class Instance"

	'Current Assembly
	Private moAssembly As Reflection.Assembly = Nothing

	' Current compiler result set
	Private moResult As CodeDom.Compiler.CompilerResults
#End Region

#Region "Class Public Properties"

#Region "Class Public Properties: Compiled (READ-ONLY)"
	''' <summary>
	''' Lets you know if the most recent code has been complied.
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property Compiled() As Boolean
		Get
			' Marshal.GetExceptionPointers only has data while the When filter runs, before
			' the stack unwinds, so the native details are captured there and not in the Catch
			' body. If the filter returns False, the exception propagates unhandled. After
			' logging, execution falls out of the Try and the member returns its default value
			' (False, Nothing or 0). Every member below with this Catch follows the same
			' pattern.
			Dim sNativeInfo As String = String.Empty
			Try
				Return moAssembly IsNot Nothing
			Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
			End Try
		End Get
	End Property
#End Region 'Class Public Properties: Compiled (READ-ONLY)

#Region "Class Public Properties: CompileErrors (READ-ONLY)"

	Public Function CompileErrors() As CodeDom.Compiler.CompilerErrorCollection
		Dim sNativeInfo As String = String.Empty
		Try
			' When no compile result exists yet, a one-item collection with error number "-1"
			' is returned instead of Nothing, so callers can always enumerate the result.
			If moResult Is Nothing Then
				Dim oErrColl = New CodeDom.Compiler.CompilerErrorCollection
				oErrColl.Add(New CodeDom.Compiler.CompilerError("", 0, 0, "-1", vbNewLine + "No code passed in to compile"))
				Return oErrColl
			End If

			Return moResult.Errors
		Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
		End Try
	End Function
#End Region 'Class Public Properties: CompileErrors (READ-ONLY)

#Region "Class Public Properties: CompileErrorString (READ-ONLY)"
	''' <summary>
	''' Outputs the Compiler Errors into a string that can be displayed for the user or log.
	''' </summary>
	''' <value></value>
	''' <returns>A string containing the error messages for the most recent compile errors, including line and column numbers</returns>
	''' <remarks></remarks>
	Public Function CompileErrorString() As String
		Dim sNativeInfo As String = String.Empty
		Try
			Dim sCompileErrorsToString As String = ""

			ConvertCompileErrorsToString(Me.CompileErrors, Nothing, sCompileErrorsToString)
			Return sCompileErrorsToString
		Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
		End Try
	End Function
#End Region ' Class Public Properties: CompileErrorString()

#Region "Class Public Properties: NameSpaceName (READ-ONLY)"

	Public ReadOnly Property NameSpaceName() As String
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				Return msNameSpace
			Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
			End Try
		End Get
	End Property
#End Region 'Class Public Properties: NameSpaceName (READ-ONLY)

#Region "Class Public Properties: CompileType (READ-ONLY)"
	''' <summary>
	''' Returns the current compiled project type
	''' </summary>
	''' <returns></returns>
	''' <remarks></remarks>
	Public ReadOnly Property CompileType() As enuVBACompileProject
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				Return mnCompileType
			Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
			End Try
		End Get
	End Property
#End Region 'Class Public Properties: CompileType (READ-ONLY)

#Region "Class Public Properties: DLLPath (READ-ONLY)"
	''' <summary>
	''' Reads the path to the assembly DLL
	''' </summary>
	''' <value></value>
	''' <returns>the path to the assembly</returns>
	''' <remarks></remarks>
	Public ReadOnly Property DLLPath() As String
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				' Returns an empty string, not Nothing, when no assembly is loaded.
				If moAssembly IsNot Nothing Then
					Return moAssembly.Location
				Else
					Return ""
				End If
			Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
			End Try
		End Get
	End Property
#End Region 'Class Public Properties: DLLPath (READ-ONLY)

#Region "Class Public Properties: DLLInUse(path) (READ-ONLY)"

	' Determines if an assembly DLL is in use (already compiled and loaded by this compiler)
	Public Function DLLInUse(ByVal sPath As String) As Boolean
		Dim sNativeInfo As String = String.Empty
		Try
			Dim sFileTitle As String = IO.Path.GetFileNameWithoutExtension(sPath)
			Dim lcv As Integer
			For lcv = 0 To masDLLPaths.Length - 1
				' Matching uses only the file name without extension, ignoring case.
				' "C:\a\Foo.dll" and "D:\b\foo.DLL" count as the same DLL.
				If StrComp(sFileTitle, IO.Path.GetFileNameWithoutExtension(masDLLPaths(lcv)), CompareMethod.Text) = 0 Then
					Return True
				End If
			Next
		Catch oEx As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(oEx, Err.Number, Err.Description, oEx.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
		End Try
	End Function
#End Region 'Class Public Properties: DLLInUse(path) (READ-ONLY)

#End Region 'Class Public Properties

#Region "Class Public Methods"

#Region "Class Public Methods: Compile"

#Region "Class Public Methods: Compile: Public"

#Region "Class Public Methods: Compile: Public: 2-arg, return string"

	''' <summary>
	''' Compiles vba code, strings or local files into an assembly and loads it
	''' 
	''' If a Line Number Map is passed in, file errors are mapped from the containing files
	''' 
	''' </summary>
	''' <param name="bFiles">indicates that the passed code is one of more files, otherwise it's one string containing one or more vba scripts</param>
	''' <param name="asCode">The found list of vba code or files to compile</param>
	''' <param name="bDebug">Debug output?</param>
	''' <param name="sReferences">a collection of strings delimited by commas. This is the list of DLLs referenced in the program, e.g.: mscorlib.dll, System.dll, Microsoft.VisualBasic.Dll.
	''' <param name="sImports">a collection of vb namespace imports, delimited by commas: System, Microsoft.VisualBasic.</param> 
	''' <param name="asLibPaths">a collection of lib paths to load DLLs from</param>
	''' <param name="sOutputDLLPath">path to the output dll or none to use a memory only assembly</param> 
	'''<param name="oHashLineTable">maps file names to line number tables that mapped .vba lines to other lines possibly in different files (for example a SQL template at line 30 mapped to line 3 in an included file).
	''' Where the hash table maps file name to a sorted list in which the key = SQL template line and the entry is the original target line key.
	'''  Key may be greater then the value if the code is in a lower line number then the SQL template. 
	'''<remarks>Returns False if there were compile errors</remarks>
	Public Function Compile(ByVal bFiles As Boolean, ByVal asCode() As String, ByVal bDebug As Boolean, ByVal bStrict As Boolean, ByVal sReferences As String, ByVal sImports As String, ByVal asLibPaths() As String, ByVal sOutputDLLPath As String, ByRef sCompilerOutput As String, ByRef sErrors As String, ByVal oHashLineTable As Dictionary(Of String, SortedList(Of Integer, Integer))) As Boolean
		Dim sNativeInfo As String = String.Empty
		Dim colCompileErrors As CodeDom.Compiler.CompilerErrorCollection

		Try
			' Cleared first because ConvertCompileErrorsToString appends to this argument.
			sErrors = ""
			Dim bCompiled As Boolean = Compile(bFiles, asCode, bDebug, bStrict, sReferences, sImports, asLibPaths, sOutputDLLPath, sCompilerOutput, colCompileErrors)
			ConvertCompileErrorsToString(colCompileErrors, oHashLineTable, sErrors)
			Return bCompiled
		Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
		End Try
	End Function

#Region "Class Public Methods: Compile: Public: 2-arg, return string, Procs"

	Private Sub ConvertCompileErrorsToString(ByVal colCompileErrors As CodeDom.Compiler.CompilerErrorCollection, ByVal oHashLineTable As Dictionary(Of String, SortedList(Of Integer, Integer)), ByRef sErrors As String)


		Dim oErr As CodeDom.Compiler.CompilerError
		Dim nMapLine As Integer
		Dim oMapTable As SortedList(Of Integer, Integer)
		Dim sFilename As String
		Dim lcv As Integer

		'Appends errors to the end of the 
		' sErrors argument
		For lcv = 0 To colCompileErrors.Count - 1
			oErr = colCompileErrors(lcv)
			' Errors are keyed by bare file name, so the map table keys must be names like
			' "x.vba", not full paths.
			sFilename = IO.Path.GetFileName(oErr.FileName)
			nMapLine = oErr.Line

			If oHashLineTable IsNot Nothing AndAlso oHashLineTable.ContainsKey(sFilename) Then
				oMapTable = oHashLineTable(sFilename)

				If oMapTable.ContainsKey(oErr.Line) Then
					nMapLine = oMapTable(oErr.Line)
				End If
			End If

			' Appends to sErrors rather than replacing it. The callers start from an empty
			' string.
			sErrors &= TL("FileName: %1; Line: %2; Char: %3; Error Number: %4; %5", sFilename, nMapLine, oErr.Column, oErr.ErrorNumber, oErr.ErrorText) & vbNewLine
		Next
	End Sub
#End Region ' Class Public Methods: Compile: Public: 2-arg, return string, Procs

#End Region

	''' <summary>
	''' Compiles vba code, strings or local files into an assembly and loads it
	''' </summary>
	''' <param name="bFiles">indicates that the passed code is one of more files, otherwise it's one string containing one or more vba scripts</param>
	''' <param name="asCode">The found list of vba code or files to compile</param>
	''' <param name="bDebug">Debug output?</param>
	''' <param name="sReferences">a collection of strings delimited by commas. This is the list of DLLs referenced in the program, e.g.: mscorlib.dll, System.dll, Microsoft.VisualBasic.Dll.
	''' <param name="sImports">a collection of vb namespace imports, delimited by commas: System, Microsoft.VisualBasic.</param> 
	''' <param name="asLibPaths">a collection of lib paths to load DLLs from</param>
	''' <param name="sOutputDLLPath">path to the output dll or none to use a memory only assembly</param> 
	'''<param name="colErrors">detailed compile errors</param>
	'''<remarks>Returns False if there were compile errors</remarks>
	Public Function Compile(ByVal bFiles As Boolean, ByVal asCode() As String, ByVal bDebug As Boolean, ByVal bStrict As Boolean, ByVal sReferences As String, ByVal sImports As String, ByVal asLibPaths() As String, ByVal sOutputDLLPath As String, ByRef sCompilerOutput As String, ByRef colErrors As CodeDom.Compiler.CompilerErrorCollection) As Boolean
		Dim sNativeInfo As String = String.Empty
		Try

			moResult = CompileIntoAssembly(bFiles, asCode, bDebug, bStrict, msNameSpace, sReferences, sImports, asLibPaths, sOutputDLLPath)

			' Nothing comes back from CompileIntoAssembly for an empty code array or after a
			' filtered exception there. The assembly is cleared so Compiled reports False, and
			' a synthetic "-1" error is returned.
			If moResult Is Nothing Then
				moAssembly = Nothing
				colErrors = New CodeDom.Compiler.CompilerErrorCollection
				colErrors.Add(New CodeDom.Compiler.CompilerError("", 0, 0, "-1", vbNewLine + "No code passed in to compile"))
				Return False
			End If

			' Only lines from index 3 onward (after the command line and the compiler's banner)
			' are copied into sCompilerOutput; Mono's compiler gives no output lines.
			Dim lcv As Integer
			' sCompilerOutput is ByRef and is appended to, never reset, so any text the caller
			' passed in is kept at the front.
			For lcv = 3 To moResult.Output.Count - 1
				sCompilerOutput = sCompilerOutput & moResult.Output(lcv) & vbNewLine
			Next
			sCompilerOutput = sCompilerOutput & "Compiler return value: " & moResult.NativeCompilerReturnValue.ToString

			colErrors = moResult.Errors

			' Success is judged by the native compiler return value, not by Errors.Count.
			' Errors can still hold warnings after a successful compile.
			If moResult.NativeCompilerReturnValue = 0 Then
				moAssembly = moResult.CompiledAssembly
				If moAssembly IsNot Nothing Then
					' Grows the array by one and appends the new location, so DLLInUse can
					' later match it. Each successful compile adds an entry; entries are never
					' removed.
					ReDim Preserve masDLLPaths(masDLLPaths.Length)
					masDLLPaths(masDLLPaths.Length - 1) = moAssembly.Location
				End If
			ElseIf colErrors.Count = 0 Then
				colErrors.Add(New CodeDom.Compiler.CompilerError("", 0, 0, "-2", vbNewLine + sCompilerOutput))
			End If

			Return moResult.NativeCompilerReturnValue = 0

		Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
		End Try
	End Function

#Region "Class Public Methods: Compile: Public: LoadAssembly"

	''' <summary>
	''' Loads an existing (pre-compiled) assembly; an assembly that fails to load is deleted
	''' </summary>
	''' <param name="sAssembly">path to the .dll file</param>
	Public Function LoadAssembly(ByVal sAssembly As String) As Boolean
		Dim sNativeInfo As String = String.Empty
		Try
			' A missing file clears the current assembly. A file that fails to load is
			' deleted, so a later File.Exists check no longer finds it.
			If IO.File.Exists(sAssembly) Then
				Try
					moAssembly = Reflection.Assembly.LoadFile(sAssembly)
				Catch oEX As Exception
					moAssembly = Nothing
					LogError(oEX, Err.Number, "Failed to load the assembly " & sAssembly & ": " & Err.Description, True)
					Try
						IO.File.Delete(sAssembly)
					Catch oEX2 As Exception
						LogError(oEX2, Err.Number, "Failed to delete the assembly " & sAssembly & ": " & Err.Description, True)
					End Try
				End Try
			Else
				moAssembly = Nothing
			End If

			Return moAssembly IsNot Nothing
		Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
		End Try
	End Function

#End Region 'Class Public Methods: Compile: Public: LoadAssembly

#Region "Class Public Methods: Compile: Public: ResetAssembly"

	''' <summary>
	''' Clears the current assembly
	''' </summary>
	Public Sub ResetAssembly()
		Dim sNativeInfo As String = String.Empty
		Try

			moAssembly = Nothing

		Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
		End Try
	End Sub

#End Region ' Class Public Methods: Compile: Public: ResetAssembly

#End Region 'Class Public Methods: Compile: Public

#End Region 'Class Public Methods: Compile

#Region "Class Public Methods: Current Assembly"

	''' <summary>
	''' Makes a method of the current assembly available as a delegate
	''' </summary>
	Public Function GetDelegateFromAssembly(ByVal sModuleName As String, ByVal sMethodName As String, ByVal typeDelegate As Type, ByVal atParamType() As Type, ByVal tReturnType As Type) As [Delegate]
		' This wrapper has no Try/Catch, so lookup and CreateDelegate exceptions reach the
		' caller. A Nothing assembly fails here too.
		Return GetDelegate(moAssembly, msNameSpace, sModuleName, sMethodName, typeDelegate, atParamType, tReturnType)
	End Function

	''' <summary>
	''' Makes an instance method of the current assembly available as a delegate
	''' </summary>
	Public Function GetDelegateFromAssembly(ByVal sModuleName As String, ByVal sMethodName As String, ByVal typeDelegate As Type, ByRef oObject As Object) As [Delegate]
		Return GetDelegate(moAssembly, msNameSpace, sModuleName, sMethodName, typeDelegate, oObject)
	End Function

	''' <summary>
	''' Invokes a method in the current assembly
	''' </summary>
	Public Function InvokeIntoAssembly(ByVal sModuleName As String, ByVal sMethodName As String, ByVal bObject As Boolean, ByVal aoArguments() As Object, ByRef oInvokedObject As Object) As Object
		Dim sNativeInfo As String = String.Empty
		Try
			Return Invoke(moAssembly, msNameSpace, sModuleName, sMethodName, bObject, aoArguments, oInvokedObject)
		Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Determines if the method exists in the current assembly
	''' </summary>
	Public Function MethodExistsInAssembly(ByVal sModuleName As String, ByVal sMethodName As String, ByVal atParamType() As Type) As Boolean
		Dim sNativeInfo As String = String.Empty
		Try
			Return MethodExists(moAssembly, msNameSpace, sModuleName, sMethodName, atParamType)
		Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Retrieves the method types for the arguments and the return type from the current assembly
	''' </summary>
	Public Function MethodInfoFromAssembly(ByVal sModuleName As String, ByVal sMethodName As String, ByVal nNumArguments As Integer, ByRef atParamType() As Type, ByRef tReturnType As Type, ByRef bFoundMethod As Boolean) As Boolean
		Dim sNativeInfo As String = String.Empty
		Try
			Return MethodInfo(moAssembly, msNameSpace, sModuleName, sMethodName, nNumArguments, atParamType, tReturnType, bFoundMethod)
		Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
		End Try
	End Function

#End Region 'Class Public Methods: Current Assembly

#Region "Class Public Methods: Shared"

#Region "Class Public Methods: Shared: Compile"

#Region "Class Public Methods: Shared: Compile: CompileIntoAssembly"
	''' <summary>
	''' Compiles vba code, strings or local files into an assembly.
	''' 
	''' The response object returns detailed ouput about the compilation operation,
	''' access CompiledAssembly for the newly created assembly and therefore access to the methods.
	''' </summary>
	''' <param name="bFiles">indicates that the passed code is one of more files, otherwise it's one string containing one or more vba scripts</param>
	''' <param name="asCode"></param>A string or one or more filenames/paths to compile</param>
	''' <param name="bDebug">Debug output?</param>
	''' <param name="sReferences">a collection of strings delimited by commas. This is the list of DLLs referenced in the program, e.g.: mscorlib.dll, System.dll, Microsoft.VisualBasic.Dll.
	''' <param name="sImports">a collection of vb namespace imports, delimited by commas: System, Microsoft.VisualBasic.</param> 
	''' <param name="asLibPaths">a collection of lib paths to load DLLs from</param>
	''' <param name="sOutputDLLPath">path to the output dll or none to use a memory only assembly</param> 
	Public Shared Function CompileIntoAssembly(ByVal bFiles As Boolean, ByVal asCode() As String, ByVal bDebug As Boolean, ByVal bStrict As Boolean, ByVal sNameSpace As String, ByVal sReferences As String, ByVal sImports As String, ByVal asLibPaths() As String, ByVal sOutputDLLPath As String) As CodeDom.Compiler.CompilerResults
		Dim sNativeInfo As String = String.Empty
		Try

			Dim oVBCodeProvider As New VBCodeProvider()
			Dim oParam As New CodeDom.Compiler.CompilerParameters
			Dim oComp As CodeDom.Compiler.ICodeCompiler

			Dim sLibPathOption As String = ""
			' An empty code array returns Nothing, which callers treat as "no code passed in".
			' The array itself must not be Nothing.
			If asCode.Length <= 0 Then Return Nothing

			' Warnings never fail the build: level 1 is combined with /nowarn in the compiler
			' options.
			oParam.TreatWarningsAsErrors = False
			oParam.WarningLevel = 1

			oParam.GenerateExecutable = False
			' Nothing or an empty path compiles in memory. Otherwise the output directory is
			' created first, so the compiler can write the DLL.
			If sOutputDLLPath Is Nothing Then
				oParam.GenerateInMemory = True
			Else
				oParam.GenerateInMemory = sOutputDLLPath.Length = 0
				If sOutputDLLPath.Length > 0 Then
					oParam.OutputAssembly = sOutputDLLPath
					Dim sOutputDir As String = IO.Path.GetDirectoryName(sOutputDLLPath)
					If Not String.IsNullOrEmpty(sOutputDir) AndAlso Not IO.Directory.Exists(sOutputDir) Then IO.Directory.CreateDirectory(sOutputDir)
				End If
			End If

			'remove invalid characters
			sImports = sImports.Replace(" ", "")
			sReferences = sReferences.Replace(" ", "")

			Dim asReferences As String() = sReferences.Split(","c)

			Dim lcv As Integer
			For lcv = 0 To asReferences.Length - 1
				oParam.ReferencedAssemblies.Add(asReferences(lcv))
			Next

			For lcv = 0 To asLibPaths.Length - 1
				' Each path is quoted so paths containing spaces survive as one option. The
				' trailing space separates consecutive /libPath options.
				sLibPathOption &= "/libPath:""" & asLibPaths(lcv) & """ "
			Next

			'Compiler options
			oParam.CompilerOptions = "/optionexplicit /rootnamespace:" & sNameSpace & " " & sLibPathOption & " /imports:" & sImports & " /debug:full /optimize- /nowarn"
			If bDebug Then
				' Defines DEBUG and TRACE so "#If DEBUG" blocks and Trace calls in the scripts
				' are compiled in.
				oParam.CompilerOptions &= " /define:DEBUG=True,TRACE=True"
			End If

			If bStrict Then
				' Prepended, so it ends up before all other options.
				oParam.CompilerOptions = "/optionstrict " & oParam.CompilerOptions
			End If

			'Create the compiler object
			oComp = oVBCodeProvider.CreateCompiler()

			Dim oResult As CodeDom.Compiler.CompilerResults
			' File mode compiles the paths themselves. Source mode treats each array element
			' as one source text.
			If bFiles Then
				oResult = oComp.CompileAssemblyFromFileBatch(oParam, asCode)
			Else
				oResult = oComp.CompileAssemblyFromSourceBatch(oParam, asCode)
			End If

			' The provider is only needed to create the compiler; the returned results stay
			' usable after disposal.
			oVBCodeProvider.Dispose()

			Return oResult

		Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
		End Try

	End Function

#End Region ' Class Public Methods: Compile: CompileIntoAssembly

#End Region 'Class Public Methods: Compile

#Region "Class Public Methods: ResolveReferences"
	''' <summary>
	''' Load assemblies as needed by the compiled code
	''' </summary>
	''' <param name="sender">The requester</param>
	''' <param name="oRequestedAssembly">The assembly requested by the compiler and/or runtime</param>
	''' <returns>An assembly or Nothing on resource dll lookups or no matching assembly</returns>
	Public Shared Function ResolveReferences(ByVal sender As Object, ByVal oRequestedAssembly As ResolveEventArgs) As Reflection.Assembly
		Dim sNativeInfo As String = String.Empty
		Try
			Dim lcv As Integer

			' Satellite resource lookups return Nothing at once, so the runtime falls back to
			' neutral resources and does not get a same-named code assembly.
			If oRequestedAssembly.Name.ToLower.Contains(".resources,") Then Return Nothing

			Dim sResolvedAssemblyName As String = oRequestedAssembly.Name.Substring(0, InStr(oRequestedAssembly.Name, ",", CompareMethod.Binary))
			Dim moAssemblies As Reflection.Assembly() = System.AppDomain.CurrentDomain.GetAssemblies

			For lcv = 0 To moAssemblies.Length - 1
				' Only the simple name is compared, without regard to case. Version, culture
				' and public key are ignored, so the first loaded assembly with that name is
				' returned.
				If StrComp(moAssemblies(lcv).FullName.Substring(0, InStr(moAssemblies(lcv).FullName, ",", CompareMethod.Binary)), sResolvedAssemblyName, CompareMethod.Text) = 0 Then
					Diagnostics.Trace.WriteLine("CVBCompiler: Resolved " & oRequestedAssembly.Name)
					Return moAssemblies(lcv)
				End If
			Next

			Diagnostics.Trace.WriteLine("CVBCompiler.ResolveReferences: Cannot find assembly: " & oRequestedAssembly.Name)
			Return Nothing
		Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, True)
		End Try
	End Function

#End Region 'Class Public Methods: ResolveReferences

#Region "Class Public Methods: SafeNameSpaceName"
	''' <summary>
	''' Changes a string that may not be compatible with a namespace into one that is
	''' </summary>
	''' <param name="sNameSpace">a string whose value is to be changed</param>
	''' <returns>a namespace</returns>
	Public Shared Function SafeNameSpaceName(ByVal sNameSpace As String) As String
		Dim sNativeInfo As String = String.Empty
		Try

			Return CIDE.ScriptNameFix(sNameSpace)

		Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
		End Try
	End Function

#End Region 'Class Public Methods: SafeNameSpaceName

#Region "Class Public Methods: Shared: Invoke"

	'---------------------------------------------------------
	' PUBLIC FUNCTION: Invoke
	'---------------------------------------------------------
	''' <summary>
	''' Invokes a method in an assembly
	''' </summary>
	''' <param name="oAssembly">The assembly in which the method resides</param>
	''' <param name="sNamespace">The namespace where the module resides</param>
	''' <param name="sModuleName">The module in which the method resides</param>
	''' <param name="sMethodName">The Sub or Function's name</param>
	''' <param name="bObject">Indicates whether an object of the module is created to invoke the method on</param>
	''' <param name="aoArguments">The list of parameters to pass into the method</param>
	''' <param name="oInvokedObject">The object on which the method is invoked; created if bObject is set and it is Nothing.</param>
	Public Shared Function Invoke(ByVal oAssembly As Reflection.Assembly, ByVal sNamespace As String, ByVal sModuleName As String, ByVal sMethodName As String, ByVal bObject As Boolean, ByVal aoArguments() As Object, ByRef oInvokedObject As Object) As Object
		Dim sNativeInfo As String = String.Empty
		Try
			' The type lookup ignores case and returns Nothing instead of throwing, so a
			' missing module is reported by the explicit exception below.
			Dim oType As Type = oAssembly.GetType(sNamespace & "." & sModuleName, False, True)

			If oType Is Nothing Then
				Throw New ApplicationException("CVBCompiler.Invoke: Method not found: '" & sNamespace & "." & sModuleName & "'")
			End If

			' Only public Shared methods are searched, ignoring case. A name with several
			' overloads makes GetMethod throw AmbiguousMatchException.
			Dim oMethInfo As Reflection.MethodInfo = oType.GetMethod(sMethodName, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public)

			If oMethInfo Is Nothing Then
				Throw New ApplicationException("CVBCompiler.Invoke: Method not found: '" & sNamespace & "." & sModuleName & "." & sMethodName & "'")
			End If

			If bObject And oInvokedObject Is Nothing Then
				oInvokedObject = oAssembly.CreateInstance(sNamespace & "." & sModuleName)
			End If

			Try
				Return oMethInfo.Invoke(oInvokedObject, aoArguments)
			Catch oEX As System.Exception
				' The source is dumped before rethrowing. The original exception is kept as
				' the inner exception of the new CException.
				DumpSourceCode(oEX)
				Throw New OSUtility.CException(Err.Number, oEX.Message, oEX)
			End Try
		Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
		End Try
	End Function

#End Region 'Class Public Methods: Invoke

#Region "Class Public Methods: Shared: GetDelegate"
	Private Shared Sub DumpSourceCode(ByVal ex As Exception)
		' Writes the source file of the failing code into the log
		Dim oInner As Exception = ex
		' Reflection wraps exceptions thrown by the invoked method, so the innermost exception
		' is the one carrying the script's own stack frames.
		While oInner.InnerException IsNot Nothing
			oInner = oInner.InnerException
		End While

		Dim oMatch = Regex.Matches(oInner.StackTrace, "\sat .+ in (.+):line [0-9]+", RegexOptions.IgnoreCase)
		If oMatch.Count <= 0 OrElse oMatch(0).Groups.Count <= 1 Then
			Return
		End If

		Dim sFile As String = oMatch(0).Groups(1).ToString()

		If Not IO.File.Exists(sFile) Then Return

		Dim asFile As String() = Split(CFile.Load(sFile), vbNewLine)

		WLog(sFile)
		Dim i As Integer
		For i = 0 To asFile.Length - 1
			WLog(Format(i + 1, "000") & ": " & asFile(i))
		Next
	End Sub

	'---------------------------------------------------------
	' PUBLIC FUNCTION: GetDelegate
	'---------------------------------------------------------
	''' <summary>
	''' Makes the method available as a delegate
	''' </summary>
	''' <param name="oAssembly">The assembly arguments</param>
	''' <param name="sNamespace">The namespace where the module resides</param>
	''' <param name="sModuleName">The module in which the method resides</param>
	''' <param name="sMethodName">The Sub or Function's name</param>
	''' <param name="typeDelegate">A method delegate to a compiled method.</param>
	''' <param name="atParamType">The method's arguments types.</param>
	''' <param name="tReturnType">The method's return type.</param>
	Public Shared Function GetDelegate(ByVal oAssembly As Reflection.Assembly, ByVal sNamespace As String, ByVal sModuleName As String, ByVal sMethodName As String, ByVal typeDelegate As Type, ByVal atParamType() As Type, ByVal tReturnType As Type) As [Delegate]

		Dim oType As Type = oAssembly.GetType(sNamespace & "." & sModuleName, False, True)
		Dim oMethInfo As Reflection.MethodInfo

		If oType Is Nothing Then Return Nothing

		' Without parameter types the lookup is by name only. With them, the signature must
		' match exactly.
		If atParamType Is Nothing Then
			oMethInfo = oType.GetMethod(sMethodName, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public)
		Else
			oMethInfo = oType.GetMethod(sMethodName, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public, Nothing, atParamType, Nothing)
		End If

		If oMethInfo Is Nothing Then Return Nothing

		' A Nothing return type means a Sub, which is compared against System.Void.
		If tReturnType Is Nothing Then
			tReturnType = Type.GetType("System.Void")
		End If

		' A return type mismatch yields Nothing instead of an exception. A parameter mismatch
		' with typeDelegate still makes CreateDelegate throw.
		If oMethInfo.ReturnType IsNot tReturnType Then Return Nothing

		Return [Delegate].CreateDelegate(typeDelegate, oMethInfo)

	End Function

	''' <summary>
	''' Makes an instance method available as a delegate
	''' </summary>
	''' <param name="oAssembly">The assembly in which the method resides</param>
	''' <param name="sNamespace">The namespace where the module resides</param>
	''' <param name="sModuleName">The module in which the method resides</param>
	''' <param name="sMethodName">The Sub or Function's name</param>
	''' <param name="typeDelegate">A method delegate to a compiled method.</param>
	''' <param name="oObject">The object the delegate is bound to; created if Nothing.</param>
	Public Shared Function GetDelegate(ByVal oAssembly As Reflection.Assembly, ByVal sNamespace As String, ByVal sModuleName As String, ByVal sMethodName As String, ByVal typeDelegate As Type, ByRef oObject As Object) As [Delegate]

		' The instance is created from the namespace-qualified name. Because oObject is ByRef,
		' the caller receives the created instance and can reuse it on later calls.
		If oObject Is Nothing Then
			oObject = oAssembly.CreateInstance(sNamespace & "." & sModuleName)
		End If

		' Binds an instance method by name. CreateDelegate throws ArgumentException when no
		' compatible method exists.
		Return [Delegate].CreateDelegate(typeDelegate, oObject, sMethodName)

	End Function
#End Region 'Class Public Methods: GetDelegate

#Region "Class Public Methods: Shared: MethodExists"

	'---------------------------------------------------------
	' PUBLIC FUNCTION: MethodExists
	'---------------------------------------------------------
	''' <summary>
	''' Determines if the method exists
	''' </summary>
	''' <param name="oAssembly">The assembly in which the method resides</param>
	''' <param name="sNamespace">The namespace where the module resides</param>
	''' <param name="sModuleName">The module in which the method resides</param>
	''' <param name="sMethodName">The Sub or Function's name</param>
	Public Shared Function MethodExists(ByVal oAssembly As Reflection.Assembly, ByVal sNamespace As String, ByVal sModuleName As String, ByVal sMethodName As String, ByVal atParamType() As Type) As Boolean
		Dim sNativeInfo As String = String.Empty
		Try
			Dim oType As Type = oAssembly.GetType(sNamespace & "." & sModuleName, False, True)
			If oType Is Nothing Then Return False

			Dim oMethInfo As Reflection.MethodInfo

			If atParamType Is Nothing Then
				oMethInfo = oType.GetMethod(sMethodName, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public)
			Else
				oMethInfo = oType.GetMethod(sMethodName, Reflection.BindingFlags.IgnoreCase Or Reflection.BindingFlags.Static Or Reflection.BindingFlags.Public, Nothing, atParamType, Nothing)
			End If

			Return oMethInfo IsNot Nothing

		Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
		End Try
	End Function
#End Region 'Class Public Methods: MethodExists

#Region "Class Public Methods: Shared: MethodInfo"

	'---------------------------------------------------------
	' PUBLIC FUNCTION: MethodInfo
	'---------------------------------------------------------
	''' <summary>
	''' Retrieves the method types for the arguments and optionally the return type
	''' </summary>
	''' <param name="oAssembly">The assembly in which the method resides</param>
	''' <param name="sNamespace">The namespace where the module resides</param>
	''' <param name="sModuleName">The module in which the method resides</param>
	''' <param name="sMethodName">The Sub or Function's name</param>
	''' <param name="tReturnType">The Return type of the method</param>
	''' <param name="bFoundMethod">Flag if the method was in the assembly, but exists with a different parameter list</param>
	Public Shared Function MethodInfo(ByVal oAssembly As Reflection.Assembly, ByVal sNamespace As String, ByVal sModuleName As String, ByVal sMethodName As String, ByVal nNumArguments As Integer, ByRef atParamType() As Type, ByRef tReturnType As Type, ByRef bFoundMethod As Boolean) As Boolean
		Dim sNativeInfo As String = String.Empty
		Try
			bFoundMethod = False
			' All outputs are reset before any early return. With nNumArguments = 0 this
			' yields an empty array.
			ReDim atParamType(0 To nNumArguments - 1)
			tReturnType = Nothing

			If oAssembly Is Nothing Then Return False

			Dim oType As Type = oAssembly.GetType(sNamespace & "." & sModuleName, False, True)
			If oType Is Nothing Then Return False

			' GetMethods returns public instance and Shared methods, including inherited ones.
			Dim aoMethInfo() As Reflection.MethodInfo = oType.GetMethods()
			Dim aoParam() As Reflection.ParameterInfo

			Dim lcv As Integer
			Dim lcv2 As Integer
			For lcv = 0 To aoMethInfo.Length - 1
				If StrComp(aoMethInfo(lcv).Name, sMethodName, CompareMethod.Text) = 0 Then
					' Set on any name match, even if the method is rejected below. Thus False
					' together with bFoundMethod = True means the name exists with a different
					' signature.
					bFoundMethod = True
					aoParam = aoMethInfo(lcv).GetParameters
					If aoParam.Length = nNumArguments Then
						' Subs are rejected; only Functions qualify.
						If aoMethInfo(lcv).ReturnType IsNot GetType(Void) Then
							Dim bParamsArePassed As Boolean = True

							For lcv2 = 0 To nNumArguments - 1
								' Every parameter must be Single. For example, F(Single,
								' Single) As Single with nNumArguments = 2 succeeds.
								' atParamType is filled even for a rejected candidate, so
								' after a False return it holds the types of the last method
								' examined.
								bParamsArePassed = bParamsArePassed AndAlso aoParam(lcv2).ParameterType Is GetType(Single)
								atParamType(lcv2) = aoParam(lcv2).ParameterType
							Next lcv2

							If bParamsArePassed Then
								tReturnType = aoMethInfo(lcv).ReturnType
								Return True
							End If
						End If
					End If
				End If
			Next lcv
			Return False

		Catch oEX As System.Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(oEX, Err.Number, Err.Description, oEX.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeInfo, False)
		End Try
	End Function
#End Region 'Class Public Methods: Shared: MethodInfo

#End Region 'Class Public Methods: Shared

#End Region 'Class Public Methods

End Class ' CVBCompiler
