/*
 * Maps each window set from the editor's own data access to a window set in a target brand, stored
 * as rows of TransformWindowSets. On load it caches every brand's window-set list in
 * m_dctBrandWindowSetLists, adds one grid row per source window set, preselects brand and target
 * from the existing rows, and snapshots the grid into m_dctRecordsOnLoad. Changing a brand cell
 * refills that row's target combo from the cache. Save rebuilds records from the grid, checks
 * them, and deletes or rewrites only the rows that differ from the snapshot.
 */
using WeltaRiaEditor.Data;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data.SqlClient;
using System.Windows.Forms;

namespace WeltaRiaEditor
{
   public partial class TransWindowsetMapping : Form
   {
      /// <summary>
      /// Grid state as it stood right after loading, keyed by source window set ID; Save writes
      /// only records that differ from it and throws for any source ID missing from it.
      /// </summary>
      Dictionary<int, TransWindowSetMappingRecord> m_dctRecordsOnLoad;
      /// <summary>
      /// Window-set lists per BrandID, filled once on load so that changing a brand cell needs no
      /// database call; the -1 pseudo-brand has no entry.
      /// </summary>
      Dictionary<int, WindowSetList> m_dctBrandWindowSetLists;

      public TransWindowsetMapping()
      {
         InitializeComponent();
      }

      private void TransWindowsetMapping_Load(object sender, EventArgs e)
      {
         EditorAppObject eao = EditorAppObject.Instance();
         
         WindowSetList wslSource = eao.DataAccess.GetWindowsetsInTreeOrder();

         var lstBrands = eao.Brands.Clone();
         // A pseudo-brand with ID -1 stands for "no mapping": its rows are deleted on save, and it
         // is skipped when loading lists, in the duplicate check and in the completeness check.
         TormeVex.Brands.Brand notSetBrand = new TormeVex.Brands.Brand();
         notSetBrand.DisplayName = "(Not Set)";
         notSetBrand.BrandID = -1;
         lstBrands.Add(notSetBrand);

         m_dctBrandWindowSetLists = new Dictionary<int, WindowSetList>();

         foreach (TormeVex.Brands.Brand brand in lstBrands)
         {
            IEditorDataAccess ida = null;
            if (brand.BrandID != -1)
            {
               // Brand 0 reads through the editor's existing data access; any other brand opens a
               // remote access from its own connection string.
               if (brand.BrandID == 0)
               {
                  ida = EditorAppObject.Instance().DataAccess;
               }
               else
               {
                  ida = new EditorRemoteDataAccess(
                     brand.SqlConnectionString, "",
               "", "", null);
               }

               var wsl = ida.GetWindowsetsInTreeOrder();
               // Add throws if two brands share a BrandID.
               m_dctBrandWindowSetLists.Add(brand.BrandID, wsl);
            }            
         }



         var dctWsTransMapping = new Dictionary<int, TransWindowSetMappingRecord>();
         using (SqlConnection sqlConn = eao.GetOpenBrandPPConnection())
         {
            using (SqlCommand sqlCmd = new SqlCommand("SELECT * FROM TransformWindowSets ", sqlConn))
            {
               using (SqlDataReader sqlDr = sqlCmd.ExecuteReader())
               {
                  while (sqlDr.Read())
                  {
                     int currentSourceWSID = (int)sqlDr["SourceWSID"];
                     int currentTargetBrand = (int) sqlDr["TargetBrand"];
                     int currentTargetWSID = (int) sqlDr["TargetWSID"];
                     // Add throws if the table holds two rows for the same SourceWSID.
                     dctWsTransMapping.Add(currentSourceWSID, new TransWindowSetMappingRecord(currentSourceWSID, currentTargetBrand, currentTargetWSID));
                  }
                  sqlDr.Close();
               }
            }
         }

         foreach(WindowSet ws in wslSource)
         {
            int wsid = ws.WindowSetID;

            string wsName = ws.stext;

            // The two values fill the first two columns (ID and name); the combo columns start
            // empty.
            int rIdx = dgvMain.Rows.Add(wsid, wsName);
            DataGridViewRow dgvr = dgvMain.Rows[rIdx];

            DataGridViewComboBoxCell cbBrand = (DataGridViewComboBoxCell)dgvr.Cells["clmBrand"];
            cbBrand.DataSource = lstBrands;
            // The cell value is the brand's DisplayName, not its ID, so brands are matched back by
            // name both here and when reading the grid.
            cbBrand.ValueMember = "DisplayName";

            if (dctWsTransMapping.ContainsKey(wsid))
            {
               // Stays "(Not Set)" if the stored brand ID matches no listed brand; otherwise the
               // last brand with that ID wins.
               cbBrand.Value = "(Not Set)";
               foreach (TormeVex.Brands.Brand brand in lstBrands)
               {
                  if (brand.BrandID == dctWsTransMapping[wsid].TargetBrandID)
                  {
                     cbBrand.Value = brand.DisplayName;
                  }
               }
            }
            else
            {
               cbBrand.Value = "(Not Set)";
            }

            // The target items are read just after the brand value is set above; setting that
            // value raises CellValueChanged, whose handler fills this row's target list for the
            // chosen brand.
            DataGridViewComboBoxCell cbWDWSID = (DataGridViewComboBoxCell)dgvr.Cells["clmTargetWindowset"];

            if (dctWsTransMapping.ContainsKey(wsid))
            {
               foreach (KeyValuePair<string,WindowSet> kvp in cbWDWSID.Items)
               {
                  if (kvp.Value.WindowSetID == dctWsTransMapping[wsid].TargetWindowsetID)
                  {
                     // The value is the KeyValuePair key, the window set's display text, matching
                     // the combo's ValueMember of "Key".
                     cbWDWSID.Value = kvp.Key;
                  }
               }
            }
         }

         // Taken after the grid is filled, so unmapped rows appear in the snapshot as brand -1
         // with target -1 and compare equal if left untouched.
         m_dctRecordsOnLoad = GetRecordsFromCurrentGridState();
      }

