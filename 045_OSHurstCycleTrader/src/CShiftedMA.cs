/*
 * Builds a two-line price envelope from a moving average of closes that is shifted back by a
 * percentage of its period and widened by a multiple of ATR, then extends it with quadratic
 * curves. The constructor registers the six parameters and two display lines with the
 * CIndicatorBase helpers. Plot asks GetEntryFilterData for both arrays and draws them across all
 * bars. GetEntryFilterData picks CalculateShiftedMA when the Show Projection parameter is zero and
 * CalculateBands otherwise, and CalculateBands starts from CalculateShiftedMA's output. Both
 * fitters take the newest shifted bar plus two bars where a band lies nearest the open/close
 * midpoint, and solve for a quadratic through them with modPatternUtils.Cramer. They then evaluate
 * that quadratic beyond the newest anchor.
 */
namespace OSHurstCycleTrader
{
    using Microsoft.VisualBasic;

    using EldeLin;
    using OSTLBSystems;

    using System;
    using System.Diagnostics;
    using System.Drawing;
    using System.Linq;

    /// <summary>
    /// Parameter indices used throughout: 0 periods, 1 shift percent, 2 ATR multiplier shown as
    /// Offset, 3 interpolation bars, 4 moving-average type, 5 projection switch.
    /// </summary>
    public class CShiftedMA : CIndicatorBase
    {
        /// <summary>
        /// These integers are what parameter 4 stores; they match the order of asCmbDPList and
        /// aiCmbDPValueList in the constructor, and CalculateShiftedMA switches on them after
        /// rounding.
        /// </summary>
        public enum enuMAType : int
            {
            enuExponential = 0,
            enuSimple = 1,
            enuTriangular = 2,
            enuWeighted = 3,
            enuZeroLagExponential = 4
        }

        /// <summary>
        /// Every parameter array below is index-aligned with asParamDesc, so adding or reordering a
        /// parameter means editing each array at the same position; only index 4 carries a combo
        /// list.
        /// </summary>
        public CShiftedMA() : base()
        {
            bool[] abNoOpt;
            bool[] abNoMin;

            float[] afOptStep;
            float[] afOptMax;
            float[] afOptMin;
            float[] afMax;
            float[] afMin;
            float[] afDefault;

            int[] aiDPDecimals;

            int[][] aryCmbDPValueList;
            string[][] aryCmbDPList;

            string[] asID;
            string sName = "Shifted Moving Average Envelope";
            Color[] alLineColor;
            enuLineStyle[] aiLineStyle;
            short[] aiLineWidth;

            string[] asParamDesc;
            string[] asCmbDPList;

            int[] aiCmbDPValueList;
            enuParamType[] aiParamType;

            // The upper and lower lines travel in two separate arrays, matching the flag
            // GetEntryFilterData reports.
            SeparateArrays = true;
            InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceEnvelope);
            asID = new string[] { "Upper Shifted Moving Average", "Lower Shifted Moving Average" };
            alLineColor = new Color[] { Color.Blue, Color.Blue };
            aiLineStyle = new enuLineStyle[] { enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid };
            aiLineWidth = new short[] { 1, 1 };
            InitializeDescription(sName, "MAS", sName);
            InitializeDisplaySettings(asID.Length, asID, alLineColor, aiLineStyle, aiLineWidth);
            asParamDesc = new string[] { "Periods", "Shift (%)", "Offset", "Interpolation Bars", "Type", "Show Projection" };
            asCmbDPList = new string[] { "Exponential", "Simple", "Triangular", "Weighted", "Zero Lag Exponential" };
            aiCmbDPValueList = new int[] { 0, 1, 2, 3, 4 };
            aiParamType = new enuParamType[] { enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeFloat, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeEnum, enuParamType.enuParamTypeBoolean };
            // Defaults give 14 periods, a 50 % shift (7 bars at 14 periods), an offset of 5 ATRs,
            // 15 interpolation bars, type 1 (Simple) and projection off.
            afDefault = new float[] { 14, 50, 5, 15, 1, 0 };
            // The boolean parameter runs from -1 to 0, so "on" is stored as -1; GetEntryFilterData
            // treats any nonzero value as on.
            afMin = new float[] { 1, 1, 0, 12, 0, -1 };
            afMax = new float[] { 100, 100, 10, 100, 4, 0 };
            afOptMin = new float[] { 1, 1, 0, 12, 0, -1 };
            afOptMax = new float[] { 100, 100, 10, 100, 4, 0 };
            afOptStep = new float[] { 1, 10, 1, 10, 1, 1 };
            abNoOpt = new bool[] { false, false, false, false, false, false };
            abNoMin = new bool[] { false, false, false, false, false, false };
            aiDPDecimals = new int[] { 0, 0, 0, 0, 5, 0 };
            aryCmbDPValueList = new int[][] { null, null, null, null, aiCmbDPValueList, null };
            aryCmbDPList = new string[][] { null, null, null, null, asCmbDPList, null };
            InitializeParameters(asParamDesc.Length, asParamDesc, aiParamType, afDefault);
            InitializeParameterDisplaySettings(afMin, afMax, abNoMin, aiDPDecimals, aryCmbDPValueList, aryCmbDPList);
            InitializeOptimization(afOptMin, afOptMax, afOptStep, abNoOpt);
        }

