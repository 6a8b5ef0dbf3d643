' Holds a route's name, its default flag and a set of permission flags behind EldeLin.IRoute. Each
' property getter returns its field inside a Try whose When filter gathers native exception text
' for LogError. Setters assign directly with no check and no logging. Both IsAllowable methods
' accept every value unless a derived class overrides them. Fields start as False or Nothing, so a
' new route shows every flag off but still passes both IsAllowable checks.
Option Explicit On

Public Class CRoute
  Implements IRoute

  ''' <summary>
  ''' Permission flags start False. The IsAllowable methods here do not read them, so an override
  ''' that should restrict orders has to consult them itself.
  ''' </summary>
  Private mbAllowOptions As Boolean
  Private mbAllowFutures As Boolean
  Private mbAllowAON As Boolean
  Private mbAllowConditional As Boolean
  Private mbAllowDay As Boolean
  Private mbAllowDayNB As Boolean
  Private mbAllowDayPlus As Boolean
  Private mbAllowDiscReserve As Boolean
  Private mbAllowDiscretionary As Boolean
  Private mbAllowGTC As Boolean
  Private mbAllowIOC As Boolean
  Private mbAllowMarket As Boolean
  Private mbAllowMOC As Boolean
  Private mbAllowMOO As Boolean
  Private mbAllowNOW As Boolean
  Private mbAllowPostNoPref As Boolean
  Private mbAllowPref As Boolean
  Private mbAllowReplace As Boolean
  Private mbAllowReserve As Boolean
  Private mbAllowStop As Boolean
  Private mbAllowStopLimit As Boolean
  Private mbAllowTHRU As Boolean
  Private mbAllowTimeTriggered As Boolean
  Private mbAllowTrailingStop As Boolean
  Private mbAllowTTO As Boolean
  ''' <summary>
  ''' Only stored here. Nothing in this class keeps a single route marked default, unlike
  ''' SetDefaultAccount in the account collection.
  ''' </summary>
  Private mbDefaultRoute As Boolean
  ''' <summary>
  ''' Nothing until the Name setter runs.
  ''' </summary>
  Private msRouteName As String

  ''' <summary>
  ''' Returns True for any order type, including values outside the enum. If the Catch ever handled
  ''' an exception, falling out of it would return False, the Boolean default.
  ''' </summary>
  Public Overridable Function IsAllowableOrderType(ByVal nOrderType As EldeLin.IOrder.enuOrderType) As Boolean Implements EldeLin.IRoute.IsAllowableOrderType

    Dim sNativeMsg As String = String.Empty

    Try

      Return True

    Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
    End Try

  End Function

  ''' <summary>
  ''' Accepts every time in force, whatever AllowDay, AllowGTC or AllowIOC hold, until a derived
  ''' class overrides it.
  ''' </summary>
  Public Overridable Function IsAllowableTIF(ByVal nTimeInForce As EldeLin.IOrder.enuTimeInForce) As Boolean Implements EldeLin.IRoute.IsAllowableTIF

    Dim sNativeMsg As String = String.Empty

    Try

      Return True

    Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
      LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
    End Try

  End Function

  ''' <summary>
  ''' Read/write flag backed by mbAllowDay. The setter stores any value, and IsAllowableTIF here
  ''' returns True whether or not this flag is set.
  ''' </summary>
  Public Property AllowDay() As Boolean Implements EldeLin.IRoute.AllowDay
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        ' A Return inside the Try still leaves through the guarded block. If the When filter
        ' returns False, the exception skips the Catch and reaches the caller unlogged.
        Return mbAllowDay

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        ' Err.Number and Err.Description are filled because VB sets the Err object when a Catch
        ' runs. The native text the filter captured is added after the managed stack trace.
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      ' Any Boolean is valid, so the new value simply replaces the old one.
      mbAllowDay = Value
    End Set

  End Property

  ''' <summary>
  ''' Same get/set shape as AllowDay but stored in mbAllowDayPlus, so turning on one leaves the
  ''' other unchanged.
  ''' </summary>
  Public Property AllowDayPlus() As Boolean Implements EldeLin.IRoute.AllowDayPlus
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        Return mbAllowDayPlus

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      mbAllowDayPlus = Value
    End Set

  End Property

  ''' <summary>
  ''' Stored in mbAllowOptions. Neither IsAllowable method takes an instrument argument, so nothing
  ''' in this class checks this flag.
  ''' </summary>
  Public Property AllowOptions() As Boolean Implements EldeLin.IRoute.AllowOptions
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        Return mbAllowOptions

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      mbAllowOptions = Value
    End Set

  End Property

  ''' <summary>
  ''' Paired with AllowOptions but kept in its own field, mbAllowFutures. Both read False on a new
  ''' CRoute.
  ''' </summary>
  Public Property AllowFutures() As Boolean Implements EldeLin.IRoute.AllowFutures
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        Return mbAllowFutures

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      mbAllowFutures = Value
    End Set

  End Property

  ''' <summary>
  ''' Flag over mbAllowGTC. Getter failures go to LogError with False as the last argument, as in
  ''' the other getters here.
  ''' </summary>
  Public Property AllowGTC() As Boolean Implements EldeLin.IRoute.AllowGTC
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        Return mbAllowGTC

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      mbAllowGTC = Value
    End Set

  End Property

  ''' <summary>
  ''' Stored in mbAllowIOC and kept until the next Set, since nothing in the class resets it.
  ''' </summary>
  Public Property AllowIOC() As Boolean Implements EldeLin.IRoute.AllowIOC
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        Return mbAllowIOC

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      mbAllowIOC = Value
    End Set

  End Property

  ''' <summary>
  ''' The overridable IsAllowableOrderType does not read mbAllowMarket, so a derived route that
  ''' should refuse market orders must check this flag in its override.
  ''' </summary>
  Public Property AllowMarket() As Boolean Implements EldeLin.IRoute.AllowMarket
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        Return mbAllowMarket

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      mbAllowMarket = Value
    End Set

  End Property

  ''' <summary>
  ''' Backed by mbAllowMOC and independent of AllowMOO and AllowMarket. Turning on several needs a
  ''' separate Set for each.
  ''' </summary>
  Public Property AllowMOC() As Boolean Implements EldeLin.IRoute.AllowMOC
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        Return mbAllowMOC

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      mbAllowMOC = Value
    End Set

  End Property

  ''' <summary>
  ''' Backed by mbAllowMOO. Like the other flags it starts False, so a read before setup reports it
  ''' as off.
  ''' </summary>
  Public Property AllowMOO() As Boolean Implements EldeLin.IRoute.AllowMOO
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        Return mbAllowMOO

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      mbAllowMOO = Value
    End Set

  End Property

  ''' <summary>
  ''' Getter and setter over mbAllowPref follow the same pattern as AllowDay.
  ''' </summary>
  Public Property AllowPref() As Boolean Implements EldeLin.IRoute.AllowPref
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        Return mbAllowPref

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      mbAllowPref = Value
    End Set

  End Property

  ''' <summary>
  ''' Stored in mbAllowReplace. This class only records the value and takes no action when it
  ''' changes.
  ''' </summary>
  Public Property AllowReplace() As Boolean Implements EldeLin.IRoute.AllowReplace
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        Return mbAllowReplace

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      mbAllowReplace = Value
    End Set

  End Property

  ''' <summary>
  ''' Over mbAllowStop, kept apart from AllowStopLimit and AllowTrailingStop, which each have their
  ''' own field.
  ''' </summary>
  Public Property AllowStop() As Boolean Implements EldeLin.IRoute.AllowStop
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        Return mbAllowStop

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      mbAllowStop = Value
    End Set

  End Property

  ''' <summary>
  ''' Flag over mbAllowStopLimit. Set it on its own, since neither this setter nor AllowStop's
  ''' touches the other.
  ''' </summary>
  Public Property AllowStopLimit() As Boolean Implements EldeLin.IRoute.AllowStopLimit
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        Return mbAllowStopLimit

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      mbAllowStopLimit = Value
    End Set

  End Property

  ''' <summary>
  ''' Flag over mbAllowTimeTriggered. Only the getter is wrapped for logging; the setter has no
  ''' exception handling of its own.
  ''' </summary>
  Public Property AllowTimeTriggered() As Boolean Implements EldeLin.IRoute.AllowTimeTriggered
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        Return mbAllowTimeTriggered

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      mbAllowTimeTriggered = Value
    End Set

  End Property

  ''' <summary>
  ''' Backed by mbAllowTrailingStop. Reads and writes go straight to the field with no locking,
  ''' unlike the account collection.
  ''' </summary>
  Public Property AllowTrailingStop() As Boolean Implements EldeLin.IRoute.AllowTrailingStop
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        Return mbAllowTrailingStop

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      mbAllowTrailingStop = Value
    End Set

  End Property

  ''' <summary>
  ''' Marks this route as default. Nothing here clears the flag on other routes, so whoever sets it
  ''' must keep any one-default rule.
  ''' </summary>
  Public Property DefaultRoute() As Boolean Implements EldeLin.IRoute.DefaultRoute
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        Return mbDefaultRoute

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As Boolean)
      mbDefaultRoute = Value
    End Set

  End Property

  ''' <summary>
  ''' Route name in msRouteName, Nothing until set. The setter stores Nothing or an empty string as
  ''' given.
  ''' </summary>
  Public Property Name() As String Implements EldeLin.IRoute.Name
    Get
      Dim sNativeMsg As String = String.Empty

      Try

        Return msRouteName

      Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeMsg)
        LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeMsg, False)
      End Try
    End Get
    Set(ByVal Value As String)
      msRouteName = Value
    End Set

  End Property

End Class
