/*
 * Lists the discount buckets of one discount in a grid and writes adds, edits, copies and deletes
 * straight to the discountbuckets table. Each grid row's Tag holds its DiscountBucket, and the
 * Edit, Copy and Delete handlers read it back from there. Add, Edit and Copy open
 * FormEditDiscountBucket, which changes the bucket object in place. On OK the object goes to
 * AddBucket or UpdateBucket. Every database change ends with Initialize, which reloads all rows. A
 * zero threshold and a DateTime.MinValue date stand for SQL NULL both when saving and when
 * loading.
 */
using System;
using System.Data.SqlClient;
using System.Windows.Forms;
using System.Windows.Forms.Integration;
using System.Drawing;
using System.Globalization;
using TormeVex;

using PrineDex;
using ObbeLor.ViewModels;

namespace ObbeLor
{
    public partial class FormDiscountBuckets : Form
    {
        #region Constants

        /// <summary>
        /// Discount whose buckets are shown; its DiscountID filters the load and is written into
        /// each new bucket.
        /// </summary>
        private Discount m_oD = null;
        /// <summary>
        /// Date pattern with a literal T, used with the invariant culture so date literals in the
        /// SQL text come out the same whatever the user's regional settings.
        /// </summary>
        private const string SQL_SERVER_INVARIANT_DATETIME_FORMAT = "yyyy-MM-ddTHH:mm:ss";
        /// <summary>
        /// Each database method first checks this for null or empty and then does nothing, except
        /// Delete, which shows a message.
        /// </summary>
        private string m_sConnectionString;

        #endregion Constants


        #region Constructor

        /// <summary>
        /// The fields are assigned before Initialize because it loads the grid from the database
        /// with them.
        /// </summary>
        public FormDiscountBuckets(Discount oD, string connectionString, Icon applicationIcon)
        {
            InitializeComponent();

            m_oD = oD;
            m_sConnectionString = connectionString;

            Icon = applicationIcon;
            Initialize();
        }

        #endregion


        #region Event Handlers

        private void butAdd_Click(object sender, EventArgs e)
        {
            DiscountBucket oDB = new DiscountBucket();
            FormEditDiscountBucket feDB = new FormEditDiscountBucket(oDB, m_sConnectionString, Icon);

            // ShowDialog blocks until the editor sets DialogResult; only OK means the editor has
            // written the entered values into oDB.
            if (feDB.ShowDialog(this) == DialogResult.OK)
            {
                AddBucket(oDB);
            }  
        }

        private void butEdit_Click(object sender, EventArgs e)
        {
            // SelectedRows is empty when no row is chosen; MultiSelect is off, so index 0 is the
            // only selected row.
            if (dgvBucketList.SelectedRows.Count > 0 && dgvBucketList.SelectedRows[0].Tag != null)
            {
                // The editor changes this same object, so after OK it already carries the new
                // values that UpdateBucket writes under its unchanged DiscountBucketID; on Cancel
                // nothing is written to it.
                DiscountBucket oDB = (DiscountBucket) dgvBucketList.SelectedRows[0].Tag;
                FormEditDiscountBucket feDB = new FormEditDiscountBucket(oDB, m_sConnectionString, Icon);

                if (feDB.ShowDialog(this) == DialogResult.OK)
                {
                    UpdateBucket(oDB);
                }
            }
        }

        private void butCopy_Click(object sender, EventArgs e)
        {
            if (dgvBucketList.SelectedRows.Count > 0 && dgvBucketList.SelectedRows[0].Tag != null)
            {
                DiscountBucket oSource = (DiscountBucket) dgvBucketList.SelectedRows[0].Tag;
                DiscountBucket oDB = new DiscountBucket();
                // The source ID is carried over so the editor treats the copy as an existing
                // bucket and fills in its fields; AddBucket ignores this ID and takes a fresh one
                // from GetNextBucketID, so the source row is not overwritten.
                oDB.DiscountBucketID = oSource.DiscountBucketID;
                oDB.LowThreshold = oSource.LowThreshold;
                oDB.HighThreshold = oSource.HighThreshold;
                oDB.StartDate = oSource.StartDate;
                oDB.EndDate = oSource.EndDate;
                oDB.DiscountPercent = oSource.DiscountPercent;
                // A blank name leaves the editor's name box empty, so VerifyEntry makes the user
                // type a new name before OK.
                oDB.Name = string.Empty;
                FormEditDiscountBucket feDB = new FormEditDiscountBucket(oDB, m_sConnectionString, Icon);

                if (feDB.ShowDialog(this) == DialogResult.OK)
                {
                    AddBucket(oDB);
                }
            }
        }

