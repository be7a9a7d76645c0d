using System.Data.SqlClient;

namespace WeltaRia.PKLibrary
{
    /// <summary>
    /// pricing functions to be defined on the client containing the following rules as listed below:
    /// 
    /// item0 : 100% of REM gradecode value for all lots.
    /// item1 : the premium added to the REM gradecode value is 50% of the difference between the estimated minimum 
    /// and mean value of Pb and Zn. the premium ignores values that are less than minimum and capped at 1.5.(so any 
    /// calculated premium greater than 1.5 =1.5).
    /// item2: there is no additional premium added for values between 1.5 and 2.0
    /// item3: above 2.0% Zn and Pb, the subsequent premium increases by 0.3 for every .2.0% Zn and Pb. so below are two examples
    /// if mean Zn+Pb grade is 2.0 to 2.2 the premium is between 1.8 to 2.1
    /// If mean Zn+Pb grade is 2.3 to 2.5 the premium is between 2.1 to 2.4
    /// item4: to account for the Cd grade of every payable metal (MetalID starting H in the Dilution field), 1 Cd unit = 30% of 
    /// either a Pb or Zn unit. Because of this, you need to factor in how much of the combined 50% premium value is attributed to 
    /// Zn and how much is attributed to Pb.
    /// item5: so the Premium formula would look like
    /// (((Zn_value x ((0.5*Zn_Mean_Grade)/(0.5*Pb_Mean_Grade+0.5*Zn_Mean_Grade))) + (Pb value x ((0.5*Pb_Mean_Grade)/
    /// (0.5*Pb_Mean_Grade+0.5*Zn_Mean_Grade))) x 0.5) x Pb_Capped_Premium) + (((Zn_ value x ((0.5*Zn_Mean_Grade)/
    /// (0.5*Pb_Mean_Grade+0.5*Zn_Mean_Grade))) + (Pb _value x ((0.5*Pb_Mean_Grade)/(0.5*Pb_Mean_Grade+0.5*Zn_Mean_Grade))) 
    /// x 0.5) x Zn_Capped_Premium)
    /// in the above formula, Zn_Capped_Premium ranges from 0 to 1.5 and Pb_Capped_Premium ranges from 0 to 1.5
    /// item6 : Bolts Bullets and Billets are selling at par with REM value
    /// 
    /// </summary>
    public partial class Pricing_JK_2020 : VSAPKLibrary
    {
        /// <summary>
        /// custom mull value calculator called by the REM function
        /// </summary>
        /// <param name="FunctionName">name of the custom mull value calculator as set by desktop</param>
        /// <param name="oCommon">pointer to a VSACommon</param>
        /// <param name="oMull"> pointer to the current mull in consideration </param>
        /// <param name="FunctionFound"> true if the function is custom and found</param>
        /// <returns>custom mull value</returns>
        public override float CustomMullValue(string FunctionName, VSACommon oCommon, Mull oMull, ref bool FunctionFound)
        {
            // The override never assigns FunctionFound, so it keeps whatever value the caller
            // passed in; the caller cannot take it as a sign that this function name was
            // recognised.
            float value = 0;

            // Every call returns 0 whatever FunctionName or oMull holds, so none of the lead, zinc
            // or cadmium premium rules in the class summary are applied here, and oCommon and
            // oMull are not read or changed.
            return value;
        }


    }
}
