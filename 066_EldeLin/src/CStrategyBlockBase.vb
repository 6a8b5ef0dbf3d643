' Provides the shared base for strategy blocks: derived classes supply analysis, plotting,
' settings and click handling, while this class holds common state and default answers for
' everything else. Calls through INSStrategyBlock land either directly on a MustOverride member or
' on a private My* adapter. Each adapter converts the interface's INSDP and INSVotingSignals
' arguments to the concrete CNSDPBase and CVotingSignalsBase types and passes Nothing for the
' CVotingResultBase argument the interface lacks. Getters wrap their work in a Try whose Catch is
' guarded by modOTError.FilterNativeException and logs through modOTError.LogError, so a caught
' failure yields the type's default value instead of an exception. The VBA script notification
' members answer with the block's Name(), a settable ID and medium priority, and do nothing on
' script events unless overridden.
Option Strict Off
Option Explicit On

''' <summary>
''' Abstract base that derived blocks extend. The MustOverride members carrying an Implements clause
''' satisfy INSStrategyBlock directly. Analyze, ClickTrack, ClickVote, Plot and SetTimeFrames carry
''' no Implements clause and are reached through the private adapters near the end of the class.
''' </summary>
Public MustInherit Class CStrategyBlockBase
    Implements INSStrategyBlock
    Implements EldeLin.IOTVBAScriptNotify

    '--------------------------------------------------------------------------------
    '   Members implemented by derived class: 
    '           INSStrategyBlock.AcceptsMultipleConnections
    '           INSStrategyBlock.Analyze
    '           INSStrategyBlock.ClickTrack
    '           INSStrategyBlock.ClickVote
    '           INSStrategyBlock.DeleteSettings
    '           INSStrategyBlock.Description
    '           INSStrategyBlock.EditSettings
    '           INSStrategyBlock.HasFilters
    '           INSStrategyBlock.HasTracks
    '           INSStrategyBlock.HasVote
    '           INSStrategyBlock.LoadSettings
    '           INSStrategyBlock.LongDescription
    '           INSStrategyBlock.Name
    '           INSStrategyBlock.Plot
    '           INSStrategyBlock.SaveSettings
    '           INSStrategyBlock.SetTimeFrames
    '--------------------------------------------------------------------------------

    '    Protection variables
    Protected mdelAddParam As DelegateAddStrategyFinderParameter
    ''' <summary>
    ''' Same delegate type that EditSettings and EditSettingsEx receive as a parameter; nothing in
    ''' this base class reads the field, so any use of it belongs to derived classes.
    ''' </summary>
    Protected mdelAddBlock As DelegateAddStrategyMakerBlock
    ''' <summary>
    ''' Backs UniqueID and is copied into element 1 of every parameter array passed through
    ''' AddStrategyFinderParameters; if it has not been set by then, Nothing is stamped in.
    ''' </summary>
    Protected msUniqueID As String
    ''' <summary>
    ''' Backs Checked; it is distinct from the private mbBlockChecked behind BlockChecked, and
    ''' nothing here keeps the two flags in step.
    ''' </summary>
    Protected mbChecked As Boolean
    Protected msChartTemplate As String
    ''' <summary>
    ''' Backs the read-only Dirty property, so only derived classes, which can reach this protected
    ''' field, can change what Dirty reports.
    ''' </summary>
    Protected mbDirty As Boolean
    ''' <summary>
    ''' Backs SettingsDate and holds Date's default value until a derived class assigns it.
    ''' </summary>
    Protected mdSettingsDate As Date
    ''' <summary>
    ''' Protected so derived classes can keep their timeframe list; the base class never creates it,
    ''' so it stays Nothing until a derived class does.
    ''' </summary>
    Protected mcolTimeframes As SortedList

    ''' <summary>
    ''' Private, so derived classes change it only through the BlockReadOnly setter.
    ''' </summary>
    Private mbBlockReadOnly As Boolean

    ''' <summary>
    ''' Signature that AddStrategyFinderParameters forwards to, with all arguments unchanged except
    ''' element 1 of asParam, which it overwrites with the block's ID.
    ''' </summary>
    Public Delegate Sub DelegateAddStrategyFinderParameter(ByVal asParam() As String, ByVal nType As enuFieldType, ByVal bDisplayValues As Boolean, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single, ByVal fDisplayIncrement As Single)
    '    DelegateAddStrategyMakerBlock() contains sUniqueID =
    '        0 = Root system
    '        VBAID = VBA system
    '        otherwise - Indicator/System block ID
    Public Delegate Sub DelegateAddStrategyMakerBlock(ByVal sUniqueID As String, ByVal sType As String, ByVal bChecked As Boolean, ByVal bFromTemplateFlowChart As Boolean)

    ''' <summary>
    ''' The MustOverride members below have no body here; a derived class must supply each one, and
    ''' those with an Implements clause are what INSStrategyBlock callers reach directly.
    ''' </summary>
    Public MustOverride ReadOnly Property AcceptsMultipleConnections() As Boolean Implements INSStrategyBlock.AcceptsMultipleConnections
    ''' <summary>
    ''' Reached from INSStrategyBlock.Analyze via MyAnalyze, which passes Nothing for oResult, so an
    ''' implementation must cope with a null oResult on that path. oVotedSignals is ByRef, so a
    ''' replacement object flows back to the interface caller.
    ''' </summary>
    Public MustOverride Sub Analyze(ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByRef oVotedSignals As CVotingSignalsBase, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short)
    ''' <summary>
    ''' Reached through MyClickTrack, which passes Nothing for oResult.
    ''' </summary>
    Public MustOverride Sub ClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueId As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType)
    ''' <summary>
    ''' Reached through MyClickVote, which likewise passes Nothing for oResult.
    ''' </summary>
    Public MustOverride Sub ClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyId As String, ByVal sBlockId As String, ByVal oDP As CNSDPBase, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String)
    Public MustOverride Sub DeleteSettings(ByVal sPath As String) Implements INSStrategyBlock.DeleteSettings
    Public MustOverride Function Description() As String Implements INSStrategyBlock.Description
    ''' <summary>
    ''' Implements the interface's editing call with only the block delegate; EditSettingsEx below
    ''' also takes the parameter delegate and is not part of INSStrategyBlock.
    ''' </summary>
    Public MustOverride Function EditSettings(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean Implements INSStrategyBlock.EditSettings
    Public MustOverride Function EditSettingsEx(ByVal sProfileName As String, ByVal sPath As String, ByVal delAddParam As DelegateAddStrategyFinderParameter, ByVal delAddBlock As DelegateAddStrategyMakerBlock) As Boolean
    Public MustOverride ReadOnly Property HasFilters() As Boolean Implements INSStrategyBlock.HasFilters
    Public MustOverride ReadOnly Property HasTracks() As Boolean Implements INSStrategyBlock.HasTracks
    Public MustOverride ReadOnly Property HasVote() As Boolean Implements INSStrategyBlock.HasVote
    Public MustOverride Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String) Implements INSStrategyBlock.LoadSettings
    ''' <summary>
    ''' Second overload of the interface's LoadSettings that also receives an open DAO database and
    ''' an OleDb connection; it is marked non-CLS-compliant.
    ''' </summary>
    <System.CLSCompliant(False)> Public MustOverride Sub LoadSettings(ByVal sStrategyPath As String, ByVal sProfilePath As String, ByVal sResultsPath As String, ByVal sStrategyPassWord As String, ByVal oDB As dao.Database, ByVal oADOConn As System.Data.OleDb.OleDbConnection) Implements INSStrategyBlock.LoadSettings
    Public MustOverride Function LongDescription() As String Implements INSStrategyBlock.LongDescription
    Public MustOverride Function Name() As String Implements INSStrategyBlock.Name
    ''' <summary>
    ''' Reached through MyPlot, which passes Nothing for oResult and forwards an IOTSystemPlot where
    ''' this signature expects CSystemPlotExBase.
    ''' </summary>
    Public MustOverride Sub Plot(ByVal sUniqueId As String, ByVal sName As String, ByVal oDP As CNSDPBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oResult As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal oPlot As CSystemPlotExBase, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings)
    Public MustOverride Sub SaveSettings(ByVal sPath As String, ByVal bReSave As Boolean) Implements INSStrategyBlock.SaveSettings
    ''' <summary>
    ''' Reached through MySetTimeFrames. The arrays are ByRef, so an implementation may resize or
    ''' replace them and the interface caller sees the new arrays.
    ''' </summary>
    Public MustOverride Sub SetTimeFrames(ByVal nNumPCs As Short, ByRef anPeriodicity() As enuPeriodicity, ByRef anCompression() As Short)

    ''' <summary>
    ''' Base answer is False; a derived block overrides it to answer otherwise.
    ''' </summary>
    Public Overridable ReadOnly Property AllowedAsLastBlock() As Boolean
        Get
            ' Declared outside the Try so that both the When filter and the Catch body can use it;
            ' the same pattern repeats in every guarded member below.
            Dim sNativeInfo As String = String.Empty
            Try
                AllowedAsLastBlock = False
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                ' Runs only when the When filter returned True; any other exception propagates.
                ' Filters execute before the stack unwinds, which is why GetExceptionPointers can
                ' still describe the failing context. After logging, nothing reassigns the result,
                ' so the getter returns False.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    '       Contains list of optimizable properites
    Public MustOverride Sub GetParameterList(ByVal colList As SortedList)

    Public MustOverride Sub SetParameters(ByVal colList As SortedList, ByVal bResetTraining As Boolean)

    Public MustOverride Sub SetBlocks(ByVal sBaseStrategy As String, ByVal asBaseUniqueID() As String, ByVal asStrategy() As String, ByVal asUniqueID() As String, ByVal nIndex As Integer, ByVal bSaveSettings As Boolean)

    ''' <summary>
    ''' Getter is guarded like the others and returns False if its read is caught; the setter has no
    ''' guard and simply stores the value.
    ''' </summary>
    Public Overridable Property BlockReadOnly() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                BlockReadOnly = mbBlockReadOnly
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbBlockReadOnly = Value
        End Set
    End Property

    ''' <summary>
    ''' Base answer is Nothing and leaves bValidParams exactly as the caller passed it, so a caller
    ''' gets no array and an unchanged flag. MyGetParametersOfRightClickedItem calls this with
    ''' oResults set to Nothing.
    ''' </summary>
    Public Overridable Function GetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal oResults As CVotingResultBase, ByVal oSignals As CVotingSignalsBase, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single()
        Dim sNativeInfo As String = String.Empty
        Try
            GetParametersOfRightClickedItem = Nothing
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Default False unless a derived block overrides it.
    ''' </summary>
    Public Overridable Function UsesOptions() As Boolean Implements INSStrategyBlock.UsesOptions
        Dim sNativeInfo As String = String.Empty
        Try
            UsesOptions = False
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Base default is True, unlike UsesOptions; a caught failure would instead return False, the
    ''' Boolean default, because the assignment never completed.
    ''' </summary>
    Public Overridable Function MechanicalExits() As Boolean Implements INSStrategyBlock.MechanicalExits
        Dim sNativeInfo As String = String.Empty
        Try
            MechanicalExits = True
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Also defaults to True; no field backs it, so overriding is the only way a derived block can
    ''' answer otherwise.
    ''' </summary>
    Public Overridable Function NoOptimization() As Boolean Implements INSStrategyBlock.NoOptimization
        Dim sNativeInfo As String = String.Empty
        Try
            NoOptimization = True
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ''' <summary>
    ''' Read and write go straight to msUniqueID; writing it changes the ID that
    ''' AddStrategyFinderParameters stamps into later parameter arrays.
    ''' </summary>
    Public Overridable Property UniqueID() As String Implements INSStrategyBlock.UniqueID
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                UniqueID = msUniqueID
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As String)
            msUniqueID = Value
        End Set
    End Property

    ''' <summary>
    ''' Trainable and GloballyOptimizable both default to enuAITrainNone and share the enuAITrain
    ''' type; a derived block can override either independently.
    ''' </summary>
    Public Overridable ReadOnly Property Trainable() As enuAITrain Implements INSStrategyBlock.Trainable
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Trainable = enuAITrain.enuAITrainNone
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property GloballyOptimizable() As enuAITrain Implements INSStrategyBlock.GloballyOptimizable
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                GloballyOptimizable = enuAITrain.enuAITrainNone
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property Dirty() As Boolean Implements INSStrategyBlock.Dirty
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Dirty = mbDirty
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property SettingsDate() As Date Implements INSStrategyBlock.SettingsDate
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                SettingsDate = mdSettingsDate
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Base returns an empty string. A caught failure yields Nothing instead, but VB's = comparison
    ''' treats Nothing and "" as equal, so callers testing Symbol = "" match in both cases.
    ''' </summary>
    Public Overridable ReadOnly Property Symbol() As String Implements INSStrategyBlock.Symbol
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Symbol = ""
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Base timeframe is 0; derived blocks override it to report their own value.
    ''' </summary>
    Public Overridable ReadOnly Property Timeframe() As Integer Implements INSStrategyBlock.Timeframe
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Timeframe = 0
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    Public Overridable ReadOnly Property Setup() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Setup = ""
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Returns an empty string in the base, independent of the protected msChartTemplate field; a
    ''' derived class that stores a template in that field has to override this property to expose
    ''' it.
    ''' </summary>
    Public Overridable ReadOnly Property ChartTemplate() As String
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                ChartTemplate = ""
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Unguarded setter; Checked and BlockChecked keep separate flags, so setting one leaves the
    ''' other unchanged.
    ''' </summary>
    Public Overridable Property Checked() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                Checked = mbChecked
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbChecked = Value
        End Set
    End Property

    ''' <summary>
    ''' Private backing for BlockChecked; it starts False.
    ''' </summary>
    Private mbBlockChecked As Boolean
    Public Overridable Property BlockChecked() As Boolean
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                BlockChecked = mbBlockChecked
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal Value As Boolean)
            mbBlockChecked = Value
        End Set
    End Property

    ''' <summary>
    ''' Base does nothing and leaves oStopInfo untouched. MyGetCurrentStops calls this with oResult
    ''' set to Nothing, so an override reached from the interface must handle that.
    ''' </summary>
    Public Overridable Sub GetCurrentStops(ByVal sUniqueId As String, ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal oResult As CVotingResultBase, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As CStopInfoBase)
        Dim sProgName As String

        sProgName = ""
    End Sub

    ''' <summary>
    ''' Base sets none of the ByRef outputs and returns False, which is the default for a function
    ''' result that is never assigned.
    ''' </summary>
    Public Overridable Function CurrentOrderDetails(ByVal oDP As CNSDPBase, ByVal oSignals As CVotingSignalsBase, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean
        Dim sProgName As String

        sProgName = ""
    End Function

    Public Overridable Sub DeleteSymbolResults(ByVal sSymbol As String, ByVal sCountry As String, ByVal sExchange As String, ByVal nSymbolType As enuSymbolType)
        '   Generically, should get settings database paths here and
        '   call CSPFParams.ClearResults()

        Dim sProgName As String

        sProgName = ""
    End Sub

    ''' <summary>
    ''' Base does nothing; the results-maintenance members from here through ResetCache are all
    ''' hooks that do nothing unless a derived class overrides them.
    ''' </summary>
    Public Overridable Sub DeleteResultsNotInFL(ByVal sProfilePath As String)
        Dim sProgName As String

        sProgName = ""
    End Sub

    Public Overridable Sub DeleteResultsByFilter(ByVal sProfilePath As String, ByVal sOmniDataDBPath As String, ByVal sKeepFilter As String, ByVal bStaticList As Boolean)
        Dim sProgName As String

        sProgName = ""
    End Sub

    Public Overridable Sub ReleaseResultsDatabase()
        Dim sProgName As String

        sProgName = ""
    End Sub

    ''' <summary>
    ''' Pairs by name with ReleaseResultsDatabase; neither holds any state in the base, so calling
    ''' them in any order here has no effect.
    ''' </summary>
    Public Overridable Sub AcquireResultsDatabase(ByVal sResultsDB As String)
        Dim sProgName As String

        sProgName = ""
    End Sub

    Public Overridable Sub ResetCache()
        Dim sProgName As String

        sProgName = ""
    End Sub

    ''' <summary>
    ''' Not Overridable, so every block forwards parameters the same way.
    ''' </summary>
    Public Sub AddStrategyFinderParameters(ByVal asParam() As String, ByVal nType As enuFieldType, ByVal bDisplayValues As Boolean, ByVal fDisplayMin As Single, ByVal fDisplayMax As Single, ByVal fDisplayIncrement As Single)
        Dim sNativeInfo As String = String.Empty
        Try
            ' mdelAddParam is Nothing until a derived class assigns it; in that case the
            ' parameters are dropped without error.
            If mdelAddParam Is Nothing Then Exit Sub

            ' Needs at least two elements. Arrays are reference types, so the caller's own array
            ' changes too: with msUniqueID "B7" and asParam ("Len", "", "14"), both the delegate
            ' and the caller afterwards see ("Len", "B7", "14").
            asParam(1) = msUniqueID
            ' A delegate invocation runs its target synchronously, so an exception thrown there
            ' goes to the same filtered Catch as the index step.
            mdelAddParam(asParam, nType, bDisplayValues, fDisplayMin, fDisplayMax, fDisplayIncrement)
        Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Sub

    Public Overridable Sub PruneAI(ByVal colList As SortedList)
        '   This will be implemented in COTBase block.
        '   Not all blocks will support us trying to take pieces.
        '   I've chosen not to include this in the blocks base in OtBase2021.dll as
        '   we don't want to upgrade COTBase with all changes that can be made
        '   to OTBase2021.dll.

        Dim sProgName As String

        sProgName = ""
    End Sub

    ''' <summary>
    ''' Adapter for INSStrategyBlock.Analyze. Option Strict Off lets INSDP convert implicitly to
    ''' CNSDPBase and INSVotingSignals to CVotingSignalsBase. If the runtime object is not of the
    ''' concrete type, the conversion throws InvalidCastException, and this adapter has no Catch.
    ''' </summary>
    Private Sub MyAnalyze(ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal bOptimize As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByRef oVotedSignals As INSVotingSignals, ByRef anScoreLong() As Short, ByRef anScoreShort() As Short) Implements INSStrategyBlock.Analyze
        Dim oSignal As CVotingSignalsBase

        ' Copied into a local of the narrower type so it can be passed ByRef to Analyze.
        oSignal = oVotedSignals
        Call Analyze(oDP, nPeriodicity, nCompression, lStartRec, lNumRec, bOptimize, tSettings, oSymbol, Nothing, oSignal, anScoreLong, anScoreShort)
        ' Without this write-back, a signals object replaced inside Analyze would not reach the
        ' interface caller, because the ByRef pointed at the local and not at oVotedSignals.
        oVotedSignals = oSignal
    End Sub

    ''' <summary>
    ''' Works like MyAnalyze: oDP and oSignals are narrowed implicitly, and oResult is Nothing
    ''' because the interface does not carry one.
    ''' </summary>
    Private Sub MyClickTrack(ByVal nButton As Short, ByVal nShift As Short, ByVal sUniqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef tSettings As TypeAnalyzeSettings, ByVal sName As String, ByVal nType As enuTrackType) Implements INSStrategyBlock.ClickTrack
        Call ClickTrack(nButton, nShift, sUniqueId, oDP, Nothing, oSignals, nPeriodicity, nCompression, tSettings, sName, nType)
    End Sub

    ''' <summary>
    ''' Returns the Overridable method's result, so an override in a derived class also answers
    ''' interface callers.
    ''' </summary>
    Private Function MyGetParametersOfRightClickedItem(ByVal sUniqueId As String, ByVal sName As String, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal bSystem As Boolean, ByRef tSettings As TypeAnalyzeSettings, ByRef bValidParams As Boolean) As Single() Implements INSStrategyBlock.GetParametersOfRightClickedItem
        Return GetParametersOfRightClickedItem(sUniqueId, sName, nPeriodicity, nCompression, Nothing, oSignals, bSystem, tSettings, bValidParams)
    End Function

    Private Sub MyClickVote(ByVal nButton As Short, ByVal nShift As Short, ByVal sStrategyId As String, ByVal sBlockId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oSymbol As INSSymbol, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lRec As Integer, ByVal sStrategyPath As String) Implements INSStrategyBlock.ClickVote
        Call ClickVote(nButton, nShift, sStrategyId, sBlockId, oDP, Nothing, oSignals, tSettings, oSymbol, nPeriodicity, nCompression, lRec, sStrategyPath)
    End Sub

    ''' <summary>
    ''' The parameter types match the MustOverride exactly, so nothing is converted; this adds only
    ''' the interface mapping.
    ''' </summary>
    Private Sub MySetTimeFrames(ByVal nNumPCs As Short, ByRef anSAPeriodicity() As enuPeriodicity, ByRef anSACompression() As Short) Implements INSStrategyBlock.SetTimeFrames
        Call SetTimeFrames(nNumPCs, anSAPeriodicity, anSACompression)
    End Sub

    ''' <summary>
    ''' oPlot arrives as IOTSystemPlot and is narrowed to CSystemPlotExBase under Option Strict Off.
    ''' </summary>
    Private Sub MyPlot(ByVal sUniqueId As String, ByVal sName As String, ByVal oDP As INSDP, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByVal lStartRec As Integer, ByVal lNumRec As Integer, ByVal oSymbol As INSSymbol, ByVal oSignals As INSVotingSignals, ByVal oPlot As IOTSystemPlot, ByVal oDisplaySettings As INSDisplaySettings, ByRef tSettings As TypeAnalyzeSettings) Implements INSStrategyBlock.Plot
        Call Plot(sUniqueId, sName, oDP, nPeriodicity, nCompression, lStartRec, lNumRec, oSymbol, Nothing, oSignals, oPlot, oDisplaySettings, tSettings)
    End Sub

    ''' <summary>
    ''' Argument positions shift: the interface supplies no CVotingResultBase, so Nothing is
    ''' inserted fourth and oStopInfo becomes the sixth argument.
    ''' </summary>
    Private Sub MyGetCurrentStops(ByVal sUNiqueId As String, ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByRef tSettings As TypeAnalyzeSettings, ByVal oStopInfo As INSStopInfo) Implements INSStrategyBlock.GetCurrentStops
        Call GetCurrentStops(sUNiqueId, oDP, oSignals, Nothing, tSettings, oStopInfo)
    End Sub

    ''' <summary>
    ''' Passes everything straight through apart from narrowing oDP and oSignals; all six ByRef
    ''' outputs flow back to the interface caller.
    ''' </summary>
    Private Function MyCurrentOrderDetails(ByVal oDP As INSDP, ByVal oSignals As INSVotingSignals, ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short, ByRef dSignalDate As Date, ByRef dEntryDate As Date, ByRef nAdvisor As Integer, ByRef sClosestStop As String, ByRef fClosestStopLevel As Single, ByRef sChartTemplate As String) As Boolean Implements INSStrategyBlock.CurrentOrderDetails
        Return CurrentOrderDetails(oDP, oSignals, nPeriodicity, nCompression, dSignalDate, dEntryDate, nAdvisor, sClosestStop, fClosestStopLevel, sChartTemplate)
    End Function

    ''' <summary>
    ''' Starts at 0 and changes only through the VBAScriptNotifyUniqueID setter.
    ''' </summary>
    Private mnVBAScriptUniqueID As Integer = 0
    ''' <summary>
    ''' Delegates to the derived Name(), so the notify name matches the block name unless this
    ''' property is overridden.
    ''' </summary>
    Public Overridable ReadOnly Property VBAScriptNotifyName() As String Implements EldeLin.IOTVBAScriptNotify.VBAScriptNotifyName
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                VBAScriptNotifyName = Name()
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Not Overridable, unlike the other notify members, so derived classes cannot change how the
    ''' ID is stored.
    ''' </summary>
    Public Property VBAScriptNotifyUniqueID() As Integer Implements EldeLin.IOTVBAScriptNotify.VBAScriptNotifyUniqueID
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                VBAScriptNotifyUniqueID = mnVBAScriptUniqueID
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
        Set(ByVal value As Integer)
            mnVBAScriptUniqueID = value
        End Set
    End Property

    ''' <summary>
    ''' Fixed at enuMedium in the base; override it to report a different priority.
    ''' </summary>
    Public Overridable ReadOnly Property VBAScriptNotifyPriority() As EldeLin.enumNotifyPriority Implements EldeLin.IOTVBAScriptNotify.VBAScriptNotifyPriority
        Get
            Dim sNativeInfo As String = String.Empty
            Try
                VBAScriptNotifyPriority = enumNotifyPriority.enuMedium
            Catch ex As Exception When modOTError.FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The script notifications from here through DelegatesUpdated do nothing in the base unless
    ''' overridden.
    ''' </summary>
    Public Overridable Sub VBAScriptDeleted(ByVal nType As EldeLin.enumVBAScriptType, ByVal sProgID As String) Implements EldeLin.IOTVBAScriptNotify.VBAScriptDeleted
        Dim sProgName As String

        sProgName = ""
    End Sub

    ''' <summary>
    ''' Arrays arrive ByRef, so an override could replace them and the notifier would see the
    ''' replacement.
    ''' </summary>
    Public Overridable Sub VBAScriptChanged(ByRef anType() As EldeLin.enumVBAScriptType, ByRef asProgID() As String) Implements EldeLin.IOTVBAScriptNotify.VBAScriptChanged
        Dim sProgName As String

        sProgName = ""
    End Sub

    Public Overridable Sub VBAScriptChangedFinalCall() Implements EldeLin.IOTVBAScriptNotify.VBAScriptChangedFinalCall
        Dim sProgName As String

        sProgName = ""
    End Sub

    Public Overridable Sub DelegatesUpdated(ByVal nCompileType As enuVBACompileProject) Implements EldeLin.IOTVBAScriptNotify.DelegatesUpdated
        Dim sProgName As String

        sProgName = ""
    End Sub
End Class
