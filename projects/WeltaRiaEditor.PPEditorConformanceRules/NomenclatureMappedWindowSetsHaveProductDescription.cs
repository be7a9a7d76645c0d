using System;
using System.Collections.Generic;
using System.Text;
using System.Linq;
using WeltaRia;
using TormeVex.PKConformanceRules;
using System.Data.SqlClient;

namespace WeltaRiaEditor.PPEditorConformanceRules
{
    /// <summary>
    /// This conformance rule attempts to locate any Nomenclature Versions that are missing product descriptions for any of their windowsets.
    /// Only Versions that are either the latest (in effect) or the next will be checked.
    /// </summary>
    public class NomenclatureMappedWindowSetsHaveProductDescription : WeltaRia.ARunPKConformanceRule
    {
        #region Properties
        public override TormeVex.PKConformanceRules.PKEnvironment Environment
        {
            get;
            set;
        }

        public override TormeVex.PKConformanceRules.PKConformanceRule ConformanceRule
        {
            get;
            set;
        }
        #endregion Properties

        #region Methods
        /// <summary>
        /// Checks each selected nomenclature version for window set links whose product description
        /// is null or empty. Each such link counts as one failure.
        /// </summary>
        public override bool Conforms(out string message, out int failedRecordCount)
        {
            message = string.Empty;
            failedRecordCount = 0;
            StringBuilder sbMsg = new StringBuilder();
            System.Collections.Generic.Dictionary<int, string> NomenclatureVersions = new System.Collections.Generic.Dictionary<int, string>();
            int MissingCount;

            using (SqlConnection dbConn = new SqlConnection(Environment.ParadigmPlusConnectionString))
            {
                dbConn.Open();

                //Build a list of unique Versions of interest
                StringBuilder sbBuildVersionList = new StringBuilder();
                sbBuildVersionList.AppendLine("SELECT ID, DisplayName, EffectiveFrom, NomenclatureID ");
                // Ordering by descending EffectiveFrom puts future versions ahead of past ones,
                // which the selection loop below depends on.
                sbBuildVersionList.AppendLine("FROM [NomenclatureVersions] ORDER BY NomenclatureID DESC, EffectiveFrom DESC");

                using (SqlDataReader reader = (new SqlCommand(sbBuildVersionList.ToString(), dbConn)).ExecuteReader())
                {
                    System.DateTime Now = System.DateTime.Now;
                    bool PastFutureFound = false;
                    object CurrentNomenclatureID = null;

                    // For each NomenclatureID, the loop adds every row dated after Now, then adds
                    // the first row dated before Now and skips that nomenclature's older rows.
                    // A row whose EffectiveFrom equals Now exactly is neither added nor ends the
                    // search for its nomenclature.
                    while (reader.Read())
                    {
                        if (!object.Equals(reader.GetValue(3), CurrentNomenclatureID))
                        {
                            CurrentNomenclatureID = reader.GetValue(3);
                            PastFutureFound = false;
                        }

                        // Dictionary.Add throws if the same version ID appears twice, so ID must
                        // be unique in NomenclatureVersions.
                        if (reader.GetDateTime(2) > Now)
                            NomenclatureVersions.Add(reader.GetInt32(0), reader.GetString(1));

                        if (PastFutureFound == false)
                            if (reader.GetDateTime(2) < Now)
                            {
                                NomenclatureVersions.Add(reader.GetInt32(0), reader.GetString(1));
                                PastFutureFound = true;
                                continue;
                            }
                    }
                }

                //Loop for each version found and look for windowsets with no corresponding product description
                foreach (KeyValuePair<int, string> Version in NomenclatureVersions)
                {
                    StringBuilder sbFindMissing = new StringBuilder();
                    sbFindMissing.AppendLine("Select NomenclatureVersionsToWindowSets.ProductDescription, NomenclatureVersionsToWindowSets.WindowSetID, WindowSets.NAME from NomenclatureVersionsToWindowSets ");
                    sbFindMissing.AppendLine("inner join WindowSets on NomenclatureVersionsToWindowSets.WindowSetID = WindowSets.WindowSetID ");
                    sbFindMissing.AppendLine("inner join NomenclatureVersions on NomenclatureVersionsToWindowSets.VersionID = NomenclatureVersions.ID ");
                    sbFindMissing.AppendLine("where NomenclatureVersions.ID = @NomenclatureID ");
                    sbFindMissing.AppendLine("order by NomenclatureVersionsToWindowSets.WindowSetID");

                    using (SqlCommand cmd = new SqlCommand(sbFindMissing.ToString(), dbConn))
                    {
                        cmd.Parameters.AddWithValue("@NomenclatureID", Version.Key);
                        using (SqlDataReader Reader = cmd.ExecuteReader())
                        {
                            // BuildMessage returns an empty string when the version has no missing
                            // descriptions, so only versions that fail add text to the message.
                            sbMsg.Append(BuildMessage(Reader, Version.Value, out MissingCount));
                            failedRecordCount += MissingCount;                            
                        }
                    }
                }
            }

            bool bConforms = (failedRecordCount == 0);
            message = sbMsg.ToString();

            return bConforms;
        }

        /// <summary>
        /// This overload is made to handle the "Check Window Group" PK conformance rule
        /// We use a window group object. We get the components to check this conformance rule. At the time
        /// we construct the plkArgument object, we will only pass in the relevant rule-specific lists
        /// All other lists will be empty.
        /// ConformanceRule object will have reference to the rule object
        /// </summary>
        /// <param name="windowGroup"></param>
        /// <param name="message"></param>
        /// <param name="failedRecordCount"></param>
        /// <returns></returns>
        public override bool Conforms(WeltaRia.AWindowGroup windowGroup, out string message, out int failedRecordCount)
        {
            throw new Exception(WeltaRiaEditor.PPEditorConformanceRules.Strings.TheConformanceRuleIsNotSupportedInThisContext);
        }
        #endregion Methods

        /// <summary>
        /// Builds a display message for the nomenclature version about missing windowsets
        /// If all windowsets for the version have descriptions, no message will be generated.
        /// </summary>
        /// <param name="Reader">Result of query against NomenclatureVersionsToWindowSets joined with Windowsets. Records with a null or empty
        /// product description are missing descriptions</param>
        /// <param name="VersionName">Name of the version in question</param>
        /// <returns>Returns a message stating which WindowSetIDs have no defined productdescription for this nomenclature version</returns>
        private string BuildMessage(SqlDataReader Reader, string VersionName, out int FailedCount)
        {
            StringBuilder sbMsg = new StringBuilder();
            FailedCount = 0;
            while (Reader.Read())
            {
                bool Missing = false;
                if (Reader.IsDBNull(0))
                    Missing = true;
                else if (Reader.GetString(0).Length == 0)
                    Missing = true;

                if (Missing)
                {
                    if (sbMsg.Length == 0)
                    {
                        sbMsg.Append("The nomenclature version ");
                        sbMsg.Append(VersionName);
                        sbMsg.AppendLine(" is missing product descriptions for the following WindowSets: ");
                    }

                    FailedCount += 1;

                    sbMsg.Append(Reader.GetInt32(1).ToString());
                    sbMsg.Append(" - ");
                    sbMsg.Append(Reader.GetString(2));
                    sbMsg.AppendLine();
                }
            }

            // A blank line separates this version's block from the next one, but only when a block
            // was written.
            if (sbMsg.Length > 0)
                sbMsg.AppendLine();

            return sbMsg.ToString();
        }
    }
}
