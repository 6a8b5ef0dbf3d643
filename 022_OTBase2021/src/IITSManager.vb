Imports System.Runtime.InteropServices

''' <summary>
''' The GUID fixes the COM identity. Add new members only at the end.
''' </summary>
<GuidAttribute("458634AF-B59E-43D6-A859-021526552D1F")> _
Public Interface IITSManager

    Sub Initialize() ' Call this when starting OneTick
    Sub Terminate() ' Call this when closing OneTick
    Sub Load(ByVal bForce As Boolean) ' Call this to load the latest methods from this and all spaces
    Function Compile() As Boolean ' Compile missing or changed methods in this space
    ''' <summary>
    ''' Entitlement is passed in by the caller rather than looked up here. ViewMethods takes the
    ''' same flag.
    ''' </summary>
    Function EditSettings(ByVal bITSEntitled As Boolean) As Boolean
    Function ViewMethods(ByVal bITSEntitled As Boolean) As Boolean
    Sub ProfileOpened() ' Call this when a profile is opened (used to start file watchers)
    Function IsDefaultMethodOptimized() As Boolean ' VB helper to expose this function
    Function DefaultMethodHasRanking() As Boolean ' VB helper to expose default method rankingx

    ' This function is being temporarily DEPRECATED
    ' We have two additional user settings that need to be exposed externally in order to discontinue
    ' usage of this function. 
    Function RunMethodOnRightEdge(ByVal oLanbeTro As IOTLanbeTro) As Boolean

    ' Expose the object that decides whether to portsim trades
    ' are added to the AT Colums or not. 
    Property UsePortSimTradesInATColumns As Boolean

    Sub CleanupOmniLanguage()

End Interface
