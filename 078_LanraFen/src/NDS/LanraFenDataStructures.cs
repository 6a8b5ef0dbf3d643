/*
 * Defines the serializable result and request types exchanged with the data server: a history
 * result carrying OHLC bars, the bar itself, and a symbol description. Bars order by date and
 * symbols by symbol, country and type, so lists of either can be sorted; SymbolInfo also builds a
 * lookup key and CSV rows.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Runtime.Serialization;
using EldeLin;

namespace NDS
{
   #region Historical Data Results Datastructures
   [DataContract]
   public class HistoryResult : NDSResult
   {
       [DataMember]
       public List<NDSOHLCBar> History;

       /// <summary>
       /// The base default constructor runs first and sets Succeeded to false; this one then
       /// preallocates room for capacity bars and marks the result successful with no fault.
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
      /// Compares by Date only, so sorting a bar list orders it chronologically; an argument that
      /// is not a bar throws on the cast.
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

      public string Key
      {
         // Exchange is left out, so the same symbol on two exchanges gives one key; e.g. Symbol
         // ABC, Country US, Type 2 gives "ABC;US;2".
         get { return Symbol + ";" + Country + ";" + ((int)Type).ToString(); }
      }

      public override string ToString()
      {
         return string.Format("Symbol={0},Country={1},Exchange={2},Type={3}", Symbol, Country, Exchange, Type);
      }

      public string ToCSV(char separator)
      {
         // Tab output has no quotes; any other separator quotes the three text fields and leaves
         // the numeric type bare, e.g. a comma gives "ABC","US","X",2.
         string oc = separator == '\t' ? string.Empty : "\"";
         return string.Format("{1}{2}{1}{0}{1}{3}{1}{0}{1}{4}{1}{0}{5}", separator, oc, Symbol, Country, Exchange, (int)Type);
      }

      public string ToCSV()
      {
         return this.ToCSV(',');
      }

      /// <summary>
      /// Compares Symbol then Country ignoring case, then Type; Exchange is ignored, in line with
      /// Key.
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
