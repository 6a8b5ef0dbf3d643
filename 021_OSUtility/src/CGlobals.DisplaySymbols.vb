' Keeps two-way name translations for symbols and groups, which apply only while server game mode
' is on. It also works out which clock and data rules fit the current lab, game, test-profile or
' default environment, and exposes several stored settings and shared objects. AddDisplaySymbol
' and AddDisplayGroup fill paired dictionaries that DisplaySymbol/NativeSymbol and
' DisplayGroup/NativeGroup read, and ResetGroupsSymbolsDisplayInfo empties them.
' GetTestingEnvironment classifies the state held in goGlobals and goProfile, and OT_Now and
' UseLastBarOfData branch on its result. Each getter and public method sends exceptions accepted
' by FilterNativeException to LogError instead of letting them escape.
Option Strict Off
Option Explicit On

Imports System.Windows.Forms
Imports EldeLin.modOTError

Partial Public Class CGlobals


#Region " Members "

    ' .NET 

    ' .NET

#End Region

#Region " Properties "

#Region "Updated"

#End Region

#Region "Obsolete"

#End Region

#Region "Legacy"

    ''' <summary>
    ''' The getter returns the backing field inside the file's common wrapper. nativeStack is
    ''' declared before Try so that the filter expression and the Catch body share the same
    ''' variable, and its text is appended to the stack trace that LogError receives. The setter
    ''' stores the value with no wrapper.
    ''' </summary>
    Public Property DataWindowAlwaysOn() As Boolean
        Get
            Dim nativeStack As String = String.Empty

            Try

                DataWindowAlwaysOn = mbDataWindowAlwaysOn

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

                Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

            End Try
        End Get

        Set(ByVal Value As Boolean)
            mbDataWindowAlwaysOn = Value
        End Set

    End Property

    ''' <summary>
    ''' This is a plain flag round trip: the setter keeps any value and the getter hands it back
    ''' unchanged.
    ''' </summary>
    Public Property AskedForDJAgreement() As Boolean
        Get
            Dim nativeStack As String = String.Empty

            Try

                AskedForDJAgreement = mbAskedForDJAgreement

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

                Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

            End Try
        End Get

        Set(ByVal Value As Boolean)
            mbAskedForDJAgreement = Value
        End Set

    End Property

    ''' <summary>
    ''' The setter performs no range check, so whatever enuTextAlign value it receives is stored and
    ''' returned as is.
    ''' </summary>
    Public Property FLNumbersAlignment() As EldeLin.enuTextAlign
        Get
            Dim nativeStack As String = String.Empty

            Try

                FLNumbersAlignment = mnFLNumbersAlignment

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

                Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

            End Try
        End Get

        Set(ByVal Value As EldeLin.enuTextAlign)

            mnFLNumbersAlignment = Value

        End Set

    End Property

    ''' <summary>
    ''' This Boolean is only stored here; nothing in this file reads it to change symbol handling.
    ''' </summary>
    Public Property KeepMSSymbolsInFL() As Boolean
        Get
            Dim nativeStack As String = String.Empty

            Try

                KeepMSSymbolsInFL = mbKeepMSSymbolsInFL

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

                Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

            End Try
        End Get

        Set(ByVal Value As Boolean)

            mbKeepMSSymbolsInFL = Value

        End Set

    End Property

    ''' <summary>
    ''' The setter does no validation, so zero or negative second counts are stored and returned
    ''' exactly as given.
    ''' </summary>
    Public Property KeepMSSymbolsSeconds() As Integer
        Get
            Dim nativeStack As String = String.Empty

            Try

                KeepMSSymbolsSeconds = mnKeepMSSymbolsSeconds

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

                Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

            End Try
        End Get

        Set(ByVal Value As Integer)

            mnKeepMSSymbolsSeconds = Value

        End Set

    End Property

#End Region

#Region "New"

#End Region

#End Region

#Region " Methods "

#Region "Updated"

    ''' <summary>
    ''' This delegates to the module routine of the same name; the instance method adds only the
    ''' logging wrapper.
    ''' </summary>
    Public Sub CloseAllErrorForms()
        Dim nativeStack As String = String.Empty

        Try
            ' Close any visible exception message
            EldeLin.modOTError.CloseAllErrorForms()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

        End Try
    End Sub


    ''' <summary>
    ''' If an exception is logged instead of returned, the function ends without assigning its name,
    ''' so the caller gets False, the Boolean default.
    ''' </summary>
    Public Function RestartApp() As Boolean
        Dim nativeStack As String = String.Empty

        Try
            ' Refer to EldeLin.modOTError's RestartApp.  It restarts OTClient if this application is Launched/Monitored from it.
            RestartApp = EldeLin.modOTError.RestartApp()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

        End Try
    End Function

    ''' <summary>
    ''' Records a symbol and its display form in both directions, so that DisplaySymbol and
    ''' NativeSymbol can translate either way. A Nothing symbol makes the forward dictionary throw
    ''' before anything changes. A Nothing display symbol is accepted as a forward value, but the
    ''' reverse ContainsKey then throws, which leaves the forward map updated and the reverse map
    ''' not.
    ''' </summary>
    Public Sub AddDisplaySymbol(ByVal sSymbol As String, ByVal sDisplaySymbol As String)
        Dim nativeStack As String = String.Empty

        Try

            ' The dictionaries are created lazily on the first add with a current-culture,
            ' case-insensitive comparer, so "abc" and "ABC" count as a single key.
            If mcolSymbolToDisplaySymbol Is Nothing Then
                mcolSymbolToDisplaySymbol = New System.Collections.Generic.Dictionary(Of String, String)(System.StringComparer.CurrentCultureIgnoreCase)
            Else
                ' Removing an existing key first makes a repeated call replace the old value,
                ' whereas Dictionary.Add alone would throw on a duplicate key.
                If mcolSymbolToDisplaySymbol.ContainsKey(sSymbol) Then mcolSymbolToDisplaySymbol.Remove(sSymbol)
            End If
            mcolSymbolToDisplaySymbol.Add(sSymbol, sDisplaySymbol)

            If mcolDisplaySymbolToSymbol Is Nothing Then
                mcolDisplaySymbolToSymbol = New System.Collections.Generic.Dictionary(Of String, String)(System.StringComparer.CurrentCultureIgnoreCase)
            Else
                ' The reverse map is updated only through its own key. If symbol X is added as A
                ' and later as B, the forward map holds X→B while the reverse map still holds both
                ' A→X and B→X.
                If mcolDisplaySymbolToSymbol.ContainsKey(sDisplaySymbol) Then mcolDisplaySymbolToSymbol.Remove(sDisplaySymbol)
            End If
            mcolDisplaySymbolToSymbol.Add(sDisplaySymbol, sSymbol)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

        End Try
    End Sub

    ''' <summary>
    ''' This follows the same steps and rules as AddDisplaySymbol, applied to group names, and it
    ''' feeds DisplayGroup and NativeGroup.
    ''' </summary>
    Public Sub AddDisplayGroup(ByVal sGroup As String, ByVal sDisplayGroup As String)
        Dim nativeStack As String = String.Empty

        Try

            If mcolGroupToDisplayGroup Is Nothing Then
                mcolGroupToDisplayGroup = New System.Collections.Generic.Dictionary(Of String, String)(System.StringComparer.CurrentCultureIgnoreCase)
            Else
                If mcolGroupToDisplayGroup.ContainsKey(sGroup) Then mcolGroupToDisplayGroup.Remove(sGroup)
            End If
            mcolGroupToDisplayGroup.Add(sGroup, sDisplayGroup)

            If mcolDisplayGroupToGroup Is Nothing Then
                mcolDisplayGroupToGroup = New System.Collections.Generic.Dictionary(Of String, String)(System.StringComparer.CurrentCultureIgnoreCase)
            Else
                If mcolDisplayGroupToGroup.ContainsKey(sDisplayGroup) Then mcolDisplayGroupToGroup.Remove(sDisplayGroup)
            End If
            mcolDisplayGroupToGroup.Add(sDisplayGroup, sGroup)

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

        End Try
    End Sub

    ''' <summary>
    ''' Converts an internal symbol to the form shown to the user. Nothing or an empty string gives
    ''' String.Empty. When server game mode is off or no mappings exist, the input is returned
    ''' unchanged. Otherwise a mapped symbol yields its display name and an unmapped one comes back
    ''' as is. Example: after AddDisplaySymbol("X", "A") with game mode on, DisplaySymbol("x")
    ''' returns "A" because of the case-insensitive comparer.
    ''' </summary>
    Public Function DisplaySymbol(ByVal sSymbol As String) As String
        Dim nativeStack As String = String.Empty

        Try

            If (sSymbol Is Nothing) OrElse (sSymbol = String.Empty) Then
                DisplaySymbol = String.Empty
                Exit Function

            ElseIf (Not mbServerGameMode) OrElse (mcolSymbolToDisplaySymbol Is Nothing) OrElse (mcolSymbolToDisplaySymbol.Count = 0) Then
                DisplaySymbol = sSymbol
                Exit Function

            Else
                Dim sDispSymbol As String
                ' TryGetValue reports a missing key as False instead of throwing, which is what
                ' lets unmapped symbols pass through unchanged.
                If (mcolSymbolToDisplaySymbol.TryGetValue(sSymbol, sDispSymbol)) Then
                    DisplaySymbol = sDispSymbol
                Else
                    DisplaySymbol = sSymbol
                End If
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

        End Try
    End Function

    ''' <summary>
    ''' Performs the inverse of DisplaySymbol using the reverse map, with the same empty, mode-off
    ''' and unmapped fallbacks. Example: after AddDisplaySymbol("X", "A") with game mode on,
    ''' NativeSymbol("a") returns "X".
    ''' </summary>
    Public Function NativeSymbol(ByVal sDisplaySymbol As String) As String
        Dim nativeStack As String = String.Empty

        Try

            If (sDisplaySymbol Is Nothing) OrElse (sDisplaySymbol = String.Empty) Then
                NativeSymbol = String.Empty
                Exit Function

            ElseIf (Not mbServerGameMode) OrElse (mcolDisplaySymbolToSymbol Is Nothing) OrElse (mcolDisplaySymbolToSymbol.Count = 0) Then
                NativeSymbol = sDisplaySymbol
                Exit Function

            Else
                Dim sNativeSymbol As String
                If (mcolDisplaySymbolToSymbol.TryGetValue(sDisplaySymbol, sNativeSymbol)) Then
                    NativeSymbol = sNativeSymbol
                Else
                    NativeSymbol = sDisplaySymbol
                End If
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

        End Try
    End Function

    ''' <summary>
    ''' Performs the group counterpart of NativeSymbol: it reads mcolDisplayGroupToGroup and falls
    ''' back to the input in the same cases.
    ''' </summary>
    Public Function NativeGroup(ByVal sDisplayGroup As String) As String
        Dim nativeStack As String = String.Empty

        Try

            If (sDisplayGroup Is Nothing) OrElse (sDisplayGroup = String.Empty) Then
                NativeGroup = String.Empty
                Exit Function

            ElseIf (Not mbServerGameMode) OrElse (mcolDisplayGroupToGroup Is Nothing) OrElse (mcolDisplayGroupToGroup.Count = 0) Then
                NativeGroup = sDisplayGroup
                Exit Function

            Else
                Dim sNativeGroup As String
                If (mcolDisplayGroupToGroup.TryGetValue(sDisplayGroup, sNativeGroup)) Then
                    NativeGroup = sNativeGroup
                Else                                           'just in case the group already came normalized 
                    NativeGroup = sDisplayGroup
                End If
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

        End Try
    End Function

    ''' <summary>
    ''' Performs the group counterpart of DisplaySymbol: it reads mcolGroupToDisplayGroup, and an
    ''' unmapped group is returned unchanged.
    ''' </summary>
    Public Function DisplayGroup(ByVal sGroup As String) As String
        Dim nativeStack As String = String.Empty

        Try

            If (sGroup Is Nothing) OrElse (sGroup = String.Empty) Then
                DisplayGroup = String.Empty
                Exit Function

            ElseIf (Not mbServerGameMode) OrElse (mcolGroupToDisplayGroup Is Nothing) OrElse (mcolGroupToDisplayGroup.Count = 0) Then
                DisplayGroup = sGroup
                Exit Function

            Else
                Dim sDispGroup As String
                If (mcolGroupToDisplayGroup.TryGetValue(sGroup, sDispGroup)) Then
                    DisplayGroup = sDispGroup
                Else
                    DisplayGroup = sGroup                     'just in case the group already came normalized 
                End If
            End If

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

        End Try
    End Function

    ''' <summary>
    ''' Clears the four dictionaries instead of dropping them, so later adds reuse them with the
    ''' same comparer. Once they are empty, the Count = 0 checks send every lookup back to returning
    ''' its input.
    ''' </summary>
    Public Sub ResetGroupsSymbolsDisplayInfo()
        Dim nativeStack As String = String.Empty

        Try
            If mcolGroupToDisplayGroup IsNot Nothing Then mcolGroupToDisplayGroup.Clear()
            If mcolDisplayGroupToGroup IsNot Nothing Then mcolDisplayGroupToGroup.Clear()
            If mcolSymbolToDisplaySymbol IsNot Nothing Then mcolSymbolToDisplaySymbol.Clear()
            If mcolDisplaySymbolToSymbol IsNot Nothing Then mcolDisplaySymbolToSymbol.Clear()
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

        End Try
    End Sub

    ''' <summary>
    ''' Returns the date and time the application treats as the current time. Lab and game
    ''' environments use the market dates stored in goGlobals, and a test profile uses its own
    ''' MarketDate. The default environment uses the profile's fixed market date when one is set,
    ''' and the system clock otherwise. Any value that the selector does not match also falls back
    ''' to Now.
    ''' </summary>
    Public Function OT_Now() As Date
        Dim nativeStack As String = String.Empty

        Try

            Dim nonEnv = GetTestingEnvironment()
            Select Case nonEnv
                Case enuTestingEnvironment.enuTestingEnvironmentLab
                    OT_Now = goGlobals.LabMarketDate

                Case enuTestingEnvironment.enuTestingEnvironmentGame
                    OT_Now = goGlobals.GameMarketDate

                Case enuTestingEnvironment.enuTestingEnvironmentTestProfile
                    ' goProfile is not null-checked here because GetTestingEnvironment returns the
                    ' test-profile value only after it has seen that goProfile IsNot Nothing.
                    OT_Now = goProfile.MarketDate

                Case enuTestingEnvironment.enuTestingEnvironmentDefault
                    If goProfile IsNot Nothing Then
                        If goProfile.FixedMarketDate Then
                            Dim d = goProfile.MarketDate
                            Dim s = d.TimeOfDay
                            ' A market date whose time part is exactly 00:00 is moved forward 1439
                            ' minutes to 23:59 of the same day, so the trade-date conversion works
                            ' from the end of that day rather than its start.
                            If s.Ticks = 0 Then
                                d = d.AddMinutes(1440 - 1)
                            End If
                            ' The adjusted date is passed through MakeTradeDate of the default
                            ' time period built from the main periodicity and compression, and
                            ' that call's result becomes the returned time.
                            OT_Now = CProfile.GetDefaultTP(goGlobals.MainPeriodicity, goGlobals.MainCompression).MakeTradeDate(d)
                        Else
                            OT_Now = Now
                        End If
                    Else
                        OT_Now = Now
                    End If

                Case Else
                    OT_Now = Now
            End Select
        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

        End Try
    End Function

    ''' <summary>
    ''' Returns True only in the default environment, and for any unmatched environment value. The
    ''' lab, game and test-profile environments all get FALSEBETA.
    ''' </summary>
    Public Function UseLastBarOfData() As Boolean
        Dim bRet As Boolean
        Dim nativeStack As String = String.Empty

        ' The three test environments share this constant, so a single edit changes all of them
        ' together.
        Const FALSEBETA As Boolean = False

        Try

            Select Case GetTestingEnvironment()
                Case enuTestingEnvironment.enuTestingEnvironmentLab
                    bRet = FALSEBETA

                Case enuTestingEnvironment.enuTestingEnvironmentGame
                    bRet = FALSEBETA

                Case enuTestingEnvironment.enuTestingEnvironmentTestProfile
                    bRet = FALSEBETA

                Case enuTestingEnvironment.enuTestingEnvironmentDefault
                    bRet = True

                Case Else
                    bRet = True
            End Select

            ' If an exception is logged, control skips this Return and the function yields False,
            ' the Boolean default.
            Return bRet

        Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

            Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

        End Try
    End Function


