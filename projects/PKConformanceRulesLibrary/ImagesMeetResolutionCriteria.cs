using System;
using System.Data.SqlClient;
using System.Drawing;
using System.IO;
using System.Text;
using TormeVex.PKConformanceRules;
using WeltaRia;

namespace PKConformanceRulesLibrary
{
    /// <summary>
    /// Validation for images that ensures that they meet certain resolution
    /// requirements.
    /// Validates that any image referred to in the PK meets the resolution criteria.
    /// <para/>
    /// The following parameters are supported:
    /// MinVerticalResolution
    /// MaxVerticalResolution
    /// MinHorizontalResolution
    /// MaxHorizontalResolution
    /// At least one of the above parameters must be set.
    /// </summary>
    public class ImagesMeetResolutionCriteria : WeltaRia.ARunPKConformanceRule
    {
        public override PKEnvironment Environment
        {
            get;
            set;
        }

        public override PKConformanceRule ConformanceRule
        {
            get;
            set;
        }

        private float? MinVerticalResolution
        {
            get;
            set;
        }

        private float? MaxVerticalResolution
        {
            get;
            set;
        }

        private float? MinHorizontalResolution
        {
            get;
            set;
        }

        private float? MaxHorizontalResolution
        {
            get;
            set;
        }

        /// <summary>
        /// Every limit starts unset. ValidateParameters sets only the ones present in the rule
        /// parameters, so an absent limit is never checked.
        /// </summary>
        public ImagesMeetResolutionCriteria()
            : base()
        {
            MinVerticalResolution = null;
            MaxVerticalResolution = null;
            MinHorizontalResolution = null;
            MaxHorizontalResolution = null;
        }

        #region Conformance Overrides

