/*
 * Turns a list of scheduled parts into one XML document of optimized cut lists, grouped by fixture
 * group. GetOptimizedXML matches the parts against the part optimization records from the data
 * access layer. It folds the matches into fixture groups through AddToFixtureGroup and
 * AddToPartOptimization and builds one cut part per part from its instructions. It then runs a
 * lineal optimizer for each part number and joins the serialized results. Errors and empty results
 * are shown to the user in message boxes and yield an empty string.
 */
using System;
using System.Collections.Generic;
using System.Text;

using System.Windows.Forms;

using TormeVex.Scheduling;

namespace ZALDETIA.SchedulerNET
{
    public abstract class MachineIntegrationHelper
    {
        /// <summary>
        /// Fixed values copied into every LinealOptimizationParameters built in GetOptimizedXML, so
        /// changing one changes the optimization for all fixture groups.
        /// </summary>
        public const int NUMBER_OF_BARS = 1;
        public const double BAR_WASTE = 1.3125;
        public const double CUT_WASTE = 1.5;
        public const double KERF_THICKNESS = 0.00;

        /// <summary>
        /// Same as the four-argument overload with getJobName false, so each cut part's order
        /// number is the part's WorkOrderNumber.
        /// </summary>
        public static string GetOptimizedXML(BaseDataAccess dataAccess, List<Part> parts, SchedulerConfiguration config)
        {
            return GetOptimizedXML(dataAccess, parts, false, config);
        }
        public static string GetOptimizedXML(BaseDataAccess dataAccess, List<Part> parts, bool getJobName, SchedulerConfiguration config)
        {
            int id = 0;
            string fixtureGroupsXML = "";

            List<PartOptimizationGroup> alPOG = new List<PartOptimizationGroup>();
            // Fetched outside the try block, so a failure here reaches the caller instead of the
            // message box below.
            List<PartOptimization> alPO = dataAccess.GetAllPartOptimization();

            try
            {
                #region Build Part Optimization List
                // A part joins a record when their codes match after trimming and ignoring case,
                // and records with no match are skipped. Matching parts are added to the record's
                // own Parts list, so the fetched records are changed in place.
                for (int i = 0; i < alPO.Count; i++)
                {
                    bool found = false;
                    PartOptimization oPOSource = alPO[i];
                    for (int j = 0; j < parts.Count; j++)
                    {
                        Part oP = parts[j];
                        if (oP.Code.Trim().ToLower() == oPOSource.PartNumber.Trim().ToLower())
                        {
                            found = true;
                            oPOSource.Parts.Add(oP);
                        }
                    }
                    if (found)
                    {
                        AddToFixtureGroup(ref alPOG, oPOSource);
                    }
                }
                #endregion

                #region Build Cut Parts
                // i2 counts the kept cut parts of the current fixture group and is reset after
                // each group, while bFound records whether any group kept at least one.
                int i2 = 0;
                bool bFound = false;
                string sOrderNumber = string.Empty;
                for (int i = 0; i < alPOG.Count; i++)
                {
                    PartOptimizationGroup oPOG = alPOG[i];
                    for (int j = 0; j < oPOG.PartsOptimized.Count; j++)
                    {
                        PartOptimization oPO = oPOG.PartsOptimized[j];
                        List<Part> lstParts = oPO.Parts;
                        for (int k = 0; k < lstParts.Count; k++)
                        {
                            #region Build Cut Part
                            Part oP = lstParts[k];
                            CutPart oCutPart = new CutPart();

                            // id runs across all groups, so IDNumber starts at 1 and is unique
                            // within one call.
                            id = id + 1;
                            oCutPart.ProfileID = oP.Code;
                            oCutPart.BinLocation = "0";
                            oCutPart.Comment = "Comment";
                            oCutPart.FrameNumber = 0;
                            oCutPart.SashNumber = 0;
                            oCutPart.IDNumber = id.ToString();
                            oCutPart.MaterialName = oP.Code;

                            if (getJobName)
                            {
                                // Example: JobName "AB-12345-6" becomes "AB123456" and is cut to
                                // seven characters, "AB12345". LIMNumber 250 gives 250 / 100 = 2
                                // by integer division, padded to "002", so the order number is
                                // "AB12345002".
                                sOrderNumber = oP.JobName.Replace("-", "");
                                if (sOrderNumber.Trim().Length > 7)
                                {
                                    oCutPart.OrderNumber = sOrderNumber.Trim().Substring(0, 7) + Convert.ToString(Convert.ToInt32(oP.LIMNumber) / 100).PadLeft(3, '0');
                                }
                                else
                                {
                                    oCutPart.OrderNumber = sOrderNumber.Trim() + Convert.ToString(Convert.ToInt32(oP.LIMNumber) / 100).PadLeft(3, '0');
                                }
                            }
                            else
                            {
                                oCutPart.OrderNumber = oP.WorkOrderNumber;
                            }

                            oCutPart.Qty = 1; //Must be one, because the qty field takes into account the number of outs, so if there are 1000 parts with 4 per job, the qty would be 250.
                            #endregion

                            #region Set Instructions Data
                            // Instruction names are compared trimmed and ignoring case, and when a
                            // name repeats the last one wins. A profileid instruction replaces the
                            // part code set above. A cutlength value that double.Parse rejects
                            // throws and ends the whole call in the catch block.
                            List<TormeVex.Scheduling.Instruction> alInstructions = dataAccess.GetAllPartInstructions(oP.PartID);
                            for (int l = 0; l < alInstructions.Count; l++)
                            {
                                TormeVex.Scheduling.Instruction oI = alInstructions[l];
                                if (oI.Name.Trim().ToLower() == "cutlength")
                                {
                                    oCutPart.Length = (double)double.Parse(oI.Value);
                                }
                                if (oI.Name.Trim().ToLower() == "color")
                                {
                                    oCutPart.Color = oI.Value;
                                }
                                if (oI.Name.Trim().ToLower() == "profileid")
                                {
                                    oCutPart.ProfileID = oI.Value;
                                }
                            }
                            #endregion

                            // Only cut parts with a positive length are optimized and counted in
                            // the group total.
                            if (oCutPart.Length > 0)
                            {
                                i2++;
                                bFound = true;
                                oPO.CutParts.Add(oCutPart);

                            }

                        }
                    }
                    oPOG.TotalCutParts = i2;
                    i2 = 0;
                }
                #endregion

                // Either condition leaves nothing to optimize, so after the message the method
                // returns an empty string.
                if ((bFound == false) || (alPOG.Count == 0))
                {
                    MessageBox.Show("No parts found; check the specified parameters.", "Error", MessageBoxButtons.OK);
                }
                else
                {
                    #region Optimize fixture groups
                    BaseLinealOptimizer oLO = new BaseLinealOptimizer();
                    oLO.Config = config;
                    LinealOptimizationParameters oPar = null;

                    StringBuilder sb = new StringBuilder();
                    sb.Append("<FixtureGroups>");
                    for (int i = 0; i < alPOG.Count; i++)
                    {
                        PartOptimizationGroup oPOG = alPOG[i];
                        sb.Append("<FixtureGroup>");
                        sb.Append("<Name>" + oPOG.FixtureGroup + "</Name>");
                        for (int j = 0; j < oPOG.PartsOptimized.Count; j++)
                        {
                            // A fresh parameter object is built for each part number because
                            // Optimize takes it by ref and writes OutErrorMessage into it.
                            oPar = new LinealOptimizationParameters();
                            oPar.NumberOfPartsCutAtOnce = NUMBER_OF_BARS; // MultipleImages
                            oPar.BarWaste = BAR_WASTE;
                            oPar.CutWaste = CUT_WASTE;
                            oPar.KerfThickness = KERF_THICKNESS;

                            oPar.StockBars.Clear();
                            PartOptimization oPO = oPOG.PartsOptimized[j];
                            double length = Convert.ToDouble(oPO.Length);
                            double barWaste = 0;
                            // The stock count is twice the kept cut parts of the whole fixture
                            // group, not of this part number alone. For a group with 5 kept cut
                            // parts, every part number in it is offered 10 bars of its record's
                            // Length with no bar waste.
                            int qty = oPOG.TotalCutParts;
                            oPar.StockBars.Add(new StockBar(oPO.PartNumber, length, barWaste, qty * 2));


                            MaterialCutList mcl = oLO.Optimize(oPO.CutParts, ref oPar);
                            // An optimizer error is shown but does not stop the loop. A null cut
                            // list adds nothing for this part number, so if every part number
                            // fails, the FixtureGroup element holds only its Name.
                            if (oPar.OutErrorMessage.Length > 0)
                            {
                                MessageBox.Show(oPar.OutErrorMessage, "Error Message", MessageBoxButtons.OK);
                            }

                            if (mcl != null)
                            {
                                oPO.MaterialCuts = mcl;
                                string xml = mcl.GetSerialization();
                                sb.Append(xml);
                            }
                        }
                        sb.Append("</FixtureGroup>");
                    }
                    sb.Append("</FixtureGroups>");

                    fixtureGroupsXML = sb.ToString();

                    #endregion
                }
            }
            catch (Exception Exc)
            {
                // Any exception inside the try discards partial output, so callers get either the
                // full XML or an empty string.
                MessageBox.Show("Exception occurred: " + Exc.Message, "Exception", MessageBoxButtons.OK);
                fixtureGroupsXML = "";
            }

            return fixtureGroupsXML;
        }

