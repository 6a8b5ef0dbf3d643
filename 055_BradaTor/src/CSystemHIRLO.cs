/*
 * Emits pattern signals from reversal bars. A bar closing above its open after one that closed
 * below its open counts as bullish, and the mirror case counts as bearish. For each bar, the
 * system rescans a lookback window and tracks the closes of the two most recent bullish and
 * bearish reversals. It signals long when a new bullish reversal closes above the prior one and
 * short when a bearish one closes below the prior one. CreateSignals and CreatePlot both route
 * into RunSignals, with the plot path covering every record.
 */
using System.Drawing;
using System;
using EldeLin;
namespace BradaTor
{
    // Type: System  
	public class CSystemHIRLO : EldeLin.CSystemBase
	{

		#region "Constants, Variables, Enums"
		#endregion


		#region "Constructor, Initialization"
		public CSystemHIRLO()
		{
			float[] afParamValue = { 14f };
			float[] afParamOptInc = { 5f };
			float[] afParamOptMax = { 21f };
			float[] afParamOptMin = { 4f };
			bool[] abParamOptFlag = { false };
			Color[] aManDefColors = { Color.DarkGray, Color.DarkRed, Color.Purple };
			enuLineStyle[] aManDefLineStyle = { enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid };
            enuParamType[] aenuParameterTypes = { enuParamType.enuParamTypePeriod };
			string[] astrParameterNames = { "Periods" };

			string MyDescriptionLong = modLocalize.TL("HIRLO system for VelveZo.");
			float[] afParamDisplayInc = { 5f };
			float[] afParamDisplayMax = { 100f };

			InitializeSystem(EldeLin.enuSystemClass.enuSystemClassPattern);
			InitializeDescription("Top Gun Higher Low", "HIRLO", MyDescriptionLong);

			InitializeDisplaySettings(aManDefColors.Length, null, aManDefColors, aManDefLineStyle, null);
			InitializeParameters(astrParameterNames.Length, astrParameterNames, aenuParameterTypes, afParamValue);
			InitializeParameterDisplaySettings(afParamDisplayInc, afParamDisplayMax, null, null, null, null);
			InitializeOptimization(afParamOptInc, afParamOptMax, afParamOptMin, abParamOptFlag);
		}
		#endregion


		#region "Public Methods"

        public override string AdvisorText {
            get {
                return "a HIRLO signal";
            }
        }
        
        /// <summary>
        /// The warm-up equals the largest Periods value after rounding, so a maximum of 21 needs 21
        /// bars.
        /// </summary>
        public override int WarmupPeriod(ref float[] afMaxParm)
        {
            return (int)Math.Round(afMaxParm[0]);
        }

		public override bool ValidParameters(ref string sErrorDescription)
		{
			// Rounding happens before the check, so 0.5 rounds to 0 and is rejected.
			if ((int)Math.Round(mafParamValue[0]) < 1)
			{
				sErrorDescription = "Periods cannot be less than one (1).";
				return false;
			}
			return true;
        }

        public override void CreateSignals(int lStartRec, int lEndRec, EldeLin.CNSDPBase oDP, EldeLin.CSignalsBase oSignals, EldeLin.CIndicatorLibBase oIndicators)
		{
            RunSignals(lStartRec, lEndRec, oDP, oSignals, oIndicators, null, false);
		}
		public override void CreatePlot(EldeLin.CNSDPBase oDP, EldeLin.CSignalsBase oSignals, EldeLin.CIndicatorLibBase oIndicators, EldeLin.CSystemPlotBase oPlot)
		{
            RunSignals(0, oDP.NumRec - 1, oDP, oSignals, oIndicators, oPlot, true);
		}

        private void RunSignals(int nStartRec, int nEndRec, EldeLin.CNSDPBase oDP, EldeLin.CSignalsBase oSignals, EldeLin.CIndicatorLibBase oIndicators, EldeLin.CSystemPlotBase oPlot, bool bPlot)
        {
            // These trackers live outside the bar loop, so reversals recorded while scanning one
            // bar carry over into the next bar's scan.
            float fHigh = 0f, fLow = 0f, fPreviousHigh = 0f, fPreviousLow = 0f;
            float[] aO, aC;
            int cnt, i;
            int lLookBackPeriods = (Int32)Math.Round(mafParamValue[0]);

            i = nEndRec - nStartRec + 1;
            // An empty or reversed range, a lookback below one, or a negative start produces no
            // signals.
            if (i <= 0 | lLookBackPeriods < 1)
                return;
            if (nStartRec < 0)
                return;

            aC = oDP.ArrClose();
            aO = oDP.ArrOpen();

            // Starting at nStartRec + lookback + 1 keeps the earliest read, i - cnt - 1 with cnt
            // equal to the lookback, at nStartRec. With a start of 0 and a lookback of 14, the
            // first bar is 15 and the oldest index read is 0.
            for (i = nStartRec + lLookBackPeriods + 1; i <= nEndRec; i++)
            {
                // The scan runs from oldest to newest, and cnt = 0 is bar i itself. After the
                // scan, fHigh and fLow hold the closes of the last reversals assigned, and the
                // previous fields hold the values those assignments replaced.
                for (cnt = lLookBackPeriods; cnt >= 0; cnt += -1)
                {
                    if (aC[i - cnt] < aO[i - cnt] && aC[i - cnt - 1] > aO[i - cnt - 1])
                    {
                        fPreviousLow = fLow;
                        fLow = aC[i - cnt];
                    }
                    if (aC[i - cnt] > aO[i - cnt] && aC[i - cnt - 1] < aO[i - cnt - 1])
                    {
                        fPreviousHigh = fHigh;
                        fHigh = aC[i - cnt];
                    }
                }

                // Bar i was just scanned, so a bullish reversal here has already set fHigh to
                // aC[i]. For example, a prior high of 10.2 and a close of 10.5 give a long signal
                // at 10.5.
                if (aC[i] > aO[i] && aC[i - 1] < aO[i - 1])
                {
                    if (fPreviousHigh < fHigh)
                        oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsLong, i, aC[i], EldeLin.enuPCDChartZone.enuChartZoneSystemPlot);
                }
                // The mirror case applies here: a bearish reversal whose close is below the
                // previously recorded low gives a short signal at that close.
                if (aC[i] < aO[i] && aC[i - 1] > aO[i - 1])
                {
                    if (fPreviousLow > fLow)
                        oSignals.AddSignalToPlot(EldeLin.enuSignals.enuSignalsShort, i, aC[i], EldeLin.enuPCDChartZone.enuChartZoneSystemPlot);
                }
            }
        }

        #endregion

	}

}
