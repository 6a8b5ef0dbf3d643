/*
 * Turns the trend-break line into alternating long and short signals. CreateSignals and CreatePlot
 * both go through RunSignals, which builds a fresh CTBIndicator over the requested range. It then
 * compares each close with the line, and it also plots that line when called for a chart. A long
 * signal is added when the last signal was none or short and the close is above the line; a short
 * signal is added in the mirror case.
 */
using EldeLin;
using Microsoft.VisualBasic;
using Microsoft.VisualBasic.CompilerServices;
using System.Drawing;
using System;

namespace OSTrendBreak
{
    
    public class CTBRSystem : CSystemBase
    {
        
        // Methods
        public CTBRSystem()
        {
            // The single look-back parameter defaults to 3, with a range of 1 to 30 in steps of 1,
            // but its optimize flag is false.
            bool[] optimize = new bool[]
            {
                false
            };
            float[] optlow = new float[]
            {
                1f
            };
            float[] opthigh = new float[]
            {
                30f
            };
            float[] optstep = new float[]
            {
                1f
            };
            enuParamType[] parmtype = new enuParamType[]
            {
                enuParamType.enuParamTypeInteger
            };
            string[] parmNames = new string[]
            {
                "Look back Period"
            };
            this.InitializeSystem(enuSystemClass.enuSystemClassTrend);
            this.InitializeDescription("TBR system", "TBR", "The Trend Break Reversal system genrates signals, if the price is above/below the trend line determined by a specified look back period when trending down/up");
            this.InitializeDisplaySettings(1, null, new Color[]
            {
                Color.DarkRed
            }, new enuLineStyle[]
            {
                enuLineStyle.enuLineStyleSolid
            }, null);
            float[] parmDefault = new float[]
            {
                3f
            };
            this.InitializeParameters(1, parmNames, parmtype, parmDefault);
            this.InitializeOptimization(optlow, opthigh, optstep, optimize);
        }

        public override int WarmupPeriod(ref float[] afMaxParm)
        {
            // The host needs as many warm-up bars as the largest look-back, rounded to an integer.
            return checked((int)Math.Round(afMaxParm[0]));
        }

        public override void CreateSignals(int lStartRec, int lEndRec, CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators)
        {
            // The end is inclusive, so records 100 to 199 are passed as 100 records.
            this.RunSignals(lStartRec, checked(lEndRec - lStartRec + 1), oDP, oSignals, oIndicators, null, false);
        }
        
        public override void CreatePlot(CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators, CSystemPlotBase oPlot)
        {
            this.RunSignals(0, oDP.NumRec, oDP, oSignals, oIndicators, oPlot, true);
        }
        
        private void RunSignals(int lStartRec, int lNumRec, INSDP oDP, IOTSignals oSignals, INSIndicatorLib oIndicators, IOTSystemPlot oPlot, bool bPlot)
        {

            float[] afTBi = null;
            CTBIndicator indicator;
            checked
            {
                // A look-back equal to or greater than the record count leaves no bar after the
                // seed, so nothing is signalled.
                if ((double)mafParamValue[0] >= lNumRec)
                {
                    return;
                }
                int lStart = lStartRec + (int)Math.Round(mafParamValue[0]);
                int lEnd = lStartRec + lNumRec - 1;
                // indTBIndicator takes the data provider by ref as CNSDPBase, so a local of that
                // type is passed and then assigned back to oDP.
                CNSDPBase oDpT = (CNSDPBase)oDP;
                indicator = new CTBIndicator();
                if (!indicator.indTBIndicator(lStartRec, lNumRec, ref oDpT, (int)Math.Round(mafParamValue[0]), ref afTBi))
                {
                    return;
                }
                oDP = oDpT;
                for (int lRec = lStart; lRec <= lEnd; lRec++)
                {
                    // LastSignal is read once per bar, before either add. A close cannot be both
                    // above and below the line, so at most one signal is added per bar, and a
                    // close equal to the line adds none.
                    enuSignals signal = ((IOTSignalsEx)oSignals).LastSignal;
                    if (((signal == enuSignals.enuSignalsNone) | (signal == enuSignals.enuSignalsShort)) && oDP.get_Close(lRec) > afTBi[lRec])
                    {
                        checked
                        {
                            oSignals.AddSignal(enuSignals.enuSignalsLong, lRec);
                        }
                    }
                    if (((signal == enuSignals.enuSignalsNone) | (signal == enuSignals.enuSignalsLong)) && oDP.get_Close(lRec) < afTBi[lRec])
                    {
                        checked
                        {
                            oSignals.AddSignal(enuSignals.enuSignalsShort, lRec);
                        }
                    }
                }
                if (bPlot)
                {
                    // The line has a value at lStart - 1 as its seed, but plotting starts at
                    // lStart, and the width is fixed at 1.
                    oPlot.PlotPriceIndicator(lStart, lEnd, ref afTBi, manLineColor[0], manLineStyle[0], 1);
                }
            }
        }
    }
}
