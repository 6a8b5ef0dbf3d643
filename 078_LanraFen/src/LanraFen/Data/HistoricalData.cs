using System;
using System.Diagnostics;
using System.Linq;
using EldeLin;
using OSUtility;
namespace LanraFen.Data
{
    /// <summary>
    /// Bar data held as parallel arrays indexed by record. After Process the arrays can be longer
    /// than NumRecs, and only the first NumRecs entries are valid.
    /// </summary>
    public class HistoricalData
    {
        public string Symbol;
        public CPeriod Timeframe;
        public int NumRecs;
        public DateTime[] ArrDateTime;
        public float[] ArrOpen;
        public float[] ArrHigh;
        public float[] ArrLow;
        public float[] ArrClose;
        public float[] ArrVolume;
        public float[] ArrOpenInt;
        public int[] ArrTBO;
        public float MinPrice;
        public float MaxPrice;
        public float MinVolume;
        public float MaxVolume;
        public int MinTBO;
        public int MaxTBO;

        /// <summary>
        /// Expects every array to hold at least NumRecs entries in ascending date order. Cleaning
        /// runs first, so the copies and the min/max values see corrected prices. The trade period
        /// is kept for the later date lookups.
        /// </summary>
        public void Process(INSTradePeriodPC tp)
        {
            try
            {
                m_tp = tp;

                FilterData();

                // determine any calculated values
                MinPrice = float.MaxValue;
                // If no bar survives, these sentinels stay as they are; for example, MinPrice
                // remains float.MaxValue.
                MaxPrice = float.MinValue;
                MinVolume = float.MaxValue;
                MaxVolume = float.MinValue;
                MinTBO = int.MaxValue;
                MaxTBO = int.MinValue;

                // Sized for the unfiltered count. Slots past the last kept bar keep default
                // values, which is why the lookups clamp their search range to NumRecs.
                ArrTBO = new int[NumRecs];
                DateTime[] arrDateTime = new DateTime[NumRecs];
                float[] arrOpen = new float[NumRecs];
                float[] arrHigh = new float[NumRecs];
                float[] arrLow = new float[NumRecs];
                float[] arrClose = new float[NumRecs];
                float[] arrVolume = new float[NumRecs];
                float[] arrOpenInt = new float[NumRecs];

                int j = 0;
                for (int i = 0; i < NumRecs; i++)
                {
                    // Only intraday bars are dropped when they fall outside the session; other
                    // periodicities keep every bar.
                    if ((Timeframe.Periodicity == enuPeriodicity.enuPeriodMinutes) && !tp.InSession(ArrDateTime[i]))
                        continue;

                    arrDateTime[j] = ArrDateTime[i];
                    arrOpen[j] = ArrOpen[i];
                    arrHigh[j] = ArrHigh[i];
                    arrLow[j] = ArrLow[i];
                    arrClose[j] = ArrClose[i];
                    arrVolume[j] = ArrVolume[i];
                    arrOpenInt[j] = ArrOpenInt[i];

                    ArrTBO[j] = tp.ConvertDateToTBO(ArrDateTime[i]);

                    if (ArrTBO[j] < MinTBO) MinTBO = ArrTBO[j];
                    if (ArrTBO[j] > MaxTBO) MaxTBO = ArrTBO[j];

                    if (ArrLow[i] < MinPrice) MinPrice = ArrLow[i];
                    if (ArrHigh[i] > MaxPrice) MaxPrice = ArrHigh[i];
                    if (ArrVolume[i] < MinVolume) MinVolume = ArrVolume[i];
                    if (ArrVolume[i] > MaxVolume) MaxVolume = ArrVolume[i];

                    j++;
                }

                // The arrays are swapped only after the loop, because the loop reads from the old
                // arrays by i while writing the new ones by j.
                ArrDateTime = arrDateTime;
                ArrOpen = arrOpen;
                ArrHigh = arrHigh;
                ArrLow = arrLow;
                ArrClose = arrClose;
                ArrVolume = arrVolume;
                ArrOpenInt = arrOpenInt;
                NumRecs = j;
            }
            catch (Exception e)
            {
                modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
            }
        }

