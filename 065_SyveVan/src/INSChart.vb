Option Explicit On
Option Strict On

Imports System.Runtime.InteropServices
''' <summary>
''' Provides access to a chart, it should be used only for chart functionality, not to get data (use IOTDP instead). 
''' </summary>
''' <remarks>
''' This interface is implemented by COTChart.
''' </remarks>
<Guid("0851F588-56A8-4C64-9663-8591EF698F01")> Public Interface INSChart

    ''' <summary>
    ''' The total number of records visible in the chart according to the periodicity and compression. It is the same as the number of records in luxDPEx (INSChart)
    ''' </summary>
    ''' <value>Integer</value>
    Property NumRec() As Integer

    ''' <summary>
    ''' RightDate and the back-test start and end dates are all read-write. Setting them does not go
    ''' through PeriodicityCompression or SetDirty.
    ''' </summary>
    Property RightDate() As Date
    Property BTStartDate() As Date
    Property BTEndDate() As Date

    '''<summary>
    ''' Returns the data point object associated with the chart. It cannot be modfied; People should use Chart.DP after calling PeriodicityCompression.
    '''</summary>
    ReadOnly Property DP() As IOTDP

    ''' <summary>
    ''' Returns the data point object that has been compressed as specified by nPeriodicity and nCompression
    ''' </summary>
    ''' <remarks>
    ''' For example, if daily data is specified, DPEx(enuMinutely, 5) will return a dp object with minutely data aggregated every 5 minutes.
    ''' </remarks>
    Default ReadOnly Property DPEx(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short) As IOTDP

    ''' <summary>
    ''' Tells OTBase that the DP was modified and, therefore, that it needs to be recalculated.
    ''' </summary>
    Sub SetDirty(ByVal sReason As String)

    ''' <summary>
    ''' Makes the chart show the data as specified by nPeriodicity and nCompression
    ''' </summary>
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

    ''' <summary>
    ''' Sets an object that is notified when the different right-click menus on the chart are used. Please read the doc on INSChartMenuEvents.
    ''' </summary>
    Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)

    ''' <summary>
    ''' Charts can be autoscaled, setting this property to true will automatically change the lock setting. Please check the Autoscale lock option. People should call AutoScaleLockVisible before setting AutoScale = True to show the lock.
    ''' </summary>
    Property AutoScale() As Boolean
    ''' <summary>
    ''' Sets the visibility of the AutoScale-Lock menu item for the chart.
    ''' </summary>
    ''' <remarks>
    ''' Setting visibility to true (explicitly) will NOT allow the user to turn off AutoScale, but they can verify it by 'double checking' the lock. Just set it to false if you want to hide the Lock so that the user doesn't see that you've lost control of their screen...
    ''' </remarks>
    Property AutoScaleLockVisible() As Boolean

    ''' <summary>
    ''' Typed as Object; with Option Strict On, callers need an explicit conversion before using
    ''' members of the actual template type.
    ''' </summary>
    Property Template() As Object

    ''' <summary>
    ''' The handle is an Integer, not an IntPtr.
    ''' </summary>
    ReadOnly Property ChartHandle() As Integer
End Interface
