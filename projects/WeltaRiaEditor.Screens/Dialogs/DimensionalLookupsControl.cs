using System.Windows.Forms;

namespace WeltaRiaEditor
{
    /// <summary>
    /// A lookup table's notes, as the lookup screens show and save them (the BOM Generator's frmLookUps and
    /// FormEditRangeLookups, the editor's FormDrawingParameterLookUps; written from their
    /// calls, the notes dialog frmTableNotes as the pricing codes screen opens it).
    /// </summary>
    public static class DimensionalLookupsControl
    {
        /// <summary>
        /// Gives the table being saved its notes: a saved table's are those last loaded (their
        /// edits are saved as they are made), a new table's those kept for it. Returns whether
        /// the save writes notes.
        /// </summary>
        public static bool PrepareNotesForSave(RuleLookup lookup, RuleLookup lastLoaded, bool existingTable, string notesForNewTable)
        {
            lookup.TableNotes = existingTable ? (lastLoaded != null ? lastLoaded.TableNotes : null) : notesForNewTable;
            return !string.IsNullOrEmpty(lookup.TableNotes);
        }

        /// <summary>
        /// Shows the table's notes (a new table's are those kept for it). Changed notes of a new
        /// table are kept for its save; a saved table's are saved at once. The button shows whether
        /// there are notes.
        /// </summary>
        public static void DisplayTableNotes(bool readOnly, bool newTable, ref string notesForNewTable, RuleLookup lastLoaded,
            EditorAppObject appObject, IWin32Window owner, ToolStripItem notesButton)
        {
            if (!newTable && lastLoaded == null)
                return;

            string notes = newTable ? notesForNewTable : lastLoaded.TableNotes;
            using (frmTableNotes form = new frmTableNotes(notes ?? string.Empty, readOnly || appObject.IsTestOnlyMode))
            {
                form.ShowDialog(owner);
                if (!form.NotesAreDirty)
                    return;

                if (newTable)
                {
                    notesForNewTable = form.TableNotes;
                }
                else
                {
                    lastLoaded.TableNotes = form.TableNotes;
                    appObject.DataAccess.SaveNotesForLookupTable(lastLoaded.UseType, lastLoaded.ID, form.TableNotes);
                }
                notesButton.Image = string.IsNullOrWhiteSpace(form.TableNotes) ? Properties.Resources.XPNoNotes : Properties.Resources.XPNotes;
            }
        }
    }
}
