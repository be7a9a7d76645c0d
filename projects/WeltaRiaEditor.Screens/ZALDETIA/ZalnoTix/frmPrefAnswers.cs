/*
 * Lets the user build the answer list for one question by picking from a pool of candidate answers
 * read from the database. The constructor stores the caller's list, the connection, the question
 * text, the type and the ID. Initialize then fills the left list box with the pool, grouped under
 * separator strings, and binds the right list box to the caller's list. Add and Remove change that
 * same list object and then rebind the right box. Save and Cancel only set DialogResult, so Cancel
 * does not undo changes already made, and the Answers property returns the same list afterwards.
 */
using System;
using System.Drawing;
using System.Collections;
using System.Windows.Forms;
using System.Data;
using System.Data.SqlClient;
using TormeVex;
using WeltaRiaEditor.ProductGroups;

namespace ZALDETIA.ZalnoTix
{
	/// <summary>
	/// Summary description for PrefAnswers.
	/// </summary>
	public class frmPrefAnswers : System.Windows.Forms.Form
    {
        private System.Windows.Forms.GroupBox groupBox3;
        private System.Windows.Forms.Button butAdd;
        private System.Windows.Forms.Button butRemove;
        private System.Windows.Forms.GroupBox groupBox2;
        private System.Windows.Forms.ListBox listBox1;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.ListBox listBox2;
        private System.Windows.Forms.Button butCancel;
        private System.Windows.Forms.Button butSave;
        private System.Windows.Forms.Label label1;
		/// <summary>
		/// Only picks which title suffix the constructor appends; nothing else reads it.
		/// </summary>
		private bool bPreferences;
        private SqlConnection pplusConn;
		/// <summary>
		/// The candidate pool shown in listBox1. It mixes plain separator strings with
		/// clsPrefAnswer objects, so any code that reads its items must expect both types.
		/// </summary>
		private ArrayList alAllAnswers;
		/// <summary>
		/// The list supplied by the caller. It is held by reference, edited in place by Add and
		/// Remove, and handed back through Answers.
		/// </summary>
		private clsPrefAnswerList alAnswers;
		/// <summary>
		/// Decides whether Value comes from FloatValue or StringValue for layout, window and
		/// wrapping answers.
		/// </summary>
		private QuestionTypes oQT;
		/// <summary>
		/// When true, every candidate row costs one extra product-group lookup against the
		/// connection. When false, each candidate gets an empty product-group list.
		/// </summary>
		private bool m_UseProductGroupDates;
        /// <summary>
        /// Guid.Empty means the pool is not filtered by question, unless the question text is one
        /// of the two grille labels checked in GetAllAnswers.
        /// </summary>
        private Guid m_gQuestionID = Guid.Empty;

        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        public frmPrefAnswers(clsPrefAnswerList answers, SqlConnection conn, string question, QuestionTypes oqt, bool prefs, bool UseProductGroupDates, Guid QuestionID) 
        {
            // Stored before Initialize runs, because GetAllAnswers reads it for every row.
            m_UseProductGroupDates = UseProductGroupDates;

            //
            // Required for Windows Form Designer support
            //
            InitializeComponent();

            alAnswers = answers;
            alAllAnswers = new ArrayList();
            pplusConn = conn;
            bPreferences = prefs;

            if(bPreferences)
            {
                // Appends to whatever title InitializeComponent loaded from resources.
                this.Text = this.Text + "Preferences | Answers";
            }
            else
            {
                this.Text = this.Text + "Global Changes | Answers";
            }

            // Must be set before Initialize, because GetAllAnswers compares label1.Text with the
            // grille labels to choose its queries.
            label1.Text = question;
            oQT = oqt;
            m_gQuestionID = QuestionID;

            // Runs last, after the connection, the question type and the ID are all in place.
            Initialize();
		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if (components != null) 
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
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPrefAnswers));
            this.groupBox3 = new System.Windows.Forms.GroupBox();
            this.butAdd = new System.Windows.Forms.Button();
            this.butRemove = new System.Windows.Forms.Button();
            this.groupBox2 = new System.Windows.Forms.GroupBox();
            this.listBox1 = new System.Windows.Forms.ListBox();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.listBox2 = new System.Windows.Forms.ListBox();
            this.butCancel = new System.Windows.Forms.Button();
            this.butSave = new System.Windows.Forms.Button();
            this.label1 = new System.Windows.Forms.Label();
            this.groupBox3.SuspendLayout();
            this.groupBox2.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // groupBox3
            // 
            resources.ApplyResources(this.groupBox3, "groupBox3");
            this.groupBox3.Controls.Add(this.butAdd);
            this.groupBox3.Controls.Add(this.butRemove);
            this.groupBox3.Name = "groupBox3";
            this.groupBox3.TabStop = false;
            // 
            // butAdd
            // 
            resources.ApplyResources(this.butAdd, "butAdd");
            this.butAdd.Name = "butAdd";
            this.butAdd.Click += new System.EventHandler(this.butAdd_Click);
            // 
            // butRemove
            // 
            resources.ApplyResources(this.butRemove, "butRemove");
            this.butRemove.Name = "butRemove";
            this.butRemove.Click += new System.EventHandler(this.butRemove_Click);
            // 
            // groupBox2
            // 
            resources.ApplyResources(this.groupBox2, "groupBox2");
            this.groupBox2.Controls.Add(this.listBox1);
            this.groupBox2.Name = "groupBox2";
            this.groupBox2.TabStop = false;
            // 
            // listBox1
            // 
            resources.ApplyResources(this.listBox1, "listBox1");
            this.listBox1.Name = "listBox1";
            this.listBox1.SelectionMode = System.Windows.Forms.SelectionMode.MultiExtended;
            this.listBox1.SelectedIndexChanged += new System.EventHandler(this.listBox1_SelectedIndexChanged);
            // 
            // groupBox1
            // 
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Controls.Add(this.listBox2);
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // listBox2
            // 
            resources.ApplyResources(this.listBox2, "listBox2");
            this.listBox2.Name = "listBox2";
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
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // frmPrefAnswers
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.label1);
            this.Controls.Add(this.groupBox3);
            this.Controls.Add(this.groupBox2);
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.butCancel);
            this.Controls.Add(this.butSave);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmPrefAnswers";
            this.ShowInTaskbar = false;
            this.groupBox3.ResumeLayout(false);
            this.groupBox2.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);

        }
		#endregion

		/// <summary>
		/// The pool is filled first, then the chosen list is bound.
		/// </summary>
		private void Initialize()
		{
			GetAllAnswers();
			LoadAnswers();
		}

		private void LoadAnswers()
		{
			// Clearing DataSource first forces the ListBox to read the list again. Assigning the
			// same list object on its own would not show items that Add or Remove changed.
			listBox2.DataSource = null;
			listBox2.DataSource = alAnswers;
		}

		/// <summary>
		/// Runs up to eight queries on the shared connection, in this order: dimension, layout,
		/// window, wrapping, grille type, grille pattern, grille app and grille pattern answers.
		/// Each result with at least one row adds a separator string and then one clsPrefAnswer per
		/// row. A result with no rows adds no separator.
		/// </summary>
		private void GetAllAnswers()
		{
			SqlCommand Command;
			SqlDataAdapter sda;
			DataSet ds;
			clsPrefAnswer answer;

			// For example, with QuestionID Guid.Empty and question text "Grille Type", this is
			// true. The joined queries below then run with Guid.Empty as their parameter, and the
			// grille type block runs too.
			bool bNotGlobal = m_gQuestionID != Guid.Empty || label1.Text == "Grille Type" || label1.Text == "Grille Pattern";

			#region DIMENSION ANSWERS
			if(bNotGlobal)
			{
				// DISTINCT stops an answer linked to the same dimension more than once from
				// appearing twice in the pool.
				Command = new SqlCommand("SELECT DISTINCT DA.AnswerID, DA.DisplayName, DA.FloatValue " +
					"FROM DimensionAnswers DA " +
                    "INNER JOIN DimensionsToDimensionAnswers DTDA ON DA.AnswerID = DTDA.AnswerID " +
                    "WHERE DTDA.DimensionID = @DimensionID " +
                    "ORDER BY DA.DisplayName", pplusConn);
                Command.Parameters.Add(new SqlParameter("DimensionID", m_gQuestionID));
            }
            else
            {
                Command = new SqlCommand("SELECT AnswerID, DisplayName, FloatValue " +
					"FROM DimensionAnswers " +
					"ORDER BY DisplayName", pplusConn);
			}
			Command.CommandType = CommandType.Text;
			
			sda = new SqlDataAdapter(Command);
			new SqlCommandBuilder(sda);
			ds = new DataSet();
			sda.Fill(ds, "DimensionAnswers");
			// Each block fills a fresh DataSet, so Tables[0] is always the table that was just
			// filled.
			if(ds.Tables[0].Rows.Count != 0)
			{
				alAllAnswers.Add("--- Dimension answers ---");
				foreach(DataRow dr in ds.Tables[0].Rows)
				{
					answer = new clsPrefAnswer();
					answer.Name = dr["DisplayName"].ToString();
					// Dimension answers always take FloatValue, whatever the question type. A null
					// value gives an empty string, because DBNull's ToString returns "".
					answer.Value = dr["FloatValue"].ToString();
                    if (m_UseProductGroupDates)
                    {
                        ProductGroupHelper PGHelper = new ProductGroupHelper();
                        // The AnswerID text is parsed into a Guid for the lookup. A value that is
                        // not a GUID makes the Guid constructor throw and stops loading.
                        answer.ProductGroups = PGHelper.GetProductGroupsForLinkedObject(pplusConn, new Guid(dr["AnswerID"].ToString()), TormeVex.ProductGroups.LinkedObjectsForProductGroups.DimensionAnswer);
                    }
                    else
                    {
                        // Both branches set ProductGroups, so every candidate carries a non-null
                        // list.
                        answer.ProductGroups = new System.Collections.Generic.List<TormeVex.ProductGroups.clsProductGroup>();
                    }
                    alAllAnswers.Add(answer);
				}
			}
			#endregion
	
			#region LAYOUT ANSWERS
			if(bNotGlobal)
			{
				Command = new SqlCommand("SELECT DISTINCT LA.AnswerID, LA.DisplayName, LA.FloatValue, LA.StringValue " +
					"FROM LayoutAnswers LA " +
                    "INNER JOIN LayoutQuestionsToAnswers LQTA ON LA.AnswerID = LQTA.AnswerID " +
                    "WHERE LQTA.QuestionID = @QuestionID " +
                    "ORDER BY LA.DisplayName", pplusConn);
                Command.Parameters.Add(new SqlParameter("QuestionID", m_gQuestionID));
            }
            else
            {
                Command = new SqlCommand("SELECT AnswerID, DisplayName, FloatValue, StringValue " +
					"FROM LayoutAnswers " +
					"ORDER BY DisplayName", pplusConn);
            }
			Command.CommandType = CommandType.Text;
			
			sda = new SqlDataAdapter(Command);
			new SqlCommandBuilder(sda);
			ds = new DataSet();
			sda.Fill(ds, "LayoutAnswers");
			if(ds.Tables[0].Rows.Count != 0)
			{
				alAllAnswers.Add("--- Layout answers ---");
				foreach(DataRow dr in ds.Tables[0].Rows)
				{
					answer = new clsPrefAnswer();
					answer.Name = dr["DisplayName"].ToString();
                    if (m_UseProductGroupDates)
                    {
                        ProductGroupHelper PGHelper = new ProductGroupHelper();
                        answer.ProductGroups = PGHelper.GetProductGroupsForLinkedObject(pplusConn, new Guid(dr["AnswerID"].ToString()), TormeVex.ProductGroups.LinkedObjectsForProductGroups.LayoutAnswer);
                    }
                    else
                    {
                        answer.ProductGroups = new System.Collections.Generic.List<TormeVex.ProductGroups.clsProductGroup>();
                    }

                    // Numeric and YesNo read FloatValue, and a null becomes the string "O". Text
                    // and YN read StringValue, and a null becomes "". For example, a Text question
                    // with StringValue null gives Value "". Any other question type leaves Value
                    // unset.
                    switch(oQT)
					{
						case(QuestionTypes.Numeric):
						{
							if(dr["FloatValue"] == DBNull.Value)
							{
								answer.Value = "O";
							}
							else
							{
								answer.Value = dr["FloatValue"].ToString();
							}
							break;
						}
						case(QuestionTypes.Text):
						{
							if(dr["StringValue"] == DBNull.Value)
							{
								answer.Value = "";
							}
							else
							{
								answer.Value = dr["StringValue"].ToString();
							}
							break;
						}
						case(QuestionTypes.YesNo):
						{
							if(dr["FloatValue"] == DBNull.Value)
							{
								answer.Value = "O";
							}
							else
							{
								answer.Value = dr["FloatValue"].ToString();
							}
                            break;
                        }
						case(QuestionTypes.YN):
						{
							if(dr["StringValue"] == DBNull.Value)
							{
								answer.Value = "";
							}
							else
							{
								answer.Value = dr["StringValue"].ToString();
							}
							break;
						}
					}
					alAllAnswers.Add(answer);
				}
			}
			#endregion

			#region WINDOW ANSWERS
            // Follows the same steps as the layout block, using the Answers table and
            // WindowQuestionsToAnswers, and tags product groups as WindowAnswer.
            if (bNotGlobal)
			{
				Command = new SqlCommand("SELECT DISTINCT A.AnswerID, A.DisplayName, A.FloatValue, A.StringValue " +
					"FROM Answers A " +
                    "INNER JOIN WindowQuestionsToAnswers WQTA ON A.AnswerID = WQTA.AnswerID " +
                    "WHERE WQTA.QuestionID = @QuestionID " +
                    "ORDER BY DisplayName", pplusConn);
                Command.Parameters.Add(new SqlParameter("QuestionID", m_gQuestionID));
            }
            else
            {
                Command = new SqlCommand("SELECT AnswerID, DisplayName, FloatValue, StringValue " +
					"FROM Answers " +
					"ORDER BY DisplayName", pplusConn);
            }
			Command.CommandType = CommandType.Text;
			
			sda = new SqlDataAdapter(Command);
			new SqlCommandBuilder(sda);
			ds = new DataSet();
			sda.Fill(ds, "Answers");
			if(ds.Tables[0].Rows.Count != 0)
			{
				alAllAnswers.Add("--- Window answers ---");
				foreach(DataRow dr in ds.Tables[0].Rows)
				{
					answer = new clsPrefAnswer();
					answer.Name = dr["DisplayName"].ToString();
                    if (m_UseProductGroupDates)
                    {
                        ProductGroupHelper PGHelper = new ProductGroupHelper();
                        answer.ProductGroups = PGHelper.GetProductGroupsForLinkedObject(pplusConn, new Guid(dr["AnswerID"].ToString()), TormeVex.ProductGroups.LinkedObjectsForProductGroups.WindowAnswer);
                    }
                    else
                    {
                        answer.ProductGroups = new System.Collections.Generic.List<TormeVex.ProductGroups.clsProductGroup>();
                    }

                    switch(oQT)
					{
						case(QuestionTypes.Numeric):
						{
							if(dr["FloatValue"] == DBNull.Value)
							{
								answer.Value = "O";
							}
							else
							{
								answer.Value = dr["FloatValue"].ToString();
							}
							break;
						}
						case(QuestionTypes.Text):
						{
							if(dr["StringValue"] == DBNull.Value)
							{
								answer.Value = "";
							}
							else
							{
								answer.Value = dr["StringValue"].ToString();
							}
							break;
						}
						case(QuestionTypes.YesNo):
						{
							if(dr["FloatValue"] == DBNull.Value)
							{
								answer.Value = "O";
							}
							else
							{
								answer.Value = dr["FloatValue"].ToString();
							}
							break;
						}
						case(QuestionTypes.YN):
						{
							if(dr["StringValue"] == DBNull.Value)
							{
								answer.Value = "";
							}
							else
							{
								answer.Value = dr["StringValue"].ToString();
							}
							break;
						}
					}
					alAllAnswers.Add(answer);
				}
			}
			#endregion

			#region WRAPPING ANSWERS
            // Follows the same steps again for wrapping answers, linked through
            // WrapQuestionsToAnswers.
            if (bNotGlobal)
			{
				Command = new SqlCommand("SELECT DISTINCT WA.AnswerID, WA.DisplayName, WA.FloatValue, WA.StringValue " +
					"FROM WrappingAnswers WA " +
                    "INNER JOIN WrapQuestionsToAnswers WQTA ON WA.AnswerID = WQTA.AnswerID " +
                    "WHERE WQTA.QuestionID = @QuestionID " +
                    "ORDER BY WA.DisplayName", pplusConn);
                Command.Parameters.Add(new SqlParameter("QuestionID", m_gQuestionID));
            }
            else
            {
                Command = new SqlCommand("SELECT AnswerID, DisplayName, FloatValue, StringValue " +
					"FROM WrappingAnswers " +
					"ORDER BY DisplayName", pplusConn);
            }
			Command.CommandType = CommandType.Text;
			
			sda = new SqlDataAdapter(Command);
			new SqlCommandBuilder(sda);
			ds = new DataSet();
			sda.Fill(ds, "WrappingAnswers");
			if(ds.Tables[0].Rows.Count != 0)
			{
				alAllAnswers.Add("--- Wrapping answers ---");
				foreach(DataRow dr in ds.Tables[0].Rows)
				{
					answer = new clsPrefAnswer();
					answer.Name = dr["DisplayName"].ToString();
                    if (m_UseProductGroupDates)
                    {
                        ProductGroupHelper PGHelper = new ProductGroupHelper();
                        answer.ProductGroups = PGHelper.GetProductGroupsForLinkedObject(pplusConn, new Guid(dr["AnswerID"].ToString()), TormeVex.ProductGroups.LinkedObjectsForProductGroups.WrappingAnswer);
                    }
                    else
                    {
                        answer.ProductGroups = new System.Collections.Generic.List<TormeVex.ProductGroups.clsProductGroup>();
                    }

                    switch(oQT)
					{
						case(QuestionTypes.Numeric):
						{
							if(dr["FloatValue"] == DBNull.Value)
							{
								answer.Value = "O";
							}
							else
							{
								answer.Value = dr["FloatValue"].ToString();
							}
							break;
						}
						case(QuestionTypes.Text):
						{
							if(dr["StringValue"] == DBNull.Value)
							{
								answer.Value = "";
							}
							else
							{
								answer.Value = dr["StringValue"].ToString();
							}
							break;
						}
						case(QuestionTypes.YesNo):
						{
							if(dr["FloatValue"] == DBNull.Value)
							{
								answer.Value = "O";
							}
							else
							{
								answer.Value = dr["FloatValue"].ToString();
							}
							break;
						}
						case(QuestionTypes.YN):
						{
							if(dr["StringValue"] == DBNull.Value)
							{
								answer.Value = "";
							}
							else
							{
								answer.Value = dr["StringValue"].ToString();
							}
							break;
						}
					}
					alAllAnswers.Add(answer);
				}
			}
			#endregion

			#region GRILLE TYPE ANSWERS
			// Runs only when the question text is exactly "Grille Type". The query has no question
			// filter, so every GrilleApp row becomes a candidate.
			if (bNotGlobal && label1.Text == "Grille Type")
			{
				Command = new SqlCommand("SELECT GAI, DisplayName " +
					"FROM GrilleApp " +
					"ORDER BY DisplayName", pplusConn);
				Command.CommandType = CommandType.Text;

				sda = new SqlDataAdapter(Command);
				new SqlCommandBuilder(sda);
				ds = new DataSet();
				sda.Fill(ds, "GrilleApp");
				if(ds.Tables[0].Rows.Count != 0)
				{
					alAllAnswers.Add("--- Grille Type selection ---");
					foreach(DataRow dr in ds.Tables[0].Rows)
					{
						answer = new clsPrefAnswer();
						answer.Name = dr["DisplayName"].ToString();
						// These rows have no value columns, so the display name serves as both
						// Name and Value.
						answer.Value = dr["DisplayName"].ToString();
                        if (m_UseProductGroupDates)
                        {
                            ProductGroupHelper PGHelper = new ProductGroupHelper();
                            // The key here is the integer GAI, not a GUID, so the integer lookup
                            // overload is used.
                            answer.ProductGroups = PGHelper.GetProductGroupsForLinkedObject(pplusConn, Convert.ToInt32(dr["GAI"]), TormeVex.ProductGroups.LinkedObjectsForProductGroups.TypeApplication);
                        }
                        else
                        {
                            answer.ProductGroups = new System.Collections.Generic.List<TormeVex.ProductGroups.clsProductGroup>();
                        }
                        alAllAnswers.Add(answer);
					}
				}
			}
			#endregion

			#region GRILLE PATTERN ANSWERS
			// Mirrors the grille type block for the exact text "Grille Pattern", keyed by the
			// integer GPI.
			if (bNotGlobal && label1.Text == "Grille Pattern")
			{
				Command = new SqlCommand("SELECT GPI, DisplayName " +
					"FROM GrillePattern " +
					"ORDER BY DisplayName", pplusConn);
				Command.CommandType = CommandType.Text;

				sda = new SqlDataAdapter(Command);
				new SqlCommandBuilder(sda);
				ds = new DataSet();
				sda.Fill(ds, "GrillePattern");
				if(ds.Tables[0].Rows.Count != 0) 
				{
					alAllAnswers.Add("--- Grille Pattern selection ---");
					foreach(DataRow dr in ds.Tables[0].Rows) 
					{
						answer = new clsPrefAnswer();
						answer.Name = dr["DisplayName"].ToString();
						answer.Value = dr["DisplayName"].ToString();
                        if (m_UseProductGroupDates)
                        {
                            ProductGroupHelper PGHelper = new ProductGroupHelper();
                            answer.ProductGroups = PGHelper.GetProductGroupsForLinkedObject(pplusConn, Convert.ToInt32(dr["GPI"]), TormeVex.ProductGroups.LinkedObjectsForProductGroups.PatternApplication);
                        }
                        else
                        {
                            answer.ProductGroups = new System.Collections.Generic.List<TormeVex.ProductGroups.clsProductGroup>();
                        }
                        alAllAnswers.Add(answer);
					}
				}
			}
			#endregion
			#region GRILLE APPLICATION ANSWERS
            // Runs whenever bNotGlobal is true, whatever the question text. Value is the display
            // name because only AnswerID and DisplayName are selected.
            if (bNotGlobal)
			{
				Command = new SqlCommand("SELECT DISTINCT GAA.AnswerID, GAA.DisplayName " +
					"FROM GrilleAppAnswer GAA " +
                    "INNER JOIN GrilleAppQuestionToAnswer GAQTA  ON GAA.AnswerID = GAQTA.AnswerID " +
                    "WHERE GAQTA.QuestionID = @QuestionID " +
                    "ORDER BY DisplayName", pplusConn);
                Command.Parameters.Add(new SqlParameter("QuestionID", m_gQuestionID));
            }
            else
            {
                Command = new SqlCommand("SELECT AnswerID, DisplayName " +
					"FROM GrilleAppAnswer " +
					"ORDER BY DisplayName", pplusConn);
            }
			Command.CommandType = CommandType.Text;
			
			sda = new SqlDataAdapter(Command);
			new SqlCommandBuilder(sda);
			ds = new DataSet();
			sda.Fill(ds, "GrilleAppAnswer");
			if(ds.Tables[0].Rows.Count != 0)
			{
				alAllAnswers.Add("--- GrilleApp answers ---");
				foreach(DataRow dr in ds.Tables[0].Rows)
				{
					answer = new clsPrefAnswer();
					answer.Name = dr["DisplayName"].ToString();
					answer.Value = dr["DisplayName"].ToString();
                    if (m_UseProductGroupDates)
                    {
                        ProductGroupHelper PGHelper = new ProductGroupHelper();
                        answer.ProductGroups = PGHelper.GetProductGroupsForLinkedObject(pplusConn, new Guid(dr["AnswerID"].ToString()), TormeVex.ProductGroups.LinkedObjectsForProductGroups.ApplicationAnswer);
                    }
                    else
                    {
                        answer.ProductGroups = new System.Collections.Generic.List<TormeVex.ProductGroups.clsProductGroup>();
                    }
					alAllAnswers.Add(answer);
				}
			}
			#endregion

			#region GRILLE PATTERN APPLICATION ANSWERS
            // Same steps as the grille app block, for pattern answers linked through
            // GrillePatternQuestionToAnswer.
            if (bNotGlobal)
			{
				Command = new SqlCommand("SELECT DISTINCT GPA.AnswerID, GPA.DisplayName " +
					"FROM GrillePatternAnswer GPA " +
                    "INNER JOIN GrillePatternQuestionToAnswer GPQTA ON GPA.AnswerID = GPQTA.AnswerID " +
                    "WHERE GPQTA.QuestionID = @QuestionID " +
                    "ORDER BY GPA.DisplayName", pplusConn);
                Command.Parameters.Add(new SqlParameter("QuestionID", m_gQuestionID));
            }
            else
            {
                Command = new SqlCommand("SELECT AnswerID, DisplayName " +
					"FROM GrillePatternAnswer " +
					"ORDER BY DisplayName", pplusConn);
            }
			Command.CommandType = CommandType.Text;
			
			sda = new SqlDataAdapter(Command);
			new SqlCommandBuilder(sda);
			ds = new DataSet();
			sda.Fill(ds, "GrillePatternAnswer");
			if(ds.Tables[0].Rows.Count != 0)
			{
				alAllAnswers.Add("--- GrillePattern answers ---");
				foreach(DataRow dr in ds.Tables[0].Rows)
				{
					answer = new clsPrefAnswer();
					answer.Name = dr["DisplayName"].ToString();
					answer.Value = dr["DisplayName"].ToString();
                    if (m_UseProductGroupDates)
                    {
                        ProductGroupHelper PGHelper = new ProductGroupHelper();
                        answer.ProductGroups = PGHelper.GetProductGroupsForLinkedObject(pplusConn, new Guid(dr["AnswerID"].ToString()), TormeVex.ProductGroups.LinkedObjectsForProductGroups.PatternAnswer);
                    }
                    else
                    {
                        answer.ProductGroups = new System.Collections.Generic.List<TormeVex.ProductGroups.clsProductGroup>();
                    }
					alAllAnswers.Add(answer);
				}
			}
			#endregion
			// Bound only once, after every block has appended. Without a DisplayMember, each item
			// shows as its ToString text, so separators appear as their literal strings.
			listBox1.DataSource = alAllAnswers;
		}

		private void butCancel_Click(object sender, System.EventArgs e)
		{
			// Closes a modally shown dialog without restoring alAnswers. Adds and removes made
			// before this stay in the caller's list.
			DialogResult = DialogResult.Cancel;
		}

		private void butSave_Click(object sender, System.EventArgs e)
		{
			// Closes the dialog. The edits were already applied to the caller's list as they
			// happened.
			DialogResult = DialogResult.OK;
		}

		private void listBox1_SelectedIndexChanged(object sender, System.EventArgs e)
		{
			if(listBox1.SelectedIndex > -1)
			{
				try
				{
					clsPrefAnswer answer = (clsPrefAnswer)listBox1.SelectedItem;
				}
				catch{}
			}
		}

		private void butRemove_Click(object sender, System.EventArgs e)
		{
			// Takes the item selected in the chosen list and removes it from the caller's list.
			// The rebind then brings the view into line with the list.
			clsPrefAnswer answer = (clsPrefAnswer)listBox2.SelectedItem;
			alAnswers.Remove(answer);
			LoadAnswers();
		}

		private void butAdd_Click(object sender, System.EventArgs e)
		{
			clsPrefAnswer answer;
			bool bAdd;

			// listBox1 allows extended multi-selection, so several candidates can be added in one
			// click.
			foreach (object o in listBox1.SelectedItems)
			{
				try
				{
					// A separator string fails this cast. The catch skips it and moves on to the
					// next selected item.
					answer = (clsPrefAnswer)o;
				}
				catch{continue;}

				bAdd = true;

				foreach(clsPrefAnswer pa in alAnswers)
				{
					// Duplicates are matched only by an exact, case-sensitive Name. For example,
					// if "A" is already chosen and the user selects "A" and "B", one message
					// appears for "A" and only "B" is added. Two selected items with the same name
					// add only the first, because it is already in alAnswers when the second is
					// checked.
					if(pa.Name == answer.Name)
					{
						MessageBox.Show(pa.Name + " is already included.", "Error");
						bAdd = false;
						break;
					}
				}

				if(bAdd)
				{
					// Adds the same object that is in the pool, not a copy.
					alAnswers.Add(answer);
				}
			}

			// Rebinds once after the loop, not once per added item.
			LoadAnswers();
		}

		public clsPrefAnswerList Answers
		{
			// Assigning to this property does nothing. The getter always returns the list object
			// given to the constructor.
			set{}
			get{return alAnswers;}
		}
	}
}