        /// <summary>
        /// When implemented in a derived class, determines
        /// whether a PK meets the specific rule.
        /// </summary>
        /// <param name="message">Information describing the results of running the rule.</param>
        /// <param name="failedRecordCount">The number of records that failed " +
        ///                                  "testing against the rule.</param>
        /// <returns>False if the PK fails this rule, otherwise true.</returns>
        /// <exception cref="TormeVex.PKConformanceRules.InvalidRuleParameterException">if the Parameters of the 
        /// ConformanceRule are not valid.</exception>
        /// <remarks>Derived classes must implement this method.</remarks>
        /// <exception cref="System.Exception">if there is a problem testing the rule</exception>
        public override bool Conforms(out string message, out int failedRecordCount)
        {
            message = string.Empty;
            failedRecordCount = 0;
            string messageBuilder = string.Empty;

            //Determine if the parameters are valid
            if (!ValidateParameters(out messageBuilder))
            {
                throw new InvalidRuleParameterException(messageBuilder);
            }

            //Get all of the possible image locations from the Paradigm database
            StringBuilder sbImageInvalidResolution = new StringBuilder();
            StringBuilder sbImagesFailedCriteria = new StringBuilder();
            StringBuilder sbImageLoadingErrors = new StringBuilder();
            bool validationPassed = false;

            using (SqlConnection connection = new SqlConnection(Environment.ParadigmPlusConnectionString))
            {
                connection.Open();
                StringBuilder sqlStatement = new StringBuilder();

                // There are a handful of the tables which we do not track because they 
                // are not supported by the paradigm application itself
                // Selecting from those tables (via a UNION) is less efficient than removing the need
                // completely.
                // Since this involves many tables, I'm going to avoid #define statements and building up the table
                // list and string.Compare and simply hardcode the table list I need.
                sqlStatement.AppendLine("SELECT DISTINCT HelpImage ");
                sqlStatement.AppendLine("FROM dbo.Answers WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE HelpImage IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT HelpImage ");
                sqlStatement.AppendLine("FROM dbo.DimensionAnswers WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE HelpImage IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT HelpImage ");
                sqlStatement.AppendLine("FROM dbo.GrilleAppAnswer WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE HelpImage IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT HelpImage ");
                sqlStatement.AppendLine("FROM dbo.GrilleApp WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE HelpImage IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT HelpImage ");
                sqlStatement.AppendLine("FROM dbo.GrillePatternAnswer WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE HelpImage IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT HelpImage ");
                sqlStatement.AppendLine("FROM dbo.GrillePattern WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE HelpImage IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT HelpImage ");
                sqlStatement.AppendLine("FROM dbo.MullAnswers WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE HelpImage IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT HelpImage ");
                sqlStatement.AppendLine("FROM dbo.Mulls WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE HelpImage IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT HelpImage ");
                sqlStatement.AppendLine("FROM dbo.MullValues WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE HelpImage IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT HelpImage ");
                sqlStatement.AppendLine("FROM dbo.RoomAnswers WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE HelpImage IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT HelpImage ");
                sqlStatement.AppendLine("FROM dbo.WindowDimensionAnswers WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE HelpImage IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT HelpImage ");
                sqlStatement.AppendLine("FROM dbo.WindowGroupDimensionAnswers WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE HelpImage IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT HelpImage ");
                sqlStatement.AppendLine("FROM dbo.WrappingAnswers WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE HelpImage IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                // Image columns with other names are aliased to HelpImage so that the reader can
                // use one column name.
                sqlStatement.AppendLine("SELECT DISTINCT ImageLocation AS HelpImage ");
                sqlStatement.AppendLine("FROM dbo.Tree WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE ImageLocation IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT ProductTreeImageLocation AS HelpImage ");
                sqlStatement.AppendLine("FROM dbo.QuickCode WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE ProductTreeImageLocation IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT ProductTreeImageLocation AS HelpImage ");
                sqlStatement.AppendLine("FROM dbo.FullyConfiguredQuickCodes WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE ProductTreeImageLocation IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT ImageLocation AS HelpImage ");
                sqlStatement.AppendLine("FROM dbo.ProductLists WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE ImageLocation IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT ImageLocation AS HelpImage ");
                sqlStatement.AppendLine("FROM dbo.ProductListTiles WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE ImageLocation IS NOT NULL ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("UNION ");
                sqlStatement.AppendLine();
                sqlStatement.AppendLine("SELECT DISTINCT HelpImage ");
                sqlStatement.AppendLine("FROM dbo.ProductListAnswers WITH (NOLOCK) ");
                sqlStatement.AppendLine("WHERE HelpImage IS NOT NULL ");
                sqlStatement.AppendLine("ORDER BY HelpImage ");
    
                using (SqlCommand command = new SqlCommand(sqlStatement.ToString(), connection))
                {
                    using (SqlDataReader reader = command.ExecuteReader())
                    {
                        while (reader.Read())
                        {
                            // Null and whitespace-only names are skipped. Names that point to
                            // missing files or zero-byte files are also skipped without being
                            // counted as failures.
                            if (reader["HelpImage"] != DBNull.Value && ((string)(reader["HelpImage"])).Trim().Length > 0)
                            {
                                string imageName = (string)(reader["HelpImage"]);

                                //Check if the image exists in the PK images directory
                                DirectoryInfo pkImagesDirInfo = new DirectoryInfo(Environment.PKImagesPath);

                                if (pkImagesDirInfo.Exists)
                                {
                                    if (File.Exists(pkImagesDirInfo.FullName + "\\" + imageName))
                                    {
                                        //Check if the length of the file is zero bytes
                                        FileInfo imageFileInfo = new FileInfo(pkImagesDirInfo.FullName + "\\" + imageName);

                                        if (imageFileInfo.Length > 0)
                                        {
                                            //The image exists and is not zero bytes in length so load it into
                                            //an image object and check the dimensions
                                            bool failedCrit = false;
                                            bool failedLoading = false;
                                            Bitmap wI = null;

                                            //Attempt to load the image
                                            try
                                            {
                                                // Any load error, such as a file that is not an
                                                // image, is recorded as a loading failure instead of
                                                // being thrown. The Bitmap is disposed once its
                                                // resolution has been read.
                                                wI = new Bitmap(Path.Combine(pkImagesDirInfo.FullName, imageName));
                                            }
                                            catch
                                            {
                                                failedLoading = true;
                                            }

                                            if (wI != null && !failedLoading)
                                            {
                                                //Check the resolution
                                                if (MinVerticalResolution.HasValue && wI.VerticalResolution < MinVerticalResolution.Value) { failedCrit = true; }
                                                else if (MaxVerticalResolution.HasValue && wI.VerticalResolution > MaxVerticalResolution.Value) { failedCrit = true; }
                                                else if (MinHorizontalResolution.HasValue && wI.HorizontalResolution < MinHorizontalResolution.Value) { failedCrit = true; }
                                                else if (MaxHorizontalResolution.HasValue && wI.HorizontalResolution > MaxHorizontalResolution.Value) { failedCrit = true; }
                                                wI.Dispose();
                                            }

                                            if (failedCrit || failedLoading)
                                            {
                                                // The header listing the limits that were set is
                                                // written only once, before the first failure of
                                                // either kind.
                                                if (sbImageInvalidResolution.Length == 0)
                                                {
                                                    sbImageInvalidResolution.AppendLine(Strings.ResolutionCriteria);
                                                    sbImageInvalidResolution.AppendLine();
                                                    if (MinVerticalResolution.HasValue) { sbImageInvalidResolution.AppendLine(Strings.MinVerticalResolutionColon + " " + MinVerticalResolution.ToString()); }
                                                    if (MaxVerticalResolution.HasValue) { sbImageInvalidResolution.AppendLine(Strings.MaxVerticalResolutionColon + " " + MaxVerticalResolution.ToString()); }
                                                    if (MinHorizontalResolution.HasValue) { sbImageInvalidResolution.AppendLine(Strings.MinHorizontalResolutionColon + " " + MinHorizontalResolution.ToString()); }
                                                    if (MaxHorizontalResolution.HasValue) { sbImageInvalidResolution.AppendLine(Strings.MaxHorizontalResolutionColon + " " + MaxHorizontalResolution.ToString()); }
                                                }

                                                if (failedCrit)
                                                {
                                                    if (sbImagesFailedCriteria.Length == 0)
                                                    {
                                                        sbImagesFailedCriteria.AppendLine();
                                                        sbImagesFailedCriteria.AppendLine(Strings.TheFollowingImagesDoNotMeetTheAboveCriteria);
                                                        sbImagesFailedCriteria.AppendLine();
                                                    }
                                                    sbImagesFailedCriteria.AppendLine(imageName);
                                                }
                                                else if (failedLoading)
                                                {
                                                    if (sbImageLoadingErrors.Length == 0)
                                                    {
                                                        sbImageLoadingErrors.AppendLine();
                                                        sbImageLoadingErrors.AppendLine(Strings.TheFollowingImagesCouldNotBeLoaded);
                                                        sbImageLoadingErrors.AppendLine();
                                                    }
                                                    sbImageLoadingErrors.AppendLine(imageName);
                                                }

                                                // Each failing image adds one to the count, whether
                                                // it failed the limits or failed to load.
                                                failedRecordCount = failedRecordCount + 1;
                                            }                                            
                                        }
                                    }
                                }
                            } // end if helpimage != null                           
                        } // end while

                    } // end using reader
                } // end using command
            } // end Using connection

            //There were no failures
            validationPassed = failedRecordCount == 0;
            // The message always contains the two line breaks, even when all three parts are
            // empty.
            message = sbImageInvalidResolution + System.Environment.NewLine + sbImagesFailedCriteria + System.Environment.NewLine + sbImageLoadingErrors;
            return validationPassed;
        }

        /// <summary>
        /// When implemented in a derived class, determines
        /// whether a windowGroup meets the specific rule.
        /// </summary>
        /// <param name="windowGroup">The ProductSelection on which
        /// to run the conformance rule.</param>
        /// <param name="message">Information describing the results of running the rule.</param>
        /// <param name="failedRecordCount">The number of records that failed " +
        ///                                  "testing against the rule.</param>
        /// <returns>False if the windowGroup fails this rule, otherwise true.</returns>
        /// <exception cref="TormeVex.PKConformanceRules.InvalidRuleParameterException">if the Parameters of the 
        /// ConformanceRule are not valid.</exception>
        /// <remarks>Derived classes must implement this method.</remarks>
        /// <exception cref="System.Exception">if there is a problem testing the rule</exception>
        public override bool Conforms(AWindowGroup windowGroup, out string message,
                                        out int failedRecordCount)
        {
            throw new Exception(Strings.TheConformanceRuleIsNotSupportedInThisContext);
        }

        /// <summary>
        /// When implemented in a derived class, validates all of the 
        /// parameters for the specific rule.
        /// </summary>
        /// <param name="message">Any error messages.</param>
        /// <returns>True if the parameters conform, otherwise false
        /// and the message parameter describes the errors.</returns>
        /// <remarks>Derived classes must implement this method.</remarks>
        public override bool ValidateParameters(out string message)
        {
            message = string.Empty;
            bool parameterFound = false;
            decimal parameterValue;

            // Each limit comes from a decimal parameter and is narrowed to float. Min and Max are
            // not compared, so a Min above its Max makes every image that loads fail that axis.
            if (Convert.ToBoolean(ConformanceRule.Parameters.TryGetValue("MinVerticalResolution", out parameterValue)))
            {
                MinVerticalResolution = Convert.ToSingle(parameterValue);
                parameterFound = true;
            }

            if (Convert.ToBoolean(ConformanceRule.Parameters.TryGetValue("MaxVerticalResolution", out parameterValue)))
            {
                MaxVerticalResolution = Convert.ToSingle(parameterValue);
                parameterFound = true;
            }

            if (Convert.ToBoolean(ConformanceRule.Parameters.TryGetValue("MinHorizontalResolution", out parameterValue)))
            {
                MinHorizontalResolution = Convert.ToSingle(parameterValue);
                parameterFound = true;
            }

            if (Convert.ToBoolean(ConformanceRule.Parameters.TryGetValue("MaxHorizontalResolution", out parameterValue)))
            {
                MaxHorizontalResolution = Convert.ToSingle(parameterValue);
                parameterFound = true;
            }

            //Check if at least one of the parameters is set
            if (!parameterFound)
            {
                message = Strings.ThereMustBeAtLeastOneNumericImageResolutionParameterForTheRule;
                message = message + System.Environment.NewLine + System.Environment.NewLine;
                message = message + "MinVerticalResolution" + System.Environment.NewLine;
                message = message + "MaxVerticalResolution" + System.Environment.NewLine;
                message = message + "MinHorizontalResolution" + System.Environment.NewLine;
                message = message + "MaxHorizontalResolution" + System.Environment.NewLine;
            }

            return parameterFound;
        }

        #endregion
    }
}
