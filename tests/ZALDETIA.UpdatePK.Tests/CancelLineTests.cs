/*
 * Tests EditItemShared.SetLineCancelledStatus on a work quote that holds one line with one
 * window-and-door item. Cancelling sets the item's Canceled status, keeps the line in the quote
 * and reports the line in CanceledLines; setting it back to Active restores the item. A line whose
 * last revision date has passed is refused with a message that mentions LRD, unless the user's
 * security XML grants CanChangeOrderAfterLRD. Each test writes a minimal configuration file into
 * its own temporary folder, which Dispose deletes.
 */
using System;
using System.IO;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.ProgrammingPoints;
using Xunit;
using ZALDETIA.ApplicationConfiguration;
using ZALDETIA.ApplicationObject;
using ZALDETIA.User;

namespace ZALDETIA.UpdatePK.Tests
{
    public class CancelLineTests : IDisposable
    {
        /// <summary>
        /// xUnit builds a new instance for each test, so each test gets its own folder name.
        /// </summary>
        private readonly string m_sFolder = Path.Combine(Path.GetTempPath(), "updatepk" + Guid.NewGuid().ToString("N"));

        /// <summary>
        /// Runs after each test and tolerates a folder that was never created.
        /// </summary>
        public void Dispose()
        {
            if (Directory.Exists(m_sFolder))
                Directory.Delete(m_sFolder, true);
        }

        [Fact]
        public void CancellingALine_CancelsItsItemsAndKeepsItInTheQuote_AndReactivatingUndoesIt()
        {
            Directory.CreateDirectory(m_sFolder);
            // Gives clsApplicationConfiguration a configuration file with an empty settings
            // element to read from the folder.
            File.WriteAllText(Path.Combine(m_sFolder, clsApplicationConfiguration.IPConfigFileName), "<config><settings /></config>");
            EditItemShared editor = new EditItemShared(new clsApplicationObject { User = new clsUser(), AppConfig = new clsApplicationConfiguration(m_sFolder) }, new ProgrammingPoints(), null);
            clsLineItemMaster line = new clsLineItemMaster(1) { Quantity = 1 };
            line.LineItems.Add(new clsLineItem { Quantity = 1, ConfiguratorType = ConfiguratorTypes.WindowAndDoor });
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), Status = QuoteStatus.Work };
            quote.LineItemMasters.Add(line);

            // True means the status change was applied.
            Assert.True(editor.SetLineCancelledStatus(quote, line, CanceledStatus.Canceled, true, false, 0, out EditItemSharedResults cancelled));
            Assert.Equal(CanceledStatus.Canceled, line.LineItems[0].Canceled);
            Assert.Same(line, Assert.Single(quote.LineItemMasters));
            // The results pair the line's master ID with its new status.
            Assert.Equal(Tuple.Create(line.LineItemMasterID, CanceledStatus.Canceled), Assert.Single(cancelled.CanceledLines));

            Assert.True(editor.SetLineCancelledStatus(quote, line, CanceledStatus.Active, true, false, 0, out EditItemSharedResults reactivated));
            Assert.Equal(CanceledStatus.Active, line.LineItems[0].Canceled);
        }

        [Fact]
        public void ALinePastItsLastRevisionDate_IsCancelledOnlyByAUserWithTheRightToChangeAnOrderAfterIt()
        {
            Directory.CreateDirectory(m_sFolder);
            File.WriteAllText(Path.Combine(m_sFolder, clsApplicationConfiguration.IPConfigFileName), "<config><settings /></config>");
            clsLineItemMaster line = new clsLineItemMaster(1) { Quantity = 1 };
            // A last revision date of yesterday puts the line past it.
            line.LineItems.Add(new clsLineItem { Quantity = 1, ConfiguratorType = ConfiguratorTypes.WindowAndDoor, LastRevisionDate = DateTime.Today.AddDays(-1) });
            clsQuotation quote = new clsQuotation { QuotationID = Guid.NewGuid(), Status = QuoteStatus.Work };
            quote.LineItemMasters.Add(line);
            // Starting at true means the assertion below can only pass if the call itself returned
            // false.
            bool cancelled = true;

            // MessageBoxCloser returns the text of the message box raised during the call, which
            // here is the refusal.
            string message = MessageBoxCloser.Run(() => cancelled = new EditItemShared(new clsApplicationObject { User = new clsUser(), AppConfig = new clsApplicationConfiguration(m_sFolder) }, new ProgrammingPoints(), null)
                .SetLineCancelledStatus(quote, line, CanceledStatus.Canceled, true, false, 0, out EditItemSharedResults refused));
            Assert.False(cancelled);
            Assert.Contains("LRD", message);
            // The refused call leaves the item Active.
            Assert.Equal(CanceledStatus.Active, line.LineItems[0].Canceled);

            // This security XML grants CanChangeOrderAfterLRD, so the same request now goes
            // through.
            clsUser user = new clsUser { SecurityXML = "<ZALDETIASecurity><CanChangeOrderAfterLRD value=\"1\" /></ZALDETIASecurity>" };
            Assert.True(new EditItemShared(new clsApplicationObject { User = user, AppConfig = new clsApplicationConfiguration(m_sFolder) }, new ProgrammingPoints(), null)
                .SetLineCancelledStatus(quote, line, CanceledStatus.Canceled, true, false, 0, out EditItemSharedResults allowed));
            Assert.Equal(CanceledStatus.Canceled, line.LineItems[0].Canceled);
        }
    }
}
