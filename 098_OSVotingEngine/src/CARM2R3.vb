' Runs two neural network objects of the MicroPred COM class, held in slots 0 and 1, and turns
' their outputs into a knowledge-base result for a long or short signal. LoadNetwork checks that
' the class is registered, creates both objects through Initialize, loads a network into one slot
' and records its input count and input labels. MICROPREDITOR fills each loaded slot's inputs from
' the key values picked by those labels, runs the network and passes the two gains to
' NetworkAnalysis. The slot flags in mabNetworkLoaded decide which slots take part, and Dispose
' unloads both slots and releases the objects.
#Region " Option Statements "

Option Strict Off
Option Explicit On

#End Region

#Region " Imports Statements "

Imports System.Windows.Forms
Imports System.Runtime.InteropServices
Imports MicroPred
Imports EldeLin
Imports OSUtility

#End Region

'************************************************************************************************
Class CARM2R3
    Implements IDisposable

#Region " IDisposable Support "
    ''' <summary>
    ''' Acts only after Initialize has run, and unloads before releasing the objects. Clearing
    ''' mbInitialized means a later call creates new objects.
    ''' </summary>
    Public Sub Dispose() Implements IDisposable.Dispose
        If mbInitialized Then
            UnloadNetworks()
            maoMP(0) = Nothing
            maoMP(1) = Nothing
            mbInitialized = False
        End If
    End Sub
#End Region
#Region " Enumerations "

    Public Enum enuNetworkType As Short
        enuNetworkTypeNone = 0
        enuNetworkTypeStocks = 1
        enuNetworkTypeFutures = 2
        enuNetworkTypeFunds = 3
    End Enum

