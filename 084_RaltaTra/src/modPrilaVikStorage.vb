' Thin wrappers around TypeHistInfoBar's own binary methods for the V0 bar format. Each wrapper
' turns any failure into a CNSException that carries the original error as its inner exception.
Option Strict On
Option Explicit On

Imports System.IO
Imports OSEconomicIndicators

Partial Module modPrilaVikStorage

#Region " Historical Bar Data (V0) Serializer "

	Friend Function HistInfoBarV0FromBinary(ByVal oBin As BinaryReader) As TypeHistInfoBar
		On Error GoTo ErrorHandler

		HistInfoBarV0FromBinary.FromBinary(oBin)

Done:
		Exit Function

ErrorHandler:

		Throw (New CNSException(enuNSError.enuBinSerialError, "Error going from binary", Err.GetException()))

	End Function

	Friend Sub HistInfoBarV0ToBinary(ByVal tBar As TypeHistInfoBar, ByVal oBin As BinaryWriter)
		On Error GoTo ErrorHandler

		tBar.ToBinary(oBin)

Done:
		Exit Sub

ErrorHandler:

		Throw (New CNSException(enuNSError.enuBinSerialError, "Error going to binary", Err.GetException()))

	End Sub

	Friend Function HistInfoBarV0Size() As Integer

		' The size comes from calling TypeHistInfoBar.Size on a newly constructed, empty instance.
		HistInfoBarV0Size = New TypeHistInfoBar().Size()

	End Function

#End Region

End Module
