/*
 * Computes a trend-break line over price bars and feeds it to the host for plotting and as
 * entry-filter data. indTBIndicator first copies highs, lows and opens and folds each inside bar
 * into the bar before it. It then walks forward from the seed bar: a close below the previous line
 * value moves the line to OphfX, and a close above it moves the line to OplfX. OplfX and OphfX
 * take the lowest or highest adjusted open from Lowest and Highest, and they use the fields that
 * indTBIndicator fills. So those helpers are only valid during or after an indTBIndicator call.
 */
using EldeLin;
using System;
using System.Drawing;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;

namespace OSTrendBreak
{
    
    public class CTBIndicator : CIndicatorBase
    {
        
        /// <summary>
        /// First record of the computed range (lStartRec + periods); Lowest and Highest never step
        /// back past it.
        /// </summary>
        private int mlStart;
        /// <summary>
        /// Per-record lower and upper candidate lines, indexed by absolute record number and
        /// rebuilt on each indTBIndicator call.
        /// </summary>
        private float[] maOplfX;
        private float[] maOphfX;
        private float[] mfHigh;
        private float[] mfLow;
        private float[] mfClose;
        private float[] mfOpen;

        // Methods
        
        public CTBIndicator()
        {
            // One integer parameter, Periods, defaults to 10 and is optimized from 1 to 100 in
            // steps of 1.
            bool[] optimize = new bool[] { true };
            float[] optlow = new float[] { 1f };
            float[] opthigh = new float[] { 100f };
            float[] optstep = new float[] { 1f };
            enuParamType[] parmtype = new enuParamType[] { enuParamType.enuParamTypeInteger };
            string[] parmNames = new string[] { "Periods" };
            this.InitializeIndicator(enuIndicatorType.enuIndicatorTypePriceBased);
            this.InitializeDescription("TB Indicator", "TB", string.Empty);
            this.InitializeDisplaySettings(1);
            float[] parmDefault = new float[] { 10f };
            this.InitializeParameters(1, parmNames, parmtype, parmDefault);
            float[] opendefault  = new float[] { 1f };
            float[] closedefault = new float[] { 100f };
            this.InitializeParameterDisplaySettings(opendefault, closedefault, null, null, null, null);
            this.InitializeOptimization(optlow, opthigh, optstep, optimize);
        }

        public override bool ValidParameters(ref string sErrorDescription)
        {
            // Periods below 1 would leave no seed bar, so it is rejected before any computation.
            if (mafParamValue[0] >= 1f)
            {
                return true;
            }
            else
            {
                sErrorDescription = "Periods cannot be less than one.";
                return false;
            }
        }

        public override void Plot(CNSDPBase oDP, CIndicatorLibBase oIndicators, CSystemPlotExBase oPlot, CVoteLineBase oSignals)
        {
            float[] afTB = null;

            if (oDP.NumRec <= 0)
            {
                return;
            }
            // With fewer records than Periods, the seed bar at index Periods - 1 would not exist.
            if (oDP.NumRec < mafParamValue[0])
            {
                return;
            }
            if (indTBIndicator(0, oDP.NumRec, ref oDP, checked((int)Math.Round(mafParamValue[0])), ref afTB))
            {
                // The seed sits at index Periods - 1, so plotting starts there; with Periods 10
                // and 50 records it covers 9 to 49.
                int nStartRec = checked((int)Math.Round(mafParamValue[0]) - 1);
                int nEndRec = checked(oDP.NumRec - 1);
                oPlot.PlotPriceIndicator(nStartRec, nEndRec, ref afTB, manLineColor[0], manLineStyle[0], manLineWidth[0]);
            }
        }

        public override bool GetEntryFilterData(CNSDPBase oDP, CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator, ref bool bSeperateArrays)
        {
            bool bResult;
            if (oDP.NumRec <= 0)
            {
                bResult = false;
            }
            else if (oDP.NumRec < mafParamValue[0])
            {
                bResult = false;
            }
            else
            {
                bResult = this.indTBIndicator(0, oDP.NumRec, ref oDP, checked((int)Math.Round(mafParamValue[0])), ref afLongIndicator);
                // One line serves both directions, so the short array is a copy of the long one
                // and bSeperateArrays is false.
                afShortIndicator = (float[])afLongIndicator.Clone();
                bSeperateArrays = false;
            }
            
            return bResult;
        }
        
