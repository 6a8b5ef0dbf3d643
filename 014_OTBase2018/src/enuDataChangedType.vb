''' <summary>
''' Defines what type of data changed it is being broadcasted for realtime
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("5491B28E-EBAE-41EC-AC92-64147B351648")> _
Public Enum enuDataChangedType
    ''' <summary>
    ''' Indicates that the Drawings container has been changed
    ''' in the data object for realtime updates
    ''' </summary>
    enuRTData_SeizeDPUsage = 1

    ''' <summary>
    ''' Indicates that data point has been changed
    ''' in the data object for realtime updates
    ''' </summary>
    enuRTData_DPChanged = 2

    ''' <summary>
    ''' Indicates that data has been reduced
    ''' for realtime updates if the reduced amount of bars
    ''' are larger.
    ''' </summary>
    enuRTData_ReduceBarsPC = 3

    ''' <summary>
    ''' Indicates that data object is going to have status changed
    ''' </summary>
    enuRTData_StatusChanged = 4
    ''' <summary>
    ''' 5 follows enuRTData_StatusChanged (4). Values start at 1, so a zero-initialized variable of
    ''' this type matches no member.
    ''' </summary>
    enuRTData_StatusChangedPC = 5
    
End Enum
