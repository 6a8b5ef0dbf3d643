using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.Serialization;
using EldeLin;

namespace NDS
{
   #region Provider Datastructures

   /// <summary>
   /// Describes one scan result column; only the DataMember fields cross the wire, so Field and
   /// Intraday stay local.
   /// </summary>
   [DataContract]
   public class ScanDataColumn
   {
      [DataMember]
      public enuScanDataType Type;
      [DataMember]
      public Int16 Id;
      [DataMember]
      public string Name;
      [DataMember]
      public string Description;
      [DataMember]
      public string Category;
      [DataMember]
      public Int16 DisplayOrder;
      [DataMember]
      public Int16 DisplayWidth;
      public string Field;
      public bool Intraday;

      public Type SystemType
      {
         get { return ScanDataTypeToSystemType(Type); }
      }

      /// <summary>
      /// Bit and Boolean both map to bool; Decimal and Unknown are not handled here and throw.
      /// </summary>
      public static Type ScanDataTypeToSystemType(enuScanDataType scanType)
      {
         switch (scanType)
         {
            case enuScanDataType.Bit:
               return typeof(bool);
            case enuScanDataType.Byte:
               return typeof(byte);
            case enuScanDataType.Boolean:
               return typeof(bool);
            case enuScanDataType.Int16:
               return typeof(Int16);
            case enuScanDataType.Int32:
               return typeof(Int32);
            case enuScanDataType.Int64:
               return typeof(Int64);
            case enuScanDataType.Float:
               return typeof(float);
            case enuScanDataType.Double:
               return typeof(double);
            case enuScanDataType.String:
               return typeof(string);
            case enuScanDataType.DateTime:
               return typeof(DateTime);
            default:
               throw new ArgumentOutOfRangeException("ScanDataType not recognized: " + scanType);
         }
      }

      /// <summary>
      /// Reverse mapping of ScanDataTypeToSystemType; bool always returns Boolean, never Bit, and
      /// decimal maps to Decimal even though the forward method rejects it.
      /// </summary>
      public static enuScanDataType SystemTypeToScanDataType(Type systemType)
      {
         if (systemType == typeof(double))
         {
            return enuScanDataType.Double;
         }
         else if (systemType == typeof(float))
         {
            return enuScanDataType.Float;
         }
         else if (systemType == typeof(decimal))
         {
            return enuScanDataType.Decimal;
         }
         else if (systemType == typeof(Int16))
         {
            return enuScanDataType.Int16;
         }
         else if (systemType == typeof(Int32))
         {
            return enuScanDataType.Int32;
         }
         else if (systemType == typeof(Int64))
         {
            return enuScanDataType.Int64;
         }
         else if (systemType == typeof(string))
         {
            return enuScanDataType.String;
         }
         else if (systemType == typeof(byte))
         {
            return enuScanDataType.Byte;
         }
         else if (systemType == typeof(bool))
         {
            return enuScanDataType.Boolean;
         }
         else if (systemType == typeof(DateTime))
         {
            return enuScanDataType.DateTime;
         }
         else
         {
            throw new ArgumentOutOfRangeException("System Type not recognized: " + systemType.ToString());
         }
      }
   }

   public class ScanDataField
   {
      public ScanDataField(Type type, string name, short id, object value)
      {
         this.Type = type;
         this.Name = name;
         this.Id = id;
         this.Value = value;
      }

      public Type Type
      {
         get;
         set;
      }

      public string Name
      {
         get;
         set;
      }

      public Int16 Id
      {
         get;
         set;
      }

      public object Value
      {
         get;
         set;
      }
   }

   /// <summary>
   /// Numeric values must match the provider copy of this enum, which uses the same numbers.
   /// </summary>
   public enum enuScanDataType : int
   {
      Unknown = -1,
      Bit = 1,
      Byte = 2,
      Boolean = 3,
      Int16 = 4,
      Int32 = 5,
      Int64 = 6,
      Float = 7,
      Double = 8,
      Decimal = 9,
      String = 10,
      DateTime = 11
   }

   /// <summary>
   /// Values must match the provider enuFieldId; the provider copy also has enuNotSet,
   /// enuTradingHalted and enuEnteredAt, which this one lacks.
   /// </summary>
   public enum enuFieldId : short
   {
      enuAsk = 1,
      enuBid = 4,
      enuChange = 15,
      enuChangePct = 16,
      enuLast = 35,
      enuHigh = 34,
      enuLow = 36,
      enuName = 42,
      enuOpen = 46,
      enuPrevClose = 75,
      enuClose = 17,
      enuSymbol = 97,
      enuTradeTime = 98,
      enuVolume = 99,
      enuPatName1M = 100,
      enuPatDir1M = 101,
      enuPatStr1M = 102,
      enuPatDate1M = 103,
      enuPatName5M = 104,
      enuPatDir5M = 105,
      enuPatStr5M = 106,
      enuPatDate5M = 107,
      enuPatName15M = 108,
      enuPatDir15M = 109,
      enuPatStr15M = 110,
      enuPatDate15M = 111,
      enuPatName30M = 112,
      enuPatDir30M = 113,
      enuPatStr30M = 114,
      enuPatDate30M = 115,
      enuPatName60M = 116,
      enuPatDir60M = 117,
      enuPatStr60M = 118,
      enuPatDate60M = 119,
      enuPatNameDaily = 120,
      enuPatDirDaily = 121,
      enuPatStrDaily = 122,
      enuPatDateDaily = 123,
      enuTodayChangePct = 124
   }