        public bool indTBIndicator(int lStartRec, int lNumRec, ref CNSDPBase oDP, int lPeriods, ref float[] afIndicator)
        {
            bool bResult;
            int lEnd;
            checked
            {
                // Arrays are sized to lEnd + 1 so that they can be indexed by absolute record
                // number even when lStartRec is above 0.
                int lStart = lStartRec + lPeriods;
                lEnd = lStartRec + lNumRec - 1;
                afIndicator = new float[lEnd + 1];
                maOplfX = new float[lEnd + 1];
                maOphfX = new float[lEnd + 1];
                int j;
                if (lPeriods <= 0) return false;
                mlStart = lStart;
                // Seeds the line at the bar before lStart with that bar's open, and the candidate
                // lines with its low and high; every later value builds on these.
                afIndicator[lStart - 1] = oDP.get_Open(lStart - 1);
                maOplfX[lStart - 1] = oDP.get_Low(lStart - 1);
                maOphfX[lStart - 1] = oDP.get_High(lStart - 1);
                mfHigh = (float[])oDP.ArrHigh().Clone();
                mfLow = (float[])oDP.ArrLow().Clone();
                mfClose = oDP.ArrClose();
                mfOpen = (float[])oDP.ArrOpen().Clone();
                // The adjustment runs in increasing order, so a run of inside bars compares
                // against, and inherits, the already adjusted outer bar.
                for (int i = lStart + 1; i <= lEnd; i = checked(i + 1))
                {
                    bool bInside;
                    if (i == mlStart)
                    {
                        bInside = false;
                    }
                    else
                    {
                        // Bar i is inside when its high is not above the previous adjusted high
                        // and its low is not below the previous adjusted low.
                        bInside = mfHigh[i] <= mfHigh[checked(i - 1)] && mfLow[i] >= mfLow[checked(i - 1)];
                    }
                    if (bInside)
                    {
                        mfHigh[i] = mfHigh[checked(i - 1)];
                        mfLow[i] = mfLow[checked(i - 1)];
                        // This writes into copies of the bars' highs, lows and opens, so the
                        // host's bars stay as they are. Lowest and Highest read these adjusted
                        // values.
                        mfOpen[i] = mfOpen[checked(i - 1)];
                    }
                }
                for (j = lStart; j <= lEnd; j = checked(j + 1))
                {
                    maOplfX[j] = OplfX(j, lPeriods);
                    maOphfX[j] = OphfX(j, lPeriods);
                    // Example: the previous line is 100. A close of 98 puts the line at the upper
                    // candidate, a close of 102 puts it at the lower candidate, and a close of
                    // exactly 100 keeps it at 100.
                    if (oDP.get_Close(j) < afIndicator[checked(j - 1)])
                    {
                        afIndicator[j] = maOphfX[j];
                    }
                    else if (oDP.get_Close(j) > afIndicator[checked(j - 1)])
                    {
                        afIndicator[j] = maOplfX[j];
                    }
                    else
                    {
                        afIndicator[j] = afIndicator[checked(j - 1)];
                    }
                }
                bResult = true;
            }
            return bResult;
        }
        
        /// <summary>
        /// Lower candidate: the new lowest open is used unless it is below the last candidate while
        /// the close is still above that last candidate. For example, last 95, lowest 93 and close
        /// 97 give 95.
        /// </summary>
        private float OplfX(int lRec, int nLookBack)
        {
            float fCurrent = this.Lowest(lRec, nLookBack);
            checked
            {
                float fLast = maOplfX[lRec - 1];
                if (fCurrent < fLast && mfClose[lRec] > fLast)
                {
                    return maOplfX[lRec - 1];
                }
                else
                {
                    return fCurrent;
                }
            }
        }
        
        /// <summary>
        /// Upper candidate, the mirror of OplfX. For example, last 105, highest 107 and close 103
        /// give 105.
        /// </summary>
        private float OphfX(int lRec, int nLookBack)
        {
            float fCurrent = this.Highest(lRec, nLookBack);
            checked
            {
                float fLast = maOphfX[lRec - 1];
                if (fCurrent > fLast && mfClose[lRec] < fLast)
                {
                    return maOphfX[lRec - 1];
                }
                else
                {
                    return fCurrent;
                }
            }
        }
        
        /// <summary>
        /// Scans back from lRec over adjusted opens and stops once nLookBack bars with a higher
        /// adjusted high than their predecessor have been counted, or once it reaches mlStart. A
        /// lookback can therefore cover more than nLookBack bars.
        /// </summary>
        private float Lowest(int lRec, int nLookBack)
        {
            int nCount = 0;
            float fLowest = 3.402823E+38F;
            checked
            {
                while (lRec > mlStart & nCount < nLookBack)
                {
                    if (mfHigh[lRec] > mfHigh[lRec - 1])
                    {
                        nCount++;
                    }
                    float fCur = mfOpen[lRec];
                    if (fCur < fLowest)
                    {
                        fLowest = fCur;
                    }
                    lRec--;
                }
                // The start value survives only when the loop never ran (lRec at or before
                // mlStart), so the open at mlStart is used instead.
                if (fLowest == 3.402823E+38F)
                {
                    fLowest = mfOpen[mlStart];
                }
                return fLowest;
            }
        }
        
        /// <summary>
        /// Mirrors Lowest: here bars whose adjusted low falls below the previous one are counted,
        /// and the highest adjusted open is kept.
        /// </summary>
        private float Highest(int lRec, int nLookBack)
        {
            int nCount = 0;
            float fHighest = 0f;
            checked
            {
                while (lRec > mlStart & nCount < nLookBack)
                {
                    if (mfLow[lRec] < mfLow[lRec - 1])
                    {
                        nCount++;
                    }
                    float fCur = mfOpen[lRec];
                    if (fCur > fHighest)
                    {
                        fHighest = fCur;
                    }
                    lRec--;
                }
                // A zero result means that no open above zero was seen, including when the loop
                // never ran, so the open at mlStart is used.
                if (fHighest == 0f)
                {
                    fHighest = mfOpen[mlStart];
                }
                return fHighest;
            }
        }
    }
}
