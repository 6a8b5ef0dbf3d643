using System;
using System.CodeDom.Compiler;
using System.Collections.Generic;
using System.Linq;
using System.ServiceModel;


/* Defines the interfaces for a server providing real-time data for building scans.
 */

namespace LanraFen
{
   /* 
    * For duplex clients this is the interface that provides notifications back from the
    * server to the client.
    */
   public interface ILanraFenerverCallback
   {
      [OperationContract(IsOneWay = true)]
      [DataContractFormat]
      void Disconnected(string sReason, bool bManualReconnect);

      [OperationContract(IsOneWay = true)]
      [DataContractFormat]
      void ScanProgress(Int64 listId, System.Data.DataTable symbols, float percentageCompleted);

      [OperationContract(IsOneWay = true)]
      [DataContractFormat]
      void ScanRefreshColumnsProgress(Int64 scanId, System.Data.DataTable symbols,  float percentageCompleted);

      [OperationContract(IsOneWay=true)]
      [DataContractFormat]
      void ScanSymbolAdded(Int64 scanId, object[] values, Int16[] columns);

      [OperationContract(IsOneWay = true)]
      [DataContractFormat]
      void ScanSymbolRemoved(Int64 scanId, string symbol, DateTime tradeTime);

      [OperationContract(IsOneWay = true)]
      [DataContractFormat]
      void DataFieldsChanged(List<SymbolDataFieldUpdates> updates);

      [OperationContract(IsOneWay = true)]
      [DataContractFormat]
      void HeartBeat();
   }

   /* 
    * This is the duplex interface that supports all communication with the server.
    */
   [GeneratedCode("System.ServiceModel", "3.0.0.0")]
   [ServiceContract(CallbackContract = typeof(ILanraFenerverCallback), SessionMode = SessionMode.Required)]
   public interface ILanraFenerver
   {
      [OperationContract]
      bool Connect(out String latestAPIVersion, out String requiredAPIVersion);

      [OperationContract]
      void ImAlive();

      [OperationContract(AsyncPattern = true)]
      [DataContractFormat]
      IAsyncResult BeginLogin(byte[] anDalrizaID, byte[] anPassword, string sUserName, string sProduct, string sProductVersion,
         string sProtocolVersion, string sOSVersion, string sReserved, AsyncCallback oCallback, object oAsyncState);

      LoginResult EndLogin(IAsyncResult oResult);

      //
      // Begin / End Scan 
      //
      // Regular scan operation to receive a list of current symbols that match
      // the supplied Scan List XML definition.
      //
      [OperationContract(AsyncPattern = true)]
      [DataContractFormat]
      IAsyncResult BeginScan(string scanListXml, Boolean runOnServer, AsyncCallback oCallback, object oAsyncState);

      ScanListResult EndScan(IAsyncResult oResult);

      [OperationContract(AsyncPattern = true)]
      [DataContractFormat]
      IAsyncResult BeginUnsubscribeFromScan(Int64 scanId, AsyncCallback oCallback, object oAsyncState);

      ScanResult EndUnsubscribeFromScan(IAsyncResult oResult);

      [OperationContract(AsyncPattern = true)]
      [DataContractFormat]
      IAsyncResult BeginSetDataColumns(Int64 scanId, string columns, bool refresh, AsyncCallback callback, object asyncState);

      ScanResult EndSetDataColumns(IAsyncResult oResult);

      [OperationContract(AsyncPattern = true)]
      [DataContractFormat]
      IAsyncResult BeginAddDataColumns(Int64 scanId, string columns, bool refresh, AsyncCallback callback, object asyncState);

      ScanResult EndAddDataColumns(IAsyncResult oResult);

      [OperationContract(AsyncPattern = true)]
      [DataContractFormat]
      IAsyncResult BeginRemoveDataColumns(Int64 scanId, string columns, AsyncCallback callback, object asyncState);

      ScanResult EndRemoveDataColumns(IAsyncResult oResult);

      [OperationContract(AsyncPattern = true)]
      [DataContractFormat]
      IAsyncResult BeginUpdateDataFields(string symbols, Int16[] fields, AsyncCallback callback, object asyncState);

      ScanResult EndUpdateDataFields(IAsyncResult oResult);

      //
      // Disconnect
      //
      // Disconnect from the server. After the connection is terminated the
      // client must re-connect to make any other requests. Disconnect is
      // a syncronous message to ensure that the client can suspend or exit
      // the application upon return.
      //
      [OperationContract]
      Boolean Disconnect();

      //
      // Begin / End GetHistory
      //
      // Get historical data operation (after morning spike, after close,
      //  after time of day, evening spike, etc) to receive a list of timeframe
      // and aggregation intervals.
      //
      // Periodicity: (unused)
      //  0 = tick data ('minute=0')
      //  1 = minute data
      //  2 = daily data (includes intraday data as well)
      // Compression:
      //  1 = 1 period  (ie: 1 minute, 1 day, etc.)
      //  5 = 5 periods (ie: 5 minutes, 5 days)
      //  60 = 60 periods (ie: 60 minutes, ...)
      // numRec: The number of records to retrieve - if there are not enough all are returned
      // StartDate: The starting date
      // EndDate: The ending date
      // AllSessions: For type=intraday, true to include all sessions for the date or just regular sessions, ignored for all other types
      [OperationContract(AsyncPattern = true)]
      [DataContractFormat]
      IAsyncResult BeginGetHistory(string symbol, int periodicity, int compression, int numRec, DateTime startDate, DateTime endDate,
         bool allSessions, string sReserved, AsyncCallback oCallback, object oAsyncState);

      NDS.HistoryResult EndGetHistory(IAsyncResult oResult);
   }

}
