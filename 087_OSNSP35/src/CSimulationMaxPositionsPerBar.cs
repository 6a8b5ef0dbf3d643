using System;
using EldeLin;
namespace OSNSP35
{

    // The class "Max Positions Per Bar" implements methods to calculate the dollars to invest per trade by using a percentage of equity and a maximum number of trades per bar. Current equity refers to the current amount of money in the simulation. Note the following:
    // No slippage or transaction cost is taken into account.
    // The dollars available to invest are not discounted by the estimated required equity for unresolved positions (the position size limitation is not price sensitive).
    // 
    // Parameters:
    // 1. Parameter 1 = Percentage per trade. Default value is 10 with 0 <= (Parameter 1) <= 200.
    // 2. Parameter 2 = Maximum trades per bar. Default value is 4 with 0 <= (Parameter 2) <= 200.
    // 
    // Investment Calculation (1 = Previous Bar):
    // 1. Investment = (Parameter 1 * Current Equity) / 100, when the number of trades in the (Parameter 2) previous bars is less than (Parameter 2).
    // 2. Investment = 0, when the number of trades in the (Parameter 2) previous bars is not less than (Parameter 2).

    /// <summary>
    /// Simulation method based on a percentage per trade and a maxmimum number of trades per bar.
    /// </summary>

    public class CSimulationMaxPositionsPerBar : CSimulationMethodBase
    {
        /// <summary>
        /// Constructor. Initializes the parameter settings.
        /// </summary>

        public CSimulationMaxPositionsPerBar()
        {
            // Indicates whether each parameter is optimized.
            bool[] abFixedParameter = { false, false };

            // Increment value for each parameter.
            float[] afParameterIncrement = { 1, 1 };

            // Maximum value for each parameter.
            float[] afMaxParam = { 200, 200 };

            // Minimum value for each parameter.
            float[] afMinParam = { 0, 0};

            // Default values.
            float[] afParamDefault = { 10, 4 };

            // Param Description
            string[] asParamDesc = { "Percentage per Trade", "Positions per Bar" };

            // Param Type
            EldeLin.enuParamType[] aenumParamType = { EldeLin.enuParamType.enuParamTypeFloat, EldeLin.enuParamType.enuParamTypeInteger };
            
            // LibraryID - NSP-35
            int nLibraryID = 225;

            // Short description of the method.
            string sDescription = "Allocates a percentage per trade for a number of trades per bar.";

            // Make Propiertary
            this.MakeProperietary();

            // Initialize the description of this simulation method.
            this.InitializeDescription(nLibraryID, "NSP-35 Method", "NSP-35", sDescription);

            // Initialize the parameter settings.
            this.InitializeParameters(2, asParamDesc, aenumParamType, afParamDefault);

            // Indicates whether each parameter is valid and active for this simulation method.
            this.InitializeOptimization(afMinParam, afMaxParam, afParameterIncrement, abFixedParameter);
        }

        /// <summary>
        /// Returns the dollars for one new trade, or 0 once the cap is reached. The cap is found by
        /// looking back a fixed number of entries in the ordered list of all equity orders: if that
        /// earlier order already carries the current date, the current bar holds that many orders
        /// or more.
        /// </summary>
        public override double CalculateInvestment(EldeLin.CNSDPBase oDP, EldeLin.CEquityParameters oParameters, EldeLin.CEquityRunDetails oEquityRunDetails, EldeLin.CEquityOrder[] aoEquityOrder, double dMargin, EldeLin.CEquityOrder[] aoAllEquityOrder)
        {
            // Calculate Investment Per Trade
            double dInvestmentPerTrade;
            // The index check comes first so the array is never read below zero; with fewer orders
            // than the cap, the trade is always funded. Example: with a cap of 4 and an index of
            // 9, the order at 5 is compared; if it shares today's date, the trade gets 0.
            if (oEquityRunDetails.nEquityIndex - (int)Math.Round(this.get_ParameterValue(1)) < 0 || DateTime.Compare(aoAllEquityOrder[oEquityRunDetails.nEquityIndex - (int)Math.Round(this.get_ParameterValue(1))].dDate, oEquityRunDetails.dCurrentDate) != 0)
            {
                // Parameter 0 is a percentage, so 10 with equity of 50,000 gives 5,000 dollars.
                dInvestmentPerTrade = this.get_ParameterValue(0) * oEquityRunDetails.dCurrentEquity / 100;
            }
            else
            {
                dInvestmentPerTrade = 0;
            }
            return dInvestmentPerTrade;
        }

        public override EldeLin.CSimulationMethodBase Clone(bool bWithDefaultParams)
        {
            EldeLin.CSimulationMethodBase oClone = new CSimulationMaxPositionsPerBar();
            // When defaults are not requested, the optimization ranges and flags are copied
            // parameter by parameter; the clone keeps its own constructor defaults for anything
            // not copied here.
            if (!bWithDefaultParams)
            {
                int nIndex = 0;
                for (int nParam = nIndex; nParam <= checked(NumParameters - 1); nParam = checked(nParam + 1))
                {
                    oClone.SetParameterMinValue(nParam, this.get_ParameterMinValue(nParam));
                    oClone.SetParameterMaxValue(nParam, this.get_ParameterMaxValue(nParam));
                    oClone.SetParameterIncrementValue(nParam, this.get_ParameterIncrementValue(nParam));
                    oClone.SetParameterFixedValue(nParam, this.get_ParameterFixedValue(nParam));
                    oClone.SetParameterOptimized(nParam, this.get_ParameterOptimized(nParam));
                }
            }
            return oClone;
        }

        /// <summary>
        /// The value from CalculateInvestment is read as dollars rather than shares.
        /// </summary>
        public override EldeLin.enuPositionUnit PositionUnit
        {
            get
            {
                return EldeLin.enuPositionUnit.enuDollars;
            }
        }
    }

}
