''' <summary>
''' Holds the shared mouse interface field and the trace text file name.
''' </summary>
Module modGeneral
	Friend goMouse As EldeLin.INSMouse
	Public Const VBTRACETXTFILE As String = "SystemTLB3.txt"
End Module