        private void butDelete_Click(object sender, EventArgs e)
        {
            if (dgvBucketList.SelectedRows.Count > 0 && dgvBucketList.SelectedRows[0].Tag != null)
            {
                if (!string.IsNullOrEmpty(m_sConnectionString))
                {
                    // Choosing No leaves both the table and the grid unchanged.
                    if (ZALDETIABox.Show("Are you sure you want to delete the selected discount bucket?", "Delete", MessageBoxButtons.YesNo) == DialogResult.Yes)
                    {
                        DiscountBucket oDB = (DiscountBucket) dgvBucketList.SelectedRows[0].Tag;

                        // The row is matched by DiscountBucketID alone; GetNextBucketID hands out
                        // IDs from the maximum over the whole table, not per discount.
                        string query = "DELETE FROM discountbuckets WHERE discountbucketid = '" + oDB.DiscountBucketID.ToString() + "'";
                        using (SqlConnection conn = new SqlConnection(m_sConnectionString))
                        {
                            conn.Open();

                            using (SqlCommand cmd = new SqlCommand(query, conn))
                            {
                                cmd.ExecuteNonQuery();
                            }
                        }

                        // The grid is reloaded rather than having the row removed locally, so it
                        // shows what is left in the table.
                        Initialize();
                    }
                }
                else
                {
                    ZALDETIABox.Show("A braberen connection string is required to perform this action.", "Delete", MessageBoxButtons.OK);
                }
            }
        }

        private void butClose_Click(object sender, EventArgs e)
        {
            // Setting DialogResult closes the modally shown form; OK is returned in every case,
            // since each change has already been saved.
            this.DialogResult = DialogResult.OK;
        }

        #endregion


        private void Initialize()
        {
            dgvBucketList.BorderStyle = BorderStyle.None;

            DiscountBucketList listDBs = new DiscountBucketList();
            listDBs = LoadDiscountBuckets();

            // Rows are rebuilt from scratch on every call, so old Tag objects are dropped and
            // fresh ones come from the database.
            dgvBucketList.Rows.Clear();

            foreach(DiscountBucket oDB in listDBs)
            {
                int rowIndex = dgvBucketList.Rows.Add();

                DataGridViewRow Row = dgvBucketList.Rows[rowIndex];

                // Trim affects only the displayed text; the Tag object keeps the name as loaded.
                Row.Cells[dgvName.Index].Value = oDB.Name.Trim();
                Row.Cells[dgvLowValue.Index].Value = oDB.LowThreshold;
                // A high threshold of 0, which is how a NULL column loads, is shown as 999999;
                // only the cell changes, and the Tag object keeps 0, so saving it writes NULL
                // again.
                if(oDB.HighThreshold == 0)
                {
                    Row.Cells[dgvHighValue.Index].Value = 999999;
                }
                else
                {
                    Row.Cells[dgvHighValue.Index].Value = oDB.HighThreshold;
                }
                // MinValue marks a NULL or unparsable date, and the cell is left empty instead of
                // showing it.
                if(oDB.StartDate != DateTime.MinValue)
                {
                    Row.Cells[dgvStartDate.Index].Value = oDB.StartDate;
                }
                if(oDB.EndDate != DateTime.MinValue)
                {
                    Row.Cells[dgvEndDate.Index].Value = oDB.EndDate;
                }
                Row.Cells[dgvAmount.Index].Value = oDB.DiscountPercent;
                // Edit, Copy and Delete read the bucket back from here, so every row needs its
                // Tag.
                Row.Tag = oDB;
            }

        }

