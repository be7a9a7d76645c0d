using System;
using ZALDETIA.ComposeCommonLibrary;
using System.Xml;
using System.Xml.Schema;
using System.Collections;
using System.Windows;
using ZALDETIA.ClassLibrary;
using ZALDETIA.PlusInterface;
using ZALDETIA.DataAccessInterface;

using TormeVex;

using WeltaRia;
using ZALDETIA.StockUnitsDataAccess;
using ZALDETIA.RenderControlLibrary;
using WeltaRia.WebServicesCommon;
using ZALDETIA.PlusInterface.Cache;
using TormeVex.Preferences;
using System.Windows.Forms;

namespace WeltaRia
{
	public partial class WindowGroup : AWindowGroup
	{
		#region "'Property procedures for WindowGroup interface'"

		/// <summary>
		/// Writes one grouping as a "windowgrouping" element and recurses into its child groupings.
		/// When SerParams.ForHashCode is set, instance IDs and display text are left out, so two
		/// groupings with the same content give the same XML. Optional elements are written only
		/// when they differ from their default, which keeps defaults out of both the saved XML and
		/// the hash.
		/// </summary>
		private void GenerateWindowGroupingXML( AMullWindowGroup mg, WeltaRia.WebServicesCommon.PKSerializationParams SerParams, bool SerializeQuestions, XmlWriter myXmlTextWriter)
		{
			myXmlTextWriter.WriteStartElement("windowgrouping");

			bool ForHashCode = SerParams.ForHashCode;
			// This local is true when SerParams.ForStockUnitHashing is false. Every block it
			// guards is therefore left out when hashing for stock units.
			bool ForStockUnitHashing = !SerParams.ForStockUnitHashing;

			// Instance GUIDs differ between copies of the same configuration, so hash output skips
			// them and keeps only the wrap, window-set and window identifiers that follow.
			if (!ForHashCode)
			{
				myXmlTextWriter.WriteStartElement("id", null);
				myXmlTextWriter.WriteAttributeString("Value", mg.ID.ToString());
				myXmlTextWriter.WriteEndElement();
			}

			myXmlTextWriter.WriteStartElement("wrapid");
			myXmlTextWriter.WriteAttributeString("Value", mg.WrapID.ToString());
			myXmlTextWriter.WriteEndElement();

			if (!ForHashCode)
			{
				if (!string.IsNullOrEmpty(mg.CommonDLL.GroupName))
				{
					myXmlTextWriter.WriteStartElement("groupname");
					myXmlTextWriter.WriteAttributeString("Value", mg.CommonDLL.GroupName);
					myXmlTextWriter.WriteEndElement();
				}
				if (mg.CommonDLL.ProductCode != null && mg.CommonDLL.ProductCode.Length > 0)
				{
					myXmlTextWriter.WriteStartElement("productcode");
					myXmlTextWriter.WriteAttributeString("Value", mg.CommonDLL.ProductCode);
					myXmlTextWriter.WriteEndElement();
				}
				if (mg.CommonDLL.ShortDescription != null && mg.CommonDLL.ShortDescription.Length > 0)
				{
					myXmlTextWriter.WriteStartElement("shortdescription");
					myXmlTextWriter.WriteAttributeString("Value", mg.CommonDLL.ShortDescription);
					myXmlTextWriter.WriteEndElement();
				}
				if (mg.CommonDLL.LongDescription != null && mg.CommonDLL.LongDescription.Length > 0)
				{
					myXmlTextWriter.WriteStartElement("longdescription");
					myXmlTextWriter.WriteAttributeString("Value", mg.CommonDLL.LongDescription);
					myXmlTextWriter.WriteEndElement();
				}
			}
			if (ForStockUnitHashing)
			{
				if (mg.CommonDLL.CustomProcess)
				{
					myXmlTextWriter.WriteStartElement("customprocess");
					myXmlTextWriter.WriteAttributeString("Value", mg.CommonDLL.CustomProcess.ToString());
					myXmlTextWriter.WriteEndElement();
				}
				if (mg.CommonDLL.UserSelectedCustomProcess)
				{
					myXmlTextWriter.WriteStartElement("userselectedcustomprocess");
					myXmlTextWriter.WriteAttributeString("Value", mg.CommonDLL.UserSelectedCustomProcess.ToString());
					myXmlTextWriter.WriteEndElement();
				}
			}
			myXmlTextWriter.WriteStartElement("windowsets");
			// The cast requires WindowSets to be an ArrayList of AWindowset. Any other element
			// type throws InvalidCastException during the loop.
			foreach (AWindowset ws in (ArrayList)mg.WrappingDLL.WindowSets)
			{
				myXmlTextWriter.WriteStartElement("windowset");
				if (!ForHashCode)
				{
					myXmlTextWriter.WriteStartElement("id");
					myXmlTextWriter.WriteAttributeString("Value", ws.ID.ToString());
					myXmlTextWriter.WriteEndElement();
				}
				myXmlTextWriter.WriteStartElement("wsid");
				myXmlTextWriter.WriteAttributeString("Value", ws.WSID.ToString());
				myXmlTextWriter.WriteEndElement();
				myXmlTextWriter.WriteEndElement();
			}
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("windows");
			foreach (AWindow w in (ArrayList)mg.Windows)
			{
				myXmlTextWriter.WriteStartElement("window");
				if (!ForHashCode)
				{
					myXmlTextWriter.WriteStartElement("id");
					myXmlTextWriter.WriteAttributeString("Value", w.ID.ToString());
					myXmlTextWriter.WriteEndElement();
				}
				myXmlTextWriter.WriteStartElement("wid");
				myXmlTextWriter.WriteAttributeString("Value", w.WID.ToString());
				myXmlTextWriter.WriteEndElement();
				myXmlTextWriter.WriteEndElement();
			}
			myXmlTextWriter.WriteEndElement();

			// When SkipMulls is set, the "mulls" element is left out entirely rather than written
			// empty.
			if (!SerParams.SkipMulls)
			{
				myXmlTextWriter.WriteStartElement("mulls");
				foreach (Mull m in (ArrayList)mg.Mulls)
				{

					// Only the mull GUID is stored, and in hash mode not even that. Each mull then
					// adds an empty element, so the hash still reflects how many mulls there are.
					myXmlTextWriter.WriteStartElement("mull");
					//Serialize mull GUID only
					if (!ForHashCode)
					{
						myXmlTextWriter.WriteStartElement("id");
						myXmlTextWriter.WriteAttributeString("Value", m.MullID.ToString());
						myXmlTextWriter.WriteEndElement();
					}


					myXmlTextWriter.WriteEndElement();
				}
				myXmlTextWriter.WriteEndElement();
			}
			myXmlTextWriter.WriteStartElement("questiongroups");
			// The "questiongroups" element is always written, but it stays empty when questions
			// are not requested or the group list is null.
			if (SerializeQuestions && mg.WrappingDLL.QuestionGroups != null)
			{
				QuestionGroupList qgList = mg.WrappingDLL.QuestionGroups;
				// For hashing, the groups are sorted by backend name so the output does not depend
				// on list order. The sort runs on a new list so the live QuestionGroups order is
				// left unchanged.
				if (SerParams.ForHashCode)
				{
					qgList = new QuestionGroupList(mg.WrappingDLL.QuestionGroups);
					qgList.Sort(new QuestionGroupComparerByBackendName());
				}
				foreach (QuestionGroup qg in qgList)
				{
					// SerParams decides which questions take part. Outside hash mode a group is
					// written even if this returns none.
					QuestionList questionsToSerialize = SerParams.GetQuestionsToSerialize(qg.Questions);
					// In hash mode, a group with no questions to write is dropped. Adding or
					// removing such a group then leaves the hash unchanged.
					if (!SerParams.ForHashCode || questionsToSerialize.Count != 0)
					{
						myXmlTextWriter.WriteStartElement("questiongroup");
						if (ForStockUnitHashing)
						{
							myXmlTextWriter.WriteStartElement("name", null);
							myXmlTextWriter.WriteAttributeString("Value", qg.Name);
							myXmlTextWriter.WriteEndElement();

						}
						myXmlTextWriter.WriteStartElement("id", null);
						myXmlTextWriter.WriteAttributeString("Value", qg.ID.ToString());
						myXmlTextWriter.WriteEndElement();
						myXmlTextWriter.WriteStartElement("questions");
						foreach (Question q in questionsToSerialize)
						{
							myXmlTextWriter.WriteStartElement("question");
							myXmlTextWriter.WriteStartElement("id", null);
							myXmlTextWriter.WriteAttributeString("Value", q.QuestionID.ToString());
							myXmlTextWriter.WriteEndElement();
							if (ForStockUnitHashing)
							{
								if (q.ExcludeFromHash)
								{
									myXmlTextWriter.WriteStartElement("excludefromhash", null);
									myXmlTextWriter.WriteAttributeString("Value", q.ExcludeFromHash.ToString());
									myXmlTextWriter.WriteEndElement();
								}
								if (q.IncludeInAttributeDisplay)
								{
									myXmlTextWriter.WriteStartElement("IncludeInAttributeDisplay", null);
									myXmlTextWriter.WriteAttributeString("Value", q.IncludeInAttributeDisplay.ToString());
									myXmlTextWriter.WriteEndElement();
								}
								if (q.CheckConsistency)
								{
									myXmlTextWriter.WriteStartElement("CheckConsistency", null);
									myXmlTextWriter.WriteAttributeString("Value", q.CheckConsistency.ToString());
									myXmlTextWriter.WriteEndElement();
								}
								if (q.InconsistencyCheckLocked)
								{
									myXmlTextWriter.WriteStartElement("InconsistencyCheckLocked", null);
									myXmlTextWriter.WriteAttributeString("Value", q.InconsistencyCheckLocked.ToString());
									myXmlTextWriter.WriteEndElement();
								}
								if (q.StopType != StopTypeEnum.ST_NO_STOP)
								{
									myXmlTextWriter.WriteStartElement("stoptype", null);
									myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)q.StopType));
									myXmlTextWriter.WriteEndElement();

								}
								// The "displayname" element is always written here, but it has no
								// value in hash mode. The element structure stays the same while
								// the renamable text is kept out of the hash.
								myXmlTextWriter.WriteStartElement("displayname", null);
								if (!ForHashCode)
								{
									myXmlTextWriter.WriteAttributeString("Value", q.DisplayName);
								}
								myXmlTextWriter.WriteEndElement();

								// ABY_BOTH_STACK_W_FIRST is the default and is not written. Enum
								// values are stored as their integer, so renumbering the enum
								// changes both saved XML and hashes.
								if (q.AnsweredBy != AnsweredBy.ABY_BOTH_STACK_W_FIRST)
								{
									myXmlTextWriter.WriteStartElement("answeredby", null);
									myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)q.AnsweredBy));
									myXmlTextWriter.WriteEndElement();
								}
								if (q.Locked)
								{
									myXmlTextWriter.WriteStartElement("locked", null);
									myXmlTextWriter.WriteAttributeString("Value", q.Locked.ToString());
									myXmlTextWriter.WriteEndElement();
								}

