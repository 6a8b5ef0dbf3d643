''' <summary>
''' The underlying type is Short, so every value must fit between -32768 and 32767.
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("B98DEA4D-BA34-4C8B-8ACC-7B6B8F1F4B39")> _
Public Enum enuLineFlags As Short
    ' Straight Line with month flag set
    '    Because a line with the month flag set needs to be redrawn each month to
    '    display the correct cushion sizes, each occurance of a line with the month
    '    flag set will have various attributes which need to be defined at any given
    '    time.
    B = 22

    '  Flags for firestopbins
    BF = 38

End Enum
