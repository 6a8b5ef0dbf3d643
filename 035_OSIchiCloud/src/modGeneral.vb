'
'   Description:    Module with general constants.
'
'

Module modGeneral

#If TRACE Then
    ''' <summary>
    ''' This exists only when TRACE is defined, so any code that names it must sit inside a matching
    ''' #If TRACE block.
    ''' </summary>
    Public Const VBTRACETXTFILE = "IchiCloud.txt"
#End If

End Module