#End Region
#Region " Declarations "

    Private Const msMPProgID As String = "MicroPred.clsNetwork"

    Private Const msNETWORKPATH As String = "\ARM2Networks\"

    ' Application generated declarations
    Private mbInitialized As Boolean
    ''' <summary>
    ''' Each per-slot array is declared with an upper bound of 1, so it has two elements, 0 and 1,
    ''' one for each network slot.
    ''' </summary>
    Private maoMP(1) As MicroPred.clsNetwork

    Private mabNetworkLoaded(1) As Boolean

    Private manInputsInNetWork(1) As Integer
    ''' <summary>
    ''' Output buffer shared by both slots; MICROPREDITOR reads element 1 as the gain after each
    ''' run.
    ''' </summary>
    Private madOutputArray(1) As Double
    ''' <summary>
    ''' Each element holds a 1-based key position for one input of slot 0 (or slot 1 in the next
    ''' array). LoadNetwork fills these arrays and MICROPREDITOR uses them to pick KeyValue entries.
    ''' </summary>
    Private manInputLabel0() As Integer
    Private manInputLabel1() As Integer

    Private menuNetworkType As enuNetworkType

#End Region
#Region " Initialization "

    ''' <summary>
    ''' The mbInitialized guard means the repeated calls from LoadNetwork, UnloadNetworks and
    ''' MICROPREDITOR never replace objects that already hold loaded networks.
    ''' </summary>
    Private Sub Initialize()

        Dim oMP As MicroPred.clsNetwork

        If Not mbInitialized Then

            oMP = New MicroPred.clsNetwork
            maoMP(0) = New MicroPred.clsNetwork
            maoMP(1) = New MicroPred.clsNetwork
            mbInitialized = True

        End If

    End Sub

#End Region
    Public Sub Reset()

        'NO VALUE IN DOING THIS

        Dim dblIn() As Double
        Dim dblOut() As Double
        Dim nNetwork As Integer

        If mbInitialized Then
            For nNetwork = 0 To 1
                If (mabNetworkLoaded(nNetwork)) Then
                    ' ReDim to the input count n gives n+1 elements: index 0 is left at zero and
                    ' 1..n carry the inputs, the same layout MICROPREDITOR uses.
                    ReDim dblIn(manInputsInNetWork(nNetwork))
                    maoMP(nNetwork).Process_Natural_Data(dblIn, dblOut)
                End If
            Next
        End If

    End Sub

    ''' <summary>
    ''' nIndex selects slot 0 or 1. Failures show a message box and leave the slot flagged as not
    ''' loaded.
    ''' </summary>
    Public Sub LoadNetwork(ByVal sNetworkName As String, _
      ByVal enuNetType As enuNetworkType, _
      ByVal nIndex As Integer)

        ' A static local keeps its value across calls, so the "could not be created" message
        ' appears at most once, whether it comes from the registry check or the caught error.
        Static bSuppressErrors As Boolean

        Dim nInput As Integer
        Dim dblIn() As Double
        Dim dblOut() As Double
        Dim uuidMP As System.Guid

        ' If the ProgID cannot be resolved, no object is created and the slot is only marked as
        ' not loaded.
        If Not modTypeLibUtils.GetCLSID(msMPProgID, uuidMP) Then
            mabNetworkLoaded(nIndex) = False
            If Not bSuppressErrors Then
                MsgBox("The MicroPredictor object for ARM2 Release 3 could not be created. Please (re-)install ARM2.", MsgBoxStyle.OkOnly, "ARM2 Failure")
                bSuppressErrors = True
            End If
        Else

            Try

                Initialize()

                ' A True return from Load_Network counts as failure here. The sub exits before the
                ' input count or labels are read.
                If maoMP(nIndex).Load_Network(sNetworkName) Then
                    MsgBox("The network for ARM2 Release 3 could not be loaded ('" & sNetworkName & _
                      "'). Please (re-)install ARM2.", MsgBoxStyle.OkOnly, "ARM2 Failure")
                    mabNetworkLoaded(nIndex) = False
                    Exit Sub
                Else
                    mabNetworkLoaded(nIndex) = True
                End If

                manInputsInNetWork(nIndex) = maoMP(nIndex).Nbr_Inputs

                If nIndex = 0 Then
                    ReDim manInputLabel0(manInputsInNetWork(nIndex) - 1)
                    For nInput = 0 To manInputsInNetWork(nIndex) - 1
                        ' Input_Labels is indexed from 1, so label k is stored at position k-1.
                        ' For example, with three inputs, labels 1 to 3 go into elements 0 to 2.
                        manInputLabel0(nInput) = maoMP(nIndex).Input_Labels(CShort(nInput + 1))
                    Next nInput
                Else
                    ReDim manInputLabel1(manInputsInNetWork(nIndex) - 1)
                    For nInput = 0 To manInputsInNetWork(nIndex) - 1
                        manInputLabel1(nInput) = maoMP(nIndex).Input_Labels(CShort(nInput + 1))
                    Next nInput
                End If
                ReDim dblIn(manInputsInNetWork(nIndex))

                ' Runs the new network once on all-zero inputs right after loading.
                maoMP(nIndex).Process_Natural_Data(dblIn, dblOut)

                ' Set on each successful load, so NetWorkType reports whichever slot loaded last.
                menuNetworkType = enuNetType
            Catch ex As Exception
                mabNetworkLoaded(nIndex) = False
                ' These two HRESULTs and 429 are treated as a failure to create the object, under
                ' the one-time message. Any other error shows ex.Message on every call.
                If Err.Number = -2147024893 Or _
                         Err.Number = -2147024894 Or _
                         Err.Number = 429 Then
                    ' '429': ActiveX component can't create object
                    Err.Clear()
                    If Not bSuppressErrors Then
                        MsgBox("The MicroPredictor object for ARM2 Release 3 could not be created. Please (re-)install ARM2.", MsgBoxStyle.OkOnly, "ARM2 Failure")
                        bSuppressErrors = True
                    End If
                Else
                    MsgBox("The network for ARM2 Release 3 could not be loaded ('" & sNetworkName & _
                      "'): " & ex.Message, MsgBoxStyle.OkOnly, "ARM2 Failure")
                End If
            End Try
        End If

    End Sub

    ''' <summary>
    ''' Initialize runs first so both objects exist even if nothing was loaded. Only flagged slots
    ''' are unloaded, and the type returns to None.
    ''' </summary>
    Public Sub UnloadNetworks()

        Initialize()

        If mabNetworkLoaded(0) Then
            maoMP(0).Unload_Network()
            mabNetworkLoaded(0) = False
        End If

        If mabNetworkLoaded(1) Then
            maoMP(1).Unload_Network()
            mabNetworkLoaded(1) = False
        End If

        menuNetworkType = enuNetworkType.enuNetworkTypeNone

    End Sub

    ''' <summary>
    ''' A slot that is not loaded leaves its dblGain entry at 0. Only elements 0 and 1 of dblGain
    ''' are ever set.
    ''' </summary>
    Public Function MICROPREDITOR( _
      ByVal sSystem As String, _
      ByVal Signal As Char, _
      ByVal nModelTerm As enuTerm, _
      ByVal oKeyInfo As CARM2KB.ARM2_CalcKeyOutput) _
      As CARM2KB.ARM2_KBOutput

        'Main function to execute MicroPredictor

        Dim nNetwork As Integer
        Dim nInput As Integer
        Dim dblIn() As Double
        Dim dblGain(10) As Double
        Dim oKBOutput As CARM2KB.ARM2_KBOutput

        Initialize()

        For nNetwork = 0 To 1
            If mabNetworkLoaded(nNetwork) Then
                ReDim dblIn(manInputsInNetWork(nNetwork))
                If nNetwork = 0 Then
                    For nInput = 0 To manInputsInNetWork(nNetwork) - 1
                        ' A label L reads KeyValue(L-1), and input i goes into dblIn(i+1). For
                        ' example, label 4 for the first input reads KeyValue(3) into dblIn(1).
                        dblIn(nInput + 1) = oKeyInfo.KeyValue(manInputLabel0(nInput) - 1)
                    Next nInput
                Else
                    For nInput = 0 To manInputsInNetWork(nNetwork) - 1
                        dblIn(nInput + 1) = oKeyInfo.KeyValue(manInputLabel1(nInput) - 1)
                    Next nInput
                End If

                ' Element 1 is zeroed before each run, so slot 1 does not start from slot 0's
                ' output value.
                madOutputArray.SetValue(0, 1)
                maoMP(nNetwork).Process_Natural_Data(dblIn, madOutputArray)
                dblGain(nNetwork) = CDbl(madOutputArray.GetValue(1))
            End If
        Next nNetwork

        oKBOutput = NetworkAnalysis(dblGain, sSystem, Signal, nModelTerm)
        Return oKBOutput

    End Function

    ''' <summary>
    ''' Maps the term to S, M or L, with M for any other value, and starts the info text with
    ''' system, signal and term. A hit needs gains of opposite sign. For example, Signal "L" with
    ''' gains 0.5 and -0.2 appends "1 network: Gain=0.50" and sets nGHits to 1.
    ''' </summary>
    Public Function NetworkAnalysis( _
      ByRef adblGain() As Double, _
      ByVal sSystem As String, _
      ByVal Signal As Char, _
      ByVal nModelTerm As enuTerm) _
      As CARM2KB.ARM2_KBOutput

        ' Most of the Processing done in this function.

        Dim sNet As String
        Dim snTerm As Char

        Dim oKBOutput As New CARM2KB.ARM2_KBOutput

        Select Case nModelTerm
            Case enuTerm.enuTermShort
                snTerm = "S"
            Case enuTerm.enuTermMedium
                snTerm = "M"
            Case enuTerm.enuTermLong
                snTerm = "L"
            Case Else
                snTerm = "M"
        End Select

        ' Each info line ends with carriage return plus line feed.
        oKBOutput.skbInfo = "System:" & sSystem & ", Signal:" & Signal & ", Term:" & snTerm & Chr(13) & Chr(10)

        oKBOutput.fGMean = 0
        oKBOutput.nGHits = 0
        oKBOutput.fGDevs = 0
        oKBOutput.fLMean = 0
        oKBOutput.nLHits = 0
        oKBOutput.fLDevs = 0

        'Analyze the gain data of the two networks
        'Long positions
        If Signal = "L" Then
            If adblGain(0) > 0 And adblGain(1) < 0 Then 'G>0, G_D<0
                sNet = "1 network: Gain=" & Format(adblGain(0), "0.00") & Chr(13) & Chr(10)
                oKBOutput.skbInfo = oKBOutput.skbInfo & sNet
                oKBOutput.nGHits = oKBOutput.nGHits + 1
            End If
            'Short positions
        ElseIf Signal = "S" Then
            If adblGain(0) < 0 And adblGain(1) > 0 Then 'G<0, G_D>0
                sNet = "2 network: Gain=" & Format(adblGain(1), "0.00") & Chr(13) & Chr(10)
                oKBOutput.skbInfo = oKBOutput.skbInfo & sNet
                oKBOutput.nGHits = oKBOutput.nGHits + 1
            End If
        End If

        'calculate the means from the hit counts
        If oKBOutput.nGHits <> 0 Then oKBOutput.fGMean = oKBOutput.fGMean / oKBOutput.nGHits
        ' The zero-hit checks avoid dividing by zero. Nothing is added to fGMean or fLMean here,
        ' so both means stay 0.
        If oKBOutput.nLHits <> 0 Then oKBOutput.fLMean = oKBOutput.fLMean / oKBOutput.nLHits
        Return oKBOutput

    End Function

#Region " Properties "

    ''' <summary>
    ''' Holds the type from the last successful load, or None after UnloadNetworks.
    ''' </summary>
    Public ReadOnly Property NetWorkType() As enuNetworkType
        Get
            Return menuNetworkType
        End Get
    End Property

#End Region

End Class
