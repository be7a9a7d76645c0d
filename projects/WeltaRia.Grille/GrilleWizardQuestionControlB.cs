/*
 * Builds a property grid of grille questions for one wizard step and writes the user's answers
 * back to the step's window. Update clears the grid and adds one category holding a Grille Type
 * list and the visible questions of the chosen application. The same category then gets a Grille
 * Pattern list and the visible questions of the step's glass. Each grid row carries a
 * GrilleQuestionTag, and OnPropChanged uses it to decide whether to change the window, the
 * application or the pattern. When an answer really changes, the grid is rebuilt and
 * PropertyChanged is raised. Initialize must set the step before Update.
 */
using System;
using System.Windows.Forms;
using ZALDETIA.Controls.PropControl;
using TormeVex;

namespace WeltaRia.Grille
{
	/// <summary>
	/// Summary description for GrilleWizardQuestionControlB.
	/// </summary>
	public class GrilleWizardQuestionControlB : System.Windows.Forms.UserControl
	{
		/// <summary>
		/// Stored in each grid row's Tag, and OnPropChanged casts it back, so every row added to
		/// the grid needs one. The question and answer list are null for the two selector rows, and
		/// the answer list is set only for pick-list questions.
		/// </summary>
		private struct GrilleQuestionTag
		{
			public Question oQ;
			public AnswerList oAL;
			public GrilleQuestionType gType;
		}

		/// <summary>
		/// Chooses the branch in OnPropChanged: the two selector kinds replace the window's
		/// application or pattern, and the two question kinds send an answer to the current
		/// application or pattern.
		/// </summary>
		public enum GrilleQuestionType
		{
			GrilleApp,
			GrillePattern,
			GrilleAppQuestion,
			GrillePatternQuestion
		}

		private Step m_oS;

		public delegate void OnPropertyChangeHandler();
		public event OnPropertyChangeHandler PropertyChanged;

		private ZALDETIA.Controls.PropControl.PropControl propControl1;
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public GrilleWizardQuestionControlB()
		{
			//
			// Required for Windows Form Designer support
			//
			InitializeComponent();

			propControl1.PropertyChanged += new ZALDETIA.Controls.PropControl.PropControl.OnPropertyChangeHandler(this.OnPropChanged);
		}

		public void Initialize(Step oS)
		{
			m_oS = oS;
		}