      private void dgvMain_CellValueChanged(object sender, DataGridViewCellEventArgs e)
      {
         // Header cells report index -1 and are ignored.
         if (e.ColumnIndex > -1 && (e.RowIndex) > -1)
         {
            DataGridViewCell cel = dgvMain[e.ColumnIndex, e.RowIndex];
            if (cel is DataGridViewComboBoxCell)
            {
               DataGridViewComboBoxCell cb = (cel as DataGridViewComboBoxCell);

               if (dgvMain.Columns[cb.ColumnIndex].Name == "clmBrand")
               {
                  TormeVex.Brands.Brand selectedBrand = null;

                  foreach(TormeVex.Brands.Brand brand in cb.Items)
                  {
                     if (brand.DisplayName == (string)cb.Value)
                     {
                        selectedBrand = brand;
                        break;
                     }
                  }

                  DataGridViewComboBoxCell cbWindowset = (DataGridViewComboBoxCell)dgvMain.Rows[e.RowIndex].Cells["clmTargetWindowset"];
                  // When the row already has a target list, it is replaced by a list holding only
                  // "(Not Set)" and the value reset, so the old target cannot survive under a new
                  // brand.
                  if (cbWindowset.DataSource != null)
                  {
                     var lstTemp = new List<KeyValuePair<string, WindowSet>>();
                     lstTemp.Add(new KeyValuePair<string, WindowSet>("(Not Set)", null));

                     cbWindowset.DataSource = lstTemp;
                     cbWindowset.ValueMember = "Key";
                     cbWindowset.Value = "(Not Set)";
                  }


                  if (selectedBrand.BrandID == -1)
                  {
                     // With the pseudo-brand chosen, the target stays at "(Not Set)" alone.
                     return;
                  }

                  var wsl = m_dctBrandWindowSetLists[selectedBrand.BrandID];

                  var lstWSs = new List<KeyValuePair<string, WindowSet>>();
                  foreach (WindowSet ws in wsl)
                  {
                     var tempKVP = new KeyValuePair<string, WindowSet>(ws.stext, ws);
                     lstWSs.Add(tempKVP);
                  }
                  // After the reset above, the brand's window sets are appended after "(Not Set)".
                  // A row whose target list was never set gets only the brand's window sets, with
                  // no "(Not Set)" entry.
                  if (cbWindowset.DataSource != null)
                  {
                     var lstTemp = cbWindowset.DataSource as List<KeyValuePair<string, WindowSet>>;            
                     lstTemp.AddRange(lstWSs);
                  }
                  else
                  {                     
                     cbWindowset.DataSource = lstWSs;
                     cbWindowset.ValueMember = "Key";
                  }
               }
            }
         }
      }

      /// <summary>
      /// Builds one record per grid row. Brand and target are found by comparing display text
      /// against the cell value, so the last item with a matching text wins. A target left at "(Not
      /// Set)", or one whose text matches no item, yields target ID -1.
      /// </summary>
      private Dictionary<int, TransWindowSetMappingRecord> GetRecordsFromCurrentGridState()
      {
         Dictionary<int, TransWindowSetMappingRecord> dctRetVal = new Dictionary<int, TransWindowSetMappingRecord>();

         foreach (DataGridViewRow dgvr in dgvMain.Rows)
         {
            int sourceWSID = (int)dgvr.Cells["clmSourceWSID"].Value;

            DataGridViewComboBoxCell cbBrand = (DataGridViewComboBoxCell)dgvr.Cells["clmBrand"];
            TormeVex.Brands.Brand selectedBrand = null;
            foreach (TormeVex.Brands.Brand brand in cbBrand.Items)
            {
               if (brand.DisplayName == (string)cbBrand.Value)
               {
                  selectedBrand = brand;
               }
            }

            int targetBrandID = selectedBrand.BrandID;

            DataGridViewComboBoxCell cmbTargetWS = (DataGridViewComboBoxCell)dgvr.Cells["clmTargetWindowset"];
            KeyValuePair<string, WindowSet> selectedWS = new KeyValuePair<string, WindowSet>("(Not Set)", null);
            foreach (KeyValuePair<string, WindowSet> kvp in cmbTargetWS.Items)
            {
               if (kvp.Key == (string)cmbTargetWS.Value)
               {
                  selectedWS = kvp;
               }
            }

            int targetWindowsetID = -1;

            if(selectedWS.Value != null)
            {
               targetWindowsetID = selectedWS.Value.WindowSetID;
            }

            dctRetVal.Add(sourceWSID, new TransWindowSetMappingRecord(sourceWSID, targetBrandID, targetWindowsetID));
         }
         return dctRetVal;
      }

