/*
 * Lets the user choose which dimension answers are linked to one dimension within one window set.
 * Initialize reads every answer and the currently linked ones from the database into the
 * AnswerList and Answers collections, and DisplayLists copies them into lstAnswerList and
 * lstAnswers. The add and remove buttons move Answer objects between the two collections and set
 * bDirty, and nothing is written until SaveDimensionQsToAs replaces the stored links. CheckDirty
 * offers that save before the answer editor forces a reload and before Cancel closes the form.
 */
using PKToolsDataAccess;

namespace WeltaRiaEditor
{
	/// <summary>
	/// Summary description for frmDimensionQsToAs.
	/// </summary>
	public class frmDimensionQsToAs : System.Windows.Forms.Form
	{
		private System.Windows.Forms.Button butCancel;
		private System.Windows.Forms.Button butSave;
		private System.Windows.Forms.Panel panel1;
		private System.Windows.Forms.Button butRemoveAll;
		private System.Windows.Forms.Button butRemove;
		private System.Windows.Forms.Button butAdd;
		private System.Windows.Forms.Button butAddAll;
		private System.Windows.Forms.Label label2;
		private System.Windows.Forms.Label label1;
		private System.Windows.Forms.ListBox lstAnswers;
		private System.Windows.Forms.ListBox lstAnswerList;
		private int iWindowSetID;
		private Dimension iDimension;
		private EditorAppObject m_AO;
		/// <summary>
		/// Answers not yet linked. After Initialize it holds the full answer table minus the linked
		/// ones, and lstAnswerList is rebuilt from it.
		/// </summary>
		private AnswerList AnswerList;
		/// <summary>
		/// Answers linked to this dimension and window set. This is the set that
		/// SaveDimensionQsToAs writes back.
		/// </summary>
		private AnswerList Answers;
		private AnswerList AOrig;
		/// <summary>
		/// Set by every move between the lists, and cleared by a save or by answering No in
		/// CheckDirty.
		/// </summary>
		private bool		bDirty;
		private System.Windows.Forms.Button butEdit;
		private System.Windows.Forms.Button butAddAnswer;

		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public frmDimensionQsToAs(Dimension oD, int WindowSetID, EditorAppObject AO)
		{
			//
			// Required for Windows Form Designer support
			//
			this.InitializeComponent();
			
			iDimension = oD;
			iWindowSetID = WindowSetID;
			m_AO = AO;
			if ( m_AO != null && m_AO.AppIcon != null )
				this.Icon = m_AO.AppIcon;
			// Initialize queries through m_AO and reads iDimension, so those fields must be
			// assigned first. bDirty is cleared afterwards because loading is not an edit.
			this.Initialize();
			bDirty = false;
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmDimensionQsToAs));
			this.butCancel = new System.Windows.Forms.Button();
			this.butSave = new System.Windows.Forms.Button();
			this.butEdit = new System.Windows.Forms.Button();
			this.panel1 = new System.Windows.Forms.Panel();
			this.butRemoveAll = new System.Windows.Forms.Button();
			this.butRemove = new System.Windows.Forms.Button();
			this.butAdd = new System.Windows.Forms.Button();
			this.butAddAll = new System.Windows.Forms.Button();
			this.label2 = new System.Windows.Forms.Label();
			this.label1 = new System.Windows.Forms.Label();
			this.lstAnswers = new System.Windows.Forms.ListBox();
			this.lstAnswerList = new System.Windows.Forms.ListBox();
			this.butAddAnswer = new System.Windows.Forms.Button();
			this.panel1.SuspendLayout();
			this.SuspendLayout();
			// 
			// butCancel
			// 
			resources.ApplyResources(this.butCancel, "butCancel");
			this.butCancel.Name = "butCancel";
			this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
			// 
			// butSave
			// 
			resources.ApplyResources(this.butSave, "butSave");
			this.butSave.Name = "butSave";
			this.butSave.Click += new System.EventHandler(this.butSave_Click);
			// 
			// butEdit
			// 
			resources.ApplyResources(this.butEdit, "butEdit");
			this.butEdit.Name = "butEdit";
			this.butEdit.Click += new System.EventHandler(this.butEdit_Click);
			// 
			// panel1
			// 
			this.panel1.Controls.Add(this.butRemoveAll);
			this.panel1.Controls.Add(this.butRemove);
			this.panel1.Controls.Add(this.butAdd);
			this.panel1.Controls.Add(this.butAddAll);
			resources.ApplyResources(this.panel1, "panel1");
			this.panel1.Name = "panel1";
			// 
			// butRemoveAll
			// 
			resources.ApplyResources(this.butRemoveAll, "butRemoveAll");
			this.butRemoveAll.Name = "butRemoveAll";
			this.butRemoveAll.Click += new System.EventHandler(this.butRemoveAll_Click);
			// 
			// butRemove
			// 
			resources.ApplyResources(this.butRemove, "butRemove");
			this.butRemove.Name = "butRemove";
			this.butRemove.Click += new System.EventHandler(this.butRemove_Click);
			// 
			// butAdd
			// 
			resources.ApplyResources(this.butAdd, "butAdd");
			this.butAdd.Name = "butAdd";
			this.butAdd.Click += new System.EventHandler(this.butAdd_Click);
			// 
			// butAddAll
			// 
			resources.ApplyResources(this.butAddAll, "butAddAll");
			this.butAddAll.Name = "butAddAll";
			this.butAddAll.Click += new System.EventHandler(this.butAddAll_Click);
			// 
			// label2
			// 
			resources.ApplyResources(this.label2, "label2");
			this.label2.Name = "label2";
			// 
			// label1
			// 
			resources.ApplyResources(this.label1, "label1");
			this.label1.Name = "label1";
			// 
			// lstAnswers
			// 
			resources.ApplyResources(this.lstAnswers, "lstAnswers");
			this.lstAnswers.Name = "lstAnswers";
			this.lstAnswers.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			// 
			// lstAnswerList
			// 
			resources.ApplyResources(this.lstAnswerList, "lstAnswerList");
			this.lstAnswerList.Name = "lstAnswerList";
			this.lstAnswerList.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
			// 
			// butAddAnswer
			// 
			resources.ApplyResources(this.butAddAnswer, "butAddAnswer");
			this.butAddAnswer.Name = "butAddAnswer";
			this.butAddAnswer.Click += new System.EventHandler(this.butAddAnswer_Click);
			// 
			// frmDimensionQsToAs
			// 
			resources.ApplyResources(this, "$this");
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.Controls.Add(this.butAddAnswer);
			this.Controls.Add(this.butCancel);
			this.Controls.Add(this.butSave);
			this.Controls.Add(this.butEdit);
			this.Controls.Add(this.panel1);
			this.Controls.Add(this.label2);
			this.Controls.Add(this.label1);
			this.Controls.Add(this.lstAnswers);
			this.Controls.Add(this.lstAnswerList);
			this.MaximizeBox = false;
			this.MinimizeBox = false;
			this.Name = "frmDimensionQsToAs";
			this.ShowInTaskbar = false;
			this.panel1.ResumeLayout(false);
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Rebuilds both collections from the database on one open connection and then refreshes
		/// the list boxes. It runs on construction and again after the answer editor closes, so any
		/// unsaved moves are lost.
		/// </summary>
		private void Initialize()
		{
			this.lstAnswerList.Items.Clear();
			this.lstAnswers.Items.Clear();
			string sQ = "select AnswerID, DisplayName, FloatValue from DimensionAnswers order by DisplayName";
			Answer A;
			string sV;
			double			fV;

			using (System.Data.SqlClient.SqlConnection Conn = m_AO.GetOpenBrandPPConnection())
			{
				using (System.Data.SqlClient.SqlCommand Cmd = new System.Data.SqlClient.SqlCommand(sQ, Conn))
				{
					Cmd.CommandType = System.Data.CommandType.Text;
					using (System.Data.SqlClient.SqlDataReader Rdr = Cmd.ExecuteReader())
					{
						this.AnswerList = new AnswerList();
						while ( Rdr.Read() )
						{
							// A null FloatValue is shown as the text null. Otherwise the number is
							// formatted with the current culture, so a DisplayName of Wide with
							// 2.5 becomes Wide - 2.5.
							if ( Rdr.IsDBNull(2) )
								sV = "null";
							else
							{
								fV = Rdr.GetDouble(2);
								sV = fV.ToString();
							}
							A = new Answer();
							A.AnswerID = Rdr.GetGuid(0);
							A.DisplayName = Rdr.GetString(1) + " - " + sV;
							this.AnswerList.Add(A);
						}
						Rdr.Close();
					}
				}

				sQ = "select DimensionsToDimensionAnswers.AnswerID, DimensionAnswers.DisplayName, DimensionAnswers.FloatValue " +
					"from DimensionsToDimensionAnswers inner join DimensionAnswers on DimensionsToDimensionAnswers.AnswerID = DimensionAnswers.AnswerID " +
					"where DimensionsToDimensionAnswers.WindowSetID = @WindowSetID and DimensionsToDimensionAnswers.DimensionID = @DimensionID";
				using (System.Data.SqlClient.SqlCommand Cmd = new System.Data.SqlClient.SqlCommand(sQ, Conn))
				{
					Cmd.CommandType = System.Data.CommandType.Text;
					Cmd.Parameters.AddWithValue("@WindowSetID", this.iWindowSetID);
					Cmd.Parameters.AddWithValue("@DimensionID", this.iDimension.DimensionID.ToString());
					using (System.Data.SqlClient.SqlDataReader Rdr = Cmd.ExecuteReader())
					{
						// Answers and AOrig receive the same Answer instances, so a later change
						// to one of those objects is visible through both.
						this.Answers = new AnswerList(AnswerList.Count);
						this.AOrig = new AnswerList(AnswerList.Count);
						while ( Rdr.Read() )
						{
							if ( Rdr.IsDBNull(2) )
								sV = "null";
							else
							{
								fV = Rdr.GetDouble(2);
								sV = fV.ToString();
							}
							A = new Answer();
							A.AnswerID = Rdr.GetGuid(0);
							A.DisplayName = Rdr.GetString(1) + " - " + sV;
							this.Answers.Add(A);
							this.AOrig.Add(A);
						}
						Rdr.Close();
					}
				}
			}

			// The linked Answer objects were created in the second loop, separately from those in
			// AnswerList, so they are matched by AnswerID rather than by reference.
			foreach ( Answer A2 in this.Answers )
				this.AnswerList.RemoveByID(A2.AnswerID);
			this.DisplayLists();
		}

