/*
 * Checks that the images recorded for series families are valid, delegating the work to an
 * ImageValidationHelper. Conforms first calls ValidateParameters, which creates the helper on
 * first use and validates the rule parameters with it. Only then is the helper pointed at the
 * environment's image folder and its query run, and the reader is handed back to the helper, which
 * counts the failures. The window-group overload is not supported and always throws.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;
using System.Text;

using TormeVex.PKConformanceRules;
using WeltaRia;
using PKConformanceRulesLibrary;


namespace WeltaRiaEditor.PPEditorConformanceRules
{
    /// <summary>
    /// The SeriesFamiliesHaveValidImage class is the custom conformance rule logic for ensuring all the series families have valid images.
    /// </summary>
    public class SeriesFamiliesHaveValidImage : WeltaRia.ARunPKConformanceRule
    {
        #region PKConformanceRule Properties

        public override TormeVex.PKConformanceRules.PKEnvironment Environment { get; set; }
        public override TormeVex.PKConformanceRules.PKConformanceRule ConformanceRule { get; set; }
        /// <summary>
        /// Created lazily in ValidateParameters and kept for later runs; Conforms can use it only
        /// because it calls ValidateParameters before touching it.
        /// </summary>
        private ImageValidationHelper ivHelper { get; set; }
        #endregion

        #region Private Methods
        /// <summary>
        /// Names the table that the helper reports against; a new list is built on every run.
        /// </summary>
        private List<string> BuildTables()
        {
            List<string> tableNames = new List<string>();

            tableNames.Add("Series Families");

            return tableNames;

        }
        #endregion

        #region PKConformanceRule Overrides
        public override bool Conforms(out string message, out int failedRecordCount)
        {
            string parameterErrorMessage = string.Empty;

            message = string.Empty;
            failedRecordCount = 0;

            StringBuilder sb = new StringBuilder();

            // A parameter failure ends the check with an exception rather than a failed result,
            // and no database work is done.
            if (!this.ValidateParameters(out parameterErrorMessage))
                throw new InvalidRuleParameterException(parameterErrorMessage);

            // Reassigned on every run, so the helper reads images from the current environment's
            // path.
            this.ivHelper.ImageDirectory = Environment.PKImagesPath;

            using (SqlConnection connection = new SqlConnection(Environment.ParadigmPlusConnectionString))
            {

                connection.Open();

                using (SqlCommand cmd = new SqlCommand(ivHelper.GetSeriesFamilyImageSqlCommand(), connection))
                {
                    using (SqlDataReader dataReader = cmd.ExecuteReader())
                    {
                        List<string> tableNames = BuildTables();
                        // The helper appends to sb, which starts empty, and sets failedRecordCount.
                        ivHelper.ValidateFromDatabase(dataReader, tableNames, sb, out failedRecordCount, true);

                        message = sb.ToString();
                    }
                }
            }

            // Passes only when the helper reports zero failures.
            return failedRecordCount == 0;
            
        }
        public override bool Conforms(AWindowGroup windowGroup, out string message, out int failedRecordCount)
        {
            throw new Exception(Strings.TheConformanceRuleIsNotSupportedInThisContext);
        }

        public override bool ValidateParameters(out string message)
        {
            message = String.Empty;
            if (this.ivHelper == null)
                this.ivHelper = new ImageValidationHelper();

            return this.ivHelper.ValidateInputParamters(this.ConformanceRule.Parameters, out message);
        }
        #endregion

    }
}
