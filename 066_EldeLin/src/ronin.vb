' Template periods from hour to quarter, explicitly 0 to 5, and vote directions 1 to 3.
Option Explicit On
Option Strict On
Imports System.Runtime.InteropServices

<Guid("6275459F-837C-487a-BE29-E56E9574CF8B")> Public Enum enuTemplatePeriod
  enuTemplatePeriodUnknown = 0
  enuTemplatePeriodHour = 1
  enuTemplatePeriodDay = 2
  enuTemplatePeriodWeek = 3
  enuTemplatePeriodMonth = 4
  enuTemplatePeriodQuarter = 5
End Enum

<Guid("97FDF5DE-EDF5-4a72-A331-FE1F88546AFA")> Public Enum enuTemplateVoteToTake
  ''' <summary>
  ''' No member is 0, so a default value names no vote.
  ''' </summary>
  enuTemplateVoteBuy = 1
  enuTemplateVoteSell = 2
  enuTemplateVoteOpposite = 3
End Enum
