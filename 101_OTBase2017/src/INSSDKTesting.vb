Imports System.Runtime.InteropServices

''' <summary>
''' An interface for testing code with datafeeds
''' </summary>
<Guid("B55EE102-D0CD-4091-95A3-73E4A44BCD7B")>
Public Interface INSSDKTesting

    ''' <summary>
    ''' This Boolean and the two below are the only results. Any detail has to go through
    ''' StatusObject.
    ''' </summary>
    Function TestIndicator(sProgID As String) As Boolean

    Function TestStop(sProgID As String) As Boolean

    Function TestSystem(sProgID As String) As Boolean

    ''' <summary>
    ''' StatusObject is write-only, so a tester cannot read back the status object it was given.
    ''' </summary>
    WriteOnly Property StatusObject As IOTProcessStatus

End Interface
