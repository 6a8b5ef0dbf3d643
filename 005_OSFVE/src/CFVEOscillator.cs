/*
 * A volume-based oscillator in which each bar's volume counts as positive, negative or zero. The
 * sign depends on where the close sits against the bar's midpoint, plus the change in typical
 * price. The oscillator is the rolling sum of these signed volumes over the period, divided by the
 * rolling total volume, times 100. The static indFVEOscillator does the work and is shared with
 * both trading systems. Plot and GetEntryFilterData call it over every record and act only when it
 * reports success.
 */
using System;
using Microsoft.VisualBasic;
using EldeLin;

namespace OSFVE
{
    public class CFVEOscillator : CIndicatorBase
    {
        //***** Class constructor *****
        public CFVEOscillator()
        {
            string[] asParameters;
            enuParamType[] aeParmTypes;
            float[] afDefaultParmValues;
            float[] afOptMinParmValue;
            float[] afOptMaxParmValue;
            float[] afOptStepParmValue;
            bool[] abParmNA;

            //***** PArameters
            asParameters = new string[] { "Periods" };
            aeParmTypes = new enuParamType[] { enuParamType.enuParamTypeInteger };
            // One integer period, default 22, optimised between 5 and 50 in steps of 1.
            afDefaultParmValues = new float[] { 22F };

            //***** Optimization
            afOptStepParmValue = new float[] { 1F };
            afOptMaxParmValue = new float[] { 50F};
            afOptMinParmValue = new float[] { 5F };
            abParmNA = new bool[] { false };

            InitializeIndicator(enuIndicatorType.enuIndicatorTypeVolumeBased);
            InitializeDescription("FVE Oscillator", "FVEO", "");
            InitializeDisplaySettings(1);
            InitializeParameters(1, asParameters, aeParmTypes, afDefaultParmValues);
            InitializeParameterDisplaySettings(afOptStepParmValue, afOptMaxParmValue, null, null, null, null);
            InitializeOptimization(afOptMinParmValue, afOptMaxParmValue, afOptStepParmValue, abParmNA);
        }

        //***** ValidParameters() *****
        public override bool ValidParameters(ref string sErrorDescription)
        {
            // The check runs on the raw value before rounding, so 0.6 is rejected while 1.4 passes
            // and is used as 1.
            if (mafParamValue[0] < 1F)
            {
                sErrorDescription = "Periods cannot be less than one.";
                return false;
            }
            else
            {
                return true;
            }
        }

        //***** Plot() *****
        public override void Plot(CNSDPBase oDP, CIndicatorLibBase oIndicators, EldeLin.CSystemPlotExBase oPlot, CVoteLineBase oSignals)
        {
            //Declare vareaibles
            float[] afFVEOsc = default(float[]);
            float[] afOverboughtLine;
            string[] asOverboughtLine;
     
            if (indFVEOscillator(0, oDP.NumRec, ref oDP, (int)Math.Round(mafParamValue[0]), ref afFVEOsc))
            {
                //***** Draw the plot.
                    oPlot.PlotFullIndicator(0, oDP.NumRec - 1, ref afFVEOsc, (int)manLineColor[0], manLineStyle[0], (short)manLineWidth[0], ref afFVEOsc, ref afFVEOsc);
                    
                    //***** Create the overbought and oversold lines.
                    afOverboughtLine = new float[3];
                    asOverboughtLine = new string[3];
                    afOverboughtLine[0] = 50;
                    afOverboughtLine[1] = 0;
                    afOverboughtLine[2] = -50;
                    
                    asOverboughtLine[0] = "50";
                    asOverboughtLine[1] = "0";
                    asOverboughtLine[2] = "-50";
                    
                    oPlot.PlotFullScaleCustom(3, ref afOverboughtLine, ref asOverboughtLine, ref afFVEOsc, ref afFVEOsc, false, oPlot.get_Palette(enuPCDPalette.enuPalAsstlines));
            }            
        }

