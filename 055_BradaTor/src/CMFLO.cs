/*
 * Produces a single-line, volume-based indicator whose value at each record is the exponential
 * moving average of close multiplied by the exponential moving average of volume. Both averages
 * use the same Periods parameter. The constructor registers that parameter and the display line
 * with the base class. GetEntryFilterData computes the series, and Plot draws it only when that
 * computation succeeds.
 */
using System;
using System.Drawing;
namespace BradaTor
{
    // Type: Indicator   
	public sealed class CMFLO : EldeLin.CIndicatorBase
	{
		#region "Constants, Variables, Enums"
		#endregion


		#region "Constructor, Initalization"
		/// <summary>
		/// Registers one Periods parameter that defaults to 14. Optimization runs from 5 to 50 in
		/// steps of 4, with its flag off, and the display range goes up to 300 in steps of 1.
		/// </summary>
		public CMFLO()
		{
			float[] afParamValue = { 14f };
			float[] afParamOptInc = { 4f };
			float[] afParamOptMax = { 50f };
			float[] afParamOptMin = { 5f };
			bool[] abParamOptFlag = { false };
            string[] astrDispNames = { "Money Flow" };
            Color[] aManDefColors = { Color.Orange };
            EldeLin.enuParamType[] aenuParameterTypes = { EldeLin.enuParamType.enuParamTypePeriod };
			string[] astrParameterNames = { "Periods" };
			float[] afParamDisplayInc = { 1f };
			float[] afParamDisplayMax = { 300f };

			InitializeIndicator(EldeLin.enuIndicatorType.enuIndicatorTypeVolumeBased);

			InitializeDescription("MFLO", "MFLO", "");

			InitializeDisplaySettings(1, astrDispNames, aManDefColors);
			InitializeParameters(1, astrParameterNames, aenuParameterTypes, afParamValue);
			InitializeParameterDisplaySettings(afParamDisplayInc, afParamDisplayMax, null, null, null, null);
			InitializeOptimization(afParamOptInc, afParamOptMax, afParamOptMin, abParamOptFlag);
		}
		#endregion


		#region "File Parameters"
		#endregion


		#region "Public Methods"

		public override void Plot(EldeLin.CNSDPBase oDP, EldeLin.CIndicatorLibBase oIndicators, 
            EldeLin.CSystemPlotExBase oPlot, EldeLin.CVoteLineBase oSignals)
		{
            bool bIndicatorSeperateArrays = false;
            float[] afLongIndicator = { }, afShortIndicator = { };

			// If the series cannot be computed, nothing is drawn. The long and short outputs are
			// the same array, so the short reference fills the remaining plot and scaling
			// arguments.
			if (GetEntryFilterData(oDP, oIndicators, ref afLongIndicator, ref afShortIndicator,
                ref bIndicatorSeperateArrays) == false) return;

            oPlot.PlotFullIndicator(0, oDP.NumRec - 1, ref afLongIndicator,
                manLineColor[0], manLineStyle[0], manLineWidth[0], ref afShortIndicator, ref afShortIndicator);
            oPlot.PlotFullScaleAuto(ref afShortIndicator, ref afShortIndicator);
		}

		public override bool ValidParameters(ref string sErrorDescription)
		{
			if (mafParamValue[0] < 1)
			{
                sErrorDescription = "Periods cannot be less than one (1).";
				return false;
			}
			return true;
		}


		public override bool GetEntryFilterData(EldeLin.CNSDPBase oDP, EldeLin.CIndicatorLibBase oIndicators,
            ref float[] afLongIndicator, ref float[] afShortIndicator, ref bool bSeperateArrays)
		{
            float[] aExpMovAvgClose = { }, aExpMovAvgVolume = { }, aData;
            int cnt;

			// MFLO is the product of the Exponential Moving Average of Close and the
			// Exponential Moving Average of Volume.

            aData = oDP.ArrClose();
            // The period is rounded to the nearest integer, so 14.4 becomes 14. If either moving
            // average fails, the method returns false before either output array is assigned.
            if (oIndicators.indExpMovAvg(0, oDP.NumRec, ref aData, (int)Math.Round(mafParamValue[0]), ref aExpMovAvgClose) == false)
                return false;
            aData = oDP.ArrVolume();
            if (oIndicators.indExpMovAvg(0, oDP.NumRec, ref aData, (int)Math.Round(mafParamValue[0]), ref aExpMovAvgVolume) == false)
                return false;

            afLongIndicator = new float[oDP.NumRec - 1 + 1];
            // Writes one value per record, which assumes both averages hold at least NumRec
            // entries. For example, a close average of 50 and a volume average of 1,000 give
            // 50,000.
            for (cnt = 0; cnt <= oDP.NumRec - 1; cnt++)
                afLongIndicator[cnt] = aExpMovAvgClose[cnt] * aExpMovAvgVolume[cnt];

            // Both outputs point to one array, which is why bSeperateArrays is reported as false.
            afShortIndicator = afLongIndicator;
            bSeperateArrays = false;
		    return true;
		}

		#endregion


	}

}