        private HistoricalData m_regularMarketHoursData;

        private HistoricalData GetData(bool includingPostMarket)
        {
            if (includingPostMarket)
            {
                return this;
            }

            if (m_regularMarketHoursData == null)
                BuildRegularMarketHoursData();

            return m_regularMarketHoursData;
        }

        private INSTradePeriodPC m_tp;

        public int ConvertDateToTBO(DateTime date)
        {
            try
            {
                DateTime key = m_tp.MakeTradeDate(date);
                // Returns -1 when the trade date is not an exact match, and 0 if the lookup
                // throws.
                int count = Math.Max(0, Math.Min(NumRecs, ArrDateTime.Length));
                int index = Array.BinarySearch(ArrDateTime, 0, count, key);

                if ((index < 0) || (index >= NumRecs))
                {
                    return -1;
                }

                return ArrTBO[index];
            }
            catch (Exception e)
            {
                modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
            }

            return 0;
        }

        public int ConvertDateToClosestTBO(DateTime date)
        {
            try
            {
                DateTime key = m_tp.MakeTradeDate(date);
                int count = Math.Max(0, Math.Min(NumRecs, ArrDateTime.Length));
                int index = Array.BinarySearch(ArrDateTime, 0, count, key);

                if (index < 0)
                    index = ~index - 1;

                if ((index < 0) || (index >= NumRecs))
                {
                    return -1;
                }

                return ArrTBO[index];
            }
            catch (Exception e)
            {
                modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
            }

            return 0;
        }

        public int ConvertTBOToRecord(int tbo)
        {
            try
            {
                // With Intraday data, the list of dates can contain time of day, so make sure we use TBO to determine the index
                int count = Math.Max(0, Math.Min(NumRecs, ArrTBO.Length));
                // ArrTBO must be ascending for the binary search.
                int index = Array.BinarySearch(ArrTBO, 0, count, tbo);

                if (index < 0)
                    index = ~index; // find next higher record

                if (index < 0)
                    return -1;

                if (index >= NumRecs)
                    index = NumRecs - 1;

                return index;
            }
            catch (Exception e)
            {
                modOTError.LogError(e, e.GetHashCode(), e.Message, e.StackTrace, true);
            }

            return 0;
        }

        private void BuildRegularMarketHoursData()
        {
            m_regularMarketHoursData = this;
        }

        /// <summary>
        /// Works in place on the unfiltered arrays. Only bars 1 to NumRecs-2 get the spike test,
        /// because it reads the next bar. The first bar is never changed, and with fewer than three
        /// bars only the last-bar check runs.
        /// </summary>
        private void FilterData()

