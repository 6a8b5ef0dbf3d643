/*
 * A two-line crossover trading system built on the FVE oscillator from
 * CFVEOscillator.indFVEOscillator. The first parameter sets the period of the fast series and the
 * second sets the period of the slow one. A long signal is added when the fast series crosses
 * above the slow one, and a short signal when it crosses below. CreateSignals and CreatePlot both
 * call RunSignals, which reads the rounded periods from mafParamValue. Only CreatePlot passes a
 * plot, so only that path draws the two series and the 50, 0 and -50 guide levels.
 */
using System;
using System.Linq;
using System.Drawing;
using Microsoft.VisualBasic;
using EldeLin;


namespace OSFVE
{
    public class CFVECSystem : CSystemBase
    {
        //***** Class Constructor *****
        public CFVECSystem()
        {
            string sDescription =   "The FVEC crossover System generates trades when the short-term FVE oscillator crosses the long-term FVE oscillator.";
        
            // Two colours and two line styles, matching the line count of 2 given to
            // InitializeDisplaySettings; RunSignals draws the fast series with display slot 0 and
            // the slow one with slot 1.
            Color[] adefColors =    { 
                                        Color.Red,
                                        Color.Blue
                                    };
            enuLineStyle[] aLineStyles = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid};

            //pArames
            string[] asParameters =     { 
                                            "FVE Short period", 
                                            "FVE Long period"
                                        };
        
            enuParamType[] aeParmTypes =  {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger};

            // In these parallel arrays, index 0 is the fast period and index 1 the slow period;
            // both are rounded to int wherever they are read.
            float[] afDefault =     {  
                                        22F,  
                                         35F
                                     };
        
            float[] afStep =        { 
                                        1,  
                                        10
                                    };
        
            float[] afMax =         {
                                        50, 
                                        50
                                    };
            float[] afMin =         {
                                        5,  
                                        5
                                     };

            bool[] abIsOptimizable =    {
                                            false,
                                            false
                                        };

            InitializeSystem(enuSystemClass.enuSystemClassOscillator);
            InitializeDescription("FVE Crossover system", "FVEC", sDescription);
            InitializeDisplaySettings(2, null, adefColors, aLineStyles, null);
            InitializeParameters(2, asParameters, aeParmTypes, afDefault);
            InitializeOptimization(afMin, afMax, afStep, abIsOptimizable);
        }
        //***** WarmupPeriod() *****
        public override int WarmupPeriod(ref float[] afMaxParm)
        {
            // The warmup is the larger of the two rounded periods, for example 22 and 35 give 35,
            // the same value RunSignals uses as its start offset.
            return Math.Max((int)Math.Round(afMaxParm[1]), (int)Math.Round(afMaxParm[0]));
        }

        //***** Property - AdvisorText *****
        public override string AdvisorText
        {
            get 
            {
                return "FVEC system";
            }
        }

        //***** CreateSignals() *****
        public override void CreateSignals(int lStartRec, int lEndRec, CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators)
        {
            //***** Calculate the indicator values.
            RunSignals(lStartRec, lEndRec - lStartRec + 1, oDP, oSignals, null, false);
        }
            
        //***** CreatePlot *****
        public override void CreatePlot(CNSDPBase oDP, CSignalsBase oSignals, CIndicatorLibBase oIndicators, CSystemPlotBase oPlot)
        {
            // Plotting covers every record from 0, and RunSignals adds signals on both paths, so
            // this call also produces signals.
            RunSignals(0, oDP.NumRec, oDP, oSignals, oPlot, true);
        }
        //***** RunSignals() *****
        private void RunSignals(int lStartRec, int lNumRec, CNSDPBase oDP, IOTSignals oSignals, IOTSystemPlot oPlot, bool bPlot)
        {
            //Declare variable
            float[] afSlow = default(float[]);
            float[] afFast = default(float[]);
            float[] afOverboughtLine;
            string[] asOverboughtLine;

            int l;
            int lStart;
            int lPeriod1 = (int)Math.Round(mafParamValue[0]);
            int lPeriod2 = (int)Math.Round(mafParamValue[1]);
            lStart = Math.Max(lPeriod2, lPeriod1);

        
            // If either period exceeds the last record index, nothing is computed; for example,
            // records 0 to 29 with a period of 35 return here.
            if (lPeriod2 > (lStartRec + lNumRec - 1) | lPeriod1 > (lStartRec + lNumRec - 1))
            {
                return;
            }

            //***** Calculate the Indicators
            CFVEOscillator.indFVEOscillator(lStartRec, lNumRec, ref oDP, lPeriod1, ref afFast);
            CFVEOscillator.indFVEOscillator(lStartRec, lNumRec, ref oDP, lPeriod2, ref afSlow);
        
            //***** Create the signals
            int lStop = lStartRec + lNumRec - 1;
            // Each test reads the bar before l, so the loop begins one bar past the larger period,
            // offset from lStartRec.
            for (l = lStartRec + lStart + 1; l <= lStop; l++)
            {
                // A cross up needs fast at or below slow on the previous bar and strictly above it
                // now: fast 10 against slow 12, then 15 against 13, gives a long, while two bars
                // of equal values give nothing.
                if ((afFast[l - 1] <= afSlow[l - 1] && afFast[l] > afSlow[l]))
                {
                    oSignals.AddSignal(enuSignals.enuSignalsLong, l);
                }
                else if ((afFast[l - 1] >= afSlow[l - 1] && afFast[l] < afSlow[l]))
                {
                    oSignals.AddSignal(enuSignals.enuSignalsShort, l);
                }
            }
        
            if (bPlot)
            {
                //***** Create the plot
                oPlot.PlotFullIndicator(lStartRec + lStart + 1,lStartRec + lNumRec - 1, ref afFast, (int)manLineColor[0],manLineStyle[0], (short)manLineWidth[0], ref afFast, ref afFast);
                oPlot.PlotFullIndicator(lStartRec + lStart + 1,lStartRec + lNumRec - 1, ref afSlow, (int)manLineColor[1], manLineStyle[1], (short)manLineWidth[1], ref afFast, ref afFast);

                //***** Create the overbought and oversold lines.
                 afOverboughtLine = new float[3];
                 asOverboughtLine = new string[3];

                afOverboughtLine[0] = 50;
                afOverboughtLine[1] = 0;
                afOverboughtLine[2] = -50;

                asOverboughtLine[0] = "50";
                asOverboughtLine[1] = "0";
                asOverboughtLine[2] = "-50";

                // The count 3 must match the length of both the level array and the label array.
                oPlot.PlotFullScaleCustom(3, ref afOverboughtLine, ref asOverboughtLine, ref afFast, ref afFast, false, oPlot.get_Palette(enuPCDPalette.enuPalAsstlines));
            }
        }

    }
}
