''' <summary>
''' Kept as Const strings so they can be used in attribute arguments, which accept only compile-time
''' constants. Every value must stay unique across the whole list, because two entries that share an
''' id cannot be told apart.
''' </summary>
Module modGUIDs
    ' GUID and class/interface/event ids for the parent assembly
    ' GUIDS that do not start with either a C or an I should be GUID GUIDs
    ' GUIDS that start with C should be Class GUIDs, and should be applicable to CreateObject or New
    ' GUIDS that start with I should be Interface GUIDs, to be applied to 'Implements' statements
    Friend Const ASSEMBLY_GUID As String = "ACA3386A-4DBE-42C0-AACB-DB4E8C56E36E"

    ' CSecurity
    Friend Const CSecurityClassId As String = "F7506493-EA9F-4695-971B-F5020AF67A8D"
    ''' <summary>
    ''' A class id, its interface id and its event id identify one class together. Change them as a
    ''' set or not at all.
    ''' </summary>
    Friend Const CSecurityInterfaceId As String = "AB5E982D-7E44-4F1D-8C34-CE99B719FCF5"
    Friend Const CSecurityEventID As String = "6B36CAE9-1493-401A-BBA9-DC58FB302C83"

    ' CPerformanceDetail
    Friend Const CPerformanceDetailClassId As String = "E12A41F8-5C57-4ED5-A030-389931FEA928"
    Friend Const CPerformanceDetailInterfaceId As String = "A4793359-8868-4CB6-9A22-DB3DC03CFA19"

    ' CPerformanceSummary
    Friend Const CPerformanceSummaryClassId As String = "82D814C8-6DD0-469A-ACE3-E26EACAE1B1B"
    Friend Const CPerformanceSummaryInterfaceId As String = "A2D0F93A-49B3-4B0C-A0D0-5E5604A14B95"

    ' CPortfolio
    Friend Const CPortfolioClassId As String = "62211827-13FB-4314-AB2E-CE75B318B346"
    Friend Const CPortfolioInterfaceId As String = "29255F77-42AB-4B20-A32E-88888D6E9F7E"

    ' COrders
    Friend Const COrdersClassID As String = "1E541143-51E9-4C05-B1AD-1288883FFEFA"
    Friend Const COrdersInterfaceID As String = "BB37CDAA-1015-44F6-8A9A-6655A04710A0"
    ''' <summary>
    ''' Only CSecurity, COrders, CReportingEngineLib and ctlCmbPC carry an event id. The other
    ''' classes have only class and interface ids.
    ''' </summary>
    Friend Const COrdersEventID As String = "47A0757B-C371-45DE-A375-95EA64762E9F"

    ' CVoteline
    Friend Const CVotelineClassId As String = "768A3C70-764E-40BE-BDCB-FA45EF997507"
    Friend Const CVotelineInterfaceId As String = "3E35DC00-B092-43B1-AD85-6818464E924D"

    ' CReportingEngineLib
    Friend Const CReportingEngineLibClassId As String = "9DC53AD7-8289-4F6D-A3AE-7279A5165281"
    Friend Const CReportingEngineLibInterfaceId As String = "2C03758F-E402-4C7D-9269-2EA23147631A"
    Friend Const CReportingEngineLibEventID As String = "98C71153-C51C-48CA-820F-A6B1E328795F"

    '************************************
    ' GUIDs for ctlCmbPC
    '************************************
    Friend Const ctlCmbPC_GUID As String = "15036E17-AF42-47D4-9222-C8F54FAE3721"
    Friend Const ctlCmbPCClassId As String = "76CA7088-CB9E-4E87-8DE3-B377B2296834"
    Friend Const ctlCmbPCInterfaceId As String = "451E57EE-57C8-476A-A893-18CF594BCC0F"
    Friend Const ctlCmbPCEventID As String = "21ACD3CD-856E-4E85-BED1-FE1F28C2DB19"


End Module