      private void btnCancel_Click(object sender, EventArgs e)
      {
         Close();
      }

      private void btnSave_Click(object sender, EventArgs e)
      {
         // Checks run over every record before anything is written, so any failing check leaves
         // the table unchanged.
         Dictionary<int, TransWindowSetMappingRecord> currDct = GetRecordsFromCurrentGridState();

         List<TransWindowSetMappingRecord> lstRecordsToUpdate = new List<TransWindowSetMappingRecord>();

         foreach(TransWindowSetMappingRecord rec in currDct.Values)
         {
            int brandID = rec.TargetBrandID;
            int twsid = rec.TargetWindowsetID;

            // Rejects two distinct sources that point at the same brand and window set. For
            // example, sources 5 and 9 both mapped to brand 2, window set 14 stop the save and
            // name 5 and 9. Rows with brand -1 are exempt, so any number of rows may stay unset.
            foreach (TransWindowSetMappingRecord rec2 in currDct.Values)
            {
               if (rec2.SourceWindowsetID != rec.SourceWindowsetID)
               {
                  if (rec2.TargetBrandID != -1)
                  {
                     if (rec2.TargetWindowsetID == rec.TargetWindowsetID)
                     {
                        if (rec2.TargetBrandID == rec.TargetBrandID)
                        {
                           MessageBox.Show("Multiple source WSID records were found pointing to the same targets, " +
                              "please fix one of the following WSID records: " + rec.SourceWindowsetID.ToString() + ", " + rec2.SourceWindowsetID.ToString());
                           return;
                        }
                     }
                  }
               }
            }

            // Records equal to the snapshot are skipped and are neither checked for completeness
            // nor written.
            if (m_dctRecordsOnLoad.ContainsKey(rec.SourceWindowsetID))
            {
               if (!m_dctRecordsOnLoad[rec.SourceWindowsetID].SameData(rec))
               {
                  // A brand with no target window set is incomplete and blocks the whole save.
                  if (rec.TargetBrandID != -1 && !rec.IsFullyPopulated())
                  {
                     MessageBox.Show("Please choose a target window set for WSID record: " + rec.SourceWindowsetID.ToString());
                     return;
                  }
                  lstRecordsToUpdate.Add(rec);
               }
            }
            else
            {
               throw new Exception("A new record was found that was not known at the time of form load, this could indicate database corruption.");
            }
         }

         EditorAppObject eao = EditorAppObject.Instance();
         using (SqlConnection sqlConn = eao.GetOpenBrandPPConnection())
         {
            string deleteSQL = " DELETE FROM TransformWindowSets WHERE SourceWSID = @swsid ";
            string insertSQL = " INSERT INTO TransformWindowSets VALUES (@swsid,@tbid,@twsid) ";

            foreach (TransWindowSetMappingRecord rec in lstRecordsToUpdate)
            {
               // Choosing "(Not Set)" removes the source's mapping row.
               if (rec.TargetBrandID == -1)
               {
                  using (SqlCommand sqlCmd = new SqlCommand(deleteSQL, sqlConn))
                  {
                     sqlCmd.Parameters.AddWithValue("swsid", rec.SourceWindowsetID);
                     sqlCmd.ExecuteNonQuery();
                  }
               }
               else
               {
                  // Delete and insert run as a single batch, so a changed mapping replaces the old
                  // row instead of adding a second row for the same SourceWSID. The parameters are
                  // bound by name, so their order does not matter.
                  using (SqlCommand sqlCmd = new SqlCommand(deleteSQL + insertSQL, sqlConn))
                  {
                     sqlCmd.CommandText = deleteSQL + insertSQL;
                     sqlCmd.Parameters.AddWithValue("tbid", rec.TargetBrandID);
                     sqlCmd.Parameters.AddWithValue("twsid", rec.TargetWindowsetID);
                     sqlCmd.Parameters.AddWithValue("swsid", rec.SourceWindowsetID);
                     sqlCmd.ExecuteNonQuery();
                  }
               }
            }
         }
         // The form closes only after every changed record has been written; any failed check
         // returns earlier and keeps it open.
         Close();
      }
   }
}
