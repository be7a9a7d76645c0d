/*
 * Writes one windowset to a caller-supplied XmlWriter as a tree of nested elements, in one of
 * three forms picked from the serialization parameters: a full save, a hash-code form and a
 * stock-unit hashing form. Two flags set at the start decide which child elements appear and
 * whether identifying values are filled in, and most optional elements appear only when their
 * value differs from one fixed value. The method writes scalar settings, grid positions, mull
 * references, dimensions, layout questions, mull contents, tip-to-tip dimensions and windows in a
 * fixed order, and hands nested parts to their own serializers on the same writer. Each started
 * element is closed before its next sibling starts, so the writer must be at a point where a
 * windowset element may begin.
 */
using System;
using System.Xml;
using System.Xml.Serialization;
using System.Windows;

using TormeVex;
using TormeVex.StockUnits;

namespace WeltaRia
{
	/// <summary>
	/// Represents a windowset.
	/// </summary>
	public partial class Windowset : AWindowset
  {
		/// <summary>
		/// outputs a pksr snippet for the windowset
		/// </summary>
		/// <param name="SerParams">
		/// serialization params, use helper functions in this class like SerParams.FloatToString(float fFloat) 
		/// to write floating point type data. <br />
		/// <br />
		/// The following have affect on serialization:<br />
		/// <i>ForStockUnitHashing:</i> true/false<br />
		/// <i>ForHashCode:</i> true/false<br />
		/// <i>SkipMulls:</i> true/false<br />
		/// <br />
		/// </param>
		/// <param name="myXmlTextWriter"></param>
		public override sealed void GetSerialization(PKSerializationParams SerParams, XmlWriter myXmlTextWriter)
		{
			// Opens a trace entry that EndDebugTrace at the end of the method closes. No
			// try/finally surrounds the writes, so EndDebugTrace runs only when every write and
			// nested serializer call completes without throwing.
			WindowClassLibTraceHelper.AddDebugTrace(this, "Windowset GetSerialzation");

			// bForHashing is taken straight from ForHashCode. When it is true, identifying values
			// such as the version, the id, display names and mull IDs are left out, but many of
			// their elements are still written empty, so the element layout matches a save.
			bool bForHashing = SerParams.ForHashCode;
			// bForWindowsetHashing is true whenever stock-unit hashing is off, which includes a
			// plain save, and it gates most descriptive elements. Example: ForHashCode=false and
			// ForStockUnitHashing=false give bForHashing=false and bForWindowsetHashing=true, so
			// every gated element is considered. ForHashCode=true and ForStockUnitHashing=true
			// give true and false, which leaves mainly wsid, the grid size, facing, start offsets,
			// dimensions, questions, mulls and windows.
			bool bForWindowsetHashing = !SerParams.ForStockUnitHashing;

			// Root element for the windowset. The last WriteEndElement of the method closes it,
			// after the library serialization has been written inside it.
			myXmlTextWriter.WriteStartElement("windowset");

			if (!bForHashing)
			{
				// The format number 2 is written only outside hash-code mode, so it never takes
				// part in a hash.
				myXmlTextWriter.WriteAttributeString("Version", ((int) 2).ToString());
			}

			// WindowsetID: this must always be written
			myXmlTextWriter.WriteStartElement("wsid", null);
			// wsid carries its value in every mode, unlike the id element that follows.
			myXmlTextWriter.WriteAttributeString("Value", wsid.ToString());
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("id", null);
			// In hash-code mode id is written as an empty element, so two windowsets that differ
			// only in ID give the same hash output here.
			if (!bForHashing)
			{
				myXmlTextWriter.WriteAttributeString("Value", ID.ToString());
			}
			myXmlTextWriter.WriteEndElement();

			// BackendID and the group name need both flags. They appear only in a plain save, with
			// neither hash code nor stock-unit hashing, and the group name is also skipped when it
			// is null or empty.
			if (!bForHashing && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("BackendID", null);
				myXmlTextWriter.WriteAttributeString("Value", m_gBackendID.ToString());
				myXmlTextWriter.WriteEndElement();

				if (!String.IsNullOrEmpty(m_sGroupName))
				{
					myXmlTextWriter.WriteStartElement("wsgroupname", null);
					myXmlTextWriter.WriteAttributeString("Value", m_sGroupName.ToString());
					myXmlTextWriter.WriteEndElement();
				}
			}

			// The names depend only on the second flag. They are left out of stock-unit hashing
			// but kept in hash-code mode.
			if (bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("wsname", null);
				myXmlTextWriter.WriteAttributeString("Value", Name.ToString());
				myXmlTextWriter.WriteEndElement();

				myXmlTextWriter.WriteStartElement("wsdisplayname", null);
				myXmlTextWriter.WriteAttributeString("Value", DisplayName.ToString());
				myXmlTextWriter.WriteEndElement();

				myXmlTextWriter.WriteStartElement("seriesname", null);
				myXmlTextWriter.WriteAttributeString("Value", SeriesName.ToString());
				myXmlTextWriter.WriteEndElement();
			}

			// A tree ID of -1 is not written, and neither is any tree ID under stock-unit hashing.
			if (m_iTreeID != -1 && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("treeid", null);
				myXmlTextWriter.WriteAttributeString("Value", m_iTreeID.ToString());
				myXmlTextWriter.WriteEndElement();
			}

			// The grid size across and down is written in every mode, so it always affects both
			// hash forms.
			myXmlTextWriter.WriteStartElement("numberwide", null);
			myXmlTextWriter.WriteAttributeString("Value", NumberWide.ToString());
			myXmlTextWriter.WriteEndElement();

			myXmlTextWriter.WriteStartElement("numberhigh", null);
			myXmlTextWriter.WriteAttributeString("Value", NumberHigh.ToString());
			myXmlTextWriter.WriteEndElement();

			// Undetermined is not written. Any other value is written as the enum's integer, and
			// only outside stock-unit hashing.
			if (SourceAssessment != AssessmentOfSource.Undetermined && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("SourceAssessment", null);
				myXmlTextWriter.WriteAttributeString("Value", System.Convert.ToInt32(SourceAssessment).ToString());
				myXmlTextWriter.WriteEndElement();
			}

			// The offset override and decimal display flags appear only when they are set, so
			// their written value is always "True". A missing element therefore stands for false.
			if (bXOffSetOverRide && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("xoffsetoverride", null);
				myXmlTextWriter.WriteAttributeString("Value", bXOffSetOverRide.ToString());
				myXmlTextWriter.WriteEndElement();
			}

			if (bYOffSetOverRide && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("yoffsetoverride", null);
				myXmlTextWriter.WriteAttributeString("Value", bYOffSetOverRide.ToString());
				myXmlTextWriter.WriteEndElement();
			}

			// Only the ID of the referenced offset object is written, not the object's own data.
			if (oXOffSetRef != null && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("xoffsetrefid", null);
				if (oXOffSetRef != null)
				{
					myXmlTextWriter.WriteAttributeString("Value", oXOffSetRef.ID.ToString());
				}
				else
				{
					myXmlTextWriter.WriteAttributeString("Value", Guid.Empty.ToString());
				}
				myXmlTextWriter.WriteEndElement();
			}

			if (bShowStartXInDec && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("showstartxindec", null);
				myXmlTextWriter.WriteAttributeString("Value", bShowStartXInDec.ToString());
				myXmlTextWriter.WriteEndElement();
			}

			if (bShowStartYInDec && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("showstartyindec", null);
				myXmlTextWriter.WriteAttributeString("Value", bShowStartYInDec.ToString());
				myXmlTextWriter.WriteEndElement();
			}

			// Place grid positions
			if (bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("gridpositions");
				foreach (GridPosition gp in this.gridpositions)
				{
					myXmlTextWriter.WriteStartElement("gridposition");
					myXmlTextWriter.WriteStartElement("col", null);
					myXmlTextWriter.WriteAttributeString("Value", gp.Column.ToString());
					myXmlTextWriter.WriteEndElement();

					myXmlTextWriter.WriteStartElement("row", null);
					myXmlTextWriter.WriteAttributeString("Value", gp.Row.ToString());
					myXmlTextWriter.WriteEndElement();
					myXmlTextWriter.WriteEndElement();
				}
				myXmlTextWriter.WriteEndElement();
			}

			// SkipMulls removes both these left/right mull references and the later mulls content
			// section, so both are left out together. Left and right entries refer to mulls by
			// MullID only. In hash-code mode each entry is an empty element, so only the number of
			// mulls on each side remains.
			if(!SerParams.SkipMulls)
			{
				// Place left mulls
				myXmlTextWriter.WriteStartElement("leftmulls");
				foreach (Mull m in leftmulls)
				{
					myXmlTextWriter.WriteStartElement("leftmull");
					if (!bForHashing)
					{
						myXmlTextWriter.WriteAttributeString("Value", m.MullID.ToString());
					}
					myXmlTextWriter.WriteEndElement();
				}
				myXmlTextWriter.WriteEndElement();

				// Place right mulls
				myXmlTextWriter.WriteStartElement("rightmulls");
				foreach (Mull m in rightmulls)
				{
					myXmlTextWriter.WriteStartElement("rightmull");
					if (!bForHashing)
					{
						myXmlTextWriter.WriteAttributeString("Value", m.MullID.ToString());
					}
					myXmlTextWriter.WriteEndElement();
				}
				myXmlTextWriter.WriteEndElement();
			}

			// Tip-to-tip display settings, written only outside stock-unit hashing. Most of these
			// flags are written only when true, so their value in the output is "True".
			if (bForWindowsetHashing)
			{

				if (TipToTipVisible)
				{
					myXmlTextWriter.WriteStartElement("tiptotipvisible", null);
					myXmlTextWriter.WriteAttributeString("Value", TipToTipVisible.ToString());
					myXmlTextWriter.WriteEndElement();
				}

				if (eTipToTipType != TipToTipTypes.None)
				{
					myXmlTextWriter.WriteStartElement("tiptotiptype", null);
					myXmlTextWriter.WriteAttributeString("Value", System.Convert.ToInt32(eTipToTipType).ToString());
					myXmlTextWriter.WriteEndElement();
				}

				// The masonry, brick mould and RO flags work the other way round: they are written
				// only when false, so their value is always "False" and a missing element stands
				// for true.
				if (!bTipToTipMasonryVisible)
				{
					myXmlTextWriter.WriteStartElement("tiptotipmasonryvisible", null);
					myXmlTextWriter.WriteAttributeString("Value", bTipToTipMasonryVisible.ToString());
					myXmlTextWriter.WriteEndElement();
				}

				if (!bTipToTipBrickMouldVisible)
				{
					myXmlTextWriter.WriteStartElement("tiptotipbrickmouldvisible", null);
					myXmlTextWriter.WriteAttributeString("Value", bTipToTipBrickMouldVisible.ToString());
					myXmlTextWriter.WriteEndElement();
				}

				if (bTipToTipSashOpeningVisible)
				{
					myXmlTextWriter.WriteStartElement("tiptotipsashvisible", null);
					myXmlTextWriter.WriteAttributeString("Value", bTipToTipSashOpeningVisible.ToString());
					myXmlTextWriter.WriteEndElement();
				}

				if (bTipToTipGlassVisible)
				{
					myXmlTextWriter.WriteStartElement("tiptotipglassvisible", null);
					myXmlTextWriter.WriteAttributeString("Value", bTipToTipGlassVisible.ToString());
					myXmlTextWriter.WriteEndElement();
				}

				if (bTipToTipInsideJambVisible)
				{
					myXmlTextWriter.WriteStartElement("tiptotipinsidejambvisible", null);
					myXmlTextWriter.WriteAttributeString("Value", bTipToTipInsideJambVisible.ToString());
					myXmlTextWriter.WriteEndElement();
				}

				if (!bTipToTipROVisible)
				{
					myXmlTextWriter.WriteStartElement("tiptotiprovisible", null);
					myXmlTextWriter.WriteAttributeString("Value", bTipToTipROVisible.ToString());
					myXmlTextWriter.WriteEndElement();
				}

				// The screen, grille, upper/lower sash and call size flags use PascalCase element
				// names, unlike the lowercase names above. The strings are written exactly as they
				// appear here.
				if (bTipToTipScreenVisible)
				{
					myXmlTextWriter.WriteStartElement("TipToTipScreenVisible", null);
					myXmlTextWriter.WriteAttributeString("Value", bTipToTipScreenVisible.ToString());
					myXmlTextWriter.WriteEndElement();
				}
				if (bTipToTipGrilleVisible)
				{
					myXmlTextWriter.WriteStartElement("TipToTipGrilleVisible", null);
					myXmlTextWriter.WriteAttributeString("Value", bTipToTipGrilleVisible.ToString());
					myXmlTextWriter.WriteEndElement();
                }

                if (bTipToTipUpperSashOnlyVisible)
                {
                    myXmlTextWriter.WriteStartElement("TipToTipUpperSashOnlyVisible", null);
                    myXmlTextWriter.WriteAttributeString("Value", bTipToTipUpperSashOnlyVisible.ToString());
                    myXmlTextWriter.WriteEndElement();
                }
                if (bTipToTipLowerSashOnlyVisible)
                {
                    myXmlTextWriter.WriteStartElement("TipToTipLowerSashOnlyVisible", null);
                    myXmlTextWriter.WriteAttributeString("Value", bTipToTipLowerSashOnlyVisible.ToString());
                    myXmlTextWriter.WriteEndElement();
                }
                if (TipToTipCallSizeVisible)
                {
                    myXmlTextWriter.WriteStartElement("TipToTipCallSizeVisible", null);
                    myXmlTextWriter.WriteAttributeString("Value", TipToTipCallSizeVisible.ToString());
                    myXmlTextWriter.WriteEndElement();
                }
            }

			// overridestandard is written only when set. The overridden standard name needs a
			// non-null, non-empty string, and both are left out of stock-unit hashing.
			if (bOverrideStandard && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("overridestandard", null);
				myXmlTextWriter.WriteAttributeString("Value", bOverrideStandard.ToString());
				myXmlTextWriter.WriteEndElement();
			}

			if (sOverriddenStandardName != null && sOverriddenStandardName.Length > 0 && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("OverriddenStandardName", null);
				myXmlTextWriter.WriteAttributeString("Value", sOverriddenStandardName);
				myXmlTextWriter.WriteEndElement();
			}

			// Facing is written in every mode as the integer of its enum, so a change of facing
			// always changes both hash forms.
			myXmlTextWriter.WriteStartElement("facing", null);
			myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)facing));
			myXmlTextWriter.WriteEndElement();

			// facingansweredby is gated by neither hashing flag. An answered facing therefore adds
			// an element even to stock-unit hashing output, while Unanswered adds nothing.
			if (FacingAnsweredBy != AnsweredBy.Unanswered)
				{
				myXmlTextWriter.WriteStartElement("facingansweredby", null);
				myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)FacingAnsweredBy));
				myXmlTextWriter.WriteEndElement();
			}

			if (bForWindowsetHashing)
			{
				// The stacking type is always written outside stock-unit hashing, as the integer
				// of its enum.
				myXmlTextWriter.WriteStartElement("stackingtype", null);
				myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)StackingType));
				myXmlTextWriter.WriteEndElement();
			}

			if (CustomMulling && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("custommulling", null);
				myXmlTextWriter.WriteAttributeString("Value", CustomMulling.ToString());
				myXmlTextWriter.WriteEndElement();
			}

			// Written only when AutoCalculateWindowStartY is false, so a missing element stands
			// for automatic calculation.
			if (!AutoCalculateWindowStartY && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("autocalculatewindowstarty", null);
				myXmlTextWriter.WriteAttributeString("Value", bAutoCalculateWindowStartY.ToString());
				myXmlTextWriter.WriteEndElement();
			}

			if (bCustomMullsAdded && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("custommullsadded", null);
				myXmlTextWriter.WriteAttributeString("Value", bCustomMullsAdded.ToString());
				myXmlTextWriter.WriteEndElement();
			}

			if (IsStandard && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("isstandard", null);
				myXmlTextWriter.WriteAttributeString("Value", IsStandard.ToString());
				myXmlTextWriter.WriteEndElement();
			}

			if (bForWindowsetHashing)
			{
				// GetStandardID is called only outside stock-unit hashing, and its result is
				// written only when it is not Guid.Empty.
				Guid gStandardID = this.GetStandardID();
				if (gStandardID != Guid.Empty)
				{
					myXmlTextWriter.WriteStartElement("standardid", null);
					myXmlTextWriter.WriteAttributeString("Value", gStandardID.ToString());
					myXmlTextWriter.WriteEndElement();
				}
			}

			if (HideAlignedWithMull && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("hidealignedwithmull", null);
				myXmlTextWriter.WriteAttributeString("Value", HideAlignedWithMull.ToString());
				myXmlTextWriter.WriteEndElement();
			}

			if (HideCommonFrameMull && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("HideCommonFrameMull", null);
				myXmlTextWriter.WriteAttributeString("Value", HideCommonFrameMull.ToString());
				myXmlTextWriter.WriteEndElement();
			}
			
			if (bForWindowsetHashing)
			{
				// GrowSize is always written outside stock-unit hashing, using its own ToString
				// rather than FloatToString.
				myXmlTextWriter.WriteStartElement("growsize", null);
				myXmlTextWriter.WriteAttributeString("Value", GrowSize.ToString());
				myXmlTextWriter.WriteEndElement();
			}

			// StartY and StartX are compared exactly with zero and are written in every mode. For
			// example, StartY 0 writes nothing, while 12.5 writes a starty element holding
			// FloatToString(12.5).
			if (StartY != 0f)
			{
				// write startY
				myXmlTextWriter.WriteStartElement("starty", null);
				myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(StartY));
				myXmlTextWriter.WriteEndElement();
			}

			if (StartX != 0f)
			{
				//write startX
				myXmlTextWriter.WriteStartElement("startx", null);
				myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(StartX));
				myXmlTextWriter.WriteEndElement();
			}

			// write windowset visIndication 

			if (bForWindowsetHashing && !String.IsNullOrEmpty(VisualIndicator))
				{
				myXmlTextWriter.WriteStartElement("visualindicator", null);
				myXmlTextWriter.WriteAttributeString("Value", VisualIndicator);
				myXmlTextWriter.WriteEndElement();
			}

			if (bCenterStacked && bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("centerstacked", null);
				myXmlTextWriter.WriteAttributeString("Value", bCenterStacked.ToString());
				myXmlTextWriter.WriteEndElement();
			}
			// CanCallSize is not written. Any other value goes out as the byte value of the enum.
			if (bForWindowsetHashing && this.FlankerCallSizeAvailability != Windows.FlankerCallSizeAvailability.CanCallSize)
			{
				myXmlTextWriter.WriteStartElement("FlankerCallSizeAvailability", null);
				myXmlTextWriter.WriteAttributeString("Value", Convert.ToByte(this.FlankerCallSizeAvailability).ToString());
				myXmlTextWriter.WriteEndElement();

			}

			//ProductListSelections serialization 

			if (bForWindowsetHashing && ProductListSelections != null)
			{
				myXmlTextWriter.WriteStartElement("ProductListSelections", null);
				ProductListSelections.GetSerialization(SerParams, myXmlTextWriter);
				myXmlTextWriter.WriteEndElement();
			}
			// Now write dimension contents
			myXmlTextWriter.WriteStartElement("dimensions");
			// The parameters choose which dimensions are written through GetDimensionsToSerialize.
			// The loop writes the list it gets back, in that list's order.
			TormeVex.ZALDETIAArrayList3 Dims = SerParams.GetDimensionsToSerialize(dimensions);
			foreach (Dimension d in Dims)
			{
				myXmlTextWriter.WriteStartElement("dimension");

				// Each dimension always writes its DimensionID first, in every mode.
				myXmlTextWriter.WriteStartElement("id", null);
				myXmlTextWriter.WriteAttributeString("Value", d.DimensionID.ToString());
				myXmlTextWriter.WriteEndElement();

				if (d.IncludeInAttributeDisplay && bForWindowsetHashing)
				{
					myXmlTextWriter.WriteStartElement("IncludeInAttributeDisplay", null);
					myXmlTextWriter.WriteAttributeString("Value", d.IncludeInAttributeDisplay.ToString());
					myXmlTextWriter.WriteEndElement();
				}

				// CheckConsistency and InconsistencyCheckLocked are written whenever they are
				// true, whatever the mode, so they take part in both hash forms.
				if (d.CheckConsistency)
				{
					myXmlTextWriter.WriteStartElement("CheckConsistency", null);
					myXmlTextWriter.WriteAttributeString("Value", d.CheckConsistency.ToString());
					myXmlTextWriter.WriteEndElement();
				}

				if (d.InconsistencyCheckLocked)
				{
					myXmlTextWriter.WriteStartElement("InconsistencyCheckLocked", null);
					myXmlTextWriter.WriteAttributeString("Value", d.InconsistencyCheckLocked.ToString());
					myXmlTextWriter.WriteEndElement();
				}

				// AnsweredBy is written as an integer when it is not Unanswered, and only outside
				// stock-unit hashing.
				if (d.AnsweredBy != AnsweredBy.Unanswered && bForWindowsetHashing)
				{
					myXmlTextWriter.WriteStartElement("answeredby", null);
					myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)d.AnsweredBy));
					myXmlTextWriter.WriteEndElement();
				}

				// displayname stays as an empty element in hash-code mode, so renaming a dimension
				// does not change the hash.
				myXmlTextWriter.WriteStartElement("displayname", null);
				if (!bForHashing)
				{
					myXmlTextWriter.WriteAttributeString("Value", d.DisplayName);
				}
				myXmlTextWriter.WriteEndElement();

				// currentanswerid is written in every mode whenever an answer is set, so the
				// chosen answer always takes part in a hash.
				if (d.CurrentAnswer != null)
				{
					myXmlTextWriter.WriteStartElement("currentanswerid", null);
					if (d.CurrentAnswer != null)
					{
						myXmlTextWriter.WriteAttributeString("Value", d.CurrentAnswer.ID.ToString());
					}
					else
					{
						myXmlTextWriter.WriteAttributeString("Value", Guid.Empty.ToString());
					}
					myXmlTextWriter.WriteEndElement();
				}

                // The answer's display and backend names are written only outside stock-unit
                // hashing. Each element is empty in hash-code mode.
                if (d.CurrentAnswer != null && bForWindowsetHashing)
				{
					myXmlTextWriter.WriteStartElement("CurrentAnswerDisplayName", null);
					if (!bForHashing)
					{
						myXmlTextWriter.WriteAttributeString("Value", d.CurrentAnswer.DisplayName);
					}
					myXmlTextWriter.WriteEndElement();

				}

                if (d.CurrentAnswer != null && bForWindowsetHashing)
				{
					myXmlTextWriter.WriteStartElement("CurrentAnswerBackendName", null);
					if (!bForHashing)
					{
						myXmlTextWriter.WriteAttributeString("Value", d.CurrentAnswer.BackendName);
					}
					myXmlTextWriter.WriteEndElement();
				}

                if (bForWindowsetHashing)
				{
					// syncwhenstacking is written only when it is false, and locked only when it
					// is true. A missing element stands for true and false respectively.
					if (d.SyncWhenStacking == false)
					{
						myXmlTextWriter.WriteStartElement("syncwhenstacking", null);
						myXmlTextWriter.WriteAttributeString("Value", d.SyncWhenStacking.ToString());
						myXmlTextWriter.WriteEndElement();
					}

					if (d.Locked)
					{
						myXmlTextWriter.WriteStartElement("locked", null);
						myXmlTextWriter.WriteAttributeString("Value", d.Locked.ToString());
						myXmlTextWriter.WriteEndElement();
					}

				}

				// The dimension's value is always written, formatted by SerParams.FloatToString.
				myXmlTextWriter.WriteStartElement("value", null);
				myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(d.Value));
				myXmlTextWriter.WriteEndElement();

				// A tolerance of exactly 0.0001 is not written. Any other value, 0 included, is
				// written, and the test is an exact float comparison with that literal.
				if (bForWindowsetHashing && d.CompareValueTolerance != 0.0001f)
				{
					myXmlTextWriter.WriteStartElement("CompareValueTolerance", null);
					myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(d.CompareValueTolerance));
					myXmlTextWriter.WriteEndElement();
				}

				if (bForWindowsetHashing)
				{
					// visible and measurementkind are always written outside stock-unit hashing.
					// stoptype is written only when it is not None, and ShowAlternateUOM only when
					// it is true.
					myXmlTextWriter.WriteStartElement("visible", null);
					myXmlTextWriter.WriteAttributeString("Value", d.Visible.ToString());
					myXmlTextWriter.WriteEndElement();

					myXmlTextWriter.WriteStartElement("measurementkind", null);
					myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)d.MeasurementKind));
					myXmlTextWriter.WriteEndElement();

                    if (d.StopType != StopTypeEnum.None)
					{
                        myXmlTextWriter.WriteStartElement("stoptype", null);
						myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)d.StopType));
						myXmlTextWriter.WriteEndElement();
					}

					if (d.ShowAlternateUOM)
					{
                        myXmlTextWriter.WriteStartElement("ShowAlternateUOM", null);
                        myXmlTextWriter.WriteAttributeString("Value", d.ShowAlternateUOM.ToString());
                        myXmlTextWriter.WriteEndElement();
                    }
				}
				// Closes this dimension element. The next WriteEndElement after the loop closes
				// dimensions.
				myXmlTextWriter.WriteEndElement();
			}

			myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("layoutquestions");
			// Layout questions follow the dimension pattern. SerParams.GetQuestionsToSerialize
			// picks the list from layoutQuestions, and each question writes its QuestionID first.
			TormeVex.ZALDETIAArrayList3 LQs = SerParams.GetQuestionsToSerialize(this.layoutQuestions);
			foreach (Question q in LQs)
			{
				myXmlTextWriter.WriteStartElement("layoutquestion");
				myXmlTextWriter.WriteStartElement("id", null);
				myXmlTextWriter.WriteAttributeString("Value", q.QuestionID.ToString());
				myXmlTextWriter.WriteEndElement();

				if (q.IncludeInAttributeDisplay && bForWindowsetHashing)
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


				if (q.AnsweredBy != AnsweredBy.Unanswered && bForWindowsetHashing)
				{
                    myXmlTextWriter.WriteStartElement("answeredby", null);
					myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)q.AnsweredBy));
					myXmlTextWriter.WriteEndElement();
				}

				// As with dimensions, the question's display name becomes an empty element in
				// hash-code mode.
				myXmlTextWriter.WriteStartElement("displayname", null);
				if (!bForHashing)
				{
					myXmlTextWriter.WriteAttributeString("Value", q.DisplayName);
				}
				myXmlTextWriter.WriteEndElement();


                // visible is written only for a question shown in attribute display that is
                // hidden, so its value is always "False".
                if (q.IncludeInAttributeDisplay && bForWindowsetHashing)
				{
                    if (!q.Visible)
					{
						myXmlTextWriter.WriteStartElement("visible", null);
						myXmlTextWriter.WriteAttributeString("Value", q.Visible.ToString());
						myXmlTextWriter.WriteEndElement();
					}
				}
				
				if (q.Locked && bForWindowsetHashing)
				{
					myXmlTextWriter.WriteStartElement("locked", null);
					myXmlTextWriter.WriteAttributeString("Value", q.Locked.ToString());
					myXmlTextWriter.WriteEndElement();
                }

				// The current answer ID is written in every mode whenever a question has an
				// answer.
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

                // The current float and string values are written in every mode, so a typed answer
                // changes both hash forms. The float goes through FloatToString.
                myXmlTextWriter.WriteStartElement("currentfloatvalue", null);
				myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(q.CurrentFloatValue));
				myXmlTextWriter.WriteEndElement();

                myXmlTextWriter.WriteStartElement("currentstringvalue", null);
				myXmlTextWriter.WriteAttributeString("Value", q.CurrentStringValue);
				myXmlTextWriter.WriteEndElement();

                // Same tolerance rule as for dimensions: exactly 0.0001 is not written.
                if (bForWindowsetHashing && q.CompareValueTolerance != 0.0001f)
				{
                    myXmlTextWriter.WriteStartElement("CompareValueTolerance", null);
					myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(q.CompareValueTolerance));
					myXmlTextWriter.WriteEndElement();
				}

				myXmlTextWriter.WriteEndElement();

			}
			myXmlTextWriter.WriteEndElement();

			if(!SerParams.SkipMulls)
			{
				// Now write mull contents
				myXmlTextWriter.WriteStartElement("mulls");
				// Each mull in vmulls writes its full data, keyed by mullid, which is an empty
				// element in hash-code mode. The left/right lists above refer to mulls by ID.
				foreach (Mull m in vmulls)
				{
					myXmlTextWriter.WriteStartElement("mull");

					myXmlTextWriter.WriteStartElement("mullid", null);
					if (!bForHashing)
					{
						myXmlTextWriter.WriteAttributeString("Value", m.MullID.ToString());
					}
					myXmlTextWriter.WriteEndElement();

					// The answeredby family for a mull (overall, value, type, option, mirror) is
					// written only for answered values and only outside stock-unit hashing, each
					// as an enum integer.
					if (m.AnsweredBy != AnsweredBy.Unanswered && bForWindowsetHashing)
					{
						myXmlTextWriter.WriteStartElement("answeredby", null);
						myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)m.AnsweredBy));
						myXmlTextWriter.WriteEndElement();
					}

					if (m.MullValueAnsweredBy != AnsweredBy.Unanswered && bForWindowsetHashing)
					{
						myXmlTextWriter.WriteStartElement("mullvalueansweredby", null);
						myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)m.MullValueAnsweredBy));
						myXmlTextWriter.WriteEndElement();
					}

					if (m.MullTypeAnsweredBy != AnsweredBy.Unanswered && bForWindowsetHashing)
					{
						myXmlTextWriter.WriteStartElement("mulltypeansweredby", null);
						myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)m.MullTypeAnsweredBy));
						myXmlTextWriter.WriteEndElement();
					}

					if (m.MullOptionAnsweredBy != AnsweredBy.Unanswered && bForWindowsetHashing)
					{
						myXmlTextWriter.WriteStartElement("mulloptionansweredby", null);
						myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)m.MullOptionAnsweredBy));
						myXmlTextWriter.WriteEndElement();
					}

					if (m.MullMirrorAnsweredBy != AnsweredBy.Unanswered && bForWindowsetHashing)
					{
						myXmlTextWriter.WriteStartElement("mullmirroransweredby", null);
						myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)m.MullMirrorAnsweredBy));
						myXmlTextWriter.WriteEndElement();
					}

					if (bForWindowsetHashing && !String.IsNullOrEmpty(m.VisualIndicator))
					{
						myXmlTextWriter.WriteStartElement("visualindicator", null);
						myXmlTextWriter.WriteAttributeString("Value", m.VisualIndicator);
						myXmlTextWriter.WriteEndElement();
					}

					// Orientation NONE_SET is not written. Any other orientation is written in
					// every mode.
					if (m.MullOrientation != MullOrientations.NONE_SET)
					{
						myXmlTextWriter.WriteStartElement("mullorientation", null);
						myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)m.MullOrientation));
						myXmlTextWriter.WriteEndElement();
					}

					// mulltype, value, height and width are written in every mode, with startx and
					// starty added only when nonzero, so mull geometry always takes part in a
					// hash.
					myXmlTextWriter.WriteStartElement("mulltype", null);
					myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)m.MullType));
					myXmlTextWriter.WriteEndElement();

					if (m.Locked && bForWindowsetHashing)
					{
						myXmlTextWriter.WriteStartElement("locked", null);
						myXmlTextWriter.WriteAttributeString("Value", m.Locked.ToString());
						myXmlTextWriter.WriteEndElement();
					}

					myXmlTextWriter.WriteStartElement("value", null);
					myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(m.Value));
					myXmlTextWriter.WriteEndElement();

					// Serialize the mull X start and Y start
					if(m.StartX != 0)
					{
						myXmlTextWriter.WriteStartElement("startx", null);
						myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(m.StartX));
						myXmlTextWriter.WriteEndElement();
					}

					if (m.StartY != 0)
					{
						myXmlTextWriter.WriteStartElement("starty", null);
						myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(m.StartY));
						myXmlTextWriter.WriteEndElement();
					}

					myXmlTextWriter.WriteStartElement("height", null);
					myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(m.Height));
					myXmlTextWriter.WriteEndElement();
					myXmlTextWriter.WriteStartElement("width", null);
					myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(m.Width));
					myXmlTextWriter.WriteEndElement();

					if (bForWindowsetHashing && m.CompareValueTolerance != 0.0001f)
					{
						myXmlTextWriter.WriteStartElement("CompareValueTolerance", null);
						myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(m.CompareValueTolerance));
						myXmlTextWriter.WriteEndElement();
					}

					// The answer ID is written in every mode. answername is written only outside
					// stock-unit hashing, and is empty in hash-code mode.
					if (m.CurrentAnswer != null)
					{
						myXmlTextWriter.WriteStartElement("currentanswerid", null);
						if (m.CurrentAnswer != null)
						{
							myXmlTextWriter.WriteAttributeString("Value", m.CurrentAnswer.ID.ToString());
						}
						else
						{
							myXmlTextWriter.WriteAttributeString("Value", Guid.Empty.ToString());
						}
						myXmlTextWriter.WriteEndElement();
					}
					if (m.CurrentAnswer != null && bForWindowsetHashing)
					{
						myXmlTextWriter.WriteStartElement("answername", null);
						if (!bForHashing)
						{
							myXmlTextWriter.WriteAttributeString("Value", m.CurrentAnswer.DisplayName);
						}
						myXmlTextWriter.WriteEndElement();
					}
					// Extended mull data depends on the UseExtendedMullDatabaseStructure setting
					// of m_oParadigmPlusAppConfig. With the same parameters, the output can differ
					// when that setting changes.
					if (m_oParadigmPlusAppConfig.UseExtendedMullDatabaseStructure)
					{
						if (bForWindowsetHashing)
						{
							myXmlTextWriter.WriteStartElement("MullCustomAnswer", null);
							myXmlTextWriter.WriteAttributeString("Value", Convert.ToInt32(m.MullCustomAnswer).ToString());
							myXmlTextWriter.WriteEndElement();

							myXmlTextWriter.WriteStartElement("customvalue", null);
							myXmlTextWriter.WriteAttributeString("Value", m.IsCustom.ToString());
							myXmlTextWriter.WriteEndElement();
						}


						// the datamap for mull contains mullmaterial, minwallthickness, mullstops and mulloption
						myXmlTextWriter.WriteStartElement("xmullquestions", null);
						// GetQuestionSerialization takes the writer first and the parameters
						// second, the reverse of the other nested calls here. Whatever it writes
						// sits inside xmullquestions.
						m.GetQuestionSerialization(myXmlTextWriter, SerParams);
						myXmlTextWriter.WriteEndElement();

						// The selected option's ID goes in an ID attribute in every mode. The Name
						// attribute is added only outside stock-unit hashing.
						if (m.SelectedMullOption != null)
						{
							myXmlTextWriter.WriteStartElement("selectedmulloption", null);
							myXmlTextWriter.WriteAttributeString("ID", m.SelectedMullOption.MullID.ToString());
							if (bForWindowsetHashing)
							{
								myXmlTextWriter.WriteAttributeString("Name", m.SelectedMullOption.DisplayName);
							}
							myXmlTextWriter.WriteEndElement();
						}

					}

					// The library serialization for this mull is written last, inside the mull
					// element. It gets false, bForHashing and the parameters, and it has to stay
					// before the WriteEndElement that closes the mull.
					LibraryObject.GetMullPKSerialization(m, myXmlTextWriter, false, bForHashing, SerParams);

					myXmlTextWriter.WriteEndElement();
				}

				myXmlTextWriter.WriteEndElement();
			}

			// Tip-to-tip dimensions are written only outside stock-unit hashing, so the checks
			// inside do not test that flag again. Unlike the main dimensions, they have no
			// tolerance element, and backendname always carries its value, even in hash-code mode.
			if (bForWindowsetHashing)
			{
				myXmlTextWriter.WriteStartElement("tiptotipdimensions");	// tip to tip dimensions 
				foreach (Dimension d in TipToTipDimensions)
				{
                    myXmlTextWriter.WriteStartElement("dimension");

					myXmlTextWriter.WriteStartElement("id", null);
					myXmlTextWriter.WriteAttributeString("Value", d.DimensionID.ToString());
					myXmlTextWriter.WriteEndElement();

					if (d.AnsweredBy != AnsweredBy.Unanswered)
					{
                        myXmlTextWriter.WriteStartElement("answeredby", null);
						myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)d.AnsweredBy));
						myXmlTextWriter.WriteEndElement();
					}

					if (d.IncludeInAttributeDisplay)
					{
                        myXmlTextWriter.WriteStartElement("IncludeInAttributeDisplay", null);
						myXmlTextWriter.WriteAttributeString("Value", d.IncludeInAttributeDisplay.ToString());
						myXmlTextWriter.WriteEndElement();
					}

					if (d.CheckConsistency)
					{
						myXmlTextWriter.WriteStartElement("CheckConsistency", null);
						myXmlTextWriter.WriteAttributeString("Value", d.CheckConsistency.ToString());
						myXmlTextWriter.WriteEndElement();
					}

					if (d.InconsistencyCheckLocked)
					{
						myXmlTextWriter.WriteStartElement("InconsistencyCheckLocked", null);
						myXmlTextWriter.WriteAttributeString("Value", d.InconsistencyCheckLocked.ToString());
						myXmlTextWriter.WriteEndElement();
					}

					myXmlTextWriter.WriteStartElement("displayname", null);
					if (!bForHashing)
					{
						myXmlTextWriter.WriteAttributeString("Value", d.DisplayName);
					}
					myXmlTextWriter.WriteEndElement();
					myXmlTextWriter.WriteStartElement("backendname", null);
					myXmlTextWriter.WriteAttributeString("Value", d.BackendName);
					myXmlTextWriter.WriteEndElement();

					if (d.CurrentAnswer != null)
					{
						myXmlTextWriter.WriteStartElement("currentanswerid", null);
						if (d.CurrentAnswer != null)
						{
							myXmlTextWriter.WriteAttributeString("Value", d.CurrentAnswer.ID.ToString());
						}
						else
						{
							myXmlTextWriter.WriteAttributeString("Value", Guid.Empty.ToString());
						}
						myXmlTextWriter.WriteEndElement();
					}

					// The answer's display and backend names are written as elements that are
					// empty in hash-code mode, like the dimension display name.
					if (d.CurrentAnswer != null)
					{
                        myXmlTextWriter.WriteStartElement("CurrentAnswerDisplayName", null);
						if (!bForHashing)
						{
							myXmlTextWriter.WriteAttributeString("Value", d.CurrentAnswer.DisplayName);
						}
						myXmlTextWriter.WriteEndElement();

					}

					if (d.CurrentAnswer != null)
					{
                        myXmlTextWriter.WriteStartElement("CurrentAnswerBackendName", null);
						if (!bForHashing)
						{
							myXmlTextWriter.WriteAttributeString("Value", d.CurrentAnswer.BackendName);
						}
						myXmlTextWriter.WriteEndElement();

					}

					// As for the main dimensions, syncwhenstacking is written only when false and
					// locked only when true. value, visible and measurementkind always follow.
					if (d.SyncWhenStacking == false)
					{

						myXmlTextWriter.WriteStartElement("syncwhenstacking", null);
						myXmlTextWriter.WriteAttributeString("Value", d.SyncWhenStacking.ToString());
						myXmlTextWriter.WriteEndElement();
					}
					if (d.Locked)
					{
                        myXmlTextWriter.WriteStartElement("locked", null);
						myXmlTextWriter.WriteAttributeString("Value", d.Locked.ToString());
						myXmlTextWriter.WriteEndElement();

					}

                    myXmlTextWriter.WriteStartElement("value", null);
					myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(d.Value));
					myXmlTextWriter.WriteEndElement();
					myXmlTextWriter.WriteStartElement("visible", null);
					myXmlTextWriter.WriteAttributeString("Value", d.Visible.ToString());
					myXmlTextWriter.WriteEndElement();

                    myXmlTextWriter.WriteStartElement("measurementkind", null);
					myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)d.MeasurementKind));
					myXmlTextWriter.WriteEndElement();

					myXmlTextWriter.WriteEndElement();

				}
				myXmlTextWriter.WriteEndElement();
			}

			// Windows and sub-units are left out when StockUnitHashingMethod is ZensaVik.Shop.
			// Otherwise the windows element is always written, even when the grid holds no
			// windows.
			if (SerParams.StockUnitHashingMethod != ZensaVik.Shop)
			{
                myXmlTextWriter.WriteStartElement("windows");
				foreach (AWindow w in grid.Windows)
				{
        			// Each window writes its own elements inside windows and gets false plus the
        			// same parameters, so the two hashing flags apply to it through SerParams.
        			w.GetSerialization(false, SerParams, myXmlTextWriter);
				}
				myXmlTextWriter.WriteEndElement();

				// The subunits element is written only when the list is non-null and has at least
				// one entry.
				if (m_SubUnits != null && m_SubUnits.Count > 0)
				{
                    myXmlTextWriter.WriteStartElement("subunits");
					foreach (AWindow w in m_SubUnits)
					{
        				w.GetSerialization(false, SerParams, myXmlTextWriter);
					}
					myXmlTextWriter.WriteEndElement();
				}
			}

			// The library serialization for the whole windowset is written last, inside the
			// windowset element and before the root closes.
			LibraryObject.GetWindowsetPKSerialization(this, myXmlTextWriter, false, bForHashing, SerParams);

			// Closes the windowset element opened at the start. Every earlier start element has
			// been matched by then.
			myXmlTextWriter.WriteEndElement();

			WindowClassLibTraceHelper.EndDebugTrace(this);
		}
    }
}
