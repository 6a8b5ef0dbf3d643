' Declares interop types for analysis: a sequential record of entry and exit fields, a result that
' pairs a name with a Single array, a three-state training mode, and an interface of three
' factories that build indicator, plottable and system objects from strings.
Option Explicit On

Imports System.Runtime.InteropServices

#Region "TypeOrderRec"
''' <summary>
''' Sequential layout keeps these fields in declared order when the record crosses to unmanaged
''' code.
''' </summary>
<StructLayout(LayoutKind.Sequential), Guid("60F085BF-FF55-4D49-96C0-81FB52099F79")> Public Structure TypeOrderRec
    Dim lSigEntryRec As Integer
    Dim lSigEntryTBO As Integer
    Dim nSigEntryMask As Integer
    Dim lSigEntrySigIndex As Integer
    Dim lSigExitRec As Integer
    Dim lSigExitTBO As Integer
    Dim lSigExitSigIndex As Integer
    Dim nSigExitMask As Integer
    Dim lEntryTBO As Integer
    Dim lEntrySigIndex As Integer
    Dim nEntryMask As Integer
    Dim lExitTBO As Integer
    Dim lExitSigIndex As Integer
    Dim nExitMask As Integer
    Dim nEntryExecution As Integer
    ''' <summary>
    ''' VariantBool makes each of the two flags a 2-byte VARIANT_BOOL, with True stored as -1.
    ''' </summary>
    <MarshalAs(UnmanagedType.VariantBool)> Dim bMechanical As Boolean
    <MarshalAs(UnmanagedType.VariantBool)> Dim bLong As Boolean
End Structure
#End Region

#Region "TypeResult"
<Guid("46099D2E-F0FD-4902-8A84-19D6268003B8")> Public Structure TypeResult
    Dim sItem As String
    Dim nNumValues As Integer
    ''' <summary>
    ''' The array starts as Nothing, and copying the structure copies only its reference, so copies
    ''' share one array. The structure does nothing to keep nNumValues equal to the array length.
    ''' </summary>
    Dim afValues() As Single
End Structure
#End Region

#Region "enuAITrain"
''' <summary>
''' Numbered 0 to 2, so an unset field of this type reads as enuAITrainNone.
''' </summary>
<Guid("2B2EBBCD-19BB-41F7-9AE6-80182E480F52")> Public Enum enuAITrain
    enuAITrainNone = 0
    enuAITrainResumeTraining = 1
    enuAITrainFull = 2
End Enum
#End Region

#Region "IVotingEngineLib"
<Guid("51AAA443-4E7D-4B73-A038-CADB4C01D223")> Public Interface IVotingEngineLib
    Function CreateIndicatorObjectByName(ByVal sIndicatorName As String) As CIndicatorBase
    Function CreateVBAPlottableObject(ByVal sPath As String, ByVal sProgID As String, ByVal bLoadUserSettings As Boolean) As CPlottableBase
    Function CreateSystemObjectByShortName(ByVal sSystemShortName As String) As CSystemBase
End Interface
#End Region