        /// <summary>
        /// Groups are matched with == on FixtureGroup, and the first match receives the record.
        /// Otherwise a new group holding the record is appended.
        /// </summary>
        public static void AddToFixtureGroup(ref List<PartOptimizationGroup> alPOG, PartOptimization oPO)
        {
            bool bFound = false;
            for (int i = 0; i < alPOG.Count; i++)
            {
                PartOptimizationGroup oPOItem = alPOG[i];
                if (oPOItem.FixtureGroup == oPO.FixtureGroup)
                {
                    AddToPartOptimization(oPOItem.PartsOptimized, oPO);
                    bFound = true;
                    break;
                }
            }
            if (!bFound)
            {
                PartOptimizationGroup oPOGroup = new PartOptimizationGroup();
                oPOGroup.FixtureGroup = oPO.FixtureGroup;
                oPOGroup.PartsOptimized.Add(oPO);
                alPOG.Add(oPOGroup);
            }
        }

        /// <summary>
        /// Part numbers are compared exactly here, unlike the case-insensitive code match in
        /// GetOptimizedXML. On a match only the incoming record's parts are appended to the
        /// existing record, and the incoming record itself is dropped.
        /// </summary>
        public static void AddToPartOptimization(List<PartOptimization> alPO, PartOptimization oPO)
        {
            bool bFound = false;
            for (int i = 0; i < alPO.Count; i++)
            {
                PartOptimization oPOItem = alPO[i];
                if (oPOItem.PartNumber == oPO.PartNumber)
                {
                    oPOItem.Parts.AddRange(oPO.Parts);
                    bFound = true;
                    break;
                }
            }
            if (!bFound)
            {
                alPO.Add(oPO);
            }
        }
    }
}
