/*
 * Computes and draws a trailing stop that rises under a long (or falls over a short) by a share of
 * ATR each bar. The first bar gets a stop Level ATRs from the close, and each later bar moves it
 * by Step Size times the previous bar's ATR. CalculateExit walks this recurrence and reports the
 * first bar that crosses the prior bar's stop. Plot redraws the line per trade through GetStop,
 * which replays the same recurrence.
 */
#pragma warning disable 0219
#pragma warning disable 0168
using System;
using Microsoft.VisualBasic;

namespace OSRisingStop
{
	public class CRisingStop : EldeLin.CStopBase
	{
		
		/// <summary>
		/// Registers one red solid line and three parameters (index 0 Level, 1 Step Size, 2 ATR
		/// Periods) whose names, types and defaults (1, 0.25, 14) line up by index across the
		/// arrays below.
		/// </summary>
		public CRisingStop() : base()
		{
            System.Drawing.Color[] arrColors;
            EldeLin.enuLineStyle[] arrLineStyles;
            EldeLin.enuParamType[] arrParamTypes;
            string[] arrParamNames;

            string sDescription = "This stop initially sets a stop value at a predetermined (or highest high) over a set number of periods level below current close. On each bar thereafter a fractionof an ATR is added to the stop level on the previous bar.";
            arrColors = new[] { System.Drawing.Color.Red };
            arrLineStyles = new[] { EldeLin.enuLineStyle.enuLineStyleSolid };
            arrParamNames = new[] { "Level", "Step Size", "ATR Periods" };
            arrParamTypes = new[] { EldeLin.enuParamType.enuParamTypeInteger, EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeInteger };

            InitializeStop(true, true, EldeLin.enuPriceUnit.enuPriceUnitPoints, false, true, false, EldeLin.INSStops.enuEntryCalcOptions.enuHighLow, false);
            InitializeDescription("RisingStop", "RisingStop", sDescription);
            InitializeDisplaySettings(1, null, arrColors, arrLineStyles, null);
            // The count 3 must match each parameter array's length; the ATR period at index 2 is
            // rounded to an integer wherever it is used.
            InitializeParameters(3, arrParamNames, arrParamTypes, new float[] { 1, 0.25f, 14 });
            InitializeParameterDisplaySettings(new float[] { 1, 0, 1 }, new float[] { 50, 1, 100 }, null, null, null, null);
            // The first two arrays repeat the per-parameter values given to the display settings,
            // so Step Size uses 0 and 1 in both.
            InitializeOptimization(new float[] { 1, 0, 1 }, new float[] { 50, 1, 100 }, new float[] { 10, 0.25f, 25 }, new bool[] { false, false, false });
        }

        public override string Summary
        {
            get
            {
                return "Rising Stop";
            }
        }

