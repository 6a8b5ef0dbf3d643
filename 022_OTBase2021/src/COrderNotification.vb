' Holds one order notification's account, instrument, timing and stop-level values behind the
' IOrderNotification interface, and orders notifications through IComparable. Callers read and set
' the values only through an IOrderNotification reference, because every property is Private. The
' string setters turn Nothing into an empty string, so the string comparisons in CompareTo never
' start from a Nothing value held by this class. CompareTo checks the fields in a fixed sequence,
' returns the first nonzero result and logs any exception its filter accepts.
Imports System.Runtime.InteropServices

Public Class COrderNotification
    Implements IOrderNotification, IComparable

    ''' <summary>
    ''' The four string fields start as empty strings, the same value their setters store for
    ''' Nothing, so they are never Nothing even before a property is set.
    ''' </summary>
    Private msAccountName As String = ""
    Private msSymbol As String = ""
    Private msCountry As String = ""
    Private msExchange As String = ""
    ''' <summary>
    ''' The enum, number, date and flag fields keep their type defaults until set: zero enum values,
    ''' zero compression and stop levels, Date.MinValue and False.
    ''' </summary>
    Private mnSymbolType As enuSymbolType
    Private mnPeriodicity As enuPeriodicity
    Private mnCompression As Short
    Private mdDate As Date
    Private mdProfitStopLevel As Double
    Private mdLossStopLevel As Double
    Private mbAcknowledged As Boolean

    ' This method compares this object with any object implementing IOrderNotification.
    ' A result of 0 means that every compared field matches.
    Public Function CompareTo(ByVal oObject As Object) As Integer Implements IComparable.CompareTo
        Dim oNotification As IOrderNotification
        Dim nComp As Integer
        ' Starts empty and is handed to the native-exception filter; its text is added to the
        ' logged stack trace when an exception is caught.
        Dim sNativeInfo As String = String.Empty

        Try
            If oObject Is Nothing Then
                CompareTo = -1
                Exit Function
            End If

            ' Anything that is not an IOrderNotification sorts as -1, the same as Nothing, so a
            ' result of -1 does not tell these cases from a real ordering.
            If TypeOf oObject Is IOrderNotification Then
                oNotification = oObject

                ' Each field compares the argument against this instance, so a positive result
                ' means the argument sorts after this one. Fields are checked in this fixed order
                ' and the first difference decides.
                nComp = oNotification.AccountName.CompareTo(msAccountName)
                If nComp <> 0 Then
                    CompareTo = nComp
                    Exit Function
                End If

                ' Boolean.CompareTo treats False as less than True, so if this instance is
                ' unacknowledged and the argument is acknowledged, True.CompareTo(False) gives 1.
                nComp = oNotification.Acknowledged.CompareTo(mbAcknowledged)
                If nComp <> 0 Then
                    CompareTo = nComp
                    Exit Function
                End If

                ' String.CompareTo uses culture-sensitive comparison, so the result can depend on
                ' the current culture.
                nComp = oNotification.Country.CompareTo(msCountry)
                If nComp <> 0 Then
                    CompareTo = nComp
                    Exit Function
                End If

                ' Date.CompareTo compares tick counts only, so two dates with equal ticks but a
                ' different Kind compare as equal.
                nComp = oNotification.Date.CompareTo(mdDate)
                If nComp <> 0 Then
                    CompareTo = nComp
                    Exit Function
                End If

                ' Double.CompareTo treats NaN as equal to NaN and less than every other value, so
                ' NaN stop levels still give a consistent order.
                nComp = oNotification.LossStopLevel.CompareTo(mdLossStopLevel)
                If nComp <> 0 Then
                    CompareTo = nComp
                    Exit Function
                End If

                nComp = oNotification.ProfitStopLevel.CompareTo(mdProfitStopLevel)
                If nComp <> 0 Then
                    CompareTo = nComp
                    Exit Function
                End If

                nComp = oNotification.Exchange.CompareTo(msExchange)
                If nComp <> 0 Then
                    CompareTo = nComp
                    Exit Function
                End If

                nComp = oNotification.Symbol.CompareTo(msSymbol)
                If nComp <> 0 Then
                    CompareTo = nComp
                    Exit Function
                End If

                ' Periodicity and Compression are never compared, so two notifications that differ
                ' only in those fields compare as equal (0).
                nComp = oNotification.SymbolType.CompareTo(mnSymbolType)
                ' SymbolType is the last field checked, so its result is returned as it is, zero
                ' or not; enum CompareTo compares the underlying numeric values.
                CompareTo = nComp

            Else

                CompareTo = -1
                Exit Function

            End If

        Catch ex As Exception When modOTError.FilterNativeException(Marshal.GetExceptionPointers(), sNativeInfo)
            modOTError.LogError(ex, Err.Number, Err.Description, ex.StackTrace & vbCrLf & vbCrLf & "NATIVE EXCEPTION INFO/STACK:" & vbCrLf & sNativeInfo, False)
        End Try
    End Function

    ' Property assignment/access

    Private Property AccountName() As String Implements IOrderNotification.AccountName
        Get
            AccountName = msAccountName
        End Get
        Set(ByVal sAccountName As String)
            ' Nothing is stored as an empty string; Country and Exchange below follow the same
            ' rule.
            If sAccountName Is Nothing Then
                msAccountName = ""
            Else
                msAccountName = sAccountName
            End If
        End Set
    End Property

    Private Property Symbol() As String Implements IOrderNotification.Symbol
        Get
            Symbol = msSymbol
        End Get
        Set(ByVal sSymbol As String)
            ' Nothing becomes an empty string so that CompareTo and key building never see a null
            ' symbol.
            If sSymbol Is Nothing Then
                msSymbol = ""
            Else
                msSymbol = sSymbol
            End If
        End Set
    End Property

    Private Property Country() As String Implements IOrderNotification.Country
        Get
            Country = msCountry
        End Get
        Set(ByVal sCountry As String)
            If sCountry Is Nothing Then
                msCountry = ""
            Else
                msCountry = sCountry
            End If
        End Set
    End Property

    Private Property Exchange() As String Implements IOrderNotification.Exchange
        Get
            Exchange = msExchange
        End Get
        Set(ByVal sExchange As String)
            If sExchange Is Nothing Then
                msExchange = ""
            Else
                msExchange = sExchange
            End If
        End Set
    End Property

    Private Property SymbolType() As enuSymbolType Implements IOrderNotification.SymbolType
        Get
            SymbolType = mnSymbolType
        End Get
        Set(ByVal nSymbolType As enuSymbolType)
            mnSymbolType = nSymbolType
        End Set
    End Property

    Private Property Periodicity() As enuPeriodicity Implements IOrderNotification.Periodicity
        Get
            Periodicity = mnPeriodicity
        End Get
        Set(ByVal nPeriodicity As enuPeriodicity)
            mnPeriodicity = nPeriodicity
        End Set
    End Property

    Private Property Compression() As Short Implements IOrderNotification.Compression
        Get
            Compression = mnCompression
        End Get
        Set(ByVal nCompression As Short)
            mnCompression = nCompression
        End Set
    End Property

    ''' <summary>
    ''' The brackets let the keyword Date serve as the property name.
    ''' </summary>
    Private Property [Date]() As Date Implements IOrderNotification.Date
        Get
            [Date] = mdDate
        End Get
        Set(ByVal dDate As Date)
            mdDate = dDate
        End Set
    End Property

    ''' <summary>
    ''' The value is stored as given, with no range or sign check; LossStopLevel behaves the same
    ''' way.
    ''' </summary>
    Private Property ProfitStopLevel() As Double Implements IOrderNotification.ProfitStopLevel
        Get
            ProfitStopLevel = mdProfitStopLevel
        End Get
        Set(ByVal dProfitStopLevel As Double)
            mdProfitStopLevel = dProfitStopLevel
        End Set
    End Property

    Private Property LossStopLevel() As Double Implements IOrderNotification.LossStopLevel
        Get
            LossStopLevel = mdLossStopLevel
        End Get
        Set(ByVal dLossStopLevel As Double)
            mdLossStopLevel = dLossStopLevel
        End Set
    End Property

    Private Property Acknowledged() As Boolean Implements IOrderNotification.Acknowledged
        Get
            Acknowledged = mbAcknowledged
        End Get
        Set(ByVal bAcknowledged As Boolean)
            mbAcknowledged = bAcknowledged
        End Set
    End Property

End Class
