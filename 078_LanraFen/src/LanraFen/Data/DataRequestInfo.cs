/*
 * Describes one request for price data by symbol, timeframe, date range and record count, along
 * with scan and trading-session details. A request can be copied, turned into a text key or
 * ordered. The ordering compares the pre/post-market flag, then the timeframe, symbol, start date,
 * end date and record count, and stops at the first difference.
 */
using System;
using OSUtility;
using EldeLin;
namespace LanraFen.Data
{
    public class DataRequestInfo : IComparable
    {
        /// <summary>
        /// Unset values are marked by an invalid periodicity with compression 0, DateTime.MinValue
        /// for the dates and int.MinValue for NumRecs.
        /// </summary>
        public DataRequestInfo()
        {
            try
            {
                UsePrePostMarketData = false;
                Timeframe = new CPeriod(enuPeriodicity.enuPeriodInvalid, 0);
                Symbol = string.Empty;
                StartDate = DateTime.MinValue;
                EndDate = DateTime.MinValue;
                EntryDate = DateTime.MinValue;
                NumRecs = int.MinValue;
            }
            catch (Exception e)
            {
                modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
            }
        }

        /// <summary>
        /// Copies only the request fields, so DynamicUpdate, ScanName and the trading-session dates
        /// keep their defaults. A new CPeriod is built so that the copy does not share the source's
        /// Timeframe object. A null info is logged and leaves every field at its default.
        /// </summary>
        public DataRequestInfo(DataRequestInfo info)
        {
            try
            {
                UsePrePostMarketData = info.UsePrePostMarketData;
                Timeframe = new CPeriod(info.Timeframe.Periodicity, info.Timeframe.Compression);
                Symbol = info.Symbol;
                StartDate = info.StartDate;
                EndDate = info.EndDate;
                EntryDate = info.EntryDate;
                NumRecs = info.NumRecs;
            }
            catch (Exception e)
            {
                modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
            }
        }

        public bool DynamicUpdate;
        public bool UsePrePostMarketData;
        public string ScanName;
        public CPeriod Timeframe;
        public string Symbol;
        public DateTime StartDate;
        public DateTime EndDate;
        public DateTime EntryDate;
        public DateTime TradingSessionOpenDate;
        public DateTime TradingSessionCloseDate;
        public DateTime TradingSessionPrevCloseDate;
        public int NumRecs;

        /// <summary>
        /// Built from the symbol, the timeframe's short description, the two dates and NumRecs, so
        /// requests that differ only in UsePrePostMarketData or EntryDate give the same key.
        /// </summary>
        public string Key
        {
            get
            {
                return Symbol + ";" + Timeframe.XShortDescription + ";" + StartDate.ToString() + ";" + EndDate.ToString() + ";" + NumRecs.ToString();
            }
        }

        /// <summary>
        /// For example, with equal flags and timeframes, symbols AAA and BBB give a negative result
        /// at the symbol step. A null or non-DataRequestInfo obj is logged and counts as equal.
        /// </summary>
        public int CompareTo(object obj)
        {
            try
            {
                DataRequestInfo i = (DataRequestInfo)obj;
                int ret;

                ret = UsePrePostMarketData.CompareTo(i.UsePrePostMarketData);
                if (ret != 0) return ret;

                ret = Timeframe.CompareTo(i.Timeframe);
                if (ret != 0) return ret;

                ret = Symbol.CompareTo(i.Symbol);
                if (ret != 0) return ret;

                ret = StartDate.CompareTo(i.StartDate);
                if (ret != 0) return ret;

                ret = EndDate.CompareTo(i.EndDate);
                if (ret != 0) return ret;

                ret = NumRecs.CompareTo(i.NumRecs);
                if (ret != 0) return ret;
            }
            catch (Exception e)
            {
                modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
            }
            return 0;
        }
    }
}