		/// <summary>
		/// Clears and refills both list boxes from the collections. The items are the Answer
		/// objects themselves, so SelectedItems later hands back the same references that Remove
		/// needs.
		/// </summary>
		private void DisplayLists()
		{
			this.lstAnswerList.Items.Clear();
			this.lstAnswerList.BeginUpdate();
			foreach ( Answer A in this.AnswerList )
				this.lstAnswerList.Items.Add(A);
			this.lstAnswerList.EndUpdate();

			this.lstAnswers.Items.Clear();
			this.lstAnswers.BeginUpdate();
			foreach ( Answer A in this.Answers )
				this.lstAnswers.Items.Add(A);
			this.lstAnswers.EndUpdate();

		}

		/// <summary>
		/// Pending moves are saved or discarded first, because Initialize reloads both lists from
		/// the database after frmDimensionAnswers closes.
		/// </summary>
		private void butEdit_Click(object sender, System.EventArgs e)
		{
			this.CheckDirty();
			using (frmDimensionAnswers frmQ = new frmDimensionAnswers(this.iWindowSetID, this.iDimension.DimensionID, m_AO))
				frmQ.ShowDialog(this);
			this.Initialize();
		}

		private void butAddAnswer_Click(object sender, System.EventArgs e)
		{
			// Shares the edit path, so adding a new answer also ends with a full reload.
			this.butEdit_Click(sender, e);
		}