        {
            /// <remarks>
            /// Looks for price spikes that might be the result of a bad tick.
            /// Ensures that the open, close, high and low prices are consistent
            /// If the price data is not valid then the open, close, high and low for the bar is replaced with the close 
            /// price of the previous bar.  This will not alter previous bars.
            /// </remarks>

            float PreviousHigh = 0.0F;
            float PreviousLow = 0.0F;
            int record = 0;
            float HighFactor = 0.0F;
            float LowFactor = 0.0F;
            float Open = 0.0F;
            float High = 0.0F;
            float Low = 0.0F;
            float Close = 0.0F;
            bool Ignore = false;
            //--- If the price from the previous bar differs by more than the factor below and the price from the 
            //    next day differs by the same amount then the bar is invalid and its price pattern will be replaced
            //    by the close of the previous price

            HighFactor = 1.5F;  // Largest accetable increase in price before investigating the next bar
            LowFactor = 0.5F; // Largest acceptable decrease in price before investigating the next bar
            Ignore = true;  // This flag allows us to switch this filter off as it can be a little invasive invasive
            record = 1;  // we start in the second record, we can always trust the data in the first record

            for (record = 1; record <= NumRecs - 2; record++)
            {
                Open = ArrOpen[record];
                High = ArrHigh[record];
                Low = ArrLow[record];
                Close = ArrClose[record];

                /// <summary>
                /// Example: a previous high of 20 and low of 10 give an accepted band of 5 to 30. A
                /// value is replaced only if it lies outside the band and the next bar's same field
                /// lies strictly inside it.
                /// </summary>
                PreviousHigh = ArrHigh[record - 1] * HighFactor;  // what is the largest price we'll accept
                PreviousLow = ArrLow[record - 1] * LowFactor;  // What is the smallest price we'll accept

                //And in the process take the opportunity to nail any prices that 
                // pierce the high or low of the bar

                if ((ArrOpen[record] != 0) && (ArrOpen[record] > ArrHigh[record])) ArrOpen[record] = ArrHigh[record];
                if ((ArrOpen[record] != 0) && (ArrOpen[record] < ArrLow[record])) ArrOpen[record] = ArrLow[record];

                if ((ArrClose[record] != 0) && (ArrClose[record] > ArrHigh[record])) ArrClose[record] = ArrHigh[record];
                if (ArrClose[record] != 0)
                {
                    if (ArrClose[record] < ArrLow[record]) ArrClose[record] = ArrLow[record];
                }
                else
                {
                    ArrClose[record] = ArrOpen[record];
                }

                // Now if the data is invalid use the close of the previous bar

                if (Ignore)
                {
                    // Ignore is always true here, so this test always runs. A spiked open takes
                    // the previous close, a spiked high or low takes the previous bar's, and a
                    // spiked close takes this bar's already corrected open.
                    if (((ArrOpen[record] > PreviousHigh) | (ArrOpen[record] < PreviousLow))
                    && ((ArrOpen[record + 1] < PreviousHigh) & (ArrOpen[record + 1] > PreviousLow)))
                        ArrOpen[record] = ArrClose[record - 1];

                    if (((ArrHigh[record] > PreviousHigh) | (ArrHigh[record] < PreviousLow))
                    && ((ArrHigh[record + 1] < PreviousHigh) & (ArrHigh[record + 1] > PreviousLow)))
                        ArrHigh[record] = ArrHigh[record - 1];

                    if (((ArrLow[record] > PreviousHigh) | (ArrLow[record] < PreviousLow))
                    && ((ArrLow[record + 1] < PreviousHigh) & (ArrLow[record + 1] > PreviousLow)))
                        ArrLow[record] = ArrLow[record - 1];

                    if (((ArrClose[record] > PreviousHigh) | (ArrClose[record] < PreviousLow))
                    && ((ArrClose[record + 1] < PreviousHigh) & (ArrClose[record + 1] > PreviousLow)))
                        ArrClose[record] = ArrOpen[record];
                }

                //  Finally check that the open, high, low and closes are consistent
                ArrHigh[record] = fMax(ArrLow[record], fMax(ArrClose[record], fMax(ArrHigh[record], ArrOpen[record])));
                ArrLow[record] = fMin(ArrLow[record], fMin(ArrClose[record], fMin(ArrHigh[record], ArrOpen[record])));
            }

            // and finally assume that if the last bar is collected then it is acurate and just do the finished price check

            if (NumRecs > 0)
            {
                record = NumRecs - 1;
                Open = ArrOpen[record];
                High = ArrHigh[record];
                Low = ArrLow[record];
                Close = ArrClose[record];

                ArrHigh[record] = fMax(ArrLow[record], fMax(ArrClose[record], fMax(ArrHigh[record], ArrOpen[record])));
                ArrLow[record] = fMin(ArrLow[record], fMin(ArrClose[record], fMin(ArrHigh[record], ArrOpen[record])));
            }
        }

        private float fMax(float fArg1, float fArg2)
        {
            return Convert.ToSingle(fArg1 > fArg2 ? fArg1 : fArg2);
        }

        private float fMin(float fArg1, float fArg2)
        {
            return Convert.ToSingle(fArg1 < fArg2 ? fArg1 : fArg2);
        }
    }
}