        //***** GetEntryFilterData() *****
        public override bool GetEntryFilterData(CNSDPBase oDP, CIndicatorLibBase oIndicators, ref float[] afLongIndicator, ref float[] afShortIndicator, ref bool bSeperateArrays)
        {
            bool result = false;
            // On failure the caller's array is left as it was and false is returned; on success
            // the one array is handed out as both the long and the short indicator.
            if (indFVEOscillator(0, oDP.NumRec, ref oDP, (int)Math.Round(mafParamValue[0]), ref afLongIndicator))
            {
                afShortIndicator = afLongIndicator;
                bSeperateArrays = false;
                result = true;
            }
            return result;
        }
        //***** indFVEOscillator() *****
        public static bool indFVEOscillator(int lStartRec, int lNumRec, ref CNSDPBase oDP, int lPeriods, ref float[] afFVEOsc)
        {
            //***** Declare Variables
            float lsumTV = 0, lsumVol = 0;
            bool bInit = false;
            float[] afClose, afHigh, afLow, afVol, afTV;
            float lLastTP, lCurTP, lCurTV, lMod;
            int l;
            bool bCalcIndicators = false;

            //***** Check for Calculation issues.
            if (lStartRec < 0 | lNumRec <= 0)
            {
                return bCalcIndicators;
            }
            else if (lStartRec + lNumRec - 1 < 0)
            {
                return bCalcIndicators;
            }
            else if (lStartRec + lNumRec - 1 > Information.UBound(oDP.ArrClose(), 1))
            {
                return bCalcIndicators;
            }
            else if (lPeriods > lStartRec + lNumRec - 1 | lPeriods <= 0)
            {
                return bCalcIndicators;
            }
            

            //***** Create arrays
            afFVEOsc = new float[lStartRec + lNumRec - 1 + 1];
            afTV = new float[lStartRec + lNumRec - 1 + 1];            

            afHigh = oDP.ArrHigh();
            afLow = oDP.ArrLow();
            afClose = oDP.ArrClose();
            afVol = oDP.ArrVolume();

            // The first bar only seeds the previous typical price, so no signed volume is written
            // for lStartRec itself.
            lLastTP = (afHigh[lStartRec] + afLow[lStartRec] + afClose[lStartRec]) / 3;
            for (l = lStartRec + 1; l <= lStartRec + lNumRec - 1; l++)
            {
                lCurTP = (afHigh[l] + afLow[l] + afClose[l]) / 3;
                // For high 11, low 9, close 10.5 and a previous typical price of 10, the typical
                // price is about 10.167 and the midpoint 10, so lMod is about 0.667.
                lMod = afClose[l] - ((afHigh[l] + afLow[l]) / 2) + (lCurTP - lLastTP);
                // Moves within 0.3% of the close count as zero volume; in the example the
                // threshold is 10.5 * 0.003 = 0.0315, so that bar's full volume counts as
                // positive.
                if ((lMod > (afClose[l] * 0.003F)))
                {
                    lCurTV = afVol[l];
                }
                else if (lMod < (afClose[l] * -0.003F))
                {
                    lCurTV = -(afVol[l]);
                }
                else
                {
                    lCurTV = 0;
                }
                    
                afTV[l] = (float)lCurTV;

                // The period test uses the absolute index l, not the offset from lStartRec; the
                // window holds indexes l - lPeriods + 1 through l.
                if (l > lPeriods)
                {
                    if (!bInit)
                    {
                        bInit = true;

                        for (int l1 = 0; l1 <= lPeriods - 1; l1++)
                        {
                            lsumTV += (afTV[l - l1]);
                            lsumVol += afVol[l - l1];
                        }
                    }
                    else
                    {
                       lsumTV = lsumTV - afTV[l - lPeriods] + afTV[l];
                       lsumVol = lsumVol - afVol[l - lPeriods] + afVol[l];
                    }
                    // Zero total volume in the window gives 0 rather than a division by zero.
                    if (lsumVol == 0)
                    {
                        afFVEOsc[l] = 0;
                    }
                    else
                    {
                        // Each signed volume is the bar's volume, its negative or zero, so the
                        // result stays within -100 to 100 when volumes are non-negative.
                        afFVEOsc[l] = (float)(lsumTV / lsumVol) * 100;
                    }
                }

                lLastTP = lCurTP;
            }
            bCalcIndicators = true;
            return bCalcIndicators;
        }
    }
}
