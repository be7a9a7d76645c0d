/*
 * Checks the quote files the local store keeps in its save folder. When an edit takes a line out
 * of a quote, that line's file under "Lines" and its drawing under "LineItemDrawings" in the
 * quote's "-D" folder both go. When a quote loads, its project details come from a zipped file
 * under "Projects" named by the project ID.
 */
using System;
using System.IO;
using TormeVex;
using TormeVex.Quotation;
using Xunit;

namespace ZALDETIA.LocalDataAccess.Tests
{
    /// <summary>
    /// The quote's line, drawing and project files in the save folder, reached through the paths the
    /// store builds with backslashes (mapped by MONO_IOMAP=all, as every run here sets it).
    /// </summary>
    public class LocalFilesTests : IDisposable
    {
        /// <summary>
        /// A fresh LocalDatabase per test instance, released in Dispose; xUnit builds the class
        /// once per test, so tests share no files.
        /// </summary>
        private readonly LocalDatabase db = new LocalDatabase();

        public void Dispose() { db.Dispose(); }

        [Fact]
        public void ALineTakenOutOfTheQuoteLosesItsFileAndDrawings()
        {
            clsDataAccess access = db.Open();
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), Status = QuoteStatus.Open };
            clsLineItemMaster kept = new clsLineItemMaster(1), removed = new clsLineItemMaster(2);
            quote.AddLineItemMaster(kept);
            quote.AddLineItemMaster(removed);
            // The drawing is named by the line's ID plus ".png", the same name as the file written
            // below, so the edit has a drawing to remove.
            removed.DrawingFileNames.Add(removed.LineItemMasterID + ".png");
            Assert.True(access.AddSmartQuote(quote, db.UserID, false, null));
            // The quote's folder is its ID with "-D" appended, inside the store's folder; the
            // drawing file is written here by hand.
            string folder = Path.Combine(db.Folder, quote.QuotationID + "-D");
            Directory.CreateDirectory(Path.Combine(folder, "LineItemDrawings"));
            File.WriteAllText(Path.Combine(folder, "LineItemDrawings", removed.LineItemMasterID + ".png"), "png");

            quote.LineItemMasters.Remove(removed);
            Assert.True(access.EditQuote(quote));

            // Only the kept line's file, named by its ID with no extension, is left in Lines.
            Assert.Equal(new[] { Path.Combine(folder, "Lines", kept.LineItemMasterID.ToString()) }, Directory.GetFiles(Path.Combine(folder, "Lines")));
            Assert.Empty(Directory.GetFiles(Path.Combine(folder, "LineItemDrawings")));
        }

        [Fact]
        public void AQuoteLoadsItsProjectFromTheProjectFile()
        {
            clsDataAccess access = db.Open();
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), ProjectID = 7, ProjectName = "Lake house" };
            Assert.True(access.AddSmartQuote(quote, db.UserID, false, null));
            Directory.CreateDirectory(Path.Combine(db.Folder, "Projects"));
            // Zipped with the store's own file password, as its project files are.
            File.WriteAllBytes(Path.Combine(db.Folder, "Projects", "7"), Zip.ZipData("<Project ProjectID=\"7\" ProjectName=\"Lake house\" OpportunityID=\"OP-3\"/>", "<local-file-password>"));

            // The new quote holds only the ID, so its ProjectID and OpportunityID can come only
            // from the saved row and the project file.
            clsQuotation loaded = new clsQuotation { QuotationID = quote.QuotationID };
            Assert.True(access.LoadQuote(ref loaded));
            Assert.Equal(7, loaded.ProjectInfo.ProjectID);
            // "OP-3" appears only in the project file, so this shows the file was unzipped and
            // read.
            Assert.Equal("OP-3", loaded.ProjectInfo.OpportunityID);
        }
    }
}
