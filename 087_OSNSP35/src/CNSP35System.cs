using System;
using EldeLin;

namespace OSNSP35
{
    /// <summary>
    /// This class inherits from CSystemBase, which contains all the necessary methods and properties for developing a system.
    /// <para>This system generates buy and short-sell signals from price location, rate of change, money flow, CCI, mass index and stochastic conditions. It has no parameters.</para>
    /// </summary>
    public class CNSP35System : CSystemBase
    {
        /// <summary>
        /// The Constructor is used to initialize each system's fields and required methods.
        /// </summary>
        public CNSP35System()
        {
            // This string describes yourself or your organization
            string sYourDescription = "Zentrova Proprietary";
            // Display properties: Name of indicators that will be plotted.
            string[] asDisplayDescriptions = {
        "Indicator" };

            // Display properties: Color of each of the above indicators.
            System.Drawing.Color[] aColors = { 
                    System.Drawing.Color.Blue };

            // Display properties: Line style for each of the above indicators.
            EldeLin.enuLineStyle[] aenuLineStyle = {  
                    EldeLin.enuLineStyle.enuLineStyleSolid };

            // Display properties: Relative Line thickness for each of the above indicators.
            short[] aLineThickness = { 3 };

            // Parameter Descriptions.
            string[] asParamDesc = { };

            // Parameter types.
            enuParamType[] aenumParamType = { };

            // Default Parameter values
            float[] afParamDefault = { };

            // Parameter Increments
            float[] afParameterIncrement = { };

            // Set invalid parameter locations (hide a parameter in the optimizer)
            bool[] abFixedParameter = { };

            // Maximum parameter optimization value
            float[] afMaxParam = { };

            // Minimum parameter optimization value
            float[] afMinParam = { };

            // Set invalid parameter locations for displaying parameters on chart.
            bool[] abInvalidDisplayParameter = { };

            // Maximum parameter display limit
            float[] afMaxParamLimit = { };

            // Minimum parameter display limit
            float[] afMinParamLimit = { };

            // Make Propietary
            this.MakeProperietary();

            // Initialize type of system class.
            this.InitializeSystem(enuSystemClass.enuSystemClassPattern);

            // Initialize the description of this library.
            this.InitializeDescription(225, "NSP35 System", "NSP35", sYourDescription);

            // Initializes display settings.
            this.InitializeDisplaySettings(asDisplayDescriptions.Length, asDisplayDescriptions, aColors, aenuLineStyle, aLineThickness);

            // System's parameter defaults and search settings.
            this.InitializeParameters(asParamDesc.Length, asParamDesc, aenumParamType, afParamDefault);

            // Initializes display settings for parameters.
            this.InitializeParameterDisplaySettings(afMaxParamLimit, afMinParamLimit, abInvalidDisplayParameter);

            // Initialize optimization settings for all parameters.
            this.InitializeOptimization(afMinParam, afMaxParam, afParameterIncrement, abFixedParameter);
        }

        /// <summary>
        /// ValidParameters has not been overrided to make this function perform any checks; however, it has been put here as an example in the event that the programmer would like to make any checks to the parameters before they are to be optimized.
        /// </summary>
        public override bool ValidParameters(ref string sErrorDescription)
        {
            return true;
        }

        /// <summary>
        /// CreatePlot is used in visual implementations where it is neccessary to plot the indicators on the screen or when printing.
        /// </summary>
        public override void CreatePlot(CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators, CSystemPlotBase oPlot)
        {
        }

