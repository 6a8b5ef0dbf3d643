' Wraps one late-bound COM automation object, typed as IOTLanbeTro, and exposes its profile,
' chart, symbol, trade-date, data-service and settings operations to COM clients through a class
' of the same shape. The constructor creates the inner object once, and every member then forwards
' its arguments to it unchanged. Most members run the forwarded call inside the same Try block,
' whose exception filter gathers native exception details before logging. Property setters are not
' wrapped. Dispose only drops the inner reference, so it must come last.
Option Explicit On
Imports OTBase2021
Imports System.Runtime.InteropServices

''' <summary>
''' ComClass publishes the public members below as a COM class and interface under the two GUID
''' constants, so COM callers see every public Sub, Function and Property of this class.
''' </summary>
<ComClass(CCTRLLanbeTro.ClassId, CCTRLLanbeTro.InterfaceId)> _
Public Class CCTRLLanbeTro
Implements IDisposable
#Region "COM GUIDs"
    ''' <summary>
    ''' COM clients bind to these identifiers once the class is registered, so changing them breaks
    ''' clients that were built against the old values.
    ''' </summary>
    Public Const ClassId As String = "749ABCDE-423A-46AA-BC00-AB7DB964C66B"
    Public Const InterfaceId As String = "749ABCDE-423A-46AA-BC00-AB7DB964C66B"