   [DataContract]
   public class DataFieldUpdate
   {
      [DataMember]
      public enuFieldId Id;
      [DataMember]
      public object Value;

      public DataFieldUpdate(enuFieldId id, object value)
      {
         Id = id;
         Value = value;
      }
   }

   [DataContract]
   public class SymbolDataFieldUpdates
   {
      [DataMember]
      public SymbolInfo Symbol;
      [DataMember]
      public List<DataFieldUpdate> FieldUpdates;
      /// <summary>
      /// Capacity only presizes the update list; the list starts empty.
      /// </summary>
      public SymbolDataFieldUpdates(SymbolInfo symbol, int capacity)
      {
         Symbol = symbol;
         FieldUpdates = new List<DataFieldUpdate>(capacity);
      }
   }
   #endregion
   

   #region Historical Data Results Datastructures
   [DataContract]
   public class HistoryResult : NDSResult
   {
       [DataMember]
       public List<NDSOHLCBar> History;

       /// <summary>
       /// A result built with a capacity starts as succeeded with an empty history list.
       /// </summary>
       public HistoryResult(int capacity)
       {
           try
           {
               History = new List<NDSOHLCBar>(capacity);
               Succeeded = true;
               Exception = null;
           }
           catch (Exception e)
           {
               modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
           }
       }

       //
       // HistoryResult
       //
       // Constructor given success and exception details.
       //
       public HistoryResult(bool bSucceeded, System.ServiceModel.FaultException oException)
           : base(bSucceeded, oException)
       {
       }
   }


   [DataContract]
   public class NDSOHLCBar : IComparable
   {
      [DataMember]
      public DateTime Date;
      [DataMember]
      public float Open;
      [DataMember]
      public float High;
      [DataMember]
      public float Low;
      [DataMember]
      public float Close;
      [DataMember]
      public float Volume;
      [DataMember]
      public float OpenInterest;

      #region Construction
      public NDSOHLCBar(DateTime date, float open, float high, float low, float close, float volume, float openInterest)
      {
         Date = date;
         Open = open;
         High = high;
         Low = low;
         Close = close;
         Volume = volume;
         OpenInterest = openInterest;
      }

      #endregion

      /// <summary>
      /// Bars order by Date alone; passing a non-NDSOHLCBar throws InvalidCastException.
      /// </summary>
      public int CompareTo(object obj)
      {
         NDSOHLCBar ohlcVal = (NDSOHLCBar)obj;
         return Date.CompareTo(ohlcVal.Date);
      }
   }
   #endregion

   #region Request Datastructures
   [DataContract]
   public class SymbolInfo : IComparable
   {
      [DataMember]
      public string Symbol;
      [DataMember]
      public string Country;
      [DataMember]
      public string Exchange;
      [DataMember]
      public enuSymbolType Type;

      public SymbolInfo(string symbol, string country, string exchange, enuSymbolType type)
      {
         Symbol = symbol;
         Country = country;
         Exchange = exchange;
         Type = type;
      }

      /// <summary>
      /// Exchange is not part of the key, so the same symbol on two exchanges in one country gives
      /// one key, for example "ABC;US;1".
      /// </summary>
      public string Key
      {
         get { return Symbol + ";" + Country + ";" + ((int)Type).ToString(); }
      }

      public override string ToString()
      {
         return string.Format("Symbol={0},Country={1},Exchange={2},Type={3}", Symbol, Country, Exchange, Type);
      }

      /// <summary>
      /// Tab-separated output leaves fields unquoted, other separators quote the three text fields;
      /// the numeric Type is never quoted.
      /// </summary>
      public string ToCSV(char separator)
      {
         string oc = separator == '\t' ? string.Empty : "\"";
         return string.Format("{1}{2}{1}{0}{1}{3}{1}{0}{1}{4}{1}{0}{5}", separator, oc, Symbol, Country, Exchange, (int)Type);
      }

      public string ToCSV()
      {
         return this.ToCSV(',');
      }

      /// <summary>
      /// Case-insensitive on Symbol then Country, then Type; Exchange is ignored, matching Key.
      /// </summary>
      public int CompareTo(object obj)
      {
         SymbolInfo sym = (SymbolInfo)obj;
         int result = string.Compare(this.Symbol, sym.Symbol, true);
         if (result != 0)
            return result;
         result = string.Compare(this.Country, sym.Country, true);
         if (result != 0)
            return result;
         result = this.Type.CompareTo(sym.Type);
         if (result != 0)
            return result;
         return 0;
      }
   }
   #endregion
}
