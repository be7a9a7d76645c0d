using System;
using System.Collections.Generic;
using System.Data;
using System.Drawing;
using System.IO;
using System.Linq;
using System.Text;

namespace PKConformanceRulesLibrary
{
    /// <summary>
    /// The checks shared by the image conformance rules. The Get...SqlCommand queries list every
    /// image a PK refers to as (TableName, ImageName) rows, TableName being the label the rules
    /// pass in their table lists; ValidateFromDatabase and ValidateSingleImage check each image
    /// against ImageDirectory.
    /// </summary>
    public class ImageValidationHelper
    {
        private const string IgnoreUnansweredAnswersParameter = "IgnoreUnansweredAnswers";

        /// <summary>The folder that image names are relative to.</summary>
        public string ImageDirectory { get; set; }

        /// <summary>Set by the IgnoreUnansweredAnswers rule parameter (non-zero).</summary>
        public bool IgnoreUnansweredAnswers { get; set; }

        /// <summary>
        /// Reads the optional IgnoreUnansweredAnswers parameter; any other parameter is not
        /// supported and fails with a message naming it.
        /// </summary>
        public bool ValidateInputParamters(Dictionary<string, decimal> parameters, out string message)
        {
            message = string.Empty;
            decimal value;
            IgnoreUnansweredAnswers = parameters != null && parameters.TryGetValue(IgnoreUnansweredAnswersParameter, out value) && value != 0;
            List<string> unsupported = parameters == null ? new List<string>() : parameters.Keys.Where(name => name != IgnoreUnansweredAnswersParameter).ToList();
            if (unsupported.Count > 0)
            {
                message = "The following parameters are not supported by the rule:" + Environment.NewLine + string.Join(Environment.NewLine, unsupported)
                    + Environment.NewLine + Environment.NewLine + "Supported: " + IgnoreUnansweredAnswersParameter;
                return false;
            }
            return true;
        }

        private static string Select(string label, string table, string column, bool includeEmpty, string condition = null)
        {
            return "SELECT '" + label + "' AS TableName, " + column + " AS ImageName FROM dbo." + table + " WITH (NOLOCK)"
                + (includeEmpty ? "" : " WHERE " + column + " IS NOT NULL")
                + (condition == null ? "" : (includeEmpty ? " WHERE " : " AND ") + condition);
        }

        private static string Union(IEnumerable<string> selects)
        {
            return string.Join(Environment.NewLine + "UNION ALL" + Environment.NewLine, selects) + Environment.NewLine + "ORDER BY TableName, ImageName";
        }

        /// <summary>Images of the product tree nodes and the quick codes.</summary>
        public string GetProductTreeSqlCommand(bool includeEmpty)
        {
            return Union(new[]
            {
                Select("Product Tree", "Tree", "ImageLocation", includeEmpty),
                Select("Quick Codes", "QuickCode", "ProductTreeImageLocation", includeEmpty),
                Select("Fully Configured Quick Codes", "FullyConfiguredQuickCodes", "ProductTreeImageLocation", includeEmpty)
            });
        }

        /// <summary>
        /// Help images of the answer tables. With IgnoreUnansweredAnswers the answers whose backend
        /// name is @Answer and the dimension answers whose backend name is @Dimension are left out.
        /// </summary>
        public string GetAnswersSqlCommand(bool includeEmpty, bool skipGrillePattern)
        {
            List<string> selects = new List<string>
            {
                Select(Strings.Answers, "Answers", "HelpImage", includeEmpty, IgnoreUnansweredAnswers ? "BackendName <> @Answer" : null),
                Select(Strings.DimensionAnswers, "DimensionAnswers", "HelpImage", includeEmpty, IgnoreUnansweredAnswers ? "BackendName <> @Dimension" : null),
                Select(Strings.GrilleAppAnswers, "GrilleAppAnswer", "HelpImage", includeEmpty),
                Select(Strings.GrilleApps, "GrilleApp", "HelpImage", includeEmpty)
            };
            if (!skipGrillePattern)
            {
                selects.Add(Select(Strings.GrillePatterns, "GrillePattern", "HelpImage", includeEmpty));
            }
            selects.Add(Select(Strings.LayoutAnswers, "LayoutAnswers", "HelpImage", includeEmpty));
            selects.Add(Select(Strings.MullAnswers, "MullAnswers", "HelpImage", includeEmpty));
            selects.Add(Select(Strings.Mulls, "Mulls", "HelpImage", includeEmpty));
            selects.Add(Select(Strings.MullValues, "MullValues", "HelpImage", includeEmpty));
            selects.Add(Select(Strings.RoomAnswers, "RoomAnswers", "HelpImage", includeEmpty));
            selects.Add(Select(Strings.WindowDimensionAnswers, "WindowDimensionAnswers", "HelpImage", includeEmpty));
            selects.Add(Select(Strings.WindowGroupDimensionAnswers, "WindowGroupDimensionAnswers", "HelpImage", includeEmpty));
            selects.Add(Select(Strings.WrappingAnswers, "WrappingAnswers", "HelpImage", includeEmpty));
            selects.Add(Select("Answer Display Property Overrides", "AnswerDisplayPropertyOverrides", "HelpImage", includeEmpty));
            return Union(selects);
        }