        public override void CalculateExit(bool bLong, EldeLin.CNSDPBase oDP, EldeLin.CIndicatorLibBase oIndicators, int lEntryRec, float fEntryValue, bool bCloseThruStop, short[] anLongAdvisor, short[] anShortAdvisor, ref EldeLin.INSStops.TypeExitInfo tExitInfo)
        {
            float[] farrStop = default;
            // In percent units a non-positive ATR period leaves the exit inactive, returning
            // before bActive is set; Plot makes the same check.
            if ((mafParamValue[2] <= 0) && (mnUnit == EldeLin.enuPriceUnit.enuPriceUnitPercent))
                return;
            var arrClose = oDP.ArrClose();
            var arrHigh = oDP.ArrHigh();
            var arrLow = oDP.ArrLow();
            tExitInfo.bActive = true;
            // Starting no earlier than bar 1 keeps the i - 1 lookback inside the arrays.
            int lStart = Math.Max(lEntryRec, 1);
            // nExitBar arrives as the last bar to scan and is overwritten only when the stop is
            // hit.
            int lEndRec = tExitInfo.nExitBar;
            for (int i = lStart, loopTo = lEndRec; i <= loopTo; i++)
            {
                // The array grows by one slot per bar while keeping earlier values, so on the
                // first pass the previous slot is 0 and the initial stop is set; a stop that
                // reaches 0 or below is reset the same way. Long, Level 1, Step 0.25, close 100,
                // ATR 2 throughout: 98, then 98.5, then 99.
                farrStop = (float[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(farrStop, new float[i + 1]);
                // Set initial stop
                if (bLong && farrStop[i - 1] <= 0)
                    farrStop[i] = arrClose[i] - get_ParameterValue(0) * oDP.get_ATREx(i, (Int32)Math.Round(get_ParameterValue(2)));
                else if (!bLong && farrStop[i - 1] <= 0)
                    farrStop[i] = arrClose[i] + get_ParameterValue(0) * oDP.get_ATREx(i, (Int32)Math.Round(get_ParameterValue(2)));
                else if (bLong)
                    farrStop[i] = farrStop[i - 1] + get_ParameterValue(1) * oDP.get_ATREx(i - 1, (Int32)Math.Round(get_ParameterValue(2)));
                else if (!bLong)
                    farrStop[i] = farrStop[i - 1] - get_ParameterValue(1) * oDP.get_ATREx(i - 1, (Int32)Math.Round(get_ParameterValue(2)));

                // Check for exits
                if (bLong & arrLow[i] < farrStop[i - 1] & farrStop[i - 1] > 0 & lEntryRec > 0)
                {
                    // The test uses the previous bar's stop, so a stop set on bar i can trigger
                    // only from bar i + 1; in the example a low of 98.4 on the third bar exits
                    // against 98.5.
                    tExitInfo.nExitBar = i;
                    tExitInfo.nSigExit = EldeLin.enuStops.enuStopUserDefined;
                    return;
                }
                else if (!bLong & arrHigh[i] > farrStop[i - 1] & farrStop[i - 1] > 0 & lEntryRec > 0)
                {
                    // Short side mirrors the long test: the high must rise above the prior bar's
                    // stop.
                    tExitInfo.nExitBar = i;
                    tExitInfo.nSigExit = EldeLin.enuStops.enuStopUserDefined;
                    break;
                }
            }
        }

        public override void Plot(EldeLin.CNSDPBase oDP, EldeLin.CSignalsBase oSignals, EldeLin.CIndicatorLibBase oIndicators, EldeLin.CSystemPlotBase oPlot, short[] anLongAdvisor, short[] anShortAdvisor)
        {
            float[] farrValue = default;
            int[] larrValue = default;
            bool bLong = default;
            float fEntryValue = default;
            int lEntryRec = default;
            int lTradeIndex = default;
            int lExitRec = default;
            int lExitTradeIndex = default;
            bool bRtn = default;
            if (oDP.NumRec <= 0)
                return;
            if ((mafParamValue[2] <= 0) && (mnUnit == EldeLin.enuPriceUnit.enuPriceUnitPercent))
                return;
            // GetNextTrade fills entry, exit and direction by reference and returns false when no
            // trade is left; lTradeIndex carries the position into the next call.
            bRtn = oSignals.GetNextTrade(0, ref lEntryRec, ref lExitRec, ref lTradeIndex, ref lExitTradeIndex, ref fEntryValue, ref bLong);
            while (bRtn)
            {
                float fStop = GetStop(oDP, bLong, lEntryRec, lEntryRec);
                int lPos = 0;
                // Points run from the bar after entry through the exit bar, each from GetStop, so
                // the line matches what CalculateExit tests.
                int loopTo = Math.Max(lEntryRec + 1, 1);
                for (int i = loopTo, loopTo1 = lExitRec; i <= loopTo1; i++)
                {
                    farrValue = (float[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(farrValue, new float[lPos + 1]);
                    larrValue = (int[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(larrValue, new int[lPos + 1]);
                    larrValue[lPos] = i + 1;
                    farrValue[lPos] = GetStop(oDP, bLong, lEntryRec, i);
                    lPos += 1;
                }
                oPlot.PlotPricePolyLine(ref larrValue, ref farrValue, lExitRec - lEntryRec - 1, manLineColor[0], manLineStyle[0], manLineWidth[0]);
                bRtn = oSignals.GetNextTrade(lTradeIndex, ref lEntryRec, ref lExitRec, ref lTradeIndex, ref lExitTradeIndex, ref fEntryValue, ref bLong);
            }
        }

        /// <summary>
        /// Has no body; stop values come from CalculateExit and GetStop.
        /// </summary>
        public override void CalculateParam(float fEntryValue, ref float fStopLevel, EldeLin.CNSDPBase oDP, EldeLin.CIndicatorLibBase oIndicators, int lEntryRec, int lEndRec, bool bLong)
        {
        }

        /// <summary>
        /// Returns the stop at bar nRec for a trade entered at lEntryRec, recomputing from the
        /// entry on every call since nothing is kept between calls.
        /// </summary>
        private float GetStop(EldeLin.INSDP oDP, bool bLong, int lEntryRec, int nRec)
        {
            float[] farrResults = default;
            // A bar at or before entry has no stop and yields 0.
            if (lEntryRec >= nRec)
                return 0;
            var frClose = oDP.ArrClose;
            int lStart = Math.Max(lEntryRec, 1);
            int lEndRec = nRec;
            int i;
            for (i = lStart; i <= lEndRec; i++)
            {
                farrResults = (float[])Microsoft.VisualBasic.CompilerServices.Utils.CopyArray(farrResults, new float[i + 1]);
                // Set initial stop
                if (bLong && farrResults[i - 1] <= 0)
                    farrResults[i] = frClose[i] - get_ParameterValue(0) * oDP.get_ATREx(i, (Int32)Math.Round(get_ParameterValue(2)));
                else if (!bLong && farrResults[i - 1] <= 0)
                    farrResults[i] = frClose[i] + get_ParameterValue(0) * oDP.get_ATREx(i, (Int32)Math.Round(get_ParameterValue(2)));
                else if (bLong)
                    farrResults[i] = farrResults[i - 1] + get_ParameterValue(1) * oDP.get_ATREx(i - 1, (Int32)Math.Round(get_ParameterValue(2)));
                else if (!bLong)
                    farrResults[i] = farrResults[i - 1] - get_ParameterValue(1) * oDP.get_ATREx(i - 1, (Int32)Math.Round(get_ParameterValue(2)));
            }
            // The loop leaves i at nRec + 1, so this is bar nRec's stop; entry 10, nRec 12
            // computes bars 10 to 12 and returns bar 12.
            return farrResults[i - 1];
        }
    }
}