#End Region
    ''' <summary>
    ''' The only state in the class; every member dereferences it, so each call after Dispose finds
    ''' Nothing here.
    ''' </summary>
    Private moLanbeTro As IOTLanbeTro

    ''' <summary>
    ''' The host application's chart and profile automation object, made through its ProgID.
    ''' </summary>
    Public Sub New()
        ' CreateObject resolves the ProgID at run time, and CType throws InvalidCastException if
        ' the created object does not implement IOTLanbeTro; nothing here catches either failure,
        ' so the creator of this wrapper sees it.
        moLanbeTro = CType(CreateObject("OS.CCtrlLanbeTro"), IOTLanbeTro)
    End Sub

    ''' <summary>
    ''' Releases only this wrapper's reference to the automation object; it does not call CloseOT or
    ''' CloseProfile, so callers that need the host shut down must call those first.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        ' The filter runs before the stack unwinds, so Marshal.GetExceptionPointers can still see
        ' the native exception record; FilterNativeException writes its text into sNativeMessage,
        ' which stays empty unless it does, and the exception is only caught when the filter
        ' returns True.
        Try
            ' Clearing the field is what makes later member calls fail, since each one goes
            ' through moLanbeTro.
            moLanbeTro = Nothing
            GC.SuppressFinalize(Me)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            ' Inside a Catch, VB sets the Err object from the caught exception, so Err.Number and
            ' Err.Description describe ex; the logged text appends the native details after the
            ' managed stack trace, and the exception is then swallowed.
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Sub


    ''' <summary>
    ''' On a swallowed error the profile is simply not opened; the caller gets no signal apart from
    ''' the log entry.
    ''' </summary>
    Public Sub OpenProfile(ByVal sProfileName As String, bAskAutoTrade As Boolean)
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            ' Two fixed False values are sent between the profile name and bAskAutoTrade, so
            ' callers of this wrapper cannot set those two inner arguments.
            moLanbeTro.OpenProfile(sProfileName, False, False, bAskAutoTrade)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Sub

    Public Sub CloseProfile()
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            moLanbeTro.CloseProfile()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Sub

    ''' <summary>
    ''' Symbol, periodicity, compression, date and signal are forwarded unchanged; the wrapper does
    ''' no checking of ranges or dates.
    ''' </summary>
    Public Sub AddSignalToChart(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal dSigDate As Date, ByVal nSignal As enuSignals)
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            moLanbeTro.AddSignalToChart(sSymbol, nPeriodicity, nCompression, dSigDate, nSignal)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns whatever the inner call reports, or False when an error is caught and logged,
    ''' because the function's return variable is never assigned in that case.
    ''' </summary>
    Public Function AddSymbol(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType) As Boolean
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            ' Assigning to the function name sets the return value without leaving the Try, so a
            ' throw here leaves the result at its default of False.
            AddSymbol = moLanbeTro.AddSymbol(sSymbol, sCountry, sExchange, nSymbolType)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Function


    ''' <summary>
    ''' When an error is caught the function returns the default Date value, since MakeTradeDate is
    ''' assigned only if the inner call succeeds.
    ''' </summary>
    Public Function MakeTradeDate(ByVal dDate As Date) As Date
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            MakeTradeDate = moLanbeTro.MakeTradeDate(dDate)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Function


    ''' <summary>
    ''' Same pattern as MakeTradeDate: a swallowed error yields the default Date, which callers
    ''' cannot tell apart from a real date without checking the log.
    ''' </summary>
    Public Function PrevTradeDate(ByVal dDate As Date) As Date
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            PrevTradeDate = moLanbeTro.PrevTradeDate(dDate)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Function

    ''' <summary>
    ''' Forwards dCurrentDate and returns the inner result, or the default Date on a caught error.
    ''' </summary>
    Public Function NextTradeDate(ByVal dCurrentDate As Date) As Date
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            NextTradeDate = moLanbeTro.NextTradeDate(dCurrentDate)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Function

    ''' <summary>
    ''' Closes charts on the inner object only; the wrapper's own reference and state are untouched.
    ''' </summary>
    Public Sub CloseCharts()
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            moLanbeTro.CloseCharts()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Sub


    ''' <summary>
    ''' asProfiles is declared ByRef here so COM callers can pass an array, but nNumProfiles is
    ''' forwarded separately and is not checked against the array's length.
    ''' </summary>
    Public Sub DisableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String)
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            ' The parentheses turn the argument into an expression, so only a copy of the array
            ' reference is passed; the inner object cannot replace the caller's array variable,
            ' though it shares the same array elements.
            moLanbeTro.DisableFLFilter(nNumProfiles, (asProfiles))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Sub

    ''' <summary>
    ''' Mirrors DisableFLFilter with the same count and array arguments.
    ''' </summary>
    Public Sub EnableFLFilter(ByVal nNumProfiles As Integer, ByRef asProfiles() As String)
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            ' As in DisableFLFilter, the parentheses pass a copy of the reference rather than the
            ' caller's variable.
            moLanbeTro.EnableFLFilter(nNumProfiles, (asProfiles))
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Sub

    ''' <summary>
    ''' Returns Nothing when an error is caught and logged, since GetRTField is assigned only on
    ''' success.
    ''' </summary>
    Public Function GetRTField(ByVal sSymbol As String, ByVal nFieldID As enuField) As String
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            GetRTField = moLanbeTro.GetRTField(sSymbol, nFieldID)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Function


    ''' <summary>
    ''' The values set here are the ones the read-only Periodicity and Compression properties below
    ''' read back from the inner object.
    ''' </summary>
    Public Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            moLanbeTro.PeriodicityCompression(nPeriodicity, nCompression)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Sub


    ''' <summary>
    ''' The voting-signals object comes straight from the inner object; on a caught error the
    ''' function returns Nothing, so callers should test for it before use.
    ''' </summary>
    Public Function GetVotingSignals(ByVal sStrategy As String, ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As INSVotingSignals
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            GetVotingSignals = moLanbeTro.GetVotingSignals(sStrategy, sSymbol, nPeriodicity, nCompression)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Function


    ''' <summary>
    ''' The two flags are forwarded unchanged; what they do is decided by the inner object.
    ''' </summary>
    Public Sub ReplaceChart(ByVal sSymbol As String, ByVal bRequireInProfile As Boolean, ByVal bAddIfNotInProfile As Boolean)
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            moLanbeTro.ReplaceChart(sSymbol, bRequireInProfile, bAddIfNotInProfile)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Sub


    ''' <summary>
    ''' The four check-state arguments use the enum nested in IOTLanbeTro and are forwarded without
    ''' checks, alongside a profile count and array that are handled as in DisableFLFilter.
    ''' </summary>
    Public Sub RunAutoMode(ByVal nNumProfiles As Integer, ByRef asProfiles() As String, ByVal nCollectData As IOTLanbeTro.enuCheckState, ByVal nUpdatePortfolio As IOTLanbeTro.enuCheckState, ByVal nAnalyze As IOTLanbeTro.enuCheckState, ByVal nOptionAsNeeded As IOTLanbeTro.enuCheckState)
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            ' The parentheses around asProfiles pass a copy of the array reference, so the
            ' caller's variable cannot be reassigned by the inner call.
            moLanbeTro.RunAutoMode(nNumProfiles, (asProfiles), nCollectData, nUpdatePortfolio, nAnalyze, nOptionAsNeeded)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Sub


    ''' <summary>
    ''' The user name and password are forwarded unchanged; the log text on error holds only
    ''' exception and stack details, not these arguments.
    ''' </summary>
    Public Sub SetDataService(ByVal sServiceID As String, ByVal sUserName As String, ByVal sPassword As String, ByVal bEndOfDay As Boolean, ByVal bIntraday As Boolean, ByVal bRealtime As Boolean, ByVal nTab As Short)
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            moLanbeTro.SetDataService(sServiceID, sUserName, sPassword, bEndOfDay, bIntraday, bRealtime, nTab)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Sub


    ''' <summary>
    ''' Font, size, chart type, color scheme and pixel dimensions go to the inner object unchanged.
    ''' </summary>
    Public Sub SetupChart(ByVal sFont As String, ByVal fFontSize As Single, ByVal nChartType As enuChartType, ByVal nColorScheme As enuChartColorScheme, ByVal lWidth As Integer, ByVal lHeight As Integer)
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            moLanbeTro.SetupChart(sFont, fFontSize, nChartType, nColorScheme, lWidth, lHeight)
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Sub


    ''' <summary>
    ''' Only the inner object is told to close; this wrapper keeps its reference until Dispose.
    ''' </summary>
    Public Sub CloseOT()
        Dim sNativeMessage As String

        sNativeMessage = String.Empty
        Try
            moLanbeTro.CloseOT()
        Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
        End Try
    End Sub


    ''' <summary>
    ''' Reads a window handle from the main chart details object, giving 0 when no details are
    ''' returned or an error is caught.
    ''' </summary>
    Public ReadOnly Property ActiveChartHandle() As Integer
        Get
            Dim sNativeMessage As String

            sNativeMessage = String.Empty
            Try
                ' Starts as Nothing so the check below can tell whether MainChartDetails supplied
                ' an object.
                Dim oInfo As IWindowInfo = Nothing
                ' oInfo is handed to the inner call, which is expected to fill it with the chart's
                ' window details.
                moLanbeTro.MainChartDetails(oInfo)
                ' Without this check a missing chart would throw on oInfo.Handle; instead the
                ' property keeps its Integer default of 0.
                If Not oInfo Is Nothing Then ActiveChartHandle = oInfo.Handle
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' The getter returns 0 on a caught error; the setter has no Try, so any exception from the
    ''' inner object reaches the caller.
    ''' </summary>
    Public Property ChartBars() As Short
        Get
            Dim sNativeMessage As String

            sNativeMessage = String.Empty
            Try
                Return moLanbeTro.ChartBars
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
            End Try
        End Get
        Set(ByVal Value As Short)
            ' Unlike the getter, this assignment has no filter or logging.
            moLanbeTro.ChartBars = Value
        End Set
    End Property


    ''' <summary>
    ''' The getter yields the default Date on a caught error, and the setter passes any exception
    ''' straight through.
    ''' </summary>
    Public Property ChartDate() As Date
        Get
            Dim sNativeMessage As String

            sNativeMessage = String.Empty
            Try
                Return moLanbeTro.ChartDate
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
            End Try
        End Get
        Set(ByVal Value As Date)
            ' Errors raised while setting the chart date are neither filtered nor logged.
            moLanbeTro.ChartDate = Value
        End Set
    End Property

    ''' <summary>
    ''' Reads back the compression last set on the inner object, for example through
    ''' PeriodicityCompression; on error it returns 0.
    ''' </summary>
    Public ReadOnly Property Compression() As Short
        Get
            Dim sNativeMessage As String

            sNativeMessage = String.Empty
            Try
                Return moLanbeTro.Compression
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
            End Try
        End Get

    End Property


    ''' <summary>
    ''' The getter returns False on a caught error, so a logged failure reads the same as a hidden
    ''' filter.
    ''' </summary>
    Public Property FLVisible() As Boolean
        Get
            Dim sNativeMessage As String

            sNativeMessage = String.Empty
            Try
                Return moLanbeTro.FLVisible
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            ' Setting visibility has no handler; failures propagate.
            moLanbeTro.FLVisible = Value
        End Set
    End Property


    ''' <summary>
    ''' A parameterized read-only property whose Object result is whatever the inner object returns
    ''' for the symbol and field name, or Nothing on a caught error.
    ''' </summary>
    Public ReadOnly Property GetField(ByVal sSymbol As String, ByVal sField As String) As Object
        Get
            Dim sNativeMessage As String

            sNativeMessage = String.Empty
            Try
                Return moLanbeTro.GetField(sSymbol, sField)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Parameterized property keyed by file, section and item; reads are wrapped and return Nothing
    ''' on a caught error, while writes are not.
    ''' </summary>
    Public Property IniFile(ByVal sFile As String, ByVal sSection As String, ByVal sItem As String) As String
        Get
            Dim sNativeMessage As String

            sNativeMessage = String.Empty
            Try
                Return moLanbeTro.IniFile(sFile, sSection, sItem)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
            End Try
        End Get
        Set(ByVal sValue As String)

            ' Writes through the inner indexed property with the same three keys, with no handler
            ' around it.
            moLanbeTro.IniFile(sFile, sSection, sItem) = sValue

        End Set
    End Property


    ''' <summary>
    ''' Returns the default Date when the lookup fails and the error is caught.
    ''' </summary>
    Public ReadOnly Property LastDPDate(ByVal sSymbol As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As Date
        Get
            Dim sNativeMessage As String

            sNativeMessage = String.Empty
            Try
                Return moLanbeTro.LastDPDate(sSymbol, nPeriodicity, nCompression)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' The getter assigns to the property name instead of using Return, which has the same effect:
    ''' the enum's default of zero is returned when an error is caught.
    ''' </summary>
    Public Property Mode() As enuMode
        Get
            Dim sNativeMessage As String

            sNativeMessage = String.Empty
            Try
                Mode = moLanbeTro.Mode
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
            End Try
        End Get
        Set(ByVal Value As enuMode)
            ' Mode changes are forwarded without a handler, so errors surface to the caller.
            moLanbeTro.Mode = Value
        End Set
    End Property


    ''' <summary>
    ''' Reads the periodicity set through PeriodicityCompression; a caught error leaves the enum's
    ''' zero default.
    ''' </summary>
    Public ReadOnly Property Periodicity() As enuPeriodicity
        Get
            Dim sNativeMessage As String

            sNativeMessage = String.Empty
            Try
                Periodicity = moLanbeTro.Periodicity
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns the default Date on a caught error.
    ''' </summary>
    Public ReadOnly Property ProfileDate() As Date
        Get
            Dim sNativeMessage As String

            sNativeMessage = String.Empty
            Try
                Return moLanbeTro.ProfileDate
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' A caught error makes this return False, so an error and a missing symbol look alike to the
    ''' caller.
    ''' </summary>
    Public ReadOnly Property SymbolExists(ByVal sSymbol As String) As Boolean
        Get
            Dim sNativeMessage As String

            sNativeMessage = String.Empty
            Try
                Return moLanbeTro.SymbolExists(sSymbol)
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
            End Try
        End Get
    End Property


    ''' <summary>
    ''' Returns Nothing on a caught error.
    ''' </summary>
    Public ReadOnly Property AppPath() As String
        Get
            Dim sNativeMessage As String

            sNativeMessage = String.Empty
            Try
                Return moLanbeTro.AppPath
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 on a caught error.
    ''' </summary>
    Public ReadOnly Property Version() As Short
        Get
            Dim sNativeMessage As String

            sNativeMessage = String.Empty
            Try
                Return moLanbeTro.Version
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
            End Try
        End Get

    End Property

    ''' <summary>
    ''' Returns False both when the inner object reports it is not initialized and when the read
    ''' fails and is logged.
    ''' </summary>
    Public ReadOnly Property Initialized() As Boolean
        Get
            Dim sNativeMessage As String

            sNativeMessage = String.Empty
            Try
                Return moLanbeTro.Initialized
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns 0 on a caught error, the same value as an empty command count.
    ''' </summary>
    Public ReadOnly Property CommandCount() As Integer
        Get
            Dim sNativeMessage As String

            sNativeMessage = String.Empty
            Try
                Return moLanbeTro.CommandCount
            Catch ex As Exception When FilterNativeException(Marshal.GetExceptionPointers(), sNativeMessage)
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & sNativeMessage, False)
            End Try
        End Get
    End Property


End Class
