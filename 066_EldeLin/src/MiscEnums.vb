' Declares order-result codes, pattern directions, test-period settings, pitchfork line
' properties, database version steps, migration states and sort data types. Some enums fix each
' value explicitly, while the database and migration enums rely on declaration order.
Imports System.Runtime.InteropServices

<Guid("A749541A-34BE-40D3-A16D-D22989087FAF")>
Public Enum enuPlaceOrderResult
    ''' <summary>
    ''' Success is 0 and every failure or pending state is nonzero, so a zero test separates success
    ''' from all other outcomes.
    ''' </summary>
    enuPlaceOrderResultSuccess = 0
    enuPlaceOrderResultUnknownError = 1
    enuPlaceOrderResultUnknownSymbol = 2
    enuPlaceOrderResultNotEnoughMoney = 3
    enuPlaceOrderResultInvalidOrder = 4
    enuPlaceOrderResultCantShort = 5
    enuPlaceOrderResultNotUpTick = 6

    enuPlaceOrderResultRejected = 7
    enuPlaceOrderResultPendingSubmit = 8
    enuPlaceOrderResultPendingCancel = 9
    enuPlaceOrderResultPreSubmitted = 10
End Enum

<Guid("53904936-D43C-443A-AD7C-21E0289E65D7")>
Public Enum enuPatternDirection
    ''' <summary>
    ''' All values are negative, from -1 to -8, so a variable left at its default of 0 matches no
    ''' member.
    ''' </summary>
    enuLongCurrent = -1
    enuLongRecent = -2
    enuLongDistant = -3

    enuShortCurrent = -4
    enuShortRecent = -5
    enuShortDistant = -6

    enuNone = -7
    enuBoth = -8

End Enum

''' <summary>
''' As Byte limits the stored values to 0 through 255. This enuNone (3) is a different value from
''' enuPatternDirection.enuNone (-7), so references must name the enum.
''' </summary>
<Guid("8A276E45-7CA9-41EA-BD47-273048161E41")>
Public Enum enuTestPeriod As Byte
    '' Setting to indicate if we want to run a backtest or forwardtest.
    enuNotSet = 0
    enuBackTest = 1
    enuForwardTest = 2
    enuNone = 3
End Enum

<Guid("4F57A723-9A33-46A6-945E-00E07DA28CBF")>
Public Enum enuPitchforkProp
    enuLinePropLineWidth = 0
    enuLinePropLineColor = 1
    enuLinePropLinetyle = 2
    enuLinePropDate1 = 3
    enuLinePropDate2 = 4
    enuLinePropDate3 = 5
    enuLinePropPrice1 = 6
    enuLinePropPrice2 = 7
    enuLinePropPrice3 = 8
    enuLinePropTag = 9
End Enum

<Guid("4D32B012-7534-4E11-B7F1-276C261A63D4")>
Public Enum enuTestPeriodType
    'This is for backwards compatibility with config files--- We converted to the new model with enhancement
    enuTestPeriodTypeFloating = 0
    enuTestPeriodTypeFixed = 1
End Enum

<Guid("90201D27-BBD5-4EA9-ACB9-FF71F61060DD")>
Public Enum enuDBVersion
    ''' <summary>
    ''' The values are 0, 1 and 2 by position, so a new step has to go at the end to keep the
    ''' existing numbers.
    ''' </summary>
    enuBarNoTable

    enuBarHFilterHandling

    enuHistRTSR_Avgqty
End Enum

<Guid("BA7FB9CD-180E-4cdd-83F0-C557F044AF5B")>
Public Enum enuMigrationStatus
    enuMigrationBegin
    enuMigrationSuccess
    enuMigrationFailure
End Enum

<Guid("81044134-0FC3-42A3-903F-5F8AC603BC45")>
Public Enum enuMigrationRunAt
    enuRTStartup = 0
    enuRTEod
    enuEodProcessing
End Enum

<Guid("8D29A327-054C-4883-85E4-E1A7B7C8CFD7")>
Public Enum enuMigrationProgress
    enuMigrationNotStarted
    enuMigrationStarted
    enuMigrationCompleted
End Enum

<Guid("B9EEF778-7673-40AF-BD29-0BC61EB2B4C9")>
Public Enum enuSortType
    enuDataSingle = 0
    enuDataInteger = 1
    enuDataString = 2
End Enum
