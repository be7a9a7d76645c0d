/*
 * Checks that AlveVioRenderPDF runs a report from the local SQLite store over each line item
 * master that has a drawing, writing one PDF per such line. The test puts a report and its heading
 * subreport into the ActiveReports table and exports two lines, one with a drawing and one
 * without. It then reads the PDF's text for the heading label and the detail fields.
 */
using System;
using System.Collections.Generic;
using System.Data.Common;
using System.IO;
using System.Linq;
using TormeVex.Brands;
using TormeVex.Quotation;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.Controls.RenderControl;
using ZALDETIA.Controls.RenderControl.Primes;
using ZALDETIA.LocalDataAccess;

namespace TalsaVel.Tests
{
    public class AlveVioRenderPDFTests
    {
        /// <summary>
        /// Values are bound in order to the SQL's "?" placeholders, since the parameters have no
        /// names.
        /// </summary>
        private static void Insert(DbConnection connection, string sql, params object[] values)
        {
            using (DbCommand command = connection.CreateCommand())
            {
                command.CommandText = sql;
                foreach (object value in values)
                {
                    DbParameter parameter = command.CreateParameter();
                    parameter.Value = value;
                    command.Parameters.Add(parameter);
                }
                command.ExecuteNonQuery();
            }
        }

        [Fact]
        public void ExportPdf_RunsTheNamedReportOfTheLocalStoreOverEachLineWithADrawingIntoItsOwnPdf()
        {
            string folder = Directory.CreateDirectory(Path.Combine(Path.GetTempPath(), Path.GetRandomFileName())).FullName;
            try
            {
                var app = new clsApplicationObject { AppConfig = new clsApplicationConfiguration() };
                app.LocalDataAccess = new clsDataAccess(BrandDatabaseType.SqlLite, Path.Combine(folder, "BrabeRen.db3"), folder + Path.DirectorySeparatorChar, Guid.Empty, app.AppConfig, new CacheOptions());
                // The first read makes the reports table; the report and its heading subreport go in as the server's copy brings them.
                Assert.Null(app.LocalDataAccess.GetActiveReport("Drawing"));
                using (DbConnection connection = app.LocalDataAccess.GetDBConnection())
                {
                    const string insert = "INSERT INTO ActiveReports (ReportID, Name, XMLDefinition, RecordSetPattern, ManufacturerOnly, SubReport) VALUES (?, ?, ?, ?, 0, ?)";
                    // The Drawing report's page header pulls in the heading by its report name,
                    // and its detail lists four fields over the "/LineItemMaster" records.
                    Insert(connection, insert, "1", "Drawing", "<Report><Section Type=\"PageHeader\"><SubReport Name=\"Heading\" ReportName=\"Drawing heading\" /></Section>" +
                        "<Section Type=\"Detail\"><TextBox DataField=\"QuoteNumber\" /><TextBox DataField=\"LineItemMasterNumber\" /><TextBox DataField=\"Quantity\" /><TextBox DataField=\"RoomLocation\" /></Section></Report>",
                        "/LineItemMaster", 0);
                    // The heading is marked as a subreport, with the last column 1, and runs over
                    // the root "/".
                    Insert(connection, insert, "2", "Drawing heading", "<Report><Section Type=\"Detail\"><Label Text=\"Line drawing\" /></Section></Report>", "/", 1);
                }
                // An empty container is enough to count as a drawing; the second line has no
                // serialized drawing at all.
                var drawn = new clsLineItemMaster { Number = 3, Quantity = 2, SerializedDrawingPrimes = new PrimeConverter().ConvertPrimeToStream(new PrimeContainerList { new PrimeContainer() }) };
                drawn.LineItems.Add(new clsLineItem { Room = "Kitchen" });
                var notDrawn = new clsLineItemMaster { Number = 4 };

                // As the quote toolstrip's worker runs it for the Export PDF item.
                var renderPDF = new AlveVioRenderPDF(app) { ReportName = "Drawing", UseBorder = false };
                // As with the DXF export, the file name gets the line's number 3 put before the
                // extension.
                renderPDF.ExportPdf(Path.Combine(folder, "quote.pdf"), new clsQuotation { QuoteNumber = "Q-100" }, new List<clsLineItemMaster> { drawn, notDrawn });

                string pdf = File.ReadAllText(Path.Combine(folder, "quote3.pdf"));
                Assert.StartsWith("%PDF-1.4", pdf);
                Assert.Contains("(Line drawing) Tj", pdf);
                // The detail row shows four fields joined by two spaces: quote number, line number
                // 3, quantity 2 and the room as RoomLocation; below, the ordinal sort puts
                // "BrabeRen.db3" before "quote3.pdf" since 'B' sorts before 'q'.
                Assert.Contains("(Q-100  3  2  Kitchen) Tj", pdf);
                // A line without a drawing gets no PDF, and the line's data file is gone.
                Assert.Equal(new[] { "BrabeRen.db3", "quote3.pdf" }, Directory.GetFiles(folder).Select(Path.GetFileName).OrderBy(f => f, StringComparer.Ordinal));
            }
            finally
            {
                // Clearing SQLite's connection pools lets go of the database file so the folder
                // can be deleted.
                System.Data.SQLite.SQLiteConnection.ClearAllPools();
                Directory.Delete(folder, true);
            }
        }
    }
}