        /// <summary>
        /// Reads every row of the current discount; with no connection string it returns an empty
        /// list and the grid stays empty.
        /// </summary>
        private DiscountBucketList LoadDiscountBuckets()
        {
            DiscountBucketList listDBs = new DiscountBucketList();

            if (!string.IsNullOrEmpty(m_sConnectionString))
            {
                string query = "SELECT * FROM discountbuckets WHERE discountid = @DiscountID";

                using (SqlConnection conn = new SqlConnection(m_sConnectionString))
                {
                    conn.Open();

                    using (SqlCommand cmd = new SqlCommand(query, conn))
                    {
                        cmd.Parameters.AddWithValue("@DiscountID", m_oD.DiscountID.ToString());
                        using (SqlDataReader drReader = cmd.ExecuteReader())
                        {
                            while (drReader.Read())
                            {
                                DiscountBucket oNewDB = new DiscountBucket();

                                // A NULL column reads as DBNull, whose ToString is an empty
                                // string; TryParse then fails and sets the field to 0 or
                                // DateTime.MinValue, the same values that AddBucket and
                                // UpdateBucket write as NULL. For example, a NULL HighThreshold
                                // loads as 0 and is saved back as NULL.
                                int.TryParse(drReader["DiscountBucketID"].ToString(), out oNewDB.DiscountBucketID);
                                oNewDB.Name = drReader["Name"].ToString();
                                float.TryParse(drReader["LowThreshold"].ToString(), out oNewDB.LowThreshold);
                                float.TryParse(drReader["HighThreshold"].ToString(), out oNewDB.HighThreshold);
                                DateTime.TryParse(drReader["StartDate"].ToString(), out oNewDB.StartDate);
                                DateTime.TryParse(drReader["EndDate"].ToString(), out oNewDB.EndDate);
                                float.TryParse(drReader["DiscountPercent"].ToString(), out oNewDB.DiscountPercent);

                                listDBs.Add(oNewDB);
                            }
                            drReader.Close();
                        }
                    }
                }
            }

            return listDBs;
        }

        /// <summary>
        /// Inserts the edited bucket under a new ID for the current discount, then reloads the
        /// grid; the bucket's own DiscountBucketID is not used.
        /// </summary>
        private void AddBucket(DiscountBucket DB)
        {
            if (!string.IsNullOrEmpty(m_sConnectionString))
            {
                string LowThreshold = string.Empty;
                // 0 is written as NULL, so after a reload a threshold entered as 0 cannot be told
                // apart from an empty one.
                if (DB.LowThreshold == 0)
                {
                    LowThreshold = "NULL";
                }
                else
                {
                    // The invariant culture keeps a dot as decimal separator: 12.5 becomes '12.5'
                    // even where the user's culture would print 12,5.
                    LowThreshold = "'" + DB.LowThreshold.ToString(CultureInfo.InvariantCulture) + "'";
                }

                string HighThreshold = string.Empty;
                if (DB.HighThreshold == 0)
                {
                    HighThreshold = "NULL";
                }
                else
                {
                    HighThreshold = "'" + DB.HighThreshold.ToString(CultureInfo.InvariantCulture) + "'";
                }

                string StartDate = string.Empty;
                if (DB.StartDate == System.DateTime.MinValue)
                {
                    StartDate = "NULL"; 
                }
                else
                {
                    // The fixed pattern keeps the literal independent of the user's culture.
                    StartDate = "'" + DB.StartDate.ToString(SQL_SERVER_INVARIANT_DATETIME_FORMAT, System.Globalization.CultureInfo.InvariantCulture) + "'";
                }

                string EndDate = string.Empty;
                if (DB.EndDate == DateTime.MinValue)
                {
                    EndDate = "NULL";
                }
                else
                {
                    EndDate = "'" + DB.EndDate.ToString(SQL_SERVER_INVARIANT_DATETIME_FORMAT, System.Globalization.CultureInfo.InvariantCulture) + "'";
                }

                string query = "INSERT INTO discountbuckets";
                query += "(DiscountBucketID, DiscountID, Name, LowThreshold, HighThreshold, DiscountPercent, StartDate, EndDate";
                // The new ID comes from a separate query run just before this insert. Name and
                // DiscountID are parameters, and the other values are the literals built above.
                // The column list and the values must stay in the same order.
                query += ") VALUES ('" + GetNextBucketID().ToString() + "', @DiscountID,@Name, " + LowThreshold + ", " + HighThreshold + ", '" + DB.DiscountPercent.ToString(CultureInfo.InvariantCulture) + "', " + StartDate + ", " + EndDate + ")";

                using (SqlConnection conn = new SqlConnection(m_sConnectionString))
                {
                    conn.Open();

                    using (SqlCommand cmd = new SqlCommand(query, conn))
                    {
                        cmd.Parameters.AddWithValue("@DiscountID", m_oD.DiscountID.ToString());
                        cmd.Parameters.AddWithValue("@Name", DB.Name);
                        cmd.ExecuteNonQuery();
                    }
                }

                Initialize();
            }
        }

