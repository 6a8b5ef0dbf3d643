Imports System.Runtime.InteropServices

''' <summary>
''' The Guid is fixed for COM. DP is the primary data; DPEx returns others by periodicity and
''' compression.
''' </summary>
<Guid("1E387745-C3F7-4CC2-8DD8-DFE3AAD800B1")> _
Public Interface INSChart

#Region " Properties "

    Property NumRec() As Integer
    Property RightDate() As Date
    Property BTStartDate() As Date
    Property BTEndDate() As Date

    'Primary DP
    ReadOnly Property DP() As IOTDP

    'Secondary DPs
    Default ReadOnly Property DPEx(ByVal nPeriodicity As OTBase2010.enuPeriodicity, ByVal nCompression As Short) As IOTDP

#End Region

#Region " Methods "

    'Will request that chart be redrawn for the given reason
    Sub SetDirty(ByVal sReason As String)

    'Sets the Periodicity and Compression
    Sub PeriodicityCompression(ByVal nPeriodicity As enuPeriodicity, ByVal nCompression As Short)

#End Region

#Region " Events "

    'Initializes a menu event
    Sub SetMenuEvent(ByVal oEvent As INSChartMenuEvents)

#End Region

    Property AutoScale() As Boolean
    Property AutoScaleLockVisible() As Boolean

    ''' <summary>
    ''' Typed as Object, so callers must cast to the concrete template type and get no compile-time
    ''' check.
    ''' </summary>
    Property Template() As Object

    ''' <summary>
    ''' The handle is a 32-bit Integer, so it cannot hold a full 64-bit window handle.
    ''' </summary>
    ReadOnly Property ChartHandle() As Integer


End Interface
