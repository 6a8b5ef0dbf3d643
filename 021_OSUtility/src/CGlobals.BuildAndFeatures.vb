' Exposes fixed build identifiers and a set of application-wide settings as properties of
' CGlobals. Every getter follows one pattern: it reads a literal, a private backing field or a
' field of modUtilityMain inside a Try block. The Catch is guarded by
' modOTError.FilterNativeException and logs through modOTError.LogError when that filter accepts.
' Setters have no such guard and store the incoming value unchanged, so a getter returns whatever
' was last stored. The broker, alert, main-window, easy-setup and event-processing members go
' through module fields of modUtilityMain, so they are shared with every caller of that module
' rather than held per CGlobals instance.
Option Strict Off
Option Explicit On

Imports EldeLin
Imports System.Runtime.InteropServices

Partial Public Class CGlobals

#Region "Product Info Methods"

#Region "Accessors"
#Region "Build and Common Helper Functions"
    ''*********************************************************************************
    ''Function: REVISION_LETTER
    ''Description: Returns Build letter for the current build version
    ''*********************************************************************************
    Public ReadOnly Property REVISION_LETTER() As String
        Get
            ' lzSource starts empty and is handed to the exception filter. Whatever text it holds
            ' when the Catch runs is appended to the logged message under the native-exception
            ' heading, and every getter in this class repeats this setup.
            Dim lzSource As String = String.Empty

            Try
                ' The value is a fixed empty string, so a caller that appends this letter to a
                ' version string adds nothing.
                REVISION_LETTER = ""
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                ' The When clause runs FilterNativeException before the stack unwinds, while
                ' Marshal.GetExceptionPointers can still describe the exception in flight. If the
                ' filter returns False, the Catch is skipped and the exception propagates to the
                ' caller. When the Catch does run, LogError receives the exception, the VB Err
                ' number and description (set by the Catch), and the managed stack followed by the
                ' native text. The getter then ends without assigning its result, so the caller
                ' gets the default value of the property's type.
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
    End Property

    ''*********************************************************************************
    ''Function: BUILD_NUMBER
    ''Description: Returns Build Number for the current build version
    ''*********************************************************************************
    Public ReadOnly Property BUILD_NUMBER() As Integer
        Get
            Dim lzSource As String = String.Empty

            Try
                ' CInt parses the literal string on each call and always yields 65. The same
                ' literal is added in REVISION, so both places must be edited together or
                ' BUILD_NUMBER and REVISION will disagree.
                BUILD_NUMBER = CInt("65")
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
    End Property

    ''*********************************************************************************
    ''Function: REVISION
    ''Description: Returns Build Revision Number for the current build version
    ''   Version number needs to be 1000 times the release number, and the
    ''   offset needs to be the build number
    ''*********************************************************************************
    Public ReadOnly Property REVISION() As Integer
        Get
            Dim lzSource As String = String.Empty

            Try
                ' The release number is converted with CInt, scaled by 1000, and the build number
                ' is added. Worked example: a release that converts to 7 gives 7 * 1000 + 65 =
                ' 7065. A release that cannot be converted makes CInt throw. Under VB's default
                ' overflow checking, any release above 2147483 overflows Integer once multiplied
                ' by 1000.
                REVISION = (CInt(PRODUCT_VERSION_RELEASE) * 1000) + CInt("65")
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
    End Property


    ''*********************************************************************************
    ''Function: BUILD_OFFSET
    ''Description: Returns Build Offset for the current build version
    ''*********************************************************************************
    Public ReadOnly Property BUILD_OFFSET() As Integer
        Get
            Dim lzSource As String = String.Empty

            Try
                ' The offset is the fixed value 15. REVISION does not use it; REVISION adds the
                ' build number instead.
                BUILD_OFFSET = 15
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
    End Property

    ''*********************************************************************************
    ''Function: RELEASE_TYPE
    ''Description: Returns release type (Prod or Hotfix) for Current Product Version
    ''*********************************************************************************
    Public ReadOnly Property RELEASE_TYPE() As enuReleaseType
        Get
            Dim lzSource As String = String.Empty

            Try
                ' The release type is fixed at OFFICIALRELEASE and does not depend on any other
                ' value in this class.
                RELEASE_TYPE = enuReleaseType.OFFICIALRELEASE
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
    End Property