		private void butAddAll_Click(object sender, System.EventArgs e)
		{
			this.bDirty = true;
			// Every available answer is moved. AnswerList is cleared only after the loop because
			// removing items during the foreach would break the enumeration.
			foreach ( Answer A in this.AnswerList )
				this.Answers.Add(A);
			this.AnswerList.Clear();
			this.DisplayLists();
			this.lstAnswerList.SelectedIndex = -1;
			this.lstAnswers.SelectedIndex = -1;
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
			if ( this.lstAnswerList.SelectedItems.Count == 0 )
				return;
			System.Collections.Generic.List<Answer> arrAs = new System.Collections.Generic.List<Answer>(this.lstAnswerList.SelectedItems.Count);
			// The collections change inside the loop, but the list box does not change until
			// DisplayLists runs afterwards, so enumerating SelectedItems stays valid.
			foreach ( Answer A in this.lstAnswerList.SelectedItems )
			{
				this.Answers.Add(A);
				this.AnswerList.Remove(A);
				arrAs.Add(A);
			}
			this.DisplayLists();
			this.bDirty = true;
			// Clearing the selection first and then reselecting arrAs leaves just the moved
			// answers highlighted in lstAnswers.
			this.lstAnswerList.SelectedIndex = -1;
			this.lstAnswers.SelectedIndex = -1;
			foreach ( Answer A2 in arrAs )
				this.lstAnswers.SelectedItems.Add(A2);
		}

