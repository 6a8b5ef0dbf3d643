''' <summary>
''' Defines what the ConfirmationLevel Property will be set to.  Note that this property is used for all drawings
''' </summary>
<System.Runtime.InteropServices.GuidAttribute("CCAAB08B-D765-4D97-9AF1-354F891EB036")> _
Public Enum enuDPConfirmation As Integer
    ''' <summary>
    ''' The confirmation is set to the current timeframe.
    ''' </summary>
    enuDPConfirmationTimeFrame
    ''' <summary>
    ''' The confirmation is set to the current index.
    ''' </summary>
    enuDPConfirmationIndex
    ''' <summary>
    ''' The confirmation is set to the current sector.
    ''' </summary>
    enuDPConfirmationSector
    ''' <summary>
    ''' The confirmation is set to the current group.
    ''' </summary>
    enuDPConfirmationGroup
    ''' <summary>
    ''' The confirmation is set to the current subgroup.
    ''' </summary>
    enuDPConfirmationSubGroup
End Enum
