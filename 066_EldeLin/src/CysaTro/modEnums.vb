Option Explicit On
Option Strict On

Namespace CysaTro
''' <TOCIndex Value="Developer's Guide/Data Structures/Enums"></TOCIndex>
#Region "Enumerations"

#Region "MarketScanDirection Enumeration"
''' <summary>Specifies the sorting direction for MarketScan results.</summary>
''' <remarks>
''' <para>Applicable Versions: All Versions of OpenSignals</para>
''' <para>Applicable Templates: TechScan.ost, SmartScan.ost, CatScan.ost, ReportScan.ost</para>
''' <para>Applicable Modes: Trading Systems, Neural Networks Rank, and Neural Networks Votes</para>
''' </remarks>
Public Enum enuMSDirection
    ''' <summary>No direction is specified for this MarketScan; results are in any market direction.</summary>
    [None] = 1

    ''' <summary>Only results in which the trade to take is long are allowed.</summary>
    [Long] = 2

    ''' <summary>Only results in which the trade to take is short are allowed.</summary>
    [Short] = 3
End Enum
#End Region

#Region "enuMSTerm Enumeration"
''' <summary>Specifies what holding periods a MarketScan will include.</summary>
''' <remarks>
''' <para>Applicable Versions: All Versions of OpenSignals</para>
''' <para>Applicable Templates: TechScan.ost, SmartScan.ost, ReportScan.ost</para>
''' <para>Applicable Modes: Trading Systems, Neural Networks Rank, and Neural Networks Votes</para>
''' </remarks>
Public Enum enuMSTerm
    ''' <summary>No terms are specified.</summary>
    [enuNone] = &H0

    ''' <summary>Only short term (1-5 days) results will be included.</summary>
    [enuShort] = &H1

    ''' <summary>Only medium term (3-20 days) results will be included.</summary>
    [enuMedium] = &H2

    ''' <summary>Only long term (21+ days) results will be included.</summary>
    [enuLong] = &H4

    ''' <summary>Results for all terms (short, medium, and long) are allowed.</summary>
    [enuAll] = enuMSTerm.enuLong Or enuMSTerm.enuMedium Or enuMSTerm.enuShort
End Enum
#End Region

#Region "enuMSVotingConflictResolution Enumeration"
''' <summary>Specifies the conflict resolution method to use to determine if a MarketScan result should be included or not.</summary>
''' <remarks>
''' <para>Applicable Versions: All Versions of OpenSignals</para>
''' <para>Applicable Templates: TechScan.ost, SmartScan.ost, CatScan.ost, ReportScan.ost</para>
''' <para>Applicable Modes: Neural Networks Votes</para>
''' </remarks>
Public Enum enuMSVotingConflictResolution
    ''' <summary>If a conflict is detected, the result will still be included.</summary>
    GenerateAnyway = 1

    ''' <summary>If a conflict is detected, the result will not be included.</summary>
    DontGenerate = 2

    ''' <summary>Determines what percent of the active systems must agree with the resulting signal in order for that result to be included.</summary>
    [Percentage] = 3
End Enum
#End Region

#Region "enuMSVotingMethod Enumeration"
''' <summary>Specifies the voting method to use for CysaTro.</summary>
''' <remarks>
''' <para>Applicable Versions: All Versions of OpenSignals</para>
''' <para>Applicable Templates: TechScan.ost, SmartScan.ost, CatScan.ost, ReportScan.ost</para>
''' <para>Applicable Modes: Trading Systems and Neural Networks Votes</para>
''' </remarks>
Public Enum enuMSVotingMethod
    ''' <summary>All of the systems active in the combo must agree with the resulting signal in order for that result to be included.</summary>
    All = 1

    ''' <summary>If any of the systems in the combo agree with the resulting signal, the result will be included.</summary>
    Any = 2

    ''' <summary>A majority of the systems active in the combo must agree with the resulting signal in order for that result to be included.</summary>
    Majority = 3

    ''' <summary>Determines what percent of the active systems must agree with the resulting signal in order for that result to be included.</summary>
    [Percentage] = 4
End Enum
#End Region

#End Region
End Namespace
