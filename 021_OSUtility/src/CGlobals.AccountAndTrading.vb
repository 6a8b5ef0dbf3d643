' Holds account, entitlement, download, chart and auto-trade settings on CGlobals as read/write
' properties, each backed by one field, plus two functions that hand out the dao.Database
' references stored in moDBResults and moDBResultsDSS. Every getter and both functions wrap a
' single field read in the same error-handling block: a Try whose Catch runs only when
' FilterNativeException accepts the exception, after which LogError records the managed stack and
' the native details. Setters assign Value directly, with no validation and no error handling. The
' only link between members is in AutoTradeMode, whose setter clears AutoTradeTask when given
' False, so the order in which those two are set decides the final task flag.
Imports EldeLin.modOTError
Imports OSUtility.modUtility

Partial Public Class CGlobals

#Region "File Level Declarations"

#End Region
    ''' <summary>
    ''' Boolean flag with no validation in either accessor; it reads False until set, and the getter
    ''' also yields False if its Catch runs, because the property-name return variable is never
    ''' assigned on that path.
    ''' </summary>
    Public Property EntitledForOptionsHistory() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : EntitledForOptionsHistory
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' The When clause calls FilterNativeException with Marshal.GetExceptionPointers()
            ' while the filter runs, before the stack unwinds, so native details are captured at
            ' the point of failure; if the filter returns False the exception goes on to the
            ' caller and nothing is logged here.
            Try
                ' Assigning to the property's own name inside the getter sets the value it
                ' returns, so this line is both the read and the return.
                EntitledForOptionsHistory = mbEntitledForOptionsHistory
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Stores Value as given, with no side effects on other settings; the next get returns
            ' exactly this flag.
            mbEntitledForOptionsHistory = Value
        End Set
    End Property


    ''' <summary>
    ''' Same read/write pattern as the other entitlement flags; it reads False until a caller sets
    ''' it, and also returns False if the handler runs.
    ''' </summary>
    Public Property EntitledForOmniDataDelayed() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : EntitledForOmniDataDelayed
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' sMsg starts as String.Empty so that the text handed to LogError is a valid string
            ' even if the filter leaves it unchanged; it is passed into the filter, the only place
            ' it can be filled before the Catch appends it after the native-info header.
            Try
                ' The getter returns the stored flag and nothing else; it does not recompute or
                ' check any other entitlement.
                EntitledForOmniDataDelayed = mbEntitledForOmniDataDelayed
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Any Boolean is accepted; no other field changes when this flag is set.
            mbEntitledForOmniDataDelayed = Value
        End Set
    End Property


    ''' <summary>
    ''' Entitlement flag kept apart from the other Entitled* properties; setting one never changes
    ''' another.
    ''' </summary>
    Public Property EntitledForStrategyUpload() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : EntitledForStrategyUpload
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' When a Catch block catches, Visual Basic also loads the Err object from the
            ' exception, which is why Err.Number and Err.Description can be passed to LogError
            ' together with ex.
            Try
                ' Returns the current field value; a False here can mean either never set, set to
                ' False, or the Catch path ran.
                EntitledForStrategyUpload = mbEntitledForStrategyUpload
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Plain assignment; the setter has no Try block, so anything thrown here would go
            ' straight to the caller.
            mbEntitledForStrategyUpload = Value
        End Set
    End Property

    ''' <summary>
    ''' Another independent entitlement flag, read through the shared error-handling block and
    ''' written directly.
    ''' </summary>
    Public Property EntitledForOmniFundsPro() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : EntitledForOmniFundsPro
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' The Try covers only the field read below, so the Catch and its logging are reached
            ' only if that read raises and the filter accepts.
            Try
                ' Returns the stored flag as is.
                EntitledForOmniFundsPro = mbEntitledForOmniFundsPro
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Stores the new flag; no notification or dependent update follows.
            mbEntitledForOmniFundsPro = Value
        End Set
    End Property


    ''' <summary>
    ''' String setting that is Nothing, not String.Empty, until first set; the Catch path also
    ''' returns Nothing, so callers testing for an absent value should check for both Nothing and
    ''' "".
    ''' </summary>
    Public Property DalrizaId() As String
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : DalrizaId
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' Same filtered Try as the Boolean getters; only the declared type of the returned
            ' default differs.
            Try
                ' Returns the stored reference unchanged, with no trimming or case change.
                DalrizaId = msDalrizaId
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Accepts Nothing, "" or any text without checks; the getter hands back exactly what
            ' was stored.
            msDalrizaId = Value
        End Set
    End Property


    ''' <summary>
    ''' String setting stored and returned exactly as given, with no transformation or masking in
    ''' either accessor.
    ''' </summary>
    Public Property DalrizaPassword() As String
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : DalrizaPassword
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' If the filter accepts an exception here, the getter returns Nothing rather than the
            ' stored text.
            Try
                ' The getter returns the stored string directly.
                DalrizaPassword = msDalrizaPassword
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' The setter keeps Value as is; no length or format rule is applied.
            msDalrizaPassword = Value
        End Set
    End Property


    ''' <summary>
    ''' Integer setting that reads 0 until set; for example, setting 1234 then reading gives 1234,
    ''' and the Catch path also gives 0, which looks the same as an unset value.
    ''' </summary>
    Public Property CustNum() As Integer
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : CustNum
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' Error-handling block identical to the other getters; the returned default on failure
            ' is 0 because the property type is Integer.
            Try
                ' Returns the stored number without range checks.
                CustNum = mnCustNum
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Any Integer is accepted, including 0 and negative values; nothing here rejects them.
            mnCustNum = Value
        End Set
    End Property

    ''' <summary>
    ''' Chart display flag, False until set; the getter only reports it and does not redraw
    ''' anything.
    ''' </summary>
    Public Property ShowServerVoteLineInCharts() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : ShowServerVoteLineInCharts
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' The Try guards the single field read below; on an accepted exception the getter
            ' returns False after logging.
            Try
                ' Returns the stored flag.
                ShowServerVoteLineInCharts = mbShowServerVoteLineInCharts
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Setting the flag only stores it; no chart is refreshed by this setter.
            mbShowServerVoteLineInCharts = Value
        End Set
    End Property


    ''' <summary>
    ''' Independent Boolean option with the standard guarded getter and a direct setter.
    ''' </summary>
    Public Property SyncCysaTroLists() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : SyncCysaTroLists
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' The filter decides whether this block logs; a rejected exception leaves the getter
            ' uncaught.
            Try
                ' Returns the stored flag.
                SyncCysaTroLists = mbSyncCysaTroLists
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Stores Value without affecting any other option.
            mbSyncCysaTroLists = Value
        End Set
    End Property


    ''' <summary>
    ''' Boolean option read and written as given; it reads False until set.
    ''' </summary>
    Public Property User1MinBarsForTickData() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : User1MinBarsForTickData
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' Same guarded read as the other getters; only mbUser1MinBarsForTickData is touched.
            Try
                User1MinBarsForTickData = mbUser1MinBarsForTickData
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Plain assignment with no validation.
            mbUser1MinBarsForTickData = Value
        End Set
    End Property


    ''' <summary>
    ''' The name is negative, so True means the "don't send" setting is on; the default False means
    ''' that setting is off.
    ''' </summary>
    Public Property DontSendOrdersPositionsToOmniVest() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : DontSendOrdersPositionsToOmniVest
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' On an accepted exception the getter returns False, which under this negative name
            ' means the "don't send" setting reads as off.
            Try
                ' Returns the stored flag unchanged.
                DontSendOrdersPositionsToOmniVest = mbDontSendOrdersPositionsToOmniVest
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Stores Value; no other setting is adjusted.
            mbDontSendOrdersPositionsToOmniVest = Value
        End Set
    End Property


    ''' <summary>
    ''' Intraday counterpart of AnalysisOnFormingBarsInterval_Daily; the two flags use separate
    ''' fields, so setting one never changes the other.
    ''' </summary>
    Public Property AnalysisOnFormingBarsInterval_Intraday() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : AnalysisOnFormingBarsInterval_Intraday
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' Guarded read following the shared pattern; on failure the getter returns False.
            Try
                ' Returns the intraday flag only.
                AnalysisOnFormingBarsInterval_Intraday = mbAnalysisOnFormingBarsInterval_Intraday
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Stores the intraday flag without touching the daily one.
            mbAnalysisOnFormingBarsInterval_Intraday = Value
        End Set
    End Property


    ''' <summary>
    ''' Daily counterpart of the intraday flag above, stored in its own field.
    ''' </summary>
    Public Property AnalysisOnFormingBarsInterval_Daily() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : AnalysisOnFormingBarsInterval_Daily
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' Same filtered Try as the intraday getter.
            Try
                ' Returns the daily flag only.
                AnalysisOnFormingBarsInterval_Daily = mbAnalysisOnFormingBarsInterval_Daily
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Stores the daily flag without touching the intraday one.
            mbAnalysisOnFormingBarsInterval_Daily = Value
        End Set
    End Property


    ''' <summary>
    ''' Declared Boolean and backed by a Boolean field, so it holds only True or False, not a number
    ''' of seconds.
    ''' </summary>
    Public Property AnalysisPriorBarCompletionSeconds() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : AnalysisPriorBarCompletionSeconds
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' Guarded read; on an accepted exception the getter returns False.
            Try
                ' Returns the stored flag.
                AnalysisPriorBarCompletionSeconds = mbAnalysisPriorBarCompletionSeconds
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Any non-Boolean value assigned by a caller is converted to Boolean before it is
            ' stored, following the usual Visual Basic conversion rules.
            mbAnalysisPriorBarCompletionSeconds = Value
        End Set
    End Property


    ''' <summary>
    ''' A Function, not a property, so it takes no value from callers; it returns the reference held
    ''' in moDBResults, which is Nothing if never assigned or if the Catch runs. The attribute marks
    ''' the member as not CLS-compliant because it exposes the dao.Database type.
    ''' </summary>
    <CLSCompliant(False)>
    Public Function goDBResults() As dao.Database
        ' *************************************************************************************
        ' begin standard error handling
        ' procedure : goDBResults
        ' *************************************************************************************
        Dim sMsg As String = String.Empty
        ' The Try covers only the return of the stored reference; on an accepted exception the
        ' function returns Nothing after logging.
        Try
            ' Hands back the same object reference that is stored in the field, so callers share
            ' one Database object.
            goDBResults = moDBResults
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            ' log the error and display the message
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
        ' *************************************************************************************
        ' end standard error handler code
        ' *************************************************************************************
    End Function

    ''' <summary>
    ''' Separate accessor for moDBResultsDSS; the two database references are independent, and
    ''' either one can be Nothing while the other is set.
    ''' </summary>
    <CLSCompliant(False)>
    Public Function goDBResultsDSS() As dao.Database
        ' *************************************************************************************
        ' begin standard error handling
        ' procedure : goDBResultsDSS
        ' *************************************************************************************
        Dim sMsg As String = String.Empty
        ' Same guarded pattern as goDBResults; on failure the function returns Nothing.
        Try
            ' Returns the stored reference for the DSS database.
            goDBResultsDSS = moDBResultsDSS
        Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
            ' log the error and display the message
            LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
        End Try
        ' *************************************************************************************
        ' end standard error handler code
        ' *************************************************************************************
    End Function


    ''' <summary>
    ''' Backed by gbKillingApplication rather than an m-prefixed field like the other properties, so
    ''' any code that writes gbKillingApplication directly is seen by this getter.
    ''' </summary>
    Public Property KillingApplication() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : KillingApplication
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' Guarded read; on an accepted exception the getter reports False.
            Try
                ' Returns the current value of gbKillingApplication.
                KillingApplication = gbKillingApplication
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Writes gbKillingApplication directly, so the new value is also visible to any other
            ' code that reads that field.
            gbKillingApplication = Value
        End Set
    End Property


    ''' <summary>
    ''' Boolean state flag read and written directly; nothing here sets or clears it automatically
    ''' around drawing.
    ''' </summary>
    Public Property DrawingChart() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : DrawingChart
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' Guarded read following the shared pattern.
            Try
                ' Returns the stored flag.
                DrawingChart = mbDrawingChart
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Callers must set and clear this flag themselves; the setter only stores it.
            mbDrawingChart = Value
        End Set
    End Property


    ''' <summary>
    ''' Date setting whose unset value is the Date default (DateTime.MinValue); the Catch path also
    ''' returns that value, so callers cannot tell a failure from an unset date.
    ''' </summary>
    Public Property EarningsPostDate() As Date
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : EarningsPostDate
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' The Try guards the single field read; it applies no date range check.
            Try
                ' Returns the stored Date unchanged, including its time part.
                EarningsPostDate = mdEarningsPostDate
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Any Date is accepted, including the default, with no range check.
            mdEarningsPostDate = Value
        End Set
    End Property


    ''' <summary>
    ''' Download option flag; it and the three Download* flags after it are stored separately and do
    ''' not affect each other.
    ''' </summary>
    Public Property DownloadPremiumSubscriptions() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : DownloadPremiumSubscriptions
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' Guarded read; on an accepted exception the getter returns False.
            Try
                ' Returns the stored flag.
                DownloadPremiumSubscriptions = mbDownloadPremiumSubscriptions
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Stores Value; no download is started by this setter.
            mbDownloadPremiumSubscriptions = Value
        End Set
    End Property


    ''' <summary>
    ''' Independent download flag, False until set.
    ''' </summary>
    Public Property DownloadCurrentFundamentals() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : DownloadCurrentFundamentals
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            ' Same guarded read as the other getters.
            Try
                ' Returns the stored flag.
                DownloadCurrentFundamentals = mbDownloadCurrentFundamentals
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Plain assignment with no side effects.
            mbDownloadCurrentFundamentals = Value
        End Set
    End Property


    ''' <summary>
    ''' Independent download flag, separate from the current-fundamentals flag above.
    ''' </summary>
    Public Property DownloadHistoricalFundamentals() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : DownloadHistoricalFundamentals
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            Try
                ' Returns the stored flag.
                DownloadHistoricalFundamentals = mbDownloadHistoricalFundamentals
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Plain assignment; the current-fundamentals flag is not changed.
            mbDownloadHistoricalFundamentals = Value
        End Set
    End Property


    ''' <summary>
    ''' Independent download flag, False until set.
    ''' </summary>
    Public Property DownloadOptionsModelingData() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : DownloadOptionsModelingData
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            Try
                ' Returns the stored flag.
                DownloadOptionsModelingData = mbDownloadOptionsModelingData
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Plain assignment with no side effects.
            mbDownloadOptionsModelingData = Value
        End Set
    End Property


    ''' <summary>
    ''' Analysis option flag with the standard guarded getter and direct setter.
    ''' </summary>
    Public Property RunAnalysisRegardlessOfNewTick() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : RunAnalysisRegardlessOfNewTick
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            Try
                ' Returns the stored flag.
                RunAnalysisRegardlessOfNewTick = mbRunAnalysisRegardlessOfNewTick
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Stores Value; no analysis run is triggered here.
            mbRunAnalysisRegardlessOfNewTick = Value
        End Set
    End Property


    ''' <summary>
    ''' Stored apart from AutoTradeMode and AutoTradeTask; setting it changes neither of them, and
    ''' AutoTradeMode's setter does not change it.
    ''' </summary>
    Public Property EnableAutoTradeLockout() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : EnableAutoTradeLockout
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            Try
                ' Returns the stored lockout flag.
                EnableAutoTradeLockout = mbEnableAutoTradeLockout
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Plain assignment; unlike AutoTradeMode, this setter has no side effect.
            mbEnableAutoTradeLockout = Value
        End Set
    End Property


    ''' <summary>
    ''' The only setter here that changes a second field: giving it False also clears AutoTradeTask,
    ''' while giving it True leaves AutoTradeTask as it was.
    ''' </summary>
    Public Property AutoTradeMode() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : AutoTradeMode
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            Try
                ' Returns the mode flag alone; it does not check AutoTradeTask.
                AutoTradeMode = mbAutoTradeMode
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' The mode is stored first, so the test below checks the new value.
            mbAutoTradeMode = Value
            ' Worked order: with the task True, setting mode False leaves both False; setting mode
            ' True afterward brings back only the mode, and the task stays False until it is set
            ' again.
            If mbAutoTradeMode = False Then mbAutoTradeTask = False
        End Set
    End Property


    ''' <summary>
    ''' The setter does not check AutoTradeMode, so the task can be True while the mode is False if
    ''' the task is set after the mode; only a later False assignment to AutoTradeMode clears it.
    ''' </summary>
    Public Property AutoTradeTask() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : AutoTradeTask
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            Try
                ' Returns the task flag as stored, regardless of the mode.
                AutoTradeTask = mbAutoTradeTask
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Stores Value directly; for example, mode False then task True ends with the task
            ' True, while task True then mode False ends with it False.
            mbAutoTradeTask = Value
        End Set
    End Property


    ''' <summary>
    ''' String setting that is Nothing until set, with no check against a list of allowed values; it
    ''' is not linked to AutoTradeMode or AutoTradeTask.
    ''' </summary>
    Public Property AutoTradeMethod() As String
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : AutoTradeMethod
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            Try
                ' Returns the stored text unchanged.
                AutoTradeMethod = msAutoTradeMethod
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Accepts any text, including Nothing.
            msAutoTradeMethod = Value
        End Set
    End Property


    ''' <summary>
    ''' Boolean option, False until set, with the standard guarded getter.
    ''' </summary>
    Public Property OTXpress() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : OTXpress
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            Try
                ' Returns the stored flag.
                OTXpress = mbOTXpress
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Plain assignment with no side effects.
            mbOTXpress = Value
        End Set
    End Property


    ''' <summary>
    ''' Boolean option read and written as given.
    ''' </summary>
    Public Property DisableTestStops() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : DisableTestStops
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            Try
                ' Returns the stored flag.
                DisableTestStops = mbDisableTestStops
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Stores Value; no other setting is adjusted.
            mbDisableTestStops = Value
        End Set
    End Property


    ''' <summary>
    ''' Display option flag, False until set.
    ''' </summary>
    Public Property DisplayMarketReversals() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : DisplayMarketReversals
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            Try
                ' Returns the stored flag.
                DisplayMarketReversals = mbDisplayMarketReversals
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Plain assignment; no redraw is triggered here.
            mbDisplayMarketReversals = Value
        End Set
    End Property


    ''' <summary>
    ''' Logging option flag; setting it does not change how errors in this block are logged.
    ''' </summary>
    Public Property LogAIBadInputs() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : LogAIBadInputs
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            Try
                ' Returns the stored flag.
                LogAIBadInputs = mbLogAIBadInputs
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Stores Value without side effects.
            mbLogAIBadInputs = Value
        End Set
    End Property


    ''' <summary>
    ''' Display option flag that reads False until set, and also reads False if its Catch runs.
    ''' </summary>
    Public Property CrossHairsDisabled() As Boolean
        Get
            ' *************************************************************************************
            ' begin standard error handling
            ' procedure : CrossHairsDisabled
            ' *************************************************************************************
            Dim sMsg As String = String.Empty
            Try
                ' Returns the stored flag.
                CrossHairsDisabled = mbCrossHairsDisabled
            Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sMsg)
                ' log the error and display the message
                LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sMsg, False)
            End Try
            ' *************************************************************************************
            ' end standard error handler code
            ' *************************************************************************************
        End Get
        Set
            ' Plain assignment, like every setter here except AutoTradeMode's.
            mbCrossHairsDisabled = Value
        End Set
    End Property


End Class
