Imports System.Runtime.InteropServices

<Guid("0655D37A-D070-4435-B0B6-9EC4667815CE")>
Public Interface IOmniDataBatchDownload
    'is this omnidatafeed current
    ReadOnly Property IsOmniDataCurrentFeed() As Boolean

    '***************************************************************************************
    '                     I N I T I A L I Z E    F O R    E X T R A C T I O N                *
    ' Initializes the class for data extraction, given:                                    *
    '     Data Path - The path where the data files will be created.                        *
    '     User Name - The OmniData user account name.                                      *
    '     sPassWord - The corresponding password.                                          *
    '     Maintenance - True  : read data for premium subscribed symbols.                  *
    '                   False : allow read data for premium subscribed symbols.            *
    Sub Initialize(ByVal sDataPath As String, ByVal sUser As String, ByVal sPassWord As String, ByVal bMaintenance As Boolean)

    ' Called after initialize to initialize the appropriate data groups if necessary.      *
    Sub InitializeSymbolType(ByVal nSymbolType As enuSymbolType, ByVal bAutomatic As Boolean)

    '         I N I T    C H E C K    D A T A    I N S T A L L    S T A T U S              *
    ' Procedure checks if there is data installed, given:                                 *
    '     Country - The country.                                                           *
    '     nSymbolType - The symbol type enumeration.                                       *
    '     bUsingOmniDataFeed - True to check for using OmniData Feed.                      *
    '                        - False to check not using OmniData Feed.                     *
    Sub CheckDataInstallStatus(ByVal sCountry As String, ByVal nSymbolType As enuSymbolType, ByVal bUsingOmniDataFeed As Boolean)

    '                     T E R M I N A T E    E X T R A C T I O N                          *
    '  Terminates the class data extraction stage.                                         *
    Sub Terminate()

    '                           R E F R E S H    C L A S S                                  *
    '  Refreshes the data.                                                                 *
    Sub Refresh(ByVal nSymbolType As enuSymbolType)

    '                              E D I T    S E T T I N G S                               *
    ' Edit the settings.                                                                   *
    '     sIniPath - The path to the settings Initialization file.                         *
    Sub EditSettings(ByVal sIniPath As String)

    '                    D O W N L O A D    S Y M B O L    D A T A                          *
    ' Download the latest data for the given symbol, given the:                            *
    '     sSymbol     - The symbol.                                                        *
    '     sCountry    - The country.                                                       *
    '     sExchange   - The exchange.                                                      *
    '     nSymbolType - The symbol type enumeration.                                       *
    ' Returns True upon success, else False upon error.                                   *
    Function DownloadSymbol(ByVal sSymbol As String, _
                            ByVal sCountry As String, _
                            ByVal sExchange As String, _
                            ByVal nSymbolType As enuSymbolType) As Boolean

    '                    D O W N L O A D    B A T C H    D A T A                            *
    ' Download the batch data and updates the databases, given the:                        *
    '     WndParent     - The parent form (MDI Form or Operational)                        *
    '     Silent        - True for silent operation, false for Cancell available.          *
    '     nSymbolType   - An array of symbol types to update.                              *
    '     NumSymbolTypes - The number of symbol types nSymbolType.                         *
    '     DataUpdated   - True to update data with latest quotes, false to not.            *
    '     SymbolsDBUpdated  - True for each symbol database updated by this download.      *
    '     FieldsListUpdated - True for each symbol type field list updated by this download.
    ' Returns True upon success, else False.
    Function DownloadBatch(ByVal nWndParent As Integer, _
                           ByVal bSilent As Boolean, _
                           ByRef anSymbolType() As enuSymbolType, _
                           ByVal nNumSymbolTypes As Integer, _
                           ByVal bData As Boolean, _
                           ByRef abSymbolsDBUpdated() As Boolean, _
                           ByRef abFieldsListUpdated() As Boolean) As Boolean

    '                D E L E T E    S Y M B O L    D A T A                        *
    ' Deletes the symbol's data from the database, given the:                    *
    '     sSymbol     - The symbol string.                                       *
    '     sCountry    - The country string.                                      *
    '     sExchange   - The exchange string.                                     *
    '     nSymbolType - The symbol type enumeration.                             *
    ' Returns True upon success, else False.                                     *
    Function DeleteSymbolData(ByVal sSymbol As String, _
                              ByVal sCountry As String, _
                              ByVal sExchange As String, _
                              ByVal nSymbolType As enuSymbolType) As Boolean

    '                D E L E T E    S Y M B O L    D A T A       B Y              *
    '            D A T E                                                         *
    ' Deletes a list of bars from the symbol's price data, given the:            *
    '     sSymbol     - The symbol string.                                       *
    '     sCountry    - The country string.                                      *
    '     sExchange   - The exchange string.                                     *
    '     nSymbolType - The symbol type enumeration.                             *
    '     DeleteAfterDate - The earliest date to start from deleting bars.       *
    ' Returns True upon success, else False.                                     *
    Function DeleteSymbolDataByDate(ByVal sSymbol As String, _
                                    ByVal sCountry As String, _
                                    ByVal sExchange As String, _
                                    ByVal nSymbolType As enuSymbolType, _
                                    ByVal dDeleteAfterDate As System.DateTime) As Boolean

    '                D E L E T E    S Y M B O L    D A T A       B Y              *
    '            B A R S                                                         *
    ' Deletes a list of bars from the symbol's price data, given the:            *
    '     sSymbol     - The symbol string.                                       *
    '     sCountry    - The country string.                                      *
    '     sExchange   - The exchange string.                                     *
    '     nSymbolType - The symbol type enumeration.                             *
    '     NumBarsToDelete - The number of bar records to delete from the end of  *
    '                       the price database for the period and compression.   *
    ' Returns True upon success, else False.                                     *
    Function DeleteSymbolDataByBars(ByVal sSymbol As String, _
                                    ByVal sCountry As String, _
                                    ByVal sExchange As String, _
                                    ByVal nSymbolType As enuSymbolType, _
                                    ByVal nNumBarsToDelete As Integer) As Boolean


    ' Returns the date the quotes data was last updated.
    Function QuotesLastUpdated(ByVal sCountry As String, _
                               ByVal nSymbolType As enuSymbolType) As Date

    ' Returns the date the symbols list was last updated.
    Function SubscriptionsLastUpdated(ByVal sCountry As String, _
                                      ByVal nSymbolType As enuSymbolType, _
                                      ByVal bData As Boolean) As Date

    ' Evaluates whether symbol supports options
    Function IsOptionableSymbol(ByVal sSymbol As String, _
                                ByVal sCountry As String, _
                                ByVal sExchange As String, _
                                ByVal nSymbolType As enuSymbolType, _
                                ByRef bOptionable As Boolean) As Boolean

    ' Waits until all open objects are finished
    Sub WaitOpenObjectsFinished()
End Interface