        /// <summary>
        /// Checks only the lower bounds of the first four parameters and leaves sErrorDescription
        /// untouched; the type and projection parameters are not checked here.
        /// </summary>
        public override bool ValidParameters(ref string sErrorDescription)
        {
            return this.get_ParameterValue(0) >= 1f & this.get_ParameterValue(1) >= 1f & this.get_ParameterValue(2) >= 0f & this.get_ParameterValue(3) >= 1f;
        }

        public override void Plot(CNSDPBase oDP, CIndicatorLibBase oIndicators, CSystemPlotExBase oPlot, CVoteLineBase oSignals)
        {
            // On success the called method replaces both arrays with new ones of length NumRec; on
            // failure nothing is plotted.
            var afArrOut = new float[oDP.NumRec];
            var afArrOut2 = new float[oDP.NumRec];
            bool bSeperateArrays = false;
            if (GetEntryFilterData(oDP, oIndicators,
                ref afArrOut, ref afArrOut2, ref bSeperateArrays))
            {
                // Both lines span bars 0 to NumRec-1 and take their colour, style and width from
                // display slots 0 and 1 set up in the constructor.
                oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, ref afArrOut, ArrLineColor[0], ArrLineStyle[0], ArrLineWidth[0]);
                oPlot.PlotPriceIndicator(0, oDP.NumRec - 1, ref afArrOut2, ArrLineColor[1], ArrLineStyle[1], ArrLineWidth[1]);
            }
        }

        public override bool GetEntryFilterData(CNSDPBase oDP, CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator, ref bool bSeperateArrays)
        {
            bSeperateArrays = true;
            // Always reports separate arrays; a zero projection parameter selects the single
            // end-of-series fit, and any other value selects the per-bar fit in CalculateBands.
            return this.get_ParameterValue(5) == 0 ? CalculateShiftedMA(oDP, oIndicators, ref afLongIndicator, ref afShortIndicator) : CalculateBands(oDP, oIndicators, ref afLongIndicator, ref afShortIndicator);
        }

        /// <summary>
        /// Returns false without touching the caller's arrays when the sizes don't fit; otherwise
        /// fills every bar, with the shifted band for 0 to N-1-s and a quadratic projection for the
        /// last s bars.
        /// </summary>
        public bool CalculateShiftedMA(CNSDPBase oDP, CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator)
        {
            float fUpA = 0;
            float fUpB = 0;
            float fUpC = 0;
            float fDnA = 0;
            float fDnB = 0;
            float fDnC = 0;
            float fC;
            float fY;
            float fX;
            float fC2;
            float fY2;
            float fX2;
            var afMA = new float[oDP.NumRec];
            var afOpen = new float[oDP.NumRec];
            var afClose = new float[oDP.NumRec];
            var afDistA = new float[oDP.NumRec];
            var afDistB = new float[oDP.NumRec];
            bool bCramerUp;
            bool bCramerDn;
            float fMinA;
            float fMinB;

            int i,
                 j;
            int nLoopStart;
            int nLoopEnd;
            // The shift is a percentage of the MA period rounded to whole bars, e.g. 50 % of 14
            // gives 7; Math.Round rounds halves to even, so 50 % of 5 gives 2.
            var nMAPeriods = (int)Math.Round(this.get_ParameterValue(0));
            // The Offset parameter multiplies ATREx over nMAPeriods bars rather than acting as a
            // fixed price distance.
            float fAtrs = this.get_ParameterValue(2);
            var nShiftPeriods = (int)Math.Round(this.get_ParameterValue(1) / 100.0f * nMAPeriods);
            var nInterpolPeriods = (int)Math.Round(this.get_ParameterValue(3));
            int nTestPrjMA1Low;
            int nTestPrjMA2High;
            int nTestPrjMA3End;
            // Needs more than interpolation+shift bars, e.g. at least 23 with the defaults, so the
            // search windows below stay inside the arrays.
            if (nShiftPeriods < 1 | nInterpolPeriods < 1 | nMAPeriods < 1 | oDP.NumRec <= nInterpolPeriods + nShiftPeriods)
            {
                return false;
            }
            else
            {
                afLongIndicator = new float[oDP.NumRec];
                afShortIndicator = new float[oDP.NumRec];
                // Parameter 4 is rounded and matched against enuMAType; an unknown value asserts
                // in debug builds and leaves afMA all zeros.
                switch ((int)Math.Round(this.get_ParameterValue(4)))
                {
                    case (int)enuMAType.enuExponential:
                        {
                            var afCloses = oDP.ArrClose();
                            oIndicators.indExpMovAvg(0, oDP.NumRec, ref afCloses, nMAPeriods, ref afMA);
                            break;
                        }

                    case (int)enuMAType.enuSimple:
                        {
                            var afCloses = oDP.ArrClose();
                            oIndicators.indSimpleMovAvg(0, oDP.NumRec, ref afCloses, nMAPeriods, ref afMA);
                            break;
                        }

                    case (int)enuMAType.enuTriangular:
                        {
                            var afCloses = oDP.ArrClose();
                            oIndicators.indTriangularMovingAverage(0, oDP.NumRec, ref afCloses, nMAPeriods, ref afMA);
                            break;
                        }

                    case (int)enuMAType.enuWeighted:
                        {
                            var afCloses = oDP.ArrClose();
                            oIndicators.indWeightedMovAvg(0, oDP.NumRec, ref afCloses, nMAPeriods, ref afMA);
                            break;
                        }

                    case (int)enuMAType.enuZeroLagExponential:
                        {
                            var afCloses = oDP.ArrClose();
                            oIndicators.indZeroLagExponentialMovingAverage(0, oDP.NumRec, ref afCloses, nMAPeriods, ref afMA);
                            break;
                        }

                    default:
                        {
                            Debug.Assert(false);
                            break;
                        }
                }

                nLoopStart = 0;
                nLoopEnd = oDP.NumRec - 1;
                i = nLoopStart;
                // Shifts the band left: index i-s takes the MA and ATR of bar i, so each band
                // value sits s bars before the data it came from, and the last s entries stay zero
                // until the projection loop fills them.
                while (i <= nLoopEnd)
                {
                    if (i >= nShiftPeriods)
                    {
                        afLongIndicator[i - nShiftPeriods] = afMA[i] + oDP.get_ATREx(i, nMAPeriods) * fAtrs;
                        afShortIndicator[i - nShiftPeriods] = afMA[i] - oDP.get_ATREx(i, nMAPeriods) * fAtrs;
                    }

                    // afClose and afOpen both hold the same open/close midpoint, so the upper and
                    // lower distances below are measured from one reference price.
                    afClose[i] = (float)((double)(oDP.get_Open(i) + oDP.get_Close(i)) / 2.0f);
                    afOpen[i] = (float)((double)(oDP.get_Open(i) + oDP.get_Close(i)) / 2.0f);
                    i = i + 1;
                }

                nLoopStart = 0;
                nLoopEnd = oDP.NumRec - 1 - nShiftPeriods;
                i = nLoopStart;
                // Distances are taken only over the filled part of the band, not the still-empty
                // last s bars.
                while (i <= nLoopEnd)
                {
                    afDistA[i] = Math.Abs(afLongIndicator[i] - afClose[i]);
                    afDistB[i] = Math.Abs(afOpen[i] - afShortIndicator[i]);
                    i = i + 1;
                }

                // Default anchors, e.g. with 100 bars, shift 7 and 15 interpolation bars, are 77,
                // 78 and 92; 92 is the last bar with a shifted value, and that third anchor is
                // never moved.
                nTestPrjMA1Low = oDP.NumRec - 1 - nShiftPeriods - nInterpolPeriods;
                nTestPrjMA2High = oDP.NumRec - nShiftPeriods - nInterpolPeriods;
                nTestPrjMA3End = oDP.NumRec - 1 - nShiftPeriods;
                int nShortPrjMA1Low = nTestPrjMA1Low;
                int nShortPrjMA2High = nTestPrjMA2High;
                int nShortPrjMA3End = nTestPrjMA3End;

                // First search: starting from the distance at index 78 in that example, it scans
                // 77 to 91 and moves the second anchor to each strictly smaller distance, ending
                // on the bar where the band comes closest to the midpoint.
                fMinA = afDistA[oDP.NumRec - nInterpolPeriods - nShiftPeriods];
                fMinB = afDistB[oDP.NumRec - nInterpolPeriods - nShiftPeriods];

                nLoopStart = oDP.NumRec - 1 - nInterpolPeriods - nShiftPeriods;
                nLoopEnd = oDP.NumRec - 1 - nShiftPeriods - 1;
                i = nLoopStart;
                while (i <= nLoopEnd)
                {
                    if (afDistA[i] < fMinA)
                    {
                        nTestPrjMA2High = i;
                        fMinA = afDistA[i];
                    }

                    if (afDistB[i] < fMinB)
                    {
                        nShortPrjMA2High = i;
                        fMinB = afDistB[i];
                    }

                    i = i + 1;
                }

                // The second search covers the same window but starts from the distance one bar
                // later (79 in the example) and skips the second anchor, so the first anchor
                // becomes the next-closest bar, or stays at its default if none beats that start.
                fMinA = afDistA[oDP.NumRec - nShiftPeriods - nInterpolPeriods + 1];
                fMinB = afDistB[oDP.NumRec - nShiftPeriods - nInterpolPeriods + 1];

                nLoopStart = oDP.NumRec - 1 - nInterpolPeriods - nShiftPeriods;
                nLoopEnd = oDP.NumRec - 1 - nShiftPeriods - 1;
                i = nLoopStart;
                while (i <= nLoopEnd)
                {
                    if ((afDistA[i] < fMinA) & (i != nTestPrjMA2High))
                    {
                        nTestPrjMA1Low = i;
                        fMinA = afDistA[i];
                    }

                    if ((afDistB[i] < fMinB) & (i != nShortPrjMA2High))
                    {
                        nShortPrjMA1Low = i;
                        fMinB = afDistB[i];
                    }

                    i = i + 1;
                }

                // Band values at the three anchors are the y values, and the anchor indices
                // themselves serve as x.
                fC = afLongIndicator[nTestPrjMA1Low];
                fY = afLongIndicator[nTestPrjMA2High];
                fX = afLongIndicator[nTestPrjMA3End];
                fC2 = afShortIndicator[nShortPrjMA1Low];
                fY2 = afShortIndicator[nShortPrjMA2High];
                fX2 = afShortIndicator[nShortPrjMA3End];

                // Each row (x², x, 1) is passed with its band value to modPatternUtils.Cramer; its
                // three outputs are used below as a, b and c of a·x²+b·x+c, and its result flags
                // whether a solution came back.
                bCramerUp = modPatternUtils.Cramer((float)Math.Pow(nTestPrjMA1Low, 2.0f), nTestPrjMA1Low, 1, (float)Math.Pow(nTestPrjMA2High, 2.0f), nTestPrjMA2High, 1, (float)Math.Pow(nTestPrjMA3End, 2.0f), nTestPrjMA3End, 1, fC, fY, fX, ref fUpA, ref fUpB, ref fUpC);
                bCramerDn = modPatternUtils.Cramer((float)Math.Pow(nShortPrjMA1Low, 2.0f), nShortPrjMA1Low, 1, (float)Math.Pow(nShortPrjMA2High, 2.0f), nShortPrjMA2High, 1, (float)Math.Pow(nShortPrjMA3End, 2.0f), nShortPrjMA3End, 1, fC2, fY2, fX2, ref fDnA, ref fDnB, ref fDnC);

                // If one band's fit fails, it borrows the other band's coefficients; the upper
                // copy runs first, so when only the lower fails it receives the upper's own
                // solution.
                if (!bCramerUp)
                {
                    fUpA = fDnA;
                    fUpB = fDnB;
                    fUpC = fDnC;
                }

                if (!bCramerDn)
                {
                    fDnA = fUpA;
                    fDnB = fUpB;
                    fDnC = fUpC;
                }

                // make projection an extrapolation since it does not always forward project
                nLoopStart = oDP.NumRec - nShiftPeriods;
                nLoopEnd = oDP.NumRec - 1;
                j = nLoopStart;
                // Fills the last s bars, which the shift left empty, by evaluating each quadratic
                // at the bar index j.
                while (j <= nLoopEnd)
                {
                    afLongIndicator[j] = (float)(fUpA * Math.Pow(j, 2.0f) + fUpB * j + fUpC);
                    afShortIndicator[j] = (float)(fDnA * Math.Pow(j, 2.0f) + fDnB * j + fDnC);

                    // If the projected upper falls below the lower plus one full offset width,
                    // including when the curves cross, both are re-centred on their midpoint
                    // exactly that width apart; e.g. upper 101, lower 100 and width 4 give 102.5
                    // and 98.5.
                    if (afLongIndicator[j] < afShortIndicator[j] + oDP.get_ATREx(j, nMAPeriods) * fAtrs)
                    {
                        var fMid = (afLongIndicator[j] + afShortIndicator[j]) / 2.0f;
                        afLongIndicator[j] = fMid + oDP.get_ATREx(j, nMAPeriods) * fAtrs / 2.0f;
                        afShortIndicator[j] = fMid - oDP.get_ATREx(j, nMAPeriods) * fAtrs / 2.0f;
                    }

                    j = j + 1;
                }

                return true;
            }
        }

        /// <summary>
        /// A walk-forward version of the same fit: for every bar i it repeats the anchor search on
        /// a window ending s bars back and projects that curve to i, giving one value per bar
        /// instead of one curve at the end.
        /// </summary>
        public bool CalculateBands(CNSDPBase oDP, CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator)
        {
            bool bResult = false;
            var afShiftedUpper = new float[oDP.NumRec];
            var afShiftedLower = new float[oDP.NumRec];
            var afDistA = new float[oDP.NumRec];
            var afDistB = new float[oDP.NumRec];
            bool bCramerUp;
            bool bCramerDn;
            float fUpA = 0;
            float fUpB = 0;
            float fUpC = 0;
            float fDnA = 0;
            float fDnB = 0;
            float fDnC = 0;
            float fMinA;
            float fMinB;
            float fC;
            float fY;
            float fX;
            float fC2;
            float fY2;
            float fX2;
            int i;
            int j;
            int nEnd;
            int nInnerEnd;
            int nUp1;
            int nUp2;
            int nUp3;
            int nDn1;
            int nDn2;
            int nDn3;
            // Recomputes the same parameter values as CalculateShiftedMA, so the index arithmetic
            // here lines up with the shifted arrays it returns.
            var nMAPeriods = (int)Math.Round(this.get_ParameterValue(0));
            float fAtrs = this.get_ParameterValue(2);
            var nShiftPeriods = (int)Math.Round(this.get_ParameterValue(1) / 100.0f * nMAPeriods);
            var nInterpolPeriods = (int)Math.Round(this.get_ParameterValue(3));

            // Failure there (too few bars or a non-positive size) returns false and leaves the
            // caller's arrays as they were.
            if (!CalculateShiftedMA(oDP, oIndicators, ref afShiftedUpper, ref afShiftedLower))
            {
                bResult = false;
            }
            else
            {
                afLongIndicator = new float[oDP.NumRec];
                afShortIndicator = new float[oDP.NumRec];
                // Distances cover only indices whose shifted values come from real bars, not the
                // projected tail.
                nEnd = oDP.NumRec - 1 - nShiftPeriods;
                for (i = 0; i <= nEnd; i++)
                {
                    afDistA[i] = Math.Abs(afShiftedUpper[i] - (float)((double)(oDP.get_Open(i) + oDP.get_Close(i)) / 2.0f));
                    afDistB[i] = Math.Abs(afShiftedLower[i] - (float)((double)(oDP.get_Open(i) + oDP.get_Close(i)) / 2.0f));
                }

                nEnd = oDP.NumRec - 1;
                // Bars before s+p stay zero in both outputs, because the window would otherwise
                // start below index 0.
                for (i = nShiftPeriods + nInterpolPeriods; i <= nEnd; i++)
                {
                    // Example with i=50, s=7, p=15: the default anchors are 28, 29 and 43, the
                    // window is 28 to 42, and the curve is evaluated at x=50, seven bars past the
                    // last anchor.
                    nUp1 = i - nShiftPeriods - nInterpolPeriods;
                    nUp2 = i + 1 - nShiftPeriods - nInterpolPeriods;
                    nUp3 = i - nShiftPeriods;
                    nDn1 = nUp1;
                    nDn2 = nUp2;
                    nDn3 = nUp3;
                    // Same nearest-to-midpoint search as in CalculateShiftedMA, starting from the
                    // distance at the default second anchor and moving it to each strictly smaller
                    // distance.
                    fMinA = afDistA[i + 1 - nInterpolPeriods - nShiftPeriods];
                    fMinB = afDistB[i + 1 - nInterpolPeriods - nShiftPeriods];
                    nInnerEnd = i - nShiftPeriods - 1;
                    j = i - nInterpolPeriods - nShiftPeriods;
                    while (j <= nInnerEnd)
                    {
                        if (afDistA[j] < fMinA)
                        {
                            nUp2 = j;
                            fMinA = afDistA[j];
                        }

                        if (afDistB[j] < fMinB)
                        {
                            nDn2 = j;
                            fMinB = afDistB[j];
                        }

                        j = j + 1;
                    }

                    // Starts one bar later and excludes the second anchor, so the first anchor
                    // becomes the next-closest bar or keeps its default.
                    fMinA = afDistA[i + 2 - nInterpolPeriods - nShiftPeriods];
                    fMinB = afDistB[i + 2 - nInterpolPeriods - nShiftPeriods];
                    nInnerEnd = i - nShiftPeriods - 1;
                    j = i - nInterpolPeriods - nShiftPeriods;
                    while (j <= nInnerEnd)
                    {
                        if ((afDistA[j] < fMinA) & !(j == nUp2))
                        {
                            nUp1 = j;
                            fMinA = afDistA[j];
                        }

                        if ((afDistB[j] < fMinB) & !(j == nDn2))
                        {
                            nDn1 = j;
                            fMinB = afDistB[j];
                        }

                        j = j + 1;
                    }

                    // The third anchor i-s is the newest shifted value, which CalculateShiftedMA
                    // took from the moving average and ATR at index i.
                    fC = afShiftedUpper[nUp1];
                    fY = afShiftedUpper[nUp2];
                    fX = afShiftedUpper[nUp3];
                    fC2 = afShiftedLower[nDn1];
                    fY2 = afShiftedLower[nDn2];
                    fX2 = afShiftedLower[nDn3];
                    bCramerUp = modPatternUtils.Cramer((float)Math.Pow(nUp1, 2.0f), nUp1, 1, (float)Math.Pow(nUp2, 2.0f), nUp2, 1, (float)Math.Pow(nUp3, 2.0f), nUp3, 1, fC, fY, fX, ref fUpA, ref fUpB, ref fUpC);
                    bCramerDn = modPatternUtils.Cramer((float)Math.Pow(nDn1, 2.0f), nDn1, 1, (float)Math.Pow(nDn2, 2.0f), nDn2, 1, (float)Math.Pow(nDn3, 2.0f), nDn3, 1, fC2, fY2, fX2, ref fDnA, ref fDnB, ref fDnC);
                    // The same fallback as the end-of-series fit: a failed side takes the other
                    // side's coefficients, upper first.
                    if (!bCramerUp)
                    {
                        fUpA = fDnA;
                        fUpB = fDnB;
                        fUpC = fDnC;
                    }

                    if (!bCramerDn)
                    {
                        fDnA = fUpA;
                        fDnB = fUpB;
                        fDnC = fUpC;
                    }

                    // Evaluating at i rather than at the last anchor extends the fit forward by s
                    // bars.
                    afLongIndicator[i] = (float)(fUpA * Math.Pow(i, 2.0f) + fUpB * i + fUpC);
                    afShortIndicator[i] = (float)(fDnA * Math.Pow(i, 2.0f) + fDnB * i + fDnC);
                    // A fit that yields NaN or infinity falls back to the bar's High plus, or Low
                    // minus, the ATR offset.
                    if (float.IsNaN(afLongIndicator[i]) | float.IsInfinity(afLongIndicator[i]))
                    {
                        afLongIndicator[i] = oDP.get_High(i) + oDP.get_ATREx(i, nMAPeriods) * fAtrs;
                    }

                    if (float.IsNaN(afShortIndicator[i]) | float.IsInfinity(afShortIndicator[i]))
                    {
                        afShortIndicator[i] = oDP.get_Low(i) - oDP.get_ATREx(i, nMAPeriods) * fAtrs;
                    }

                    // Clamps the upper line to at least the bar's Low and the lower line to at
                    // most its High, so neither line lies wholly past the bar on its opposite
                    // side.
                    afLongIndicator[i] = Math.Max(oDP.get_Low(i), afLongIndicator[i]);
                    afShortIndicator[i] = Math.Min(oDP.get_High(i), afShortIndicator[i]);
                }

                bResult = true;
            }

            return bResult;
        }
    }
}