		public void Update()
		{
			// The grid state is saved before clearing and restored after UpdateMe, on either side
			// of the rebuild.
			propControl1.SaveState();
			propControl1.ClearMe();
			propControl1.SuspendLayout();
			string sCat = "Grilles";
			// The category name carries the step's glass position, counted from 1, only when there
			// is more than one glass. With three glasses and the step's glass second, the heading
			// reads "Grilles - Glass Number 2". If the glass is not found, the count ends at the
			// number of glasses.
			if (m_oS.window.glass.Count > 1)
			{
				int iNum = 0; 
				foreach(Glass oGl in m_oS.window.glass)
				{
					iNum++;
					if (oGl.Equals(m_oS.glass))
						break;
				}
				sCat += " - Glass Number " + iNum.ToString();
			}

			Guid gCategoryID = propControl1.AddCategory(sCat);
			#region Grille Application

			// The Grille Type row appears only when the window has at least one grille
			// application. Its value reads "None" when no application is chosen, and only visible
			// applications are offered.
			if (m_oS.window.AllGrilleApps != null && 
				m_oS.window.AllGrilleApps.Count > 0)
			{
				string sTemp = "";
				AGrilleApp oCurrApp = null;
				if (m_oS.window.Grilleapp != null)
				{
					sTemp = m_oS.window.Grilleapp.DisplayName;
					oCurrApp = m_oS.window.Grilleapp;
				}
				else
					sTemp = "None";

				PropAttributeItem paiItem = new PropAttributeItem("Grille Type",sTemp);
				paiItem.Type = PropAttributeType.List;

				foreach(AGrilleApp oGA in m_oS.window.AllGrilleApps)
				{
					if (oGA.Visible)
					{
						paiItem.Values.Add(oGA.DisplayName);
						paiItem.ID = oGA.ID;
					}
				}
				GrilleQuestionTag InfoStruct = new GrilleQuestionTag();
				InfoStruct.oQ = null;
				InfoStruct.oAL = null;
				InfoStruct.gType = GrilleQuestionType.GrilleApp;
				paiItem.Tag = InfoStruct;

				propControl1.AddCategoryAttribute(gCategoryID,ref paiItem);
				//go through all the question on the application and add them.
				if (oCurrApp != null)
				{
					foreach(Question oQ in oCurrApp.Questions)
					{
						if (oQ.Visible)
							this.AddQuestion(gCategoryID,oQ, GrilleQuestionType.GrilleAppQuestion);
					}
				}
				oCurrApp = null;
			}
			#endregion

			#region Grille Pattern
			if (m_oS.window.AllGrillePatterns != null && 
				m_oS.window.AllGrillePatterns.Count > 0)
			{
				string sTemp = "";
				AGrillePattern oCurPat = null;
				if (m_oS.window.Grillepattern != null)
				{
					oCurPat = m_oS.window.Grillepattern;
					sTemp = oCurPat.DisplayName;
				}
				else
					sTemp = "None";

				PropAttributeItem paiItem = new PropAttributeItem("Grille Pattern",sTemp);
				paiItem.Type = PropAttributeType.List;

				foreach(AGrillePattern oGA in m_oS.window.AllGrillePatterns)
				{
					if (oGA.Visible)
					{
						paiItem.Values.Add(oGA.DisplayName);
						paiItem.ID = oGA.ID;
					}
				}
				GrilleQuestionTag InfoStruct = new GrilleQuestionTag();
				InfoStruct.oQ = null;
				InfoStruct.oAL = null;
				InfoStruct.gType = GrilleQuestionType.GrillePattern;
				paiItem.Tag = InfoStruct;

				propControl1.AddCategoryAttribute(gCategoryID,ref paiItem);
				//go through all the question on the pattern and add them.
				if (oCurPat != null)
				{
					// Pattern questions are read from the step's own glass rather than from the
					// pattern object, because choosing a pattern assigns each glass a cloned
					// question list in OnPropChanged.
					foreach(Glass oGl in m_oS.window.glass)
					{
						if (oGl.Equals(m_oS.glass))
						{
							foreach(Question oQ in oGl.Questions)
							{
								if (oQ.Visible)
									this.AddQuestion(gCategoryID,oQ, GrilleQuestionType.GrillePatternQuestion);
							}
							break;
						}
					}
				}
				oCurPat = null;
			}

			#endregion

			propControl1.ResumeLayout();
			propControl1.UpdateMe();
			propControl1.RestoreState();
 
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

		#region Component Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
			System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(GrilleWizardQuestionControlB));
			this.propControl1 = new ZALDETIA.Controls.PropControl.PropControl();
			this.propControl1.GoToNextControlOnEnter = true;
			this.SuspendLayout();
			// 
			// propControl1
			// 
			this.propControl1.AutoAdvanceToAnyProperty = false;
			this.propControl1.BackColor = System.Drawing.SystemColors.ControlLightLight;
			resources.ApplyResources(this.propControl1, "propControl1");
			this.propControl1.EnableAutoAdvance = false;
			this.propControl1.HelpDisabled = false;
			this.propControl1.HideSelection = true;
			this.propControl1.Name = "propControl1";
			this.propControl1.SelectedID = new System.Guid("00000000-0000-0000-0000-000000000000");
			// 
			// GrilleWizardQuestionControlB
			// 
			this.Controls.Add(this.propControl1);
			this.Name = "GrilleWizardQuestionControlB";
			resources.ApplyResources(this, "$this");
			this.ResumeLayout(false);

		}
		#endregion

