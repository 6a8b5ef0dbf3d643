Imports System.Runtime.InteropServices

<Guid("AB0CD300-384E-485C-BD9B-6986C5026143")> _
Public Structure TypeSignalInfo
    Public sIndicatorName As String     'indicator that defines this signal
    Public sLabelName As String         'label assigned to the signal in the VL, CL and signal list 
    Public lSignalColor As Integer      'color assigned to the signal indication in the VL, CL and signal list 
    ''' <summary>
    ''' Priorities are text, so they compare as strings: "10" sorts before "9".
    ''' </summary>
    Public sPriority As String          'priority that determines which signal represents indicator status in general interfaces
    Public fSigIndex As Single          'original signal index    
    ''' <summary>
    ''' VBA and VBScript versions are separate fields; nothing here keeps the pairs in step.
    ''' </summary>
    Public sIndexVBA As String          'signal index formula_VBA
    Public sIndexVBScript As String     'signal index formula_VBScript
    Public sPhraseVBA As String         'signal phrase_VBA
    Public sPhraseVBScript As String    'signal phrase_VBScript
    Public nMatchLine As Integer        'tells how many indicator lines need to be matched to confirm the signal
    Public bValid As Boolean            'tells if signal formula allows the signal to be triggered or not   
End Structure
