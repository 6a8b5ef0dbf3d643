Option Explicit On 
Option Strict On
Imports System.Runtime.InteropServices

''' <summary>
''' SDK Testing Interface
''' </summary>
''' <remarks></remarks>
<Guid("D7A08091-E83A-4E94-802E-E08B29AD9A3F")> _
Public Interface INSSDKTesting

    ''' <summary>
    ''' Tests Indicator
    ''' </summary>
    ''' <param name="sProgID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function TestIndicator(ByVal sProgID As String) As Boolean
    ''' <summary>
    ''' Tests Stop
    ''' </summary>
    ''' <param name="sProgID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function TestStop(ByVal sProgID As String) As Boolean
    ''' <summary>
    ''' Tests System
    ''' </summary>
    ''' <param name="sProgID"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Function TestSystem(ByVal sProgID As String) As Boolean
    ''' <summary>
    ''' Sets status object
    ''' </summary>
    ''' <value></value>
    ''' <remarks></remarks>
    WriteOnly Property StatusObject() As IOTProcessStatus

End Interface