		/// <summary>
		/// Adds one grid row for a question and picks the editor from the question type. Pick lists
		/// and multi pick lists become lists of visible answer names, numerics become float fields
		/// showing the current float value, and text boxes become edit fields. Any other type adds
		/// nothing. Each row takes the question's ID, its lock, a background color from its stop
		/// type, and a tag with the given kind.
		/// </summary>
		public void AddQuestion(Guid gCategoryID, Question oQ, GrilleQuestionType oQT)
		{
			PropAttributeItem paiItem;
			GrilleQuestionTag InfoStruct;
			string sTemp;


			switch (oQ.QuestionType)
			{
				case QuestionTypes.PickList:
					sTemp = "";
					
					// With no current answer the row shows an empty value.
					if (oQ.CurrentAnswer != null)
						sTemp = oQ.CurrentAnswer.DisplayName;

					paiItem = new PropAttributeItem(oQ.DisplayName,sTemp);
					paiItem.Type = PropAttributeType.List;

					paiItem.Locked = oQ.Locked;
					paiItem.ID = oQ.QuestionID;
					paiItem.BackGroundColor = CommonFunctions.GetBackgroundColorForStopType(oQ.StopType, false);

					foreach(Answer oA in oQ.Answers)
					{
						if (oA.Visible)
							paiItem.Values.Add(oA.DisplayName);
					}
					InfoStruct = new GrilleQuestionTag();
					InfoStruct.oQ = oQ;
					InfoStruct.oAL = oQ.Answers;
					InfoStruct.gType = oQT;
					paiItem.Tag = InfoStruct;

					propControl1.AddCategoryAttribute(gCategoryID,ref paiItem);
					break;
				case QuestionTypes.Numeric:
					paiItem = new PropAttributeItem(oQ.DisplayName,oQ.CurrentFloatValue.ToString());
					paiItem.Type = PropAttributeType.Float;
					paiItem.Locked = oQ.Locked;
					paiItem.ID = oQ.QuestionID;
					paiItem.BackGroundColor = CommonFunctions.GetBackgroundColorForStopType(oQ.StopType, false);

					InfoStruct = new GrilleQuestionTag();
					InfoStruct.oQ = oQ;
					InfoStruct.oAL = null;
					InfoStruct.gType = oQT;
					paiItem.Tag = InfoStruct;

					propControl1.AddCategoryAttribute(gCategoryID,ref paiItem);
					break;

				case QuestionTypes.MultiPickList:
					sTemp = "";

					if (oQ.CurrentAnswer != null)
						sTemp = oQ.CurrentAnswer.DisplayName;

					paiItem = new PropAttributeItem(oQ.DisplayName,sTemp);
					paiItem.Type = PropAttributeType.List;

					paiItem.Locked = oQ.Locked;
					paiItem.ID = oQ.QuestionID;
					paiItem.BackGroundColor = CommonFunctions.GetBackgroundColorForStopType(oQ.StopType, false);

					foreach(Answer oA in oQ.Answers)
					{
						if (oA.Visible)
							paiItem.Values.Add(oA.DisplayName);
					}
					InfoStruct = new GrilleQuestionTag();
					InfoStruct.oQ = oQ;
					InfoStruct.oAL = oQ.Answers;
					InfoStruct.gType = oQT;
					paiItem.Tag = InfoStruct;

					propControl1.AddCategoryAttribute(gCategoryID,ref paiItem);
					break;
				case QuestionTypes.TextBox:
					paiItem = new PropAttributeItem(oQ.DisplayName,oQ.CurrentStringValue);
					paiItem.Type = PropAttributeType.Edit;
					paiItem.Locked = oQ.Locked;
					paiItem.ID = oQ.QuestionID;
					paiItem.BackGroundColor = CommonFunctions.GetBackgroundColorForStopType(oQ.StopType, false);

					InfoStruct = new GrilleQuestionTag();
					InfoStruct.oQ = oQ;
					InfoStruct.oAL = null;
					InfoStruct.gType = oQT;
					paiItem.Tag = InfoStruct;

					propControl1.AddCategoryAttribute(gCategoryID,ref paiItem);
					break;
				default:
					break;
			}

		}
		
