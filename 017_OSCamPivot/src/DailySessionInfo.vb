Imports EldeLin

''' <summary>
''' Daily sessions for indCamPivot: the sessions are SessionInfo's trading days, and the range of
''' the previous day comes from the daily bars of the same symbol. mnPrevOpenBarDaily is shared
''' state that callers reset to -1 and set to each session's open as they advance.
''' </summary>
Module DailySessionInfo

    Public mnPrevOpenBarDaily As Integer = -1

    ''' <summary>
    ''' First bar of the session after the one holding nStartRec, or 0 when there is none.
    ''' </summary>
    Public Function FindSessionOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Return SessionInfo.FindSessionOpen(oDP, nStartRec)
    End Function

    ''' <summary>
    ''' First bar of the session holding nStartRec.
    ''' </summary>
    Public Function FindLastOpenDaily(ByVal oDP As CNSDPBase, ByVal nStartRec As Integer) As Integer
        Return SessionInfo.FindLastOpen(oDP, nStartRec)
    End Function

    ''' <summary>
    ''' Last bar of the session opening at nOpenBar.
    ''' </summary>
    Public Function FindSessionEndDaily(ByVal oDP As CNSDPBase, ByVal nOpenBar As Integer) As Integer
        Return SessionInfo.FindSessionEnd(oDP, nOpenBar)
    End Function

    ''' <summary>
    ''' Close, high and low of the last daily bar before the day of nOpenBar. False when the daily
    ''' bars are not to be had or hold no earlier day.
    ''' </summary>
    Public Function GetRangeDaily(ByVal oDP As CNSDPBase, ByVal nOpenBar As Integer, _
                                  ByRef fClose As Single, ByRef fHigh As Single, ByRef fLow As Single) As Boolean
        Dim oDaily As CNSDPBase
        Dim nDay As Integer

        If nOpenBar < 0 Then nOpenBar = 0
        oDaily = oDP.GetDP(enuDPConfirmation.enuDPConfirmationTimeFrame, enuPeriodicity.enuPeriodDaily, 1)
        If oDaily Is Nothing Then Return False

        ' One second before the session's day starts finds the previous day's bar.
        nDay = oDaily.FindRecordByDate(oDP.Date(nOpenBar).Date.AddSeconds(-1))
        If nDay < 0 Then Return False

        fClose = oDaily.Close(nDay)
        fHigh = oDaily.High(nDay)
        fLow = oDaily.Low(nDay)
        Return True
    End Function

End Module