        /// <summary>
        /// Returns one more than the largest DiscountBucketID in the whole table: a maximum of 41
        /// gives 42. On an empty table MAX is NULL, which fails to parse and leaves 0, so the first
        /// ID is 1. Without a connection string it returns 0.
        /// </summary>
        private int GetNextBucketID()
        {
            int DBID = 0;

            if (!string.IsNullOrEmpty(m_sConnectionString))
            {
                string query = "SELECT MAX(DiscountBucketID) FROM discountbuckets";

                using (SqlConnection conn = new SqlConnection(m_sConnectionString))
                {
                    conn.Open();

                    using (SqlCommand cmd = new SqlCommand(query, conn))
                    {
                        using (SqlDataReader drReader = cmd.ExecuteReader())
                        {
                            // The aggregate returns one row, so this body runs once.
                            while (drReader.Read())
                            {
                                int.TryParse(drReader[0].ToString(), out DBID);
                                DBID++;
                            }
                            drReader.Close();
                        }
                    }
                }
            }

            return DBID;
        }

        /// <summary>
        /// Overwrites every editable column of the row with this DiscountBucketID, using the same
        /// NULL encoding as AddBucket, then reloads the grid; DiscountID is left as stored.
        /// </summary>
        private void UpdateBucket(DiscountBucket DB)
        {
            if (!string.IsNullOrEmpty(m_sConnectionString))
            {
                string LowThreshold = string.Empty;
                if (DB.LowThreshold == 0)
                {
                    LowThreshold = "NULL";
                }
                else
                {
                    LowThreshold = "'" + DB.LowThreshold.ToString(CultureInfo.InvariantCulture) + "'";
                }

                string HighThreshold = string.Empty;
                if (DB.HighThreshold == 0)
                {
                    HighThreshold = "NULL";
                }
                else
                {
                    HighThreshold = "'" + DB.HighThreshold.ToString(CultureInfo.InvariantCulture) + "'";
                }

                string StartDate = string.Empty;
                if (DB.StartDate == System.DateTime.MinValue)
                {
                    StartDate = "NULL";
                }
                else
                {
                    StartDate = "'" + DB.StartDate.ToString(SQL_SERVER_INVARIANT_DATETIME_FORMAT, System.Globalization.CultureInfo.InvariantCulture) + "'";
                }

                string EndDate = string.Empty;
                if (DB.EndDate == DateTime.MinValue)
                {
                    EndDate = "NULL";
                }
                else
                {
                    EndDate = "'" + DB.EndDate.ToString(SQL_SERVER_INVARIANT_DATETIME_FORMAT, System.Globalization.CultureInfo.InvariantCulture) + "'";
                }

                string query = "UPDATE discountbuckets SET";
                query += " Name = @Name";
                query += ", LowThreshold = " + LowThreshold;
                query += ", HighThreshold = " + HighThreshold;
                query += ", StartDate = " + StartDate;
                query += ", EndDate = " + EndDate;
                query += ", DiscountPercent = '" + DB.DiscountPercent.ToString(CultureInfo.InvariantCulture) + "'";
                query += " WHERE discountbucketid = '" + DB.DiscountBucketID.ToString() + "'";

                using (SqlConnection conn = new SqlConnection(m_sConnectionString))
                {
                    conn.Open();

                    using (SqlCommand cmd = new SqlCommand(query, conn))
                    {
                        cmd.Parameters.AddWithValue("@Name", DB.Name);
                        cmd.ExecuteNonQuery();
                    }
                }

                Initialize();
            }
        }

    }
}
