Option Explicit On 
Option Strict On

Imports System
Imports System.Runtime.InteropServices

''' <summary>
''' Used to provide a method to set a simple callback one needs to register, use it and then unregister or dispose
''' </summary>
<Guid("25D5AE84-7834-45E3-AE2A-57A1818211BF")> Public Interface INSGenericCallback
    ''' <summary>
    ''' When used as a parameter in functions, where one can specify a time frequency, for example, soon higher finding Alerts, one can specify nID. nID will be returned when MyCallback is called. 
    ''' </summary>
    Sub MyCallback(ByVal nID As Integer)
End Interface