								myXmlTextWriter.WriteStartElement("visible", null);
								myXmlTextWriter.WriteAttributeString("Value", q.Visible.ToString());
								myXmlTextWriter.WriteEndElement();
								// Only a false value is written, so true is taken as the default.
								if (!q.SyncWhenStacking)
								{
									myXmlTextWriter.WriteStartElement("syncwhenstacking", null);
									myXmlTextWriter.WriteAttributeString("Value", q.SyncWhenStacking.ToString());

									myXmlTextWriter.WriteEndElement();
								}
							}
							// The element is written only when an answer exists. It holds the
							// answer ID, not the display name.
							if (q.CurrentAnswer != null)
							{
								myXmlTextWriter.WriteStartElement("currentanswerid", null);
								if (q.CurrentAnswer != null)
								{
									myXmlTextWriter.WriteAttributeString("Value", q.CurrentAnswer.ID.ToString());
								}
								else
								{
									myXmlTextWriter.WriteAttributeString("Value", Guid.Empty.ToString());
								}
								myXmlTextWriter.WriteEndElement();
							}
							if (q.CurrentAnswer != null)
							{
								// As with displayname, the element stays in hash mode but its text
								// is left out.
								myXmlTextWriter.WriteStartElement("answername", null);
								if (!ForHashCode)
								{
									myXmlTextWriter.WriteAttributeString("Value", q.CurrentAnswer.DisplayName);
								}
								myXmlTextWriter.WriteEndElement();
							}
							myXmlTextWriter.WriteStartElement("currentfloatvalue", null);
							// Floats are formatted through SerParams so all float output in this
							// element follows the same format rule, which matters for comparing
							// and hashing.
							myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(q.CurrentFloatValue));
							myXmlTextWriter.WriteEndElement();
							myXmlTextWriter.WriteStartElement("currentstringvalue", null);
							myXmlTextWriter.WriteAttributeString("Value", q.CurrentStringValue);
							myXmlTextWriter.WriteEndElement();
							if (ForStockUnitHashing)
							{
								// 0.0001 is the default tolerance and is skipped. Any other value,
								// however close, is written.
								if (q.CompareValueTolerance != 0.0001f)
								{
									myXmlTextWriter.WriteStartElement("CompareValueTolerance", null);
									myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(q.CompareValueTolerance));
									myXmlTextWriter.WriteEndElement();
								}
							}
							myXmlTextWriter.WriteEndElement();
						}
						myXmlTextWriter.WriteEndElement();
						myXmlTextWriter.WriteEndElement();
					}
				}
			}
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteStartElement("Children");
			foreach (AMullWindowGroup WindowGroup in (ArrayList)mg.Children)
			{
				// Child groupings are always written without their questions, whatever the caller
				// passed. Only the top-level grouping carries question groups.
				GenerateWindowGroupingXML( WindowGroup, SerParams, false, myXmlTextWriter);
			}
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("additionallines", null);
			foreach (AVSACommon al in (ArrayList)mg.CommonDLL.AdditionalLines)
			{
				myXmlTextWriter.WriteStartElement("additionalline", null);
				// In hash mode, each extra line adds an empty element, so only the count of extra
				// lines affects the hash.
				if (!ForHashCode)
				{
					myXmlTextWriter.WriteAttributeString("Value", al.ID.ToString());
				}
				myXmlTextWriter.WriteEndElement();
			}
			myXmlTextWriter.WriteEndElement();
			myXmlTextWriter.WriteEndElement();
		}

		public sealed override bool  UpdatePKRunning
		{
			get
			{
				return m_bUpdatePKRunning;
			}
			set
			{
				m_bUpdatePKRunning = value;
			}
		}

        #region Deserialization methods

        /// <summary>
        /// This object initializes the object with the serialized XML model. The <code>CheckPKUpdate</code>
        /// flag can be set to <code>true</code> to perform an Element Update along with the load.
        /// </summary>
        /// <param name="sXML"> The serialized XML model to load.</param>
        /// <param name="CheckPKUpdate"> Set to <code>true</code> to perform an Element Update along with the load; otherwise,
        /// Set to <code>false</code> to perform standard Load process.</param>
        /// <returns>A serialized message node depicting the status of the deserialization operation.</returns>
        public sealed override string LoadSerialization(string sXML, bool CheckPKUpdate)
        {
            // Loads without renewing line item IDs and without preferences, and writes the
            // messages node.
            return LoadSerialization(sXML, CheckPKUpdate, false, null, true);
        }

        /// <summary>
        /// This object initializes the object with the serialized XML model. The <code>CheckPKUpdate</code>
        /// flag can be set to <code>true</code> to perform an Element Update along with the load. The flag
        /// <code>NewLineItemIDs</code> signals that Line Item ID's should be recreated when the
        /// XML Model is deserialized into the active memory.
        /// </summary>
        /// <param name="sXML"> The serialized XML model to load.</param>
        /// <param name="CheckPKUpdate"> Set to <code>true</code> to perform an Element Update along with the load; otherwise,
        /// Set to <code>false</code> to perform standard Load process.</param>
        /// <param name="NewLineItemIDs"> Set to <code>true</code> to recreate Line Item ID's during deserialization; otherwise, set to <code>false</code></param> to continue using Line Item ID's in the XML model.
        /// <returns>A serialized message node depicting the status of the deserialization operation.</returns>
        public sealed override string LoadSerialization(string sXML, bool CheckPKUpdate, bool NewLineItemIDs)
        {
            // Same as the full overload, with no preferences and with the messages node written.
            return LoadSerialization(sXML, CheckPKUpdate, NewLineItemIDs, null, true);
        }

        /// <summary>
        /// This object initializes the object with the serialized XML model
        /// during runtime. The <code>CheckPKUpdate</code>
        /// flag can be set to <code>true</code> to perform an Element Update along with the load. The flag
        /// <code>NewLineItemIDs</code> signals that Line Item ID's should be recreated when the
        /// XML Model is deserialized into the active memory. The <code>oPrefs</code> parameter
        /// passes company specific preferences to the Deserializer to alter locked or visible question states.
        /// </summary>
        /// <param names="sXML">The serialized XML model to load.</param>
        /// <param name="CheckPKUpdate">Set to <code>true</code> to perform an Element Update along with the load; otherwise,
        /// Set to <code>false</code> to perform standard Load process.</param>
        /// <param name="NewLineItemIDs">Set to <code>true</code> to recreate Line Item ID's during deserialization; otherwise, set to <code>false</code></param> to continue using Line Item ID's in the XML model.
        /// <param name="oPrefs">Company specific preferences for deserialization process.</param>
        /// <returns>A serialized message node depicting the status of the deserialization operation.</returns>
        public sealed override string LoadSerialization(string sXML, bool CheckPKUpdate, bool NewLineItemIDs, clsPreferencesList oPrefs)
        {
            // Same as the full overload, with the messages node written.
            return LoadSerialization(sXML, CheckPKUpdate, NewLineItemIDs, oPrefs, true);
        }

        /// <summary>
        /// This object initializes the object with the serialized XML model
        /// during runtime. The <code>CheckPKUpdate</code>
        /// flag can be set to <code>true</code> to perform an Element Update along with the load. The flag
        /// <code>NewLineItemIDs</code> signals that Line Item ID's should be recreated when the
        /// XML Model is deserialized into the active memory. The <code>oPrefs</code> parameter
        /// passes company specific preferences to the Deserializer to alter locked or visible question states.
        /// The <CODE>writeMessagesNode</CODE> parameter when set to true, will cause the deserialization messages
        /// to be written to the xml, false will stop this behavior
        /// </summary>
        /// <param name="sXML">The serialized XML model to load.</param>
        /// <param name="CheckPKUpdate">Set to <code>true</code> to perform an Element Update along with the load; otherwise,
        /// Set to <code>false</code> to perform standard Load process.</param>
        /// <param name="NewLineItemIDs">Set to <code>true</code> to recreate Line Item ID's during deserialization;
        /// otherwise, set to <code>false</code></param> to continue using Line Item ID's in the XML model.
        /// <param name="oPrefs">Company specific preferences for deserialization process.</param>
        /// <param name="writeMessagesNode">When set to True causes the messages from deserialization to be written to the Xml.</param>
        /// <returns>A serialized message node depicting the status of the deserialization operation.</returns>
        public sealed override string LoadSerialization(string sXML, bool CheckPKUpdate, bool NewLineItemIDs,
            clsPreferencesList oPrefs, bool writeMessagesNode)
        {
            // Parses the string and hands the document to the XmlDocument overload. Malformed XML
            // throws XmlException from LoadXml before any state is changed.
            var oDoc = new XmlDocument();
            // With no resolver, external DTDs and entities named in the input are not fetched
            // while parsing.
            oDoc.XmlResolver = null;
            oDoc.LoadXml(sXML);
            return LoadSerialization(oDoc, CheckPKUpdate, NewLineItemIDs,
                oPrefs, writeMessagesNode);
        }

        #endregion

		#endregion

	}
}