        /// <summary>
        /// WarmupPeriod is used to identify how many times CreateSignals will run before a signal is generated. CreateSignals cannot be run on a date in which an indicator or signal is referred to in a non-existant index of an array.
        /// </summary>
        public override int WarmupPeriod(ref float[] afMaxParam)
        {
            return 200;
        }
        /// <summary>
        /// CreateSignals is used to plot indicators and create signals.
        /// </summary>
        public override void CreateSignals(int nStartRec, int nEndRec, CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators)
        {
            // Signals are only produced from index 200 onward, so the 200-bar EMA and the 50-bar
            // ratios have enough history.
            int nWarmupDate = WarmupPeriod(ref mafParamValue);

            if (nEndRec < nStartRec) return;

            float[] afClose = oDP.ArrClose();
            float[] afHigh = oDP.ArrHigh();
            float[] afLow = oDP.ArrLow();
            float[] afVolume = oDP.ArrVolume();

            float[] afLowest5 = null;
            // Every indicator is computed from index 0 through nEndRec, not from nStartRec, so
            // that windows ending at nStartRec see their full lookback. A failed indicator call
            // ends the method with no signals.
            if (!(oIndicators.indLowestLow(0, nEndRec + 1, ref afLow, 5, ref afLowest5))) return;
            float[] afHighest5 = null;
            if (!(oIndicators.indHighestHigh(0, nEndRec + 1, ref afHigh, 5, ref afHighest5))) return;

            float[] afLowest10 = null;
            if (!(oIndicators.indLowestLow(0, nEndRec + 1, ref afLow, 10, ref afLowest10))) return;
            float[] afHighest10 = null;
            if (!(oIndicators.indHighestHigh(0, nEndRec + 1, ref afHigh, 10, ref afHighest10))) return;

            float[] afEMA200 = null;
            if (!(oIndicators.indExpMovAvg(0, nEndRec + 1, ref afClose, 200, ref afEMA200))) return;
            // These arrays default to 0 wherever a ratio cannot be formed, that is, too little
            // history or a zero divisor. A 0 satisfies the "less than" tests in the buy rule, so
            // such bars are held back only by the warmup start.
            var afCloseOver50 = new float[nEndRec + 1];
            var afClose5DaysAgo = new float[nEndRec + 1];
            var afClosePrevious = new float[nEndRec + 1];
            var afLocationToday = new float[nEndRec + 1];
            var afLocation5DaysAgo = new float[nEndRec + 1];
            var afLocation10DaysAgo = new float[nEndRec + 1];
            var afEMA200OverEMA = new float[nEndRec + 1];
            
            for (int nCurrent = 0; nCurrent <= nEndRec; nCurrent++)
            {
                // Close divided by close 50 bars earlier; 1.10 means a 10 percent rise.
                if (nCurrent >= 50 && afClose[nCurrent - 50] != 0) 
                    afCloseOver50[nCurrent] = afClose[nCurrent] / afClose[nCurrent - 50];
                if (nCurrent >= 5 && afClose[nCurrent - 5] != 0) 
                    afClose5DaysAgo[nCurrent] = afClose[nCurrent] / afClose[nCurrent - 5];
                if (nCurrent >= 1 && afClose[nCurrent - 1] != 0) 
                    afClosePrevious[nCurrent] = afClose[nCurrent] / afClose[nCurrent - 1];
                // Where the close sits in the bar's range, from 0 at the low to 1 at the high. A
                // bar with high equal to low stays at 0.
                if (afHigh[nCurrent] != afLow[nCurrent]) afLocationToday[nCurrent] = (afClose[nCurrent] - afLow[nCurrent]) / (afHigh[nCurrent] - afLow[nCurrent]);
                // The same position, measured within the 5-bar low-to-high range; the 10-bar line
                // below uses the 10-bar range.
                if (afLowest5[nCurrent] != afHighest5[nCurrent]) afLocation5DaysAgo[nCurrent] = (afClose[nCurrent] - afLowest5[nCurrent]) / (afHighest5[nCurrent] - afLowest5[nCurrent]);
                if (afLowest10[nCurrent] != afHighest10[nCurrent]) afLocation10DaysAgo[nCurrent] = (afClose[nCurrent] - afLowest10[nCurrent]) / (afHighest10[nCurrent] - afLowest10[nCurrent]);
                if (afEMA200[nCurrent] != 0) afEMA200OverEMA[nCurrent] = afClose[nCurrent] / afEMA200[nCurrent];
            }

            // The highest 50-bar ratio over the last 10 bars. The ratio array is passed as if it
            // were a high series.
            float[] afCloseOver50MaxOver10 = null;
            if (!(oIndicators.indHighestHigh(0, nEndRec + 1, ref afCloseOver50, 10, ref afCloseOver50MaxOver10))) return;
            float[] afMoneyFlowIndexOver50 = null;
            if (!(oIndicators.indMoneyFlowIndex(0, nEndRec + 1, ref afHigh, ref afLow, ref afClose, ref afVolume, 50, ref afMoneyFlowIndexOver50))) return;
            float[] afMFIMax10 = null;
            if (!(oIndicators.indHighestHigh(0, nEndRec + 1, ref afMoneyFlowIndexOver50, 10, ref afMFIMax10))) return;
            float[] afCCI9 = null;
            if (!(oIndicators.indCCI(0, nEndRec + 1, ref afHigh, ref afLow, ref afClose, 9, ref afCCI9))) return;
            float[] afMassIndex = null;
            if (!(oIndicators.indMassIndex(0, nEndRec + 1, ref afHigh, ref afLow, 9, 25, ref afMassIndex))) return;
            float[] afSlowness3 = null;
            float[] afStochasticSignal = null;
            if (!(oIndicators.indStochastic(0, nEndRec + 1, ref afHigh, ref afLow, ref afClose, 5, 3, 3, ref afSlowness3, ref afStochasticSignal))) return;
            int nEndDate = nEndRec;
            // Evaluation begins at whichever is later, the requested start or the warmup.
            int nCurrent2 = Math.Max(nStartRec, nWarmupDate);
            while (nCurrent2 <= nEndDate)
            {
                // Buy when the close is near the bottom of its 5-bar range and of today's bar,
                // more than 10 percent above the 200 EMA, and down at least 1.5 percent over 5
                // bars, after a recent strong 50-bar rise and a money flow peak above 60. Because
                // of the else, a bar gets at most one signal, and buy is checked first.
                if ((afLocation5DaysAgo[nCurrent2] < 0.1) && (afEMA200OverEMA[nCurrent2] > 1.1) && (afCloseOver50MaxOver10[nCurrent2] > 1.1) && (afMFIMax10[nCurrent2] > 60) && (afClose5DaysAgo[nCurrent2] < 0.985) && (afLocationToday[nCurrent2] < 0.19))
                    oSignals.AddSignal(enuSignals.enuSignalsLong, nCurrent2);
                else if ((afCloseOver50[nCurrent2] > 1.08) && (afCCI9[nCurrent2] > 105) && (afLocation10DaysAgo[nCurrent2] > 0.85) && (afMassIndex[nCurrent2] < 24.2246) && (afClosePrevious[nCurrent2] > 1.02) && (afClose5DaysAgo[nCurrent2] > 1.03) && (afSlowness3[nCurrent2] > 80))
                    oSignals.AddSignal(enuSignals.enuSignalsShort, nCurrent2);
                nCurrent2 += 1;
            }
        }
    }
}