        /// <summary>The images of the series families: the templates of type 7 (the editor's TemplateTypes.SeriesFamily).</summary>
        public string GetSeriesFamilyImageSqlCommand()
        {
            return Union(new[] { Select("Series Families", "Templates", "ImageLocation", false, "Type = 7") });
        }

        /// <summary>The InfoLink images of every table that has one; the table is its label without spaces.</summary>
        public string GetInfoLinksSqlCommand(bool includeEmpty)
        {
            string[] labels =
            {
                "Window Dimension Answers", "Window Dimensions", "Windowsets", "Window Group Dimension Answers",
                "Window Group Dimensions", "Answers", "Questions", "Layout Questions", "Layout Answers",
                "Wrapping Answers", "Wrapping Questions", "Wrapping Question Groups", "Product Tree", "Brands",
                "Dimension Answers", "Dimensions", "Question Groups", "Answer Display Property Overrides",
                "Product List Tiles", "Product List Answers", "Product List Questions"
            };
            return Union(labels.Select(label => Select(label, label == "Product Tree" ? "Tree" : label.Replace(" ", ""), "InfoLinkURL", includeEmpty)));
        }

        /// <summary>
        /// Checks the image of each (TableName, ImageName) row whose table is in tables, and writes
        /// the failures to sb grouped by table in the order of tables.
        /// </summary>
        public void ValidateFromDatabase(IDataReader reader, List<string> tables, StringBuilder sb, out int failedRecordCount, bool mustLoadAsImage)
        {
            failedRecordCount = 0;
            Dictionary<string, StringBuilder> failures = new Dictionary<string, StringBuilder>();
            foreach (string table in tables)
            {
                failures[table] = new StringBuilder();
            }
            while (reader.Read())
            {
                string table = reader["TableName"] as string;
                string image = reader["ImageName"] as string;
                StringBuilder tableFailures;
                if (table == null || !failures.TryGetValue(table, out tableFailures))
                {
                    continue;
                }
                int failed;
                ValidateSingleImage(image, table, image, ref tableFailures, out failed, mustLoadAsImage);
                failedRecordCount += failed;
            }
            foreach (KeyValuePair<string, StringBuilder> table in failures)
            {
                if (table.Value.Length > 0)
                {
                    sb.AppendLine(table.Key + ":");
                    sb.Append(table.Value);
                    sb.AppendLine();
                }
            }
        }

        /// <summary>
        /// Checks that the named image exists under ImageDirectory and is not empty, and, when
        /// mustLoadAsImage, that it loads as an image. A blank name has no image and passes.
        /// </summary>
        public void ValidateSingleImage(string imageName, string tableName, string itemName, ref StringBuilder sb, out int failedCount, bool mustLoadAsImage)
        {
            failedCount = 0;
            if (string.IsNullOrWhiteSpace(imageName))
            {
                return;
            }
            string path = Path.Combine(ImageDirectory, imageName.Trim().Replace('\\', Path.DirectorySeparatorChar));
            string problem = null;
            if (!File.Exists(path))
            {
                problem = "the image does not exist";
            }
            else if (new FileInfo(path).Length == 0)
            {
                problem = "the image file is empty";
            }
            else if (mustLoadAsImage)
            {
                try
                {
                    using (Image.FromFile(path)) { }
                }
                catch
                {
                    problem = "the image could not be loaded";
                }
            }
            if (problem != null)
            {
                sb.AppendLine((tableName + " " + itemName).Trim() + " (" + imageName + "): " + problem);
                failedCount = 1;
            }
        }
    }
}
