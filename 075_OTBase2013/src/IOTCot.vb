Option Strict On
Option Explicit On
Imports System.Runtime.InteropServices
''' <summary>
''' The Guid fixes the COM identity of this interface.
''' </summary>
<Guid("BFB02C5B-AA0D-414C-AF96-0FE3FA33ABA2")> _
Public Interface IOTCot
    ' Description : Initializes the object. This is the first method to be called
    '               with the class.

    '               In turn, <c>IOTCOTCommodityData</c> must be declared and initialized
    '               to make it work. i.e : Set oCOTCmdtyData = goCurrDB.Cot(sSymbolCommodity, sSymbolExchange)
    '               to extract a specific commodity data. See second initialization below.

    '               It can be initialized two different ways:
    ' 1. Calling <c>Initialize</c> with a DB file name as parameter.
    ' Parameters  :
    '       [IN] <c>sdbFileName</c>
    '               File name of the Cot [*.otd] database
    '       [OUT] No parameters

    ' 2. Calling <c>IOTCotMgr.DBCot</c> with a symbol exchange as parameter.
    '                DON'T FORGET to call Terminate before re-initializing the object

    Function Initialize(ByVal sdbFileName As String) As Boolean

    ' Description : Update the Database. Should be called just before the first data
    '               manipulation in a trading session

    Sub Update()

    ' Description : Frees up data and uninitialize the class. It is recommended to call
    '               this method even in the case of deallocated by the Garbage Collector.

    Sub Terminate()

    ''' <summary>
    ''' Lets a caller test the object's state before calling Update, for example when the result of
    ''' Initialize was not kept.
    ''' </summary>
    ReadOnly Property Initialized() As Boolean
    ReadOnly Property DBFileName() As String
    ReadOnly Property CurrentDBStamp() As String

End Interface
