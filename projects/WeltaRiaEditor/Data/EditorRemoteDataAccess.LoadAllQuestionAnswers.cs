/*
 * Reads and writes question-editor data: answers, entity-to-question assignments,
 * question-to-answer assignments, question groups and questions. Table names, stored procedure
 * names, parameter names and which optional columns exist all come from the QuestionLevel passed
 * in. The load methods read a whole table with SELECT * and turn each row into a cached object
 * marked RecordExists. SaveQuestionGroups and SaveQuestions run every write inside one
 * transaction: groups first, then questions with their entity assignments, then answers, then
 * question-answer assignments. On any exception the transaction is rolled back and the exception
 * is rethrown. The single-record public methods open their own connection and pass a null
 * transaction.
 */
using System;
using System.Data;
using System.Data.SqlClient;
using System.Globalization;

using PRIRORIO.Paradigm.ObjectModel;

namespace WeltaRiaEditor.Data
{
	/// <summary>
	/// Database access routines
	/// </summary>
	public partial class EditorRemoteDataAccess :
		IEditorDataAccess, IDisposable
	{
		#region Load methods

		/// <summary>
		/// Builds one FullAnswer per row of Level.TableAnswer, in AnswerOrder order. Optional
		/// columns are read only when the matching Level flag says the table has them. When
		/// LoadAssignments is true, each answer also gets its question-answer assignments attached.
		/// </summary>
		private FullAnswerList LoadAllQuestionAnswers(QuestionLevel Level, SqlConnection PPlusConn, bool LoadAssignments)
		{
			FullAnswerList AnswerList = new FullAnswerList();

			// Set up the command to select all questions answers
			string sSQL = String.Concat("SELECT * FROM ", Level.TableAnswer, " ORDER BY AnswerOrder");

			// Execute and Load all the records
			SqlCommand DAAnswer = new SqlCommand(sSQL, PPlusConn);
			SqlDataReader DRAnswer = DAAnswer.ExecuteReader();

			while (DRAnswer.Read())
			{
				// Load up common fields
				FullAnswer CachedAnswer = new FullAnswer();

				// Only one of AnswerIntID or AnswerID is filled, chosen by the level's ID kind.
				// The unboxing cast throws InvalidCastException if the column's type does not
				// match that kind.
				if (Level.IsAnswerIDInt)
				{
					CachedAnswer.AnswerIntID = (int)DRAnswer["AnswerID"];
				}
				else
				{
					CachedAnswer.AnswerID = (Guid)DRAnswer["AnswerID"];
				}
				// These two columns are unboxed directly with no DBNull check, so every row must
				// hold a value in both.
				CachedAnswer.DisplayName = (string)DRAnswer["DisplayName"];
				CachedAnswer.AnswerOrder = (int)DRAnswer["AnswerOrder"];

				if (Level.HasVisible)
				{
					CachedAnswer.Visible = Convert.ToBoolean(DRAnswer["Visible"]);
				}

				// Optional Fields

				object DBValue;
				if (Level.HasImageFile)
				{
					DBValue = DRAnswer["HelpImage"];
					if (DBValue != DBNull.Value)
					{
						// A NULL HelpImage leaves the property at its default; a non-null value is
						// stored trimmed.
						CachedAnswer.HelpImage = ((string)DBValue).Trim();
					}
				}

				if (Level.HasHelpDesc)
				{
					DBValue = DRAnswer["HelpDescription"];
					if (DBValue != DBNull.Value)
					{
						CachedAnswer.HelpDescription = ((string)DBValue).Trim();
					}
				}

				if (Level.HasAnswerValueNumeric)
				{
					DBValue = DRAnswer["FloatValue"];
					if (DBValue != DBNull.Value)
					{
						// SQL float comes back boxed as a double, so it is unboxed to double first
						// and then narrowed. Casting the boxed value straight to float would
						// throw.
						CachedAnswer.FloatValue = (float)(double)DBValue;
					}
				}

				if (Level.UsesInfoLinks)
				{
					// Convert.ToString turns DBNull into an empty string, so a NULL link becomes
					// "" rather than null.
					CachedAnswer.InfoLinkURL = Convert.ToString(DRAnswer["InfoLinkURL"]);
					if (Level.HasInfoLinkIconInfo)
					{
						CachedAnswer.InfoLinkIconURL = Convert.ToString(DRAnswer["InfoLinkIconURL"]);
						CachedAnswer.InfoLinkToolTipMessage = Convert.ToString(DRAnswer["InfoLinkToolTipMessage"]);
					}
				}

				if (Level.DoesTableAnswerHaveStringValueColumn)
				{
					DBValue = DRAnswer["StringValue"];
					if (DBValue != DBNull.Value)
					{
						// Unlike HelpImage and HelpDescription, StringValue is stored untrimmed.
						CachedAnswer.StringValue = (string)DBValue;
					}
				}

				// BackendName is read with no Level flag, so every answer table must have this
				// column. A NULL falls back to the display name: DisplayName "Red" with a NULL
				// BackendName gives BackendName "Red".
				DBValue = DRAnswer["BackendName"];
				if (DBValue != DBNull.Value)
				{
					CachedAnswer.BackendName = (string)DBValue;
				}
				else
				{
					CachedAnswer.BackendName = CachedAnswer.DisplayName;
				}

				if (Level.HasCustomReportValue)
				{
					DBValue = DRAnswer["CustomReportValue"];
					if (DBValue != DBNull.Value)
					{
						CachedAnswer.CustomReportValue = (string)DBValue;
					}
				}

				// IncludeInGC and IncludeInPref share one level flag, but each column is checked
				// for NULL on its own.
				if (Level.HasIncludeInGCPrefs && DRAnswer["IncludeInGC"] != DBNull.Value)
				{
					CachedAnswer.IncludeInGC = Convert.ToBoolean(DRAnswer["IncludeInGC"]);
				}

				if (Level.HasIncludeInGCPrefs && DRAnswer["IncludeInPref"] != DBNull.Value)
				{
					CachedAnswer.IncludeInPref = Convert.ToBoolean(DRAnswer["IncludeInPref"]);
				}

				// The hover text column name varies per level and is taken from Level.
				if (Level.HasHoverTextInAnswerTable && DRAnswer[Level.HoverTextAnswerColumnName] != DBNull.Value)
				{
					CachedAnswer.HoverText = DRAnswer[Level.HoverTextAnswerColumnName].ToString();
				}

				// Marks the object as loaded from the database; the save methods use this to
				// decide whether a delete needs a stored procedure call.
				CachedAnswer.RecordExists = true;

				AnswerList.Add(CachedAnswer);
			}

			// The reader must be closed before the assignment load below opens another reader on
			// the same connection. SqlConnection allows only one open reader unless MARS is
			// enabled.
			DRAnswer.Close();
			DRAnswer = null;

			if (LoadAssignments)
			{
				// All question-answer rows are loaded in one query and then split per answer with
				// SubsetByAnswer, matching on the level's ID kind.
				QuestionAnswerAssignmentList tmpQ2A = LoadAllQuestionAnswerAssignments(Level, PPlusConn);
				foreach (FullAnswer ans in AnswerList)
				{
					if (Level.IsAnswerIDInt)
					{
						ans.Assignments = tmpQ2A.SubsetByAnswer(ans.AnswerIntID);
					}
					else
					{
						ans.Assignments = tmpQ2A.SubsetByAnswer(ans.AnswerID);
					}
				}
			}

			return AnswerList;
		}

		/// <summary>
		/// Maps each row of the level's entity-to-question table to a QuestionAssignment. The
		/// entity and question column names come from Level.
		/// </summary>
		private QuestionAssignmentList LoadAllQuestionAssignments(QuestionLevel Level, SqlConnection PPlusConn)
		{
			// Only levels with entities have E2Q / entity2question records
			if (!Level.HasEntities)
				return new QuestionAssignmentList(0);

			// Reached only for levels with entities; other levels return QuestionAssignmentList(0)
			// without running a query.
			QuestionAssignmentList AssignList = new QuestionAssignmentList();

			// Set up the command to select all question assignments
			string sSQL = String.Concat("SELECT * FROM ", Level.TableE2Q);
 
			// Execute and Load all the records
			SqlCommand DAAssign = new SqlCommand(sSQL, PPlusConn);
			SqlDataReader DRAssign = DAAssign.ExecuteReader();

			while (DRAssign.Read())
			{
				// Load up common fields
				QuestionAssignment CachedAssign = new QuestionAssignment();

				CachedAssign.MappedID = (int)DRAssign[Level.EntityIDColE2Q];

				if (Level.IsQuestionIDInt)
				{
					CachedAssign.QuestionIntID = (int)DRAssign[Level.EntityQuestionIDColE2Q];
				}
				else
				{
					CachedAssign.QuestionID = (Guid)DRAssign[Level.EntityQuestionIDColE2Q];
				}

				// Optional Fields
				if (Level.HasDefinesStandard && DRAssign["DefinesStandard"] != DBNull.Value)
				{
					// The column is read as an int and only the value 1 maps to true, so 2 gives
					// false. The save side sends this field as a Bit.
					CachedAssign.DefinesStandard = (((int)DRAssign["DefinesStandard"]) == 1);
				}

				if (Level.HasDefaultAnswerInE2Q)
				{
					// Read with no DBNull check, so when the level has this column each row is
					// expected to hold a value.
					CachedAssign.DefaultAnswer = (string)DRAssign["DefaultAnswer"];
				}

				CachedAssign.RecordExists = true;

				AssignList.Add(CachedAssign);
			}

			DRAssign.Close();

			return AssignList;
		}

		/// <summary>
		/// Maps each row of the level's question-answer table. The entity column is read only for
		/// levels with entities, the question column name comes from Level, and the answer column
		/// is always "AnswerID".
		/// </summary>
		private QuestionAnswerAssignmentList LoadAllQuestionAnswerAssignments(QuestionLevel Level, SqlConnection PPlusConn)
		{
			QuestionAnswerAssignmentList AssignList = new QuestionAnswerAssignmentList();

			// Set up the command to select all question answer assignments
			string sSQL = "SELECT * FROM " + Level.TableQ2A;

			// Execute and Load all the records
			SqlCommand DAAssign = new SqlCommand(sSQL, PPlusConn);
			SqlDataReader DRAssign = DAAssign.ExecuteReader();

			while (DRAssign.Read())
			{
				// Load up common fields
				QuestionAnswerAssignment CachedAssign = new QuestionAnswerAssignment();

				if (Level.HasEntities)
				{
					CachedAssign.MappedID = (int)DRAssign[Level.EntityIDColQ2A];
				}

				if (Level.IsQuestionIDInt)
				{
					CachedAssign.QuestionIntID = (int)DRAssign[Level.TableQ2AIDColumnName];
				}
				else
				{
					CachedAssign.QuestionID = (Guid)DRAssign[Level.TableQ2AIDColumnName];
				}

				if (Level.IsAnswerIDInt)
				{
					CachedAssign.AnswerIntID = (int)DRAssign["AnswerID"];
				}
				else
				{
					CachedAssign.AnswerID = (Guid)DRAssign["AnswerID"];
				}
			

				if (Level.HasLeadTime)
				{
					// LeadTime is unboxed directly, so the column must be a non-null int whenever
					// HasLeadTime is set.
					CachedAssign.LeadTime = (int)DRAssign["LeadTime"];
				}

				CachedAssign.RecordExists = true;

				AssignList.Add(CachedAssign);
			}

			DRAssign.Close();

			return AssignList;
		}

		// Save methods

		public void SaveQuestionGroups(QuestionLevel Level, FullQuestionGroupList Groups)
		{
			// Saves groups and all their questions in one ReadUncommitted transaction named
			// "SaveQGroups", so either every write commits or none does.
			SqlConnection PPlusConn = new SqlConnection(this.m_sPPlusConnectionString);

			SqlTransaction Trans = null;

			try
			{
				PPlusConn.Open();

				Trans = PPlusConn.BeginTransaction(IsolationLevel.ReadUncommitted, "SaveQGroups");

				// The questions are gathered up front and saved after the group records, inside
				// the same transaction.
				FullQuestionList Questions = Groups.GetAllQuestions();

				// save the all the group information
				foreach (FullQuestionGroup Group in Groups)
				{
					if (Group.NeedsSave)
					{
						// A group that carries its own QuestionLevel is saved with it; otherwise
						// the level passed in is used.
						SaveQuestionGroupRecord(Group.QuestionLevel ?? Level, Group, PPlusConn, Trans);
					}
				}	

				SaveQuestions(Level, Questions, PPlusConn, Trans);

				Trans.Commit();

				// Reached only after Commit succeeds. If any step throws, this is skipped and
				// control goes to the rollback and rethrow below.
				Groups.SaveSucceeded();
			}
			catch (Exception)
			{
				// Trans is still null when Open or BeginTransaction threw, so there is nothing to
				// roll back.
				if (Trans != null)
				{
					Trans.Rollback();
				}
				throw;
			}
			finally
			{
				// Runs on success and failure alike, so the connection is closed either way.
				PPlusConn.Close();
			}
		}

		/// <summary>
		/// Same flow as SaveQuestionGroups but without group records, using a transaction named
		/// "SaveQ".
		/// </summary>
		public void SaveQuestions(QuestionLevel Level, FullQuestionList Questions)
		{
			SqlConnection PPlusConn = new SqlConnection(this.m_sPPlusConnectionString);

			SqlTransaction Trans = null;

			try
			{
				PPlusConn.Open();

				Trans = PPlusConn.BeginTransaction(IsolationLevel.ReadUncommitted, "SaveQ");
			
				SaveQuestions(Level, Questions, PPlusConn, Trans);

				Trans.Commit();

				Questions.SaveSucceeded();
			}
			catch (Exception)
			{
				if (Trans != null)
				{
					Trans.Rollback();
				}
				throw;
			}
			finally
			{
				PPlusConn.Close();
			}
		}

		/// <summary>
		/// Performs the save work inside the caller's transaction. RemovedAnswers comes from
		/// Questions.GetAllAnswers and RemovedQ2As from that list's GetAllAssignments. Both lists
		/// are walked in full below, and every entry that NeedsSave is written.
		/// </summary>
		private void SaveQuestions(QuestionLevel Level, FullQuestionList Questions, SqlConnection PPlusConn, SqlTransaction Trans)
		{
			bool bIsNumeric = false;
			FullAnswerList RemovedAnswers = Questions.GetAllAnswers();
			QuestionAnswerAssignmentList RemovedQ2As = RemovedAnswers.GetAllAssignments();
			// save all the question information
			
			foreach (FullQuestion Question in Questions)
			{
				// The flag is read before the record save, so the branch below acts on it as it
				// stood when this question's save began.
				bool bDelete = Question.DeleteRecord;

				if (Question.NeedsSave)
				{
					SaveQuestionRecord(Level, Question, PPlusConn, Trans);
				}

				// A deleted question's entity assignments are not saved. Instead, RemoveQuestion
				// is called on the question-answer list with the level's ID kind.
				if (bDelete)
				{
					// remove all dependent assignment records for this question
					if (Level.IsQuestionIDInt)
					{
						RemovedQ2As.RemoveQuestion(Question.QuestionIntID);
					}
					else
					{
						RemovedQ2As.RemoveQuestion(Question.QuestionID);
					}
				}
				else 
				{
					// save all the question's assignment records
					bIsNumeric = Question.QuestionType == QuestionTypes.SingleEntry
						|| Question.QuestionType == QuestionTypes.Number;
					if (Question.Assignments != null)
					{
						foreach (QuestionAssignment Assignment in Question.Assignments)
						{
							if (Assignment.NeedsSave)
							{
								// bIsNumeric is true for SingleEntry and Number questions. It
								// tells the assignment save to store a parsable default answer in
								// invariant-culture form.
								SaveQuestionAssignmentRecord(Level, Assignment, PPlusConn, Trans, bIsNumeric);
							}
						}
					}
				}
			}

			// save all the answer information
			foreach (FullAnswer Answer in RemovedAnswers)
			{
				// An answer can both have its assignments removed here and be saved below: its
				// delete is then carried out by SaveQuestionAnswerRecord.
				if (Answer.DeleteRecord)
				{
					if (Level.IsAnswerIDInt)
					{
						RemovedQ2As.RemoveAnswer(Answer.AnswerIntID);
					}
					else
					{
						RemovedQ2As.RemoveAnswer(Answer.AnswerID);
					}
				}
				if (Answer.NeedsSave)
				{
					SaveQuestionAnswerRecord(Level, Answer, PPlusConn, Trans);
				}
			}

			// now save any question answer assignments that need it
			foreach (QuestionAnswerAssignment QA in RemovedQ2As)
			{
				// Question-answer assignments are written last, after SaveQuestionRecord has had
				// the chance to replace temporary int question IDs in answers' assignment lists.
				if (QA.NeedsSave)
				{
					SaveQuestionAnswerAssignmentRecord(Level, QA, PPlusConn, Trans);
				}
			}
		}

		/// <summary>
		/// Deleting calls SPDeleteGroup only if the group exists in the database; a group that was
		/// never stored makes no call. Otherwise SPAddEditGroup is used for both inserts and
		/// updates.
		/// </summary>
		private void SaveQuestionGroupRecord(QuestionLevel Level, FullQuestionGroup Group, SqlConnection Conn, SqlTransaction Trans)
		{
			if (Group.DeleteRecord)
			{
				if (Group.RecordExists)
				{
					SqlCommand Cmd = new SqlCommand(Level.SPDeleteGroup, Conn, Trans);
					Cmd.CommandType = CommandType.StoredProcedure;

					// The @GroupID parameter type follows the level's group ID column type. For
					// any type other than Int or UniqueIdentifier, no @GroupID parameter is added
					// at all.
					switch (Level.TableGroupIDEntityType)
					{
						case SqlDbType.Int:
							Cmd.Parameters.Add("@GroupID", Level.TableGroupIDEntityType).Value = Group.IntGroupID;
							break;
						case SqlDbType.UniqueIdentifier:
							Cmd.Parameters.Add("@GroupID", Level.TableGroupIDEntityType).Value = Group.GroupID;
							break;
					}

					Cmd.ExecuteNonQuery();
				}
			}
			else
			{
				SqlCommand Cmd = new SqlCommand(Level.SPAddEditGroup, Conn, Trans);
				Cmd.CommandType = CommandType.StoredProcedure;

				switch (Level.TableGroupIDEntityType)
				{
					case SqlDbType.Int:
						Cmd.Parameters.Add("@GroupID", Level.TableGroupIDEntityType).Value = Group.IntGroupID;
						break;
					case SqlDbType.UniqueIdentifier:
						Cmd.Parameters.Add("@GroupID", Level.TableGroupIDEntityType).Value = Group.GroupID;
						break;
				}
				Cmd.Parameters.Add("@GroupName", SqlDbType.NVarChar).Value = Group.GroupName;
				Cmd.Parameters.Add("@BackendName", SqlDbType.NVarChar).Value = Group.BackendNameToSave;
				Cmd.Parameters.Add("@GroupOrder", SqlDbType.Int).Value = Group.GroupOrder;
				if (Level.UsesInfoLinks)
				{
					// Null or empty link text is sent as DBNull, so the column stores NULL rather
					// than "".
					Cmd.Parameters.Add("@InfoLinkURL", SqlDbType.NVarChar).Value =
                        (!string.IsNullOrEmpty(Group.InfoLinkURL) ? Group.InfoLinkURL : (object)DBNull.Value);
					Cmd.Parameters.Add("@InfoLinkIconURL", SqlDbType.NVarChar).Value =
						(!string.IsNullOrEmpty(Group.InfoLinkIconURL) ? Group.InfoLinkIconURL : (object)DBNull.Value);
					Cmd.Parameters.Add("@InfoLinkToolTipMessage", SqlDbType.NVarChar).Value =
                        (!string.IsNullOrEmpty(Group.InfoLinkToolTipMessage) ? Group.InfoLinkToolTipMessage :
							(object)DBNull.Value);	
				}

				// Bit columns get true only for ExpandedState.Expanded and false for any other
				// state. TinyInt columns get the raw enum value. Other column types add no
				// parameter.
				switch (Level.TableDefaultExpandedStateType)
				{
					case SqlDbType.Bit:
						Cmd.Parameters.Add("@DefaultExpandedState", Level.TableDefaultExpandedStateType).Value = Group.DefaultExpandedState == ExpandedState.Expanded ? true : false;
						break;
					case SqlDbType.TinyInt:
						Cmd.Parameters.Add("@DefaultExpandedState", Level.TableDefaultExpandedStateType).Value = (byte)Group.DefaultExpandedState;
						break;
				}

				Cmd.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Writes or deletes one entity-to-question row. Levels without entities do nothing, which
		/// matches the load side returning no rows for them.
		/// </summary>
		private void SaveQuestionAssignmentRecord(QuestionLevel Level, QuestionAssignment Assign, SqlConnection PPlusConn, SqlTransaction Trans, bool isNumeric)
		{
			if (!Level.HasEntities)
				return;

			if (Assign.DeleteRecord)
			{
				if (Assign.RecordExists)
				{
					SqlCommand Cmd = new SqlCommand(Level.SPDeleteE2Q, PPlusConn, Trans);
					Cmd.CommandType = CommandType.StoredProcedure;

					Cmd.Parameters.Add(Level.SPEntityParameter, SqlDbType.Int).Value = Assign.MappedID;

					if (Level.IsQuestionIDInt)
					{
						Cmd.Parameters.Add(Level.SPAddEditDeleteQuestionParameter, SqlDbType.Int).Value = Assign.QuestionIntID;
					}
					else
					{
						Cmd.Parameters.Add(Level.SPAddEditDeleteQuestionParameter, SqlDbType.UniqueIdentifier).Value = Assign.QuestionID;
					}

					Cmd.ExecuteNonQuery();
				}
			}
			else
			{
				SqlCommand Cmd = new SqlCommand(Level.SPAddEditE2Q, PPlusConn, Trans);
				Cmd.CommandType = CommandType.StoredProcedure;

				Cmd.Parameters.Add(Level.SPEntityParameter, SqlDbType.Int).Value = Assign.MappedID;

				if (Level.IsQuestionIDInt)
				{
					Cmd.Parameters.Add(Level.SPAddEditDeleteQuestionParameter, SqlDbType.Int).Value = Assign.QuestionIntID;
				}
				else
				{
					Cmd.Parameters.Add(Level.SPAddEditDeleteQuestionParameter, SqlDbType.UniqueIdentifier).Value = Assign.QuestionID;
				}

				// Optional Fields
				if (Level.HasDefinesStandard)
				{
					Cmd.Parameters.Add("@DefinesStandard", SqlDbType.Bit).Value = Assign.DefinesStandard;
				}

				if (Level.HasDefaultAnswerInE2Q)
				{
					string strAnswer = Assign.DefaultAnswer;
					float f;
					// float.TryParse uses the current culture, and the result is rewritten in
					// invariant form. In a culture with a comma decimal mark, "2,5" parses to 2.5
					// and is stored as "2.5". Text that does not parse, or non-numeric questions,
					// keep the default answer unchanged.
					if (isNumeric && float.TryParse(Assign.DefaultAnswer, out f))
					{
						strAnswer = f.ToString(CultureInfo.InvariantCulture);
					}
					Cmd.Parameters.Add("@DefaultAnswer", SqlDbType.NVarChar).Value = strAnswer;
				}

				Cmd.ExecuteNonQuery();
			}
		}

		private void SaveQuestionAnswerAssignmentRecord(QuestionLevel Level, QuestionAnswerAssignment Assign, SqlConnection PPlusConn, SqlTransaction Trans)
		{
			if (Assign.DeleteRecord)
			{
				if (Assign.RecordExists)
				{
					SqlCommand Cmd = new SqlCommand(Level.SPDeleteQ2A, PPlusConn, Trans);
					Cmd.CommandType = CommandType.StoredProcedure;

					if (Level.HasEntities)
					{
						Cmd.Parameters.Add(Level.SPEntityParameter, SqlDbType.Int).Value = Assign.MappedID;
					}

					if (Level.IsQuestionIDInt)
					{
						Cmd.Parameters.Add(Level.SPAddEditDeleteQuestionParameter, SqlDbType.Int).Value = Assign.QuestionIntID;
					}
					else
					{
						Cmd.Parameters.Add(Level.SPAddEditDeleteQuestionParameter, SqlDbType.UniqueIdentifier).Value = Assign.QuestionID;
					}

					if (Level.IsAnswerIDInt)
					{
						Cmd.Parameters.Add("@AnswerID", SqlDbType.Int).Value = Assign.AnswerIntID;
					}
					else
					{
						Cmd.Parameters.Add("@AnswerID", SqlDbType.UniqueIdentifier).Value = Assign.AnswerID;
					}



					Cmd.ExecuteNonQuery();
				}
			}
			else
			{
				SqlCommand Cmd = new SqlCommand(Level.SPAddEditQ2A, PPlusConn, Trans);
				Cmd.CommandType = CommandType.StoredProcedure;

				if (Level.HasEntities)
				{
					Cmd.Parameters.Add(Level.SPEntityParameter, SqlDbType.Int).Value = Assign.MappedID;
				}

				if (Level.IsQuestionIDInt)
				{
					Cmd.Parameters.Add(Level.SPAddEditDeleteQuestionParameter, SqlDbType.Int).Value = Assign.QuestionIntID;
				}
				else
				{
					Cmd.Parameters.Add(Level.SPAddEditDeleteQuestionParameter, SqlDbType.UniqueIdentifier).Value = Assign.QuestionID;
				}

				if (Level.IsAnswerIDInt)
				{
					Cmd.Parameters.Add("@AnswerID", SqlDbType.Int).Value = Assign.AnswerIntID;
				}
				else
				{
					Cmd.Parameters.Add("@AnswerID", SqlDbType.UniqueIdentifier).Value = Assign.AnswerID;
				}



				// Optional Fields
				if (Level.HasLeadTime)
				{
					Cmd.Parameters.Add("@LeadTime", SqlDbType.Int).Value = Assign.LeadTime;
				}

				Cmd.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Deletes the record from database, with given
		/// Guid or int id and type.
		/// </summary>
		/// <param name="level">Question level that the record exists</param>
		/// <param name="questionID">Question Guid id</param>
		/// <param name="questionIntID">Question Int id</param>
		public void DeleteQuestionRecord(QuestionLevel level, Guid questionID, int questionIntID)
		{
			// Uses its own connection with no transaction; the using block closes the connection
			// even if the delete throws.
			using (SqlConnection conn = new SqlConnection(this.m_sPPlusConnectionString))
			{
				// Open connection
				conn.Open();
				DeleteQuestionRecord(level, questionID, questionIntID, conn, null);
			}
		}

		private void DeleteQuestionRecord(QuestionLevel Level, Guid questionID, 
			int questionIntID, SqlConnection PPlusConn, SqlTransaction Trans)
		{
			using (SqlCommand Cmd = new SqlCommand(Level.SPDeleteQuestion, PPlusConn, Trans))
			{
				Cmd.CommandType = CommandType.StoredProcedure;

				if (Level.IsQuestionIDInt)
				{
					Cmd.Parameters.Add(Level.SPAddEditDeleteQuestionParameter, SqlDbType.Int).Value = questionIntID;
				}
				else
				{
					Cmd.Parameters.Add(Level.SPAddEditDeleteQuestionParameter, SqlDbType.UniqueIdentifier).Value = questionID;
				}

				Cmd.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Saves single FullQuestion to the database
		/// </summary>
		/// <param name="level">Question level</param>
		/// <param name="question">Question to save</param>
		public void SaveQuestionRecord(QuestionLevel level, FullQuestion question)
		{
			using (SqlConnection conn = new SqlConnection(this.m_sPPlusConnectionString))
			{
				// Open connection
				conn.Open();

                // SaveSucceeded runs only if the record save returns without throwing.
                SaveQuestionRecord(level, question, conn, null);
                question.SaveSucceeded();
            }
		}

		/// <summary>
		/// Deletes the question through DeleteQuestionRecord, or adds or updates it through
		/// SPAddEditQuestion with each optional parameter gated by a Level flag. It then rewrites
		/// the question's extra field values.
		/// </summary>
		private void SaveQuestionRecord(QuestionLevel Level, FullQuestion Question, SqlConnection PPlusConn, SqlTransaction Trans)
		{
			if (Question.DeleteRecord)
			{
				if (Question.RecordExists)
				{
					// Both IDs are passed on; DeleteQuestionRecord chooses which one to send by
					// IsQuestionIDInt.
					DeleteQuestionRecord(Level, Question.QuestionID, Question.QuestionIntID, PPlusConn, Trans);
				}
			}
			else
			{
				using (SqlCommand Cmd = new SqlCommand(Level.SPAddEditQuestion, PPlusConn, Trans))
				{
					Cmd.CommandType = CommandType.StoredProcedure;

					if (Level.IsQuestionIDInt)
					{
						Cmd.Parameters.Add(Level.SPAddEditDeleteQuestionParameter, SqlDbType.Int).Value = Question.QuestionIntID;
					}
					else
					{
						Cmd.Parameters.Add(Level.SPAddEditDeleteQuestionParameter, SqlDbType.UniqueIdentifier).Value = Question.QuestionID;
					}

					// Optional Fields
					if (Level.HasVisible)
					{
						Cmd.Parameters.Add("@Visible", SqlDbType.Bit).Value = Question.Visible;
					}

					Cmd.Parameters.Add("@DisplayName", SqlDbType.NVarChar).Value = Question.DisplayName;
					Cmd.Parameters.Add("@BackendName", SqlDbType.NVarChar).Value = Question.BackendNameToSave;

					if (Level.HasQuestionType)
					{
						Cmd.Parameters.Add("@QuestionType", SqlDbType.TinyInt).Value = (byte)Question.QuestionType;
					}

					if (Level.HasConvertUOMOnDisplay)
					{
						Cmd.Parameters.Add("@ConvertUOM", SqlDbType.Bit).Value = Question.UOMConversion;
					}

					if (Level.UsesInfoLinks)
					{
						Cmd.Parameters.Add("@InfoLinkURL", SqlDbType.NVarChar).Value =
                            (!string.IsNullOrEmpty(Question.InfoLinkURL) ? Question.InfoLinkURL : (object)DBNull.Value);

						if (Level.HasInfoLinkIconInfo)
						{
							Cmd.Parameters.Add("@InfoLinkIconURL", SqlDbType.NVarChar).Value =
								(!string.IsNullOrEmpty(Question.InfoLinkIconURL) ? Question.InfoLinkIconURL : (object)DBNull.Value);
						}
					}

					if (Level.UsesQuestionMarketingText)
					{
						Cmd.Parameters.Add("@MarketingText", SqlDbType.NVarChar).Value =
                            (!string.IsNullOrEmpty(Question.MarketingText) ? Question.MarketingText : (object)DBNull.Value);
					}

					if (Level.HasCallQuestionChangeLogic)
					{
						Cmd.Parameters.Add("@CallQuestionChangeLogic", SqlDbType.Bit).Value = Question.CallQuestionChangeLogic;
					}

					Cmd.Parameters.Add(Level.QuestionOrderColumnName, SqlDbType.Int).Value = Question.QuestionOrder;

					if (Level.HasIncludeInAttr)
					{
						Cmd.Parameters.Add("@IncludeInAttributeDisplay", SqlDbType.Bit).Value = Question.IncludeInAttributeDisplay;
					}

					if (Level.HasCausesRedraw)
					{
						Cmd.Parameters.Add("@CausesRedraw", SqlDbType.Bit).Value = Question.CausesRedraw;
					}

					if (Level.HasQuestionGroups)
					{
						// The group ID is always sent here as a UniqueIdentifier, whereas the
						// group save can send an Int.
						Cmd.Parameters.Add("@GroupID", SqlDbType.UniqueIdentifier).Value = Question.GroupID;
					}

					if (Level.HasCommonLogicValue)
					{
						Cmd.Parameters.Add("@CommonLogicValue", SqlDbType.TinyInt).Value = (byte)Question.CommonLogicValue;
					}

					if (Level.HasDeleteGlass)
					{
						Cmd.Parameters.Add("@DeleteGlass", SqlDbType.Bit).Value = Question.DeleteGlass;
					}

					if (Level.HasExcludeFromHash)
					{
						Cmd.Parameters.Add("@ExcludeFromHash", SqlDbType.Bit).Value = Question.ExcludeFromHash;
					}

					if (Level.HasPreserveOnTransform)
					{
						Cmd.Parameters.Add("@PreserveOnTransform", SqlDbType.Bit).Value = Question.PreserveOnTransform;
					}

					if (Level.HasUnansweredStopType)
					{
						Cmd.Parameters.Add("@UnansweredStopType", SqlDbType.Int).Value = (int)Question.UnansweredStopType;
					}

					if (Level.HasRequireAllSelected)
					{
						Cmd.Parameters.Add("@RequireAllUnitsInWindowSetSelected", SqlDbType.Bit).Value = Question.RequireAllUnitsInWindowSetSelected;
					}

                    if (Level.HasShowInDEC)
                    {
                        Cmd.Parameters.Add("@ShowInDEC", SqlDbType.Bit).Value = Question.ShowInDEC;
                    }

					// These two values come from the level, not the question, so every question at
					// this level gets the same values.
					if (Level.QuestionTableMeasurementTypeColumnValue != null)
					{
						Cmd.Parameters.Add("@MeasurementType", SqlDbType.Int).Value = (int)Level.QuestionTableMeasurementTypeColumnValue;
					}

					if (Level.QuestionTableLockedColumnValue != null)
					{
						Cmd.Parameters.Add("@Locked", SqlDbType.Int).Value = (int)Level.QuestionTableLockedColumnValue;
					}

					if (Level.HasDefaultAnswerInQ)
					{
						if (Question.DefaultAnswer == null)
						{
							Cmd.Parameters.Add("@DefaultAnswer", SqlDbType.NVarChar).Value = DBNull.Value;
						}
						else
						{
							string strAnswer = Question.DefaultAnswer;
							float f;
							// A parsable numeric default is rewritten in invariant form and pushed
							// to the question's assignments through SetDefaultAnswer. This way the
							// entity assignments saved afterwards carry the same text.
							if ((Question.QuestionType == QuestionTypes.Number
								|| Question.QuestionType == QuestionTypes.SingleEntry)
								&& float.TryParse(Question.DefaultAnswer, out f))
							{
								strAnswer = f.ToString(CultureInfo.InvariantCulture);
								if (Question.Assignments != null)
								{
									Question.Assignments.SetDefaultAnswer(strAnswer);
								}
							}

							Cmd.Parameters.Add("@DefaultAnswer", SqlDbType.NVarChar).Value = strAnswer;
						}
					}

					if (Level.HasLayoutQuestionType)
					{
						Cmd.Parameters.Add("@LayoutQuestionType", SqlDbType.Int).Value = (int)Question.LayoutQuestionType;
					}

					if (Level.HasIncludeInGCPrefs)
					{
						// AddWithValue infers the SQL type from each .NET value rather than naming
						// it.
						Cmd.Parameters.AddWithValue("@IncludeInGC", Question.IncludeInGC);
						Cmd.Parameters.AddWithValue("@IncludeInPref", Question.IncludeInPref);
					}

					if (Level.HasAllowDrawingPreview)
					{
						Cmd.Parameters.Add("@AllowDrawingPreview", SqlDbType.Bit).Value = Question.AllowDrawingPreview;
					}

					if (Level.HasConsistencyCheck)
					{
						Cmd.Parameters.Add(Level.ConCheckColumnName, SqlDbType.Bit).Value = Question.CheckInconsistency;
					}

					if (Level.HasConsistencyCheckLock)
					{
						Cmd.Parameters.Add(Level.ConCheckLockedColumnName, SqlDbType.Bit).Value = Question.InconsistencyCheckLocked;
					}

					if (Level.IsDimension)
					{
						// Dimension levels always send -1 as the dimension value.
						Cmd.Parameters.Add("@DimensionValue", SqlDbType.Float).Value = -1;
					}

					if (Level.IsQuestionIDInt)
					{
						// For int-ID levels the procedure returns the question's ID as a scalar.
						// If that ID differs from the in-memory one (for example, temporary -3
						// becomes 42), the old ID is replaced in the question's assignments and in
						// each answer's assignments before QuestionIntID is overwritten. Replacing
						// first is needed because the replace calls look for the old ID.
						int outQID = (int)Cmd.ExecuteScalar();
						if (Question.QuestionIntID != outQID)
						{
							if (Question.Assignments != null)
							{
								Question.Assignments.ReplaceQuestionID(Question.QuestionIntID, outQID);
							}
							if (Question.Answers != null)
							{
								foreach (FullAnswer Answer in Question.Answers)
								{
									if (Answer.Assignments != null)
									{
										Answer.Assignments.ReplaceQuestionID(Question.QuestionIntID, outQID);
									}
								}
							}

							Question.QuestionIntID = outQID;
						}
					}
					else
					{
						Cmd.ExecuteNonQuery();
					}
				}

				// Extra values are cleared and then rewritten one by one. This runs after the
				// save, so for int-ID levels the QuestionIntID passed in is the one the procedure
				// returned.
				if (Level.HasQuestionExtraFields)
				{
					// clear all records
					DeleteQuestionExtraValues(Question.QuestionID, Level.ExtraFieldType, Question.QuestionIntID, PPlusConn, Trans);

					// add new records
					if (Question.ExtraFieldValues != null)
					{
						foreach (QuestionExtraValue Extra in Question.ExtraFieldValues)
						{
							AddEditQuestionExtraValues(Question.QuestionID, Level.ExtraFieldType, Extra.FieldName, Extra.Value, Question.QuestionIntID,
								PPlusConn, Trans);
						}
					}
				}
			}
		}

		/// <summary>
		/// Deletes question answer record from database
		/// by using given Guid or int id and type. 
		/// </summary>
		/// <param name="level">Question answer level</param>
		/// <param name="answerID">Answer Guid id</param>
		/// <param name="answerIntID">Answer Int id</param>
		public void DeleteQuestionAnswerRecord(QuestionLevel level, Guid answerID, int answerIntID)
		{
			// Same single-connection, no-transaction pattern as DeleteQuestionRecord, for one
			// answer.
			using (SqlConnection conn = new SqlConnection(this.m_sPPlusConnectionString))
			{
				// Open connection
				conn.Open();
				DeleteQuestionAnswerRecord(level, answerID, answerIntID, conn, null);
			}
		}

		private void DeleteQuestionAnswerRecord(QuestionLevel Level, Guid answerID, int answerIntID, SqlConnection PPlusConn, SqlTransaction Trans)
		{
			using (SqlCommand Cmd = new SqlCommand(Level.SPDeleteAnswer, PPlusConn, Trans))
			{
				Cmd.CommandType = CommandType.StoredProcedure;
				
				if (Level.IsAnswerIDInt)
				{
					Cmd.Parameters.Add("@AnswerID", SqlDbType.Int).Value = answerIntID;
				}
				else
				{
					Cmd.Parameters.Add("@AnswerID", SqlDbType.UniqueIdentifier).Value = answerID;
				}

				Cmd.ExecuteNonQuery();
			}
		}

		/// <summary>
		/// Saves single FullAnswer to the database
		/// </summary>
		/// <param name="level">Owner question level</param>
		/// <param name="answer">FullAnswer to save</param>
		public void SaveQuestionAnswerRecord(QuestionLevel level, FullAnswer answer)
		{
			// Saves one answer on its own connection, and calls SaveSucceeded only if the record
			// save returns without throwing.
			using (SqlConnection conn = new SqlConnection(this.m_sPPlusConnectionString))
			{
				// Open connection
				conn.Open();
                SaveQuestionAnswerRecord(level, answer, conn, null);
                answer.SaveSucceeded();
            }
        }
        #endregion
    }
}
