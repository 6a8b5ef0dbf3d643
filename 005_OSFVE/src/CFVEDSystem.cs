/*
 * A divergence trading system that first computes the FVE oscillator for the first parameter. It
 * then computes a rolling least-squares slope of that oscillator over the second parameter's
 * window, and of closing prices over the third parameter's window, both through RegLine. A long
 * signal is added when the FVE slope turns from negative to positive while the price slope is
 * still negative, and a short signal in the mirror case. CreateSignals and CreatePlot share
 * RunSignals, and only the plot path draws the two slope series with guide lines at 1, 0 and -1.
 */
using System;
using System.Drawing;
using Microsoft.VisualBasic;
using EldeLin;

namespace OSFVE
{
    //***** Class declaration CFVEDSystem
    public class CFVEDSystem : CSystemBase
    {
        //***** Class Constructor *****
        public CFVEDSystem()
        {
            //Description
            string sDescription =   "The FVED System generates trades when divergence is detected between the slope of the FVE and the slope of the prices linear regression line.";
            Color[] adefColors =    { 
                                        Color.Red,
                                        Color.Blue
                                    };
            enuLineStyle[] aLineStyles = {enuLineStyle.enuLineStyleSolid, enuLineStyle.enuLineStyleSolid};
            //Parameters
            string[] asParameters = { 
                                        "FVE period", 
                                        "FVE Reg line period", 
                                        "Price Reg line period"
                                     };
            enuParamType[] aeParmTypes =  {enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger, enuParamType.enuParamTypeInteger};
            // In every parallel array here, index 0 is the FVE period, index 1 the window for the
            // FVE slope and index 2 the window for the price slope.
            float[] afDefault =       {  
                                        22F,  
                                        35F,
                                        35F
                                     };
            float[] afStep =        { 
                                        1,  
                                        3,  
                                        3
                                    };
            float[] afMax =         {
                                        100, 
                                        100,
                                        100
                                    };
            float[] afMin =         {
                                        1,  
                                        3,  
                                        3
                                     };
            bool[] abIsOptimizable =    {
                                            false,
                                            false,
                                            false
                                        };

            InitializeSystem(enuSystemClass.enuSystemClassDivergence);
            InitializeDescription("FVED system", "FVED", sDescription);
            InitializeDisplaySettings(2, null, adefColors, aLineStyles, null);
            InitializeParameters(3, asParameters, aeParmTypes, afDefault);
            InitializeOptimization(afMin, afMax, afStep, abIsOptimizable);
        }

        //***** Property - AdvisorText *****
        public override string AdvisorText
        {
            get 
            {
                return "FVED system";
            }
        }