		private void OnPropChanged(object o, PropChangeEventArgs e)
		{
			PropAttributeItem paItem = e.Attribute;
			string sTemp = (string)e.Answer;
			bool bChange = false;
			// A null answer is ignored before the tag is read.
			if (e.Answer == null)
			{
				return;
			}

			// This cast relies on every row carrying a GrilleQuestionTag, which Update and
			// AddQuestion set on each row they add.
			GrilleQuestionTag InfoStruct = (GrilleQuestionTag)paItem.Tag;


			switch (InfoStruct.gType)
			{
				case GrilleQuestionType.GrilleApp:
					// The chosen name is matched against display names, and the application is
					// then fetched by its GAI, initialized and reported to the window. A change is
					// reported even when no name matches or the same application is chosen again.
					foreach(AGrilleApp oGA in m_oS.window.AllGrilleApps)
					{
						if (oGA.DisplayName == (string)e.Answer)
						{
							m_oS.window.Grilleapp = m_oS.window.GetGrilleApp(oGA.GAI);
							m_oS.window.Grilleapp.Initialize();
							m_oS.window.GrilleAppChange();
							break;
						}
					}
					bChange = true;
					break;
				case GrilleQuestionType.GrillePattern:
					foreach(AGrillePattern oGP in m_oS.window.AllGrillePatterns)
					{
						if (oGP.DisplayName == (string)e.Answer)
						{
							m_oS.window.Grillepattern = m_oS.window.GetGrillePattern(oGP.GPI);
							// Each glass's question list is replaced by a clone of the new
							// pattern's questions before the pattern is initialized, and the
							// rebuilt grid reads its pattern questions from the glass.
							foreach(Glass oGl in m_oS.window.glass)
							{
								oGl.Questions = (QuestionList)oGP.Questions.Clone();
							}
							m_oS.window.Grillepattern.Initialize();
							m_oS.window.GrillePatternChange();
							break;
						}
					}
					bChange = true;
					break;
				case GrilleQuestionType.GrilleAppQuestion:
					sTemp = (string)e.Answer;
					// Numeric text goes through ParseToInches, and a change counts only when the
					// parsed value differs from the current float value.
					if (InfoStruct.oQ.QuestionType == QuestionTypes.Numeric)
					{
						try
						{
							NumberParser oNP = new NumberParser();
							float fVal = oNP.ParseToInches(sTemp);
							bChange = (fVal != InfoStruct.oQ.CurrentFloatValue);
							m_oS.window.Grilleapp.TrackQuestionChange(InfoStruct.oQ, fVal);
						}
						catch
						{
							// When parsing throws, the current value is tracked again and a change
							// is forced, so the grid is rebuilt from the question's values.
							bChange = true;
							m_oS.window.Grilleapp.TrackQuestionChange(InfoStruct.oQ, InfoStruct.oQ.CurrentFloatValue);
						}
					}
					else if (InfoStruct.oQ.QuestionType == QuestionTypes.TextBox)
					{
						bChange = (sTemp != InfoStruct.oQ.CurrentStringValue);
						m_oS.window.Grilleapp.TrackQuestionChange(InfoStruct.oQ, sTemp);
					}
					else if (InfoStruct.oQ.QuestionType == QuestionTypes.PickList || 
						InfoStruct.oQ.QuestionType == QuestionTypes.MultiPickList)
					{
						// The chosen name is matched against the tagged answer list and the first
						// match is tracked. With no match nothing is tracked and no change is
						// reported.
						foreach(Answer oA in InfoStruct.oAL)
						{
							if (oA.DisplayName.Equals(sTemp))
							{
								bChange = (oA != InfoStruct.oQ.CurrentAnswer);
								m_oS.window.Grilleapp.TrackQuestionChange(InfoStruct.oQ, oA);
								break;
							}
						}
					}
					
					break;
				case GrilleQuestionType.GrillePatternQuestion:
					sTemp = (string)e.Answer;
					if (InfoStruct.oQ.QuestionType == QuestionTypes.Numeric)
					{
						try
						{
							NumberParser oNP = new NumberParser();
							float fVal = oNP.ParseToInches(sTemp);
							bChange = (fVal != InfoStruct.oQ.CurrentFloatValue);
							m_oS.window.Grillepattern.TrackQuestionChange(InfoStruct.oQ, fVal);
						}
						catch
						{
							bChange = true;
							m_oS.window.Grillepattern.TrackQuestionChange(InfoStruct.oQ, InfoStruct.oQ.CurrentFloatValue);
						}
					}
					else if (InfoStruct.oQ.QuestionType == QuestionTypes.TextBox)
					{
						bChange = (sTemp != InfoStruct.oQ.CurrentStringValue);
						m_oS.window.Grillepattern.TrackQuestionChange(InfoStruct.oQ, sTemp);
					}
					else if (InfoStruct.oQ.QuestionType == QuestionTypes.PickList || 
						InfoStruct.oQ.QuestionType == QuestionTypes.MultiPickList)
					{
						foreach(Answer oA in InfoStruct.oAL)
						{
							if (oA.DisplayName.Equals(sTemp))
							{
								bChange = (oA != InfoStruct.oQ.CurrentAnswer);
								m_oS.window.Grillepattern.TrackQuestionChange(InfoStruct.oQ, oA);
								break;
							}
						}
					}
					// The pattern layout is applied again only when a pattern question really
					// changed.
					if (bChange)
					{
						m_oS.window.Grillepattern.ApplyLayout();
					}
					break;
			}
			// A real change rebuilds this grid from the step's current state and raises
			// PropertyChanged, which GrilleWizardQuestionControlA passes on so that the form
			// redraws the drawing.
			if (bChange)
			{
				this.Update();
				PropertyChanged();
			}

		}

	}
}
