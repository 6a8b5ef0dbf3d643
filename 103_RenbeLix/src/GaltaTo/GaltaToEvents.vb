' Completion arguments for asynchronous service calls: each derived class wraps one Object array
' that the raising code passes to a Friend constructor, alongside the error, cancel flag and user
' state kept by AsyncCompletedEventArgs. Every output property first calls
' RaiseExceptionIfNecessary, which throws when the call failed or was cancelled, and only then
' converts one fixed slot of the array to its declared type. Handlers should therefore test
' e.Error and e.Cancelled before reading any output.
Imports System.ComponentModel

' The delegates and event argument classes the proxy's xxxCompleted events use: one argument class
' per operation with its Result and ByRef outputs, in the order the response holds them.
Namespace GaltaTo

    Public Delegate Sub CheckRegCodesCompletedEventHandler(ByVal sender As Object, ByVal e As CheckRegCodesCompletedEventArgs)

    ''' <summary>
    ''' Slot 0 holds the Boolean return value and slot 1 the Boolean array output, so the array
    ''' needs at least two elements; a shorter one makes abValid throw IndexOutOfRangeException.
    ''' </summary>
    Public Class CheckRegCodesCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        ''' <summary>
        ''' ReadOnly only pins the reference after construction; the array is stored without
        ''' copying, so changes the building code makes to its elements show up in these properties.
        ''' </summary>
        Private ReadOnly results() As Object

        ''' <summary>
        ''' Friend keeps construction inside this assembly; exception, cancelled and userState go
        ''' straight to the base class, which exposes them as Error, Cancelled and UserState.
        ''' </summary>
        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                ' Throws TargetInvocationException with the call's error as InnerException when
                ' Error is set, otherwise InvalidOperationException when Cancelled is true, so a
                ' failed call never surfaces as an ordinary False.
                Me.RaiseExceptionIfNecessary()
                ' CType from Object uses the Visual Basic runtime conversion: a Nothing slot reads
                ' as False, a string such as "True" is parsed, and a value that can't convert
                ' throws InvalidCastException.
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        Public ReadOnly Property abValid() As Boolean()
            Get
                ' Checking before indexing means a failed or cancelled call reports its own
                ' exception even if the array is Nothing or too short.
                Me.RaiseExceptionIfNecessary()
                ' An array cast converts no elements: the slot must already hold a Boolean array
                ' or Nothing, which is returned as Nothing; any other array type throws
                ' InvalidCastException.
                Return CType(Me.results(1), Boolean())
            End Get
        End Property
    End Class

    Public Delegate Sub CheckCDKeysCompletedEventHandler(ByVal sender As Object, ByVal e As CheckCDKeysCompletedEventArgs)

    ''' <summary>
    ''' Same slot layout as CheckRegCodesCompletedEventArgs: slot 0 is the Boolean result and slot 1
    ''' the Boolean array.
    ''' </summary>
    Public Class CheckCDKeysCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        Public ReadOnly Property abValid() As Boolean()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(1), Boolean())
            End Get
        End Property
    End Class

    Public Delegate Sub DoSubscriptionCheckCompletedEventHandler(ByVal sender As Object, ByVal e As DoSubscriptionCheckCompletedEventArgs)

    ''' <summary>
    ''' Only slot 0 is read, so a one-element array suffices; any further elements are never looked
    ''' at.
    ''' </summary>
    Public Class DoSubscriptionCheckCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    Public Delegate Sub HasBrokerageAgreementCompletedEventHandler(ByVal sender As Object, ByVal e As HasBrokerageAgreementCompletedEventArgs)

    ''' <summary>
    ''' Boolean-only result, laid out like DoSubscriptionCheckCompletedEventArgs with just slot 0.
    ''' </summary>
    Public Class HasBrokerageAgreementCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    Public Delegate Sub HasOmniPilotAgreementCompletedEventHandler(ByVal sender As Object, ByVal e As HasOmniPilotAgreementCompletedEventArgs)

    Public Class HasOmniPilotAgreementCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    Public Delegate Sub NewMessageCountCompletedEventHandler(ByVal sender As Object, ByVal e As NewMessageCountCompletedEventArgs)

    ''' <summary>
    ''' The result is an Integer, so a Nothing slot converts to 0 and can't be told apart from a
    ''' returned count of zero.
    ''' </summary>
    Public Class NewMessageCountCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Integer)
            End Get
        End Property
    End Class

    Public Delegate Sub SetDataFeedCompletedEventHandler(ByVal sender As Object, ByVal e As SetDataFeedCompletedEventArgs)

    ''' <summary>
    ''' One of several set and save completions whose only output is a Boolean in slot 0.
    ''' </summary>
    Public Class SetDataFeedCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    Public Delegate Sub SetTradeTypeCompletedEventHandler(ByVal sender As Object, ByVal e As SetTradeTypeCompletedEventArgs)

    Public Class SetTradeTypeCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    Public Delegate Sub SetOrderExecutionCompletedEventHandler(ByVal sender As Object, ByVal e As SetOrderExecutionCompletedEventArgs)

    Public Class SetOrderExecutionCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    Public Delegate Sub SetOrderExecutionByProductCompletedEventHandler(ByVal sender As Object, ByVal e As SetOrderExecutionByProductCompletedEventArgs)

    Public Class SetOrderExecutionByProductCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    Public Delegate Sub SetOrderExecutionByProductExCompletedEventHandler(ByVal sender As Object, ByVal e As SetOrderExecutionByProductExCompletedEventArgs)

    ''' <summary>
    ''' Same single Boolean slot as SetOrderExecutionByProductCompletedEventArgs; only the delegate
    ''' and class names differ.
    ''' </summary>
    Public Class SetOrderExecutionByProductExCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    Public Delegate Sub SavePositionCompletedEventHandler(ByVal sender As Object, ByVal e As SavePositionCompletedEventArgs)

    Public Class SavePositionCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    Public Delegate Sub SavePositionTransactionCompletedEventHandler(ByVal sender As Object, ByVal e As SavePositionTransactionCompletedEventArgs)

    Public Class SavePositionTransactionCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    Public Delegate Sub GetCustInfoCompletedEventHandler(ByVal sender As Object, ByVal e As GetCustInfoCompletedEventArgs)

    ''' <summary>
    ''' Four slots in response order: 0 the Boolean result, 1 the customer number, 2 the name and 3
    ''' the key array; reading asCDKeys therefore needs results.Length of at least 4, and each
    ''' getter re-checks for failure.
    ''' </summary>
    Public Class GetCustInfoCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property

        Public ReadOnly Property nCustNum() As Integer
            Get
                Me.RaiseExceptionIfNecessary()
                ' Integer conversion turns a Nothing slot into 0 and a numeric string into its
                ' value.
                Return CType(Me.results(1), Integer)
            End Get
        End Property

        Public ReadOnly Property sName() As String
            Get
                Me.RaiseExceptionIfNecessary()
                ' String conversion returns Nothing for a Nothing slot and turns a non-string
                ' value into its text instead of rejecting it.
                Return CType(Me.results(2), String)
            End Get
        End Property

        Public ReadOnly Property asCDKeys() As String()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(3), String())
            End Get
        End Property
    End Class

    Public Delegate Sub GetRegListCompletedEventHandler(ByVal sender As Object, ByVal e As GetRegListCompletedEventArgs)

    ''' <summary>
    ''' Here Result is an Integer in slot 0 and the item codes an Integer array in slot 1; an array
    ''' typed other than Integer() throws on cast.
    ''' </summary>
    Public Class GetRegListCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Integer)
            End Get
        End Property

        ''' <summary>
        ''' The codes come back as stored in slot 1; Nothing passes through as Nothing, so callers
        ''' check for it before iterating.
        ''' </summary>
        Public ReadOnly Property anItemCodes() As Integer()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(1), Integer())
            End Get
        End Property
    End Class

    Public Delegate Sub CurrentClubMemberCompletedEventHandler(ByVal sender As Object, ByVal e As CurrentClubMemberCompletedEventArgs)

    Public Class CurrentClubMemberCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    Public Delegate Sub SendEmailCompletedEventHandler(ByVal sender As Object, ByVal e As SendEmailCompletedEventArgs)

    Public Class SendEmailCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Boolean
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Boolean)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' This operation has no output properties, so the handler takes the base
    ''' AsyncCompletedEventArgs directly; its Error, Cancelled and UserState are all a handler can
    ''' read.
    ''' </summary>
    Public Delegate Sub SetOmniDataStatusCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    Public Delegate Sub LoginUserCompletedEventHandler(ByVal sender As Object, ByVal e As LoginUserCompletedEventArgs)

    Public Class LoginUserCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Date
            Get
                Me.RaiseExceptionIfNecessary()
                ' Date conversion gives the default Date, midnight of 1 January year 1, for a
                ' Nothing slot, and parses a string value into a date.
                Return CType(Me.results(0), Date)
            End Get
        End Property
    End Class

    ''' <summary>
    ''' Like the status-setting completion above, logout reports only error, cancellation and user
    ''' state.
    ''' </summary>
    Public Delegate Sub LogoutUserCompletedEventHandler(ByVal sender As Object, ByVal e As System.ComponentModel.AsyncCompletedEventArgs)

    Public Delegate Sub GetOmniDataSettingsCompletedEventHandler(ByVal sender As Object, ByVal e As GetOmniDataSettingsCompletedEventArgs)

    ''' <summary>
    ''' Slots 1 and 2 hold two separate string arrays whose lengths are not compared here; code
    ''' pairing asItems(i) with asValues(i) should stop at the shorter length.
    ''' </summary>
    Public Class GetOmniDataSettingsCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Integer)
            End Get
        End Property

        Public ReadOnly Property asItems() As String()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(1), String())
            End Get
        End Property

        Public ReadOnly Property asValues() As String()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(2), String())
            End Get
        End Property
    End Class

    Public Delegate Sub GetOmniDataCorrectionsCompletedEventHandler(ByVal sender As Object, ByVal e As GetOmniDataCorrectionsCompletedEventArgs)

    ''' <summary>
    ''' Eight slots: 0 the Integer result, 1 the most recent posted date, and 2 to 7 six arrays of
    ''' country, exchange, symbol type, symbol, periodicity and compression; anCompression at slot 7
    ''' needs results.Length of at least 8.
    ''' </summary>
    Public Class GetOmniDataCorrectionsCompletedEventArgs
        Inherits AsyncCompletedEventArgs

        Private ReadOnly results() As Object

        Friend Sub New(ByVal results() As Object, ByVal exception As System.Exception, ByVal cancelled As Boolean, ByVal userState As Object)
            MyBase.New(exception, cancelled, userState)
            Me.results = results
        End Sub

        Public ReadOnly Property Result() As Integer
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(0), Integer)
            End Get
        End Property

        ''' <summary>
        ''' A Nothing slot yields the default Date, which callers can't tell apart from a real
        ''' posted date of that value.
        ''' </summary>
        Public ReadOnly Property dMostRecentPostedDate() As Date
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(1), Date)
            End Get
        End Property

        Public ReadOnly Property asCountry() As String()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(2), String())
            End Get
        End Property

        Public ReadOnly Property asExchange() As String()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(3), String())
            End Get
        End Property

        ''' <summary>
        ''' Short arrays must match exactly; an Integer array in this slot throws
        ''' InvalidCastException, since array casts don't widen or narrow elements.
        ''' </summary>
        Public ReadOnly Property anSymbolType() As Short()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(4), Short())
            End Get
        End Property

        Public ReadOnly Property asSymbol() As String()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(5), String())
            End Get
        End Property

        Public ReadOnly Property anPeriodicity() As Short()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(6), Short())
            End Get
        End Property

        ''' <summary>
        ''' Slot 7 is the highest index read in this file; as in every getter, the failure check
        ''' runs before the index is touched.
        ''' </summary>
        Public ReadOnly Property anCompression() As Short()
            Get
                Me.RaiseExceptionIfNecessary()
                Return CType(Me.results(7), Short())
            End Get
        End Property
    End Class

End Namespace