        //***** WarmupPeriod() *****
        public override int WarmupPeriod(ref float[] afMaxParm)
        {
            // Warmup adds the FVE period to the FVE slope window, so 22 + 35 = 57; the price slope
            // window is not part of the sum.
            return (int)Math.Round(afMaxParm[0]) + (int)Math.Round(afMaxParm[1]);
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
            RunSignals(0, oDP.NumRec, oDP, oSignals, oPlot, true);
        }
        //***** RunSignals() *****
        private void RunSignals(int lStartRec, int lNumRec, CNSDPBase oDP, IOTSignals oSignals, IOTSystemPlot oPlot, bool bPlot)
        {
            //Declare variable
            float[] afAvg = default(float[]);
            float[] afSlope = default(float[]);
            float[] afSlope1 = default(float[]);
            float[] afOverboughtLine;
            string[] asOverboughtLine;
            
            //***** Calculate the Indicators
            int lStart = lStartRec + (int)Math.Round(mafParamValue[0]);
            int lStop = lStartRec + lNumRec - 1;

            CFVEOscillator.indFVEOscillator(lStartRec, lNumRec, ref oDP, (int)Math.Round(mafParamValue[0]), ref afAvg);
            // The oscillator assigns its output only after its input checks pass, so a null array
            // means nothing could be computed.
            if (afAvg == null)
            {
                return;
            }
            // Both slopes are computed from index 0 up to lStop, so each output array has lStop +
            // 1 entries, with zeros before its first full window.
            RegLine(0, lStop, afAvg, (int)Math.Round(mafParamValue[1]), ref afSlope);
            RegLine(0, lStop, oDP.ArrClose(), (int)Math.Round(mafParamValue[2]), ref afSlope1);


            //***** Create the signals
            for (int l = lStart; l <= lStop; l++)
            {
                // Strict comparisons mean a zero slope on either bar never triggers; for example,
                // an FVE slope of -0.2 then 0.1 with a price slope of -0.5 gives a long.
                if (afSlope[l - 1] < 0 && afSlope[l] > 0 && afSlope1[l] < 0)
                {
                    oSignals.AddSignal(enuSignals.enuSignalsLong, l);
                }
                else if (afSlope[l - 1] > 0 && afSlope[l] < 0 && afSlope1[l] > 0)
                {
                    oSignals.AddSignal(enuSignals.enuSignalsShort, l);
                }
            }

            if (bPlot)
            {
                //***** Create the plot
                oPlot.PlotFullIndicator(lStart, lStop, ref afSlope, (int)manLineColor[0], manLineStyle[0], (short)manLineWidth[0], ref afSlope, ref afSlope);
                oPlot.PlotFullIndicator(lStart, lStop, ref afSlope1, (int)manLineColor[1], manLineStyle[1], (short)manLineWidth[1], ref afSlope, ref afSlope);

                //***** Create the overbought and oversold lines.
                afOverboughtLine = new float[3];
                asOverboughtLine = new string[3];
                afOverboughtLine[0] = 1;
                afOverboughtLine[1] = 0;
                afOverboughtLine[2] = -1;

                asOverboughtLine[0] = "1";
                asOverboughtLine[1] = "0";
                asOverboughtLine[2] = "-1";

                oPlot.PlotFullScaleCustom(3, ref afOverboughtLine, ref asOverboughtLine, ref afSlope, ref afSlope, false, oPlot.get_Palette(enuPCDPalette.enuPalAsstlines));
        }
    }

    //***** RegLine() *****
    private static void RegLine(int lStart, int lEnd, float[] afValues, int lPeriod, ref float[] afSlope)
    {
        bool bStart;
        // These are running sums over the current window of x (the absolute record index), y, x*y
        // and x*x, which are enough to compute the least-squares slope without revisiting the
        // window.
        double lsumX = 0, lsumXX = 0, lsumXY = 0, lsumY = 0;
        bStart = false;
        afSlope = new float[lEnd + 1];
        for (int l = lStart; l <= lEnd; l++)
        {
            // The first slope is written at lStart + lPeriod + 1, and each window holds the
            // lPeriod points ending at l; with lStart 0 and period 3, the first window is indexes
            // 2, 3 and 4.
            if (l > lStart + lPeriod)
            {
                // bStart records that the full window sums have been built once; every later bar
                // only slides them.
                if (!bStart)
                {
                    bStart = true;
                    for (int l1 = 0; l1 <= lPeriod - 1; l1++)
                    {
                        lsumX = lsumX + (l - l1);
                        lsumY = lsumY + afValues[l - l1];
                        lsumXY = lsumXY + (double)(l - l1) * afValues[l - l1];
                        lsumXX = lsumXX + (l - l1) * (l - l1);
                    }
                }
                else
                {
                    // Sliding drops index l - lPeriod and adds l, so with period 3 at l = 5 it
                    // removes 2 and adds 5, leaving 3, 4 and 5.
                    lsumX = lsumX - (l - lPeriod) + l;
                    lsumY = lsumY - (afValues[l - lPeriod]) + afValues[l];
                    // Sums are double, so large indices times prices keep their precision as the
                    // window slides.
                    lsumXY = lsumXY - (double)(l - lPeriod) * (afValues[l - lPeriod]) + (double)l * (afValues[l]);
                    lsumXX = lsumXX - (l - lPeriod) * (l - lPeriod) + l * l;
                }
                // The slope is (n*Sxy - Sx*Sy) / (n*Sxx - Sx*Sx); for y = 1, 2, 3 at x = 2, 3, 4
                // this gives (60 - 54) / (87 - 81) = 1 per record.
                afSlope[l] = (float)((lPeriod * (lsumXY) - lsumX * (lsumY)) / (lPeriod * (lsumXX) - lsumX * lsumX));
            }
        }
    }
 }
}