#End Region

    ''' <summary>
    ''' The graph mode is held in mnGraphMode. The setter does not range-check, so any value of the
    ''' enum's underlying type, including one the enum does not name, is stored and returned as is.
    ''' </summary>
    Public Property GraphMode() As enuPCDGraphMode
        Get
            Dim lzSource As String = String.Empty

            Try
                GraphMode = mnGraphMode
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get

        Set(ByVal nGraphMode As enuPCDGraphMode)
            ' This assignment sits outside any Try, so the setter does no filtering or logging.
            ' The same holds for every setter in this class.
            mnGraphMode = nGraphMode
        End Set
    End Property

    ''' <summary>
    ''' The template is held as a plain string in msChartTemplate. Nothing here checks it, so
    ''' Nothing and empty strings are stored and returned unchanged.
    ''' </summary>
    Public Property ChartTemplate() As String
        Get
            Dim lzSource As String = String.Empty

            Try
                ChartTemplate = msChartTemplate
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get

        Set(ByVal sChartTemplate As String)
            msChartTemplate = sChartTemplate
        End Set
    End Property

    ''' <summary>
    ''' AutoTesting reads and writes gbAutoTesting directly. Any code that assigns that field also
    ''' changes what this property reports.
    ''' </summary>
    Public Property AutoTesting() As Boolean
        Get
            Dim lzSource As String = String.Empty

            Try
                AutoTesting = gbAutoTesting
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get

        Set(ByVal bAutoTesting As Boolean)
            gbAutoTesting = bAutoTesting
        End Set
    End Property

    ''' <summary>
    ''' The timeout is stored as given. Zero or negative values are not rejected here, and this code
    ''' does not fix a unit for the number.
    ''' </summary>
    Public Property InternetTimeOut() As Integer
        Get
            Dim lzSource As String = String.Empty

            Try
                InternetTimeOut = gnInternetTimeOut
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get

        Set(ByVal CInternetTimeOut As Integer)
            gnInternetTimeOut = CInternetTimeOut
        End Set
    End Property

    ''' <summary>
    ''' The getter returns the same CUtility reference the setter stored, not a copy. Changes made
    ''' through the returned object are therefore seen by every holder of that reference, and
    ''' setting Nothing makes the getter return Nothing.
    ''' </summary>
    Public Property Utility() As CUtility
        Get
            Dim lzSource As String = String.Empty

            Try
                Utility = moUtility
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get

        Set(ByVal UtilClass As CUtility)
            moUtility = UtilClass
        End Set
    End Property

    ''' <summary>
    ''' This property has no setter and reads modUtilityMain.goEventProcessingManager on each call.
    ''' A later reassignment of that module field is therefore reflected immediately.
    ''' </summary>
    Public ReadOnly Property EventProcessingManager() As CEventProcessingManager
        Get
            Dim lzSource As String = String.Empty

            Try
                EventProcessingManager = modUtilityMain.goEventProcessingManager
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' Because of the Obsolete attribute, .NET code that uses this property gets a compiler
    ''' warning. The getter and setter go straight to modUtilityMain.goBrokerManager, so the
    ''' property adds no state of its own.
    ''' </summary>
    <Obsolete(".Net should use goBrokerManager directly!")> Public Property goBrokerManager() As IBrokerManager
        Get
            Dim lzSource As String = String.Empty

            Try
                goBrokerManager = modUtilityMain.goBrokerManager
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(value As IBrokerManager)
            ' Assigning here replaces the module-wide broker manager for all code that reads
            ' modUtilityMain.goBrokerManager, not just for this CGlobals instance.
            modUtilityMain.goBrokerManager = value
        End Set
    End Property

    ''' <summary>
    ''' The alert manager follows the same pattern as goBrokerManager: it is marked Obsolete and
    ''' forwards both reads and writes to modUtilityMain.goAlertManager.
    ''' </summary>
    <Obsolete(".Net should use goAlertManager directly!")> Public Property goAlertManager() As IAlertManager
        Get
            Dim lzSource As String = String.Empty

            Try
                goAlertManager = modUtilityMain.goAlertManager
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(value As IAlertManager)
            ' Setting this property replaces the alert manager that every reader of modUtilityMain
            ' sees.
            modUtilityMain.goAlertManager = value
        End Set
    End Property

    ''' <summary>
    ''' Both the getter and setter forward to modUtilityMain.goMainWindow. The property is marked
    ''' Obsolete, so .NET callers compiling against it get a warning.
    ''' </summary>
    <Obsolete(".Net should use goMainWindow directly!")> Public Property goMainWindow() As IWindowInfo
        Get
            Dim lzSource As String = String.Empty

            Try
                goMainWindow = modUtilityMain.goMainWindow
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(value As IWindowInfo)
            ' Assigning here changes the main window reference for every reader of
            ' modUtilityMain.goMainWindow.
            modUtilityMain.goMainWindow = value
        End Set
    End Property

    ''' <summary>
    ''' This property is read-only and returns modUtilityMain.goEasySetupManager on each call. It
    ''' offers no way to replace that manager.
    ''' </summary>
    <Obsolete("Intented for VB6 access only - .Net should use goMainWindow directly!")> Public ReadOnly Property EasySetupsManagerVB6() As IEasySetupManager
        Get
            Dim lzSource As String = String.Empty

            Try
                EasySetupsManagerVB6 = modUtilityMain.goEasySetupManager
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' SWLiveInstalled has no setter, so only code that writes mbSWLiveInstalled directly can
    ''' change what it reports.
    ''' </summary>
    Public ReadOnly Property SWLiveInstalled() As Boolean
        Get
            Dim lzSource As String = String.Empty

            Try
                SWLiveInstalled = mbSWLiveInstalled
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' SWLivePath has no setter either; the string is returned exactly as held in msSWLivePath,
    ''' with no check that it is non-empty.
    ''' </summary>
    Public ReadOnly Property SWLivePath() As String
        Get
            Dim lzSource As String = String.Empty

            Try
                SWLivePath = msSWLivePath
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
    End Property

    ''' <summary>
    ''' The interval is stored as given. Zero and negative values pass through unchanged, and this
    ''' code attaches no unit to the number.
    ''' </summary>
    Public Property OptionChainUpdateInterval() As Integer
        Get
            Dim lzSource As String = String.Empty

            Try
                OptionChainUpdateInterval = mnOptionChainUpdateInterval
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(ByVal CUpdateInterval As Integer)
            mnOptionChainUpdateInterval = CUpdateInterval
        End Set
    End Property

    ''' <summary>
    ''' This flag lives in mbOptionChainStayOnTop. Nothing in this class acts on it; it is only
    ''' stored and returned.
    ''' </summary>
    Public Property OptionChainStayOnTop() As Boolean
        Get
            Dim lzSource As String = String.Empty

            Try
                OptionChainStayOnTop = mbOptionChainStayOnTop
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(ByVal bStayOnTop As Boolean)
            mbOptionChainStayOnTop = bStayOnTop
        End Set
    End Property

    ''' <summary>
    ''' The symbol-lock flag is kept in mbOptionChainLockSymbol and is stored and returned without
    ''' any side effect here.
    ''' </summary>
    Public Property OptionChainLockSymbol() As Boolean
        Get
            Dim lzSource As String = String.Empty

            Try
                OptionChainLockSymbol = mbOptionChainLockSymbol
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(ByVal bLockSymbol As Boolean)
            mbOptionChainLockSymbol = bLockSymbol
        End Set
    End Property

    ''*********************************************************************************
    ''Property: ZacksGroupData
    ''Description: Returns the property that controls whether Zack data will be grouped or sorted
    ''*********************************************************************************
    Public Property ZacksGroupData() As Boolean
        Get
            Dim lzSource As String = String.Empty

            Try
                ' The grouping flag comes from mbZacksGroupData. The setter's parameter is named
                ' bUpdate, but it simply overwrites the flag.
                ZacksGroupData = mbZacksGroupData
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get

        Set(ByVal bUpdate As Boolean)
            mbZacksGroupData = bUpdate
        End Set
    End Property

    ''' <summary>
    ''' This enum setting is stored in mnModelingDataUpdate without validation, so an unnamed enum
    ''' value is kept as is.
    ''' </summary>
    Public Property ModelingDataUpdate() As enuModelingDataUpdate
        Get
            Dim lzSource As String = String.Empty

            Try
                ModelingDataUpdate = mnModelingDataUpdate
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(ByVal nValue As enuModelingDataUpdate)
            mnModelingDataUpdate = nValue
        End Set
    End Property

    ''' <summary>
    ''' The options simulation setting is held in mnOptionsSimData and follows the same unvalidated
    ''' pattern as ModelingDataUpdate.
    ''' </summary>
    Public Property OptionsSimData() As enuOptionsSimData
        Get
            Dim lzSource As String = String.Empty

            Try
                OptionsSimData = mnOptionsSimData
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(ByVal nValue As enuOptionsSimData)
            mnOptionsSimData = nValue
        End Set
    End Property

    ''' <summary>
    ''' The Renko, range bar and point-and-figure price settings share the type enuNTBCalcPrice but
    ''' use three separate backing fields. Setting one of them never changes the other two.
    ''' </summary>
    Public Property RenkoCalculationPrice() As enuNTBCalcPrice
        Get
            Dim lzSource As String = String.Empty

            Try
                RenkoCalculationPrice = mnRenkoCalculationPrice
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(ByVal nValue As enuNTBCalcPrice)
            mnRenkoCalculationPrice = nValue
        End Set
    End Property


    ''' <summary>
    ''' The range bar price basis is stored in mnRangeBarCalculationPrice, independently of the
    ''' Renko and point-and-figure settings.
    ''' </summary>
    Public Property RangeBarCalculationPrice() As enuNTBCalcPrice
        Get
            Dim lzSource As String = String.Empty

            Try
                RangeBarCalculationPrice = mnRangeBarCalculationPrice
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(ByVal nValue As enuNTBCalcPrice)
            mnRangeBarCalculationPrice = nValue
        End Set
    End Property

    ''' <summary>
    ''' The point-and-figure price basis lives in mnPFCalculationPrice, separately from the other
    ''' two price settings.
    ''' </summary>
    Public Property PFCalculationPrice() As enuNTBCalcPrice
        Get
            Dim lzSource As String = String.Empty

            Try
                PFCalculationPrice = mnPFCalculationPrice
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(ByVal nValue As enuNTBCalcPrice)
            mnPFCalculationPrice = nValue
        End Set
    End Property

    ''' <summary>
    ''' The trading-day count is stored as given. Zero or negative counts are not rejected here.
    ''' </summary>
    Public Property OmniScanFilterTradingDays() As Integer
        Get
            Dim lzSource As String = String.Empty

            Try
                OmniScanFilterTradingDays = mnOmniScanFilterTradingDays
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(ByVal nValue As Integer)
            mnOmniScanFilterTradingDays = nValue
        End Set
    End Property

    ''*********************************************************************************
    ''Property: ShowOmniVestAccounts
    ''Description: Sets or gets whether OmniVest accounts should be shown
    ''*********************************************************************************
    Public Property ShowOmniVestAccounts() As Boolean
        Get
            Dim lzSource As String = String.Empty

            Try
                ' The flag comes from mbShowOmniVestAccounts. Its setter overwrites the field with
                ' no other effect.
                ShowOmniVestAccounts = mbShowOmniVestAccounts
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(ByVal bValue As Boolean)
            mbShowOmniVestAccounts = bValue
        End Set
    End Property

    ''*********************************************************************************
    ''Property: DownloadSubscriptionsAuto
    ''Description: Sets or gets whether to automatically download the subscriptions ini
    ''*********************************************************************************
    Public Property DownloadSubscriptionsAuto() As Boolean
        Get
            Dim lzSource As String = String.Empty

            Try
                ' This getter only reports mbDownloadSubscriptionsAuto. No download is started
                ' from this class when the value changes.
                DownloadSubscriptionsAuto = mbDownloadSubscriptionsAuto
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(ByVal bValue As Boolean)
            mbDownloadSubscriptionsAuto = bValue
        End Set
    End Property

    Public Property EnableServerSignals() As Boolean
        Get
            Dim lzSource As String = String.Empty

            Try
                ' The getter reads mbEnableServerSignals. Setting it changes only that field, with
                ' no notification to other code.
                EnableServerSignals = mbEnableServerSignals
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(ByVal bValue As Boolean)
            mbEnableServerSignals = bValue
        End Set
    End Property

    Public Property DalrizaClubMember() As Boolean
        Get
            Dim lzSource As String = String.Empty

            Try
                ' The membership flag is held in mbDalrizaClubMember and is stored and returned
                ' unchanged.
                DalrizaClubMember = mbDalrizaClubMember
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(ByVal bValue As Boolean)
            mbDalrizaClubMember = bValue
        End Set
    End Property

    Public Property EntitledForOptions() As Boolean
        Get
            Dim lzSource As String = String.Empty

            Try
                ' The options entitlement flag is held in mbEntitledForOptions. This class applies
                ' no checks on it, so any caller can set it to True or False.
                EntitledForOptions = mbEntitledForOptions
            Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), lzSource)
                modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbNewLine & vbNewLine & _
                                        "NATIVE EXCEPTION INFO/STACK:" & vbNewLine & lzSource, False)
            End Try
        End Get
        Set(ByVal bValue As Boolean)
            mbEntitledForOptions = bValue
        End Set
    End Property


#End Region
#End Region

End Class