#End Region

#Region "Obsolete"


#End Region

#Region "Legacy"

#End Region

#End Region

#Region "New"

    ''' <summary>
    ''' Classifies the current run in a fixed order of precedence: lab mode wins over everything,
    ''' then game mode, then a real-time or auto session whose profile is in test mode; every other
    ''' case is Default. This method has no Catch of its own, so its exceptions reach the wrappers
    ''' in OT_Now and UseLastBarOfData.
    ''' </summary>
    Private Function GetTestingEnvironment() As enuTestingEnvironment

        If goGlobals.LabModeBegin Then                 'class Globals  -- friend var front end testing Lab
            GetTestingEnvironment = enuTestingEnvironment.enuTestingEnvironmentLab
            Exit Function
        End If

        Select Case goGlobals.Mode
            Case EldeLin.enuMode.GAME_MODE                    'class Globals  -- main enum var replay mode
                GetTestingEnvironment = enuTestingEnvironment.enuTestingEnvironmentGame
                Exit Function
            Case Else
                ' Or and And evaluate both of their operands here, but goProfile is dereferenced
                ' only inside the If, once it is known not to be Nothing.
                If (goGlobals.Mode = EldeLin.enuMode.REAL_MODE Or goGlobals.Mode = EldeLin.enuMode.AUTO_MODE) And goProfile IsNot Nothing Then  'testprofile only in realtime mode   --  T.P. arrives after successful login in realtime
                    If goProfile.ProfileMode = EldeLin.enuProfileMode.enuTest Then
                        'user not satisfied with data in Playalong, asked for a test profile
                        'set this flag in login only, not when jump button
                        GetTestingEnvironment = enuTestingEnvironment.enuTestingEnvironmentTestProfile
                        Exit Function
                    End If
                    ' A real or auto session whose profile is not in test mode gets the same
                    ' Default result as the fall-through below.
                    GetTestingEnvironment = enuTestingEnvironment.enuTestingEnvironmentDefault
                    Exit Function
                End If
                ' This branch covers modes other than game, real and auto, as well as real or auto
                ' with no profile loaded.
                GetTestingEnvironment = enuTestingEnvironment.enuTestingEnvironmentDefault
        End Select

    End Function

    ''' <summary>
    ''' Holds the shared IOTLanbeTro object; the setter accepts Nothing and the getter returns
    ''' whatever was last stored.
    ''' </summary>
    Public Property OTLanbeTro() As EldeLin.IOTLanbeTro
        Get
            Dim nativeStack As String = String.Empty

            Try

                OTLanbeTro = moLanbeTro

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

                Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

            End Try
        End Get
        Set(ByVal value As EldeLin.IOTLanbeTro)
            moLanbeTro = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the shared IOTDPMgr object under the same store-and-return pattern, with no check on
    ''' the assigned value.
    ''' </summary>
    Public Property OTDPManager() As EldeLin.IOTDPMgr
        Get
            Dim nativeStack As String = String.Empty

            Try

                OTDPManager = moDPManager

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

                Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

            End Try
        End Get
        Set(ByVal value As EldeLin.IOTDPMgr)
            moDPManager = value
        End Set
    End Property

    ''' <summary>
    ''' Holds the IWin32Window most recently assigned; the getter returns Nothing until a window has
    ''' been set.
    ''' </summary>
    Public Property DotNetMainWindow() As IWin32Window
        Get
            Dim nativeStack As String = String.Empty

            Try

                DotNetMainWindow = moDotNetMainWindow

            Catch ex As Exception When EldeLin.modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), nativeStack)

                Call EldeLin.modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & nativeStack, False)

            End Try
        End Get
        Set(ByVal value As IWin32Window)
            moDotNetMainWindow = value
        End Set
    End Property


#End Region


End Class
