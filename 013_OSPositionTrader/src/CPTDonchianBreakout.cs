/*
 * Implements a Donchian channel breakout trend system with one integer Periods parameter. The
 * constructor registers two channel lines and the parameter's defaults, ranges and optimization
 * settings with the base class. CreatePlot and CreateSignals both round Periods and delegate to
 * RunSignals. RunSignals builds the channels through the indicator library, signals fresh closes
 * beyond the prior bar's channel, and draws the channels only when plotting.
 */
using EldeLin;
using System;
using System.Runtime.CompilerServices;
using System.Drawing;

namespace OSPositionTrader
{
    public class CPTDonchianBreakout : CSystemBase
    {
        public CPTDonchianBreakout()
        {
            const string strDescription = "This system generates signals based on the Donchian Breakout trading system";
            // The line name, colour, style and width arrays match by index: entry 0 is the upper
            // channel and entry 1 the lower.
            string[] arrLine = {"Upper Channel", 
				"Lower Channel"};
            Color[] arrLineColor = {Color.Green, 
				Color.Red};
            enuLineStyle[] arrLineStyle = {enuLineStyle.enuLineStyleSolid, 
				enuLineStyle.enuLineStyleSolid};
            short[] arrLineWidth = {1, 
				1};
            // Each parameter array has one entry, for Periods: default 20, step 1, range 1 to 500,
            // optimization step 2, optimization off.
            string[] arrParam = {"Periods"};
            enuParamType[] arrParamTypes = {enuParamType.enuParamTypeInteger};
            float[] arrInitialValues = {20};
            float[] arrStepValues = {1};
            float[] arrMaximumValues = {500};
            float[] arrMinimumValues = {1};
            float[] arrOptMaximumValues = {500};
            float[] arrOptStepValues = {2};
            bool[] arrOptimizeFlag = {false};

            InitializeSystem(enuSystemClass.enuSystemClassTrend);
            InitializeDescription("Position Trader Donchian Breakout", "PT-DB", strDescription);
            InitializeDisplaySettings(2, arrLine, arrLineColor, arrLineStyle, arrLineWidth);
            InitializeParameters(1, arrParam, arrParamTypes, arrInitialValues);
            InitializeParameterDisplaySettings(arrStepValues, arrMaximumValues);
            InitializeOptimization(arrMinimumValues, arrOptMaximumValues, arrOptStepValues, arrOptimizeFlag);
        }

        public override void CreatePlot(CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators, CSystemPlotBase oPlot)
        {
            // Covers every record from 0 to NumRec - 1; the checked cast throws if the rounded
            // Periods falls outside int range.
            RunSignals(0, checked(oDP.NumRec - 1), oDP, oSignals, oIndicators, oPlot, true, manLineColor, manLineStyle, manLineWidth, checked((int)Math.Round(get_ParameterValue(0))));
        }

        public override void CreateSignals(int nStartRec, int nEndRec, CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators)
        {
            RunSignals(nStartRec, nEndRec, oDP, oSignals, oIndicators, null, false, manLineColor, manLineStyle, manLineWidth, checked((int)Math.Round(get_ParameterValue(0))));
        }

        public override int WarmupPeriod(ref float[] afMaxParam)
        {
            return checked((int)Math.Round(afMaxParam[0]));
        }

        private static void RunSignals(int nStartRec, int nEndRec, CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators, CSystemPlotBase oPlot, bool bPlot, int[] anColor, enuLineStyle[] anStyle, short[] anWidth, int nPeriods)
        {
            int nRecords = checked(nEndRec - nStartRec + 1);

            // With too few records for the channel plus one earlier bar, nothing is signalled or
            // plotted.
            if (nRecords < checked(nPeriods + 1))
            {
                return;
            }

            float[] afUpper = new float[checked(nEndRec + 1 + 1)];
            float[] afLower = new float[checked(nEndRec + 1 + 1)];
            float[] afHigh = oDP.ArrHigh();
            float[] afLow = oDP.ArrLow();

            // If the library reports failure, no signals or plot are produced.
            if (!oIndicators.indDonchianChannels(nStartRec, nRecords, ref afHigh, ref afLow, nPeriods, 0, ref afUpper, ref afLower))
            {
                return;
            }

            int nRecord;
            // Each test reads the channel two bars back, so checking starts at record nPeriods +
            // 1; with Periods 20 the first bar checked is 21, against upper[20] and upper[19].
            for (nRecord = checked(nPeriods + 1); nRecord <= nEndRec; nRecord++)
            {
                // Only a fresh cross counts: the close must be above the previous bar's upper
                // channel while the previous close was at or below the channel before it; the long
                // test wins if both would hold.
                if (oDP.ArrClose()[checked(nRecord)] > afUpper[checked(nRecord - 1)] && oDP.ArrClose()[nRecord - 1] <= afUpper[checked(nRecord - 2)])
                    oSignals.AddSignal(enuSignals.enuSignalsLong, nRecord);
                else if (oDP.ArrClose()[nRecord] < afLower[checked(nRecord - 1)] && oDP.ArrClose()[nRecord - 1] >= afLower[checked(nRecord - 2)])
                    oSignals.AddSignal(enuSignals.enuSignalsShort, nRecord);
            }

            if (bPlot)
            {
                oPlot.PlotPriceIndicator(nPeriods + 1, nEndRec, ref afUpper, anColor[0], anStyle[0], anWidth[0]);
                oPlot.PlotPriceIndicator(nPeriods + 1, nEndRec, ref afLower, anColor[1], anStyle[1], anWidth[1]);
            }
        }
    }
}
