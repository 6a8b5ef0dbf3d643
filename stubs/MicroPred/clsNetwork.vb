Option Strict On
Option Explicit On

Imports System.Globalization
Imports System.IO

''' <summary>
''' Stands in for MicroPred's clsNetwork, an outside network engine that the voting engine drives
''' like a device: load a network, read its input labels, feed it inputs, read its output. The
''' engine's own network files cannot be read here; this stand-in reads a network file of its own,
''' a single neuron in plain text:
'''   line 1: the input labels, the key numbers the network reads (comma separated)
'''   line 2: one weight per input, then the bias (comma separated)
''' The output is tanh(bias + the weighted sum of the inputs).
''' </summary>
<System.Runtime.InteropServices.ProgId("MicroPred.clsNetwork")>
Public Class clsNetwork

    Private manLabels() As Integer
    Private madWeights() As Double
    Private mdBias As Double
    Private mbLoaded As Boolean

    ''' <summary>
    ''' Loads the network file; returns True when it fails, as the engine does.
    ''' </summary>
    Public Function Load_Network(ByVal sNetworkName As String) As Boolean
        Dim asLines() As String
        Dim asLabels() As String, asWeights() As String
        Dim i As Integer

        mbLoaded = False
        Try
            asLines = File.ReadAllLines(sNetworkName)
            asLabels = asLines(0).Split(","c)
            asWeights = asLines(1).Split(","c)
            If asWeights.Length <> asLabels.Length + 1 Then Return True
            ReDim manLabels(asLabels.Length - 1)
            ReDim madWeights(asLabels.Length - 1)
            For i = 0 To asLabels.Length - 1
                manLabels(i) = Integer.Parse(asLabels(i).Trim(), CultureInfo.InvariantCulture)
                madWeights(i) = Double.Parse(asWeights(i).Trim(), CultureInfo.InvariantCulture)
            Next
            mdBias = Double.Parse(asWeights(asLabels.Length).Trim(), CultureInfo.InvariantCulture)
            mbLoaded = True
        Catch ex As Exception When TypeOf ex Is IOException OrElse TypeOf ex Is FormatException OrElse _
                                   TypeOf ex Is IndexOutOfRangeException OrElse TypeOf ex Is UnauthorizedAccessException
            Return True
        End Try
        Return False
    End Function

    Public Sub Unload_Network()
        mbLoaded = False
        manLabels = Nothing
        madWeights = Nothing
    End Sub

    Public ReadOnly Property Nbr_Inputs() As Integer
        Get
            If Not mbLoaded Then Return 0
            Return manLabels.Length
        End Get
    End Property

    ''' <summary>
    ''' The key number input nInput (1-based) reads.
    ''' </summary>
    Public ReadOnly Property Input_Labels(ByVal nInput As Short) As Integer
        Get
            Return manLabels(nInput - 1)
        End Get
    End Property

    ''' <summary>
    ''' Runs the network on adIn (inputs from index 1) and writes the output at index 1 of adOut.
    ''' </summary>
    Public Sub Process_Natural_Data(ByRef adIn() As Double, ByRef adOut() As Double)
        Dim dSum As Double = mdBias
        Dim i As Integer

        If Not mbLoaded Then Exit Sub
        For i = 0 To manLabels.Length - 1
            dSum += madWeights(i) * adIn(i + 1)
        Next
        If adOut Is Nothing OrElse adOut.Length < 2 Then ReDim adOut(1)
        adOut(1) = Math.Tanh(dSum)
    End Sub

End Class