		private void butRemove_Click(object sender, System.EventArgs e)
		{
			if ( this.lstAnswers.SelectedItems.Count == 0 )
				return;
			System.Collections.Generic.List<Answer> arrAs = new System.Collections.Generic.List<Answer>(this.lstAnswers.SelectedItems.Count);
			// Mirrors butAdd_Click in the other direction, then highlights the returned answers in
			// lstAnswerList.
			foreach ( Answer A in this.lstAnswers.SelectedItems )
			{
				this.AnswerList.Add(A);
				this.Answers.Remove(A);
				arrAs.Add(A);
			}
			this.DisplayLists();
			this.bDirty = true;
			this.lstAnswerList.SelectedIndex = -1;
			this.lstAnswers.SelectedIndex = -1;
			foreach ( Answer A2 in arrAs )
				this.lstAnswerList.SelectedItems.Add(A2);

		}

		private void butRemoveAll_Click(object sender, System.EventArgs e)
		{
			this.bDirty = true;
			foreach ( Answer A in this.Answers )
				this.AnswerList.Add(A);
			this.Answers.Clear();
			this.DisplayLists();
			this.lstAnswerList.SelectedIndex = -1;
			this.lstAnswers.SelectedIndex = -1;
		}

		/// <summary>
		/// Replaces the stored links. Every row for this window set and dimension is deleted, then
		/// one row is inserted per entry in Answers, so an empty Answers list leaves no links.
		/// </summary>
		private void SaveDimensionQsToAs()
		{
			string sQ = "delete from DimensionsToDimensionAnswers where WindowSetID = @WindowSetID and DimensionID = @DimensionID";
			using (System.Data.SqlClient.SqlConnection Conn = m_AO.GetOpenBrandPPConnection())
			{
				using (System.Data.SqlClient.SqlCommand Cmd = new System.Data.SqlClient.SqlCommand(sQ, Conn))
				{
					Cmd.CommandType = System.Data.CommandType.Text;
					Cmd.Parameters.AddWithValue("@WindowSetID", this.iWindowSetID);
					Cmd.Parameters.AddWithValue("@DimensionID", this.iDimension.DimensionID.ToString());
					Cmd.ExecuteNonQuery();
				}

				sQ = "insert into DimensionsToDimensionAnswers(DimensionID, WindowSetID, AnswerID) values(@DimensionID, @WindowSetID, @AnswerID)";
				foreach ( Answer A in this.Answers )
				{
					using (System.Data.SqlClient.SqlCommand Cmd = new System.Data.SqlClient.SqlCommand(sQ, Conn))
					{
						Cmd.CommandType = System.Data.CommandType.Text;
						Cmd.Parameters.AddWithValue("@DimensionID", this.iDimension.DimensionID.ToString());
						Cmd.Parameters.AddWithValue("@WindowSetID", this.iWindowSetID);
						Cmd.Parameters.AddWithValue("@AnswerID", A.AnswerID.ToString());
						Cmd.ExecuteNonQuery();
					}
				}
			}
			// Reached only when every insert succeeded; if one throws, bDirty stays true.
			this.bDirty = false;
		}


		/// <summary>
		/// Saves without closing, so the form stays open for further edits.
		/// </summary>
		private void butSave_Click(object sender, System.EventArgs e)
		{
			this.SaveDimensionQsToAs();
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			this.CheckDirty();
			// Setting DialogResult closes a modal form, and it reports OK whether the user saved
			// or declined.
			DialogResult = System.Windows.Forms.DialogResult.OK;
		}
		
		private void CheckDirty()
		{
			if ( bDirty )
			{
				// Answering No clears bDirty without reloading, so the discarded moves stay on
				// screen until the next Initialize.
				if ( System.Windows.Forms.MessageBox.Show("Save current record?","Save", System.Windows.Forms.MessageBoxButtons.YesNo) == System.Windows.Forms.DialogResult.Yes )
				{
					this.SaveDimensionQsToAs();
				}
				else
					bDirty = false;
			}
		}
	}
}
