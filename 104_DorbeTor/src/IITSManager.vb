Option Strict On
Option Explicit On

Imports System.Runtime.InteropServices

''' <summary>
''' This interface does not inherit IDisposable, so Using cannot be applied to it.
''' </summary>
<Guid("3661B8A4-55B3-4B4C-8E85-6A3DA100FE6F")>
Public Interface IITSManager

    Sub Initialize()

    Sub Terminate()

    Sub Load(ByVal bForce As Boolean)

    Function Compile() As Boolean

    ''' <summary>
    ''' Entitlement is passed as an argument on each call, not held as a property of this
    ''' interface.
    ''' </summary>
    Function EditSettings(ByVal bITSEntitled As Boolean) As Boolean

    Function ViewMethods(ByVal bITSEntitled As Boolean) As Boolean

    Sub ProfileOpened()

    Function IsDefaultMethodOptimized() As Boolean

    Function DefaultMethodHasRanking() As Boolean

    '============================================
    ' Inputs:   oLanbeTro      = A reference to the static signal watch
    ' Outputs:  CUsageBase.m_sBasicMessage    = The message associated with the action
    '           CUsageBase.m_nBasicMsgShow_Rule       = The rule triggered
    '           CUsageBase.m_nBasicMsgShow_Desc       = The rule text
    '           CUsageBase.m_nBasicMsgShow_SignalCode = The related signal code
    ' Returns:  True        = The Rapid Vote passed
    '           False       = The Rapid Vote did not pass or an error occurred
    ' Executes: Updates the Rapid Vote status, if applicable
    ' Implemented: Yes - ModBrokerInterface.vb
    ' Calls Tree: frmCNTD.vb --> [RunMethodOnRightEdge]()
    '                       ModBrokerInterface.vb RunMethodOnRightEdge()
    Function RunMethodOnRightEdge(ByVal oLanbeTro As IOTLanbeTro) As Boolean

    ' OMNIFunds
    Property UsePortSimTradesInATColumns() As Boolean

    ''' <summary>
    ''' This has the same member name as on IChartTemplateManager, but the two interfaces are
    ''' separate, so each needs its own call.
    ''' </summary>
    Sub CleanupOmniLanguage()

End Interface
