' Describes one order route as a name, a default-route flag and a set of independent Boolean
' permissions that callers set and read one at a time. Each property getter copies its backing
' field inside a Try whose Catch is filtered by FilterNativeException and reported through
' LogError, while each setter stores its value directly. IsAllowableOrderType and IsAllowableTIF
' read none of these flags and return True for any argument. Both are Overridable, so a derived
' class can supply its own rule.
Option Strict On
Option Explicit On
Public Class CRoute
	Implements IRoute

	''' <summary>
	''' The fields have no initializers, so by VB defaults every flag is False and msRouteName is
	''' Nothing until assigned. A new route therefore reports every Allow property False,
	''' DefaultRoute False and a Nothing Name until the matching setter runs.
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
	Private mbDefaultRoute As Boolean
	Private msRouteName As String

	''' <summary>
	''' Returns True whatever nOrderType is, because neither the argument nor any Allow flag is read
	''' here. For example, a Market order is accepted even when AllowMarket is False.
	''' </summary>
	Public Overridable Function IsAllowableOrderType(ByVal nOrderType As OTBase2020.IOrder.enuOrderType) As Boolean Implements OTBase2020.IRoute.IsAllowableOrderType
		' Initialized so that the concatenation in the Catch always has a defined string, whatever
		' FilterNativeException does with it.
		Dim sNativeInfo As String = String.Empty
		' The When filter runs before the stack unwinds, so Marshal.GetExceptionPointers still
		' describes the exception in flight. If FilterNativeException returns False, the exception
		' is not caught here and propagates to the caller.
		Try
			IsAllowableOrderType = True
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
			' After logging, the exception is swallowed and the function returns whatever its
			' return variable holds, which is False if the assignment did not complete.
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Follows the same shape as IsAllowableOrderType: it returns True for any nTimeInForce and
	''' ignores every Allow flag, including AllowDay, AllowGTC and AllowIOC.
	''' </summary>
	Public Overridable Function IsAllowableTIF(ByVal nTimeInForce As OTBase2020.IOrder.enuTimeInForce) As Boolean Implements OTBase2020.IRoute.IsAllowableTIF
		Dim sNativeInfo As String = String.Empty
		Try
			IsAllowableTIF = True
		Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
			LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
		End Try
	End Function

	''' <summary>
	''' Every property below uses this pattern. The getter copies the field under the same filtered
	''' Try/Catch, and when an exception is caught and logged it returns the type's default value:
	''' False, or Nothing for Name.
	''' </summary>
	Property AllowDay As Boolean Implements OTBase2020.IRoute.AllowDay
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				AllowDay = mbAllowDay
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As Boolean)
			' Setters have no Try and no validation, so the value is stored exactly as given and
			' the next getter call returns it.
			mbAllowDay = value
		End Set
	End Property

	''' <summary>
	''' Kept separate from mbAllowDay, so setting one of the two flags never changes the other.
	''' </summary>
	Property AllowDayPlus As Boolean Implements OTBase2020.IRoute.AllowDayPlus
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				AllowDayPlus = mbAllowDayPlus
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As Boolean)
			mbAllowDayPlus = value
		End Set
	End Property

	''' <summary>
	''' The options and futures permissions are plain flags like the rest, and no member of this
	''' class combines them with the order-type or time-in-force flags.
	''' </summary>
	Property AllowOptions As Boolean Implements OTBase2020.IRoute.AllowOptions
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				AllowOptions = mbAllowOptions
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As Boolean)
			mbAllowOptions = value
		End Set
	End Property

	Property AllowFutures As Boolean Implements OTBase2020.IRoute.AllowFutures
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				AllowFutures = mbAllowFutures
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As Boolean)
			mbAllowFutures = value
		End Set
	End Property

	Property AllowGTC As Boolean Implements OTBase2020.IRoute.AllowGTC
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				AllowGTC = mbAllowGTC
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As Boolean)
			mbAllowGTC = value
		End Set
	End Property

	Property AllowIOC As Boolean Implements OTBase2020.IRoute.AllowIOC
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				AllowIOC = mbAllowIOC
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As Boolean)
			mbAllowIOC = value
		End Set
	End Property

	Property AllowMarket As Boolean Implements OTBase2020.IRoute.AllowMarket
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				AllowMarket = mbAllowMarket
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As Boolean)
			mbAllowMarket = value
		End Set
	End Property

	Property AllowMOC As Boolean Implements OTBase2020.IRoute.AllowMOC
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				AllowMOC = mbAllowMOC
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As Boolean)
			mbAllowMOC = value
		End Set
	End Property

	Property AllowMOO As Boolean Implements OTBase2020.IRoute.AllowMOO
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				AllowMOO = mbAllowMOO
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As Boolean)
			mbAllowMOO = value
		End Set
	End Property

	Property AllowPref As Boolean Implements OTBase2020.IRoute.AllowPref
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				AllowPref = mbAllowPref
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As Boolean)
			mbAllowPref = value
		End Set
	End Property

	Property AllowReplace As Boolean Implements OTBase2020.IRoute.AllowReplace
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				AllowReplace = mbAllowReplace
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As Boolean)
			mbAllowReplace = value
		End Set
	End Property

	''' <summary>
	''' AllowStop, AllowStopLimit and AllowTrailingStop each have their own field, so enabling one
	''' leaves the others unchanged.
	''' </summary>
	Property AllowStop As Boolean Implements OTBase2020.IRoute.AllowStop
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				AllowStop = mbAllowStop
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As Boolean)
			mbAllowStop = value
		End Set
	End Property

	Property AllowStopLimit As Boolean Implements OTBase2020.IRoute.AllowStopLimit
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				AllowStopLimit = mbAllowStopLimit
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As Boolean)
			mbAllowStopLimit = value
		End Set
	End Property

	Property AllowTimeTriggered As Boolean Implements OTBase2020.IRoute.AllowTimeTriggered
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				AllowTimeTriggered = mbAllowTimeTriggered
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As Boolean)
			mbAllowTimeTriggered = value
		End Set
	End Property

	Property AllowTrailingStop As Boolean Implements OTBase2020.IRoute.AllowTrailingStop
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				AllowTrailingStop = mbAllowTrailingStop
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As Boolean)
			mbAllowTrailingStop = value
		End Set
	End Property

	''' <summary>
	''' This class does not keep the flag unique across routes. CRouteCollection.DefaultRoute
	''' returns the first route it finds with the flag True, so when several routes are marked,
	''' which one it returns depends on dictionary order.
	''' </summary>
	Property DefaultRoute As Boolean Implements OTBase2020.IRoute.DefaultRoute
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				DefaultRoute = mbDefaultRoute
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As Boolean)
			mbDefaultRoute = value
		End Set
	End Property

	''' <summary>
	''' This name is separate from the key passed to CRouteCollection.AddRoute, and the collection
	''' never reads this property, so the two values can differ.
	''' </summary>
	Property Name As String Implements OTBase2020.IRoute.Name
		Get
			Dim sNativeInfo As String = String.Empty
			Try
				Name = msRouteName
			Catch ex As Exception When FilterNativeException(System.Runtime.InteropServices.Marshal.GetExceptionPointers(), sNativeInfo)
				LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
			End Try
		End Get
		Set(value As String)
			' Accepts Nothing or an empty string and stores it unchanged.
			msRouteName = value
		End Set
	End Property
End Class
