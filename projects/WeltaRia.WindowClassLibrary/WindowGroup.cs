/*
 * Builds an XML string describing a window group by streaming elements into a StringBuilder
 * through one XmlWriter: an optional header, scalar settings, the mulls, tip-to-tip dimensions,
 * regular dimensions, window sets, subunits, mull window groupings, additional lines and, last, a
 * library-supplied extension. Window sets, subunits, mulls and the library object all write into
 * the same open writer, so each must leave its own elements balanced. SerParams.ForHashCode drops
 * the version, identifiers, overall size and display labels, while the local ForStockUnitHashing
 * flag gates most descriptive elements. When RecalculateGrouping is set, the method also
 * recomputes the mull window groups, and possibly the BOM, partway through, so the groupings
 * written afterwards reflect that recalculation.
 */
using System;

using System.Text;


using System.Xml;
using vsdraw = ZALDETIA.Wrapper.VectorDraw;
using Forms = System.Windows.Forms;
using ZALDETIA.RenderControl;
using TormeVex.TraceTool;
using ZALDETIA.DataAccessInterface;
using ZALDETIA.DataAccess;
using ZALDETIA.Interface;
using TormeVex;
using TormeVex.StockUnits;
using WeltaRia.Framework.Dimensions;
using WeltaRia.Framework.ProductConfiguration;
using WeltaRia.Framework.Mulls;
using WeltaRia.Framework.WindowComponents;


namespace WeltaRia
{
	public partial class WindowGroup : AWindowGroup
	{
        /// <summary>
        /// Returns the finished XML text. LookAtWrapUnitSeparately is only passed on to
        /// CalcMullWindowGroups, and RecalculateGrouping makes the call change the group's grouping
        /// state and possibly its BOM, so with it set the call is not read-only.
        /// </summary>
        public sealed override string GetSerialization(bool LookAtWrapUnitSeparately, bool RecalculateGrouping, int PKVersion, PKSerializationParams SerParams)
		{
			WindowClassLibTraceHelper.AddDebugTrace(this, "WindowGroup GetSerialization");

			bool ForHashCode = SerParams.ForHashCode;
			// ForStockUnitHashing holds the opposite of SerParams.ForStockUnitHashing. It is true
			// when the caller did not ask for stock-unit hashing, so every block guarded by it is
			// written in ordinary output and left out when SerParams.ForStockUnitHashing is set.
			bool ForStockUnitHashing = !SerParams.ForStockUnitHashing;

			StringBuilder xmlSB = new StringBuilder();
			// The writer buffers its output, so the builder holds the complete text only after the
			// Flush and Close at the end; reading xmlSB any earlier would give partial XML.
			XmlWriter xmlWriter = XmlWriter.Create(xmlSB, TormeVex.XmlSettingHelper.GetSettings());

			xmlWriter.WriteStartElement("windowgroup");
			// Version and PKVersion are left out of hash output, so two groups that differ only in
			// these numbers produce the same text when ForHashCode is set.
			if (!ForHashCode) {
                xmlWriter.WriteAttributeString("Version", "1");
                xmlWriter.WriteAttributeString("PKVersion", PKVersion.ToString());
			}

			// The group's own ID is written only outside hash output, and only while the app
			// configuration's second pass for mulling groups is enabled.
			if (!ForHashCode && ParadigmPlusAppConfig.RunSecondPassForMullingGroups) {
				xmlWriter.WriteStartElement("ID");
				xmlWriter.WriteString(ID.ToString());
				xmlWriter.WriteEndElement();
			}

			// Only a positive RotationAngle is written; an angle of zero or below produces no
			// element.
			if (RotationAngle > 0 & ForStockUnitHashing) {
				xmlWriter.WriteStartElement("rotationangle");
				xmlWriter.WriteAttributeString("value", SerParams.FloatToString(RotationAngle));
				xmlWriter.WriteEndElement();
			}

			// The && inside the parentheses keeps Trim from running on a null value, and text made
			// only of whitespace counts as empty and is skipped.
			if ((ConfiguratorPostProcessData != null && ConfiguratorPostProcessData.Trim().Length > 0) & ForStockUnitHashing) {
				xmlWriter.WriteStartElement("ConfiguratorPostProcessData");
				xmlWriter.WriteString(ConfiguratorPostProcessData);
				xmlWriter.WriteEndElement();
			}

			// Because != binds tighter than &, this reads as ForStockUnitHashing & (version !=
			// Actual). The version is written as its integer value only when it differs from
			// Actual, and the PK-managed flag is nested so it can only appear together with it.
			if (ForStockUnitHashing & m_eCalculateStartYsVersion != CalculateStartYsVersions.Actual) {
				xmlWriter.WriteStartElement("CalculateStartYsVersion");
				xmlWriter.WriteString(((int)m_eCalculateStartYsVersion).ToString());
				xmlWriter.WriteEndElement();

				// This element is written only when the flag is true, so its presence alone
				// carries the value.
				if (StartYCalculationsMullGenerationPKManaged) {
					xmlWriter.WriteStartElement("StartYCalculationsMullGenerationPKManaged");
					xmlWriter.WriteString(StartYCalculationsMullGenerationPKManaged.ToString());
					xmlWriter.WriteEndElement();
				}
			}

			// The workflow element is written only when the workflow equals NoMulls; any other
			// workflow leaves no element.
			if (!ForHashCode && m_eMullingWorkflow == MullingWorkflows.NoMulls) {
				xmlWriter.WriteStartElement("MullingWorkflow");
				xmlWriter.WriteString(((int)m_eMullingWorkflow).ToString());
				xmlWriter.WriteEndElement();
			}

			// This element is written only when the flag is false, and then always as 0 from
			// Convert.ToInt32.
			if (!ForHashCode && ShowWindowSetDimensionsFirstOnUXConfigurator != true) {
                xmlWriter.WriteStartElement("ShowWindowSetDimensionsFirstOnUXConfigurator", null);
                xmlWriter.WriteString(Convert.ToInt32(ShowWindowSetDimensionsFirstOnUXConfigurator).ToString());
                xmlWriter.WriteEndElement();
			}

			// The overall width and height are computed on every call and written through
			// SerParams.FloatToString, so their text format follows the caller's parameters.
			if (!ForHashCode & ForStockUnitHashing) {
				float nConfigWidth = 0;
				float nConfigHt = 0;
                this.GetOverallDimensions(true, true, out nConfigWidth, out nConfigHt);

				// Need to call pass all True parameter so that proper width and height is calculate
				xmlWriter.WriteStartElement("ConfigurationWidth");
				xmlWriter.WriteString(SerParams.FloatToString(nConfigWidth));
				xmlWriter.WriteEndElement();
				xmlWriter.WriteStartElement("ConfigurationHeight");
				xmlWriter.WriteString(SerParams.FloatToString(nConfigHt));
				xmlWriter.WriteEndElement();
			}

			// SkipMulls drops the whole mulls element, including each mull's library extension.
			if (!SerParams.SkipMulls) {
				xmlWriter.WriteStartElement("mulls");

				// Each mull becomes one mull element whose children keep a fixed order. Value,
				// height, width, orientation, type and visible are always written; the other
				// children appear only when their condition holds (not NotAnswered, non-zero, true
				// or non-null).
				foreach (Mull oMull in hmulls) {
					xmlWriter.WriteStartElement("mull");
					xmlWriter.WriteStartElement("mullid");

					// The mullid element is still written in hash output but without its Value
					// attribute, so the element stays while the identifier itself no longer
					// affects the text.
					if (!ForHashCode) {
						xmlWriter.WriteAttributeString("Value", oMull.MullID.ToString());
					}

					xmlWriter.WriteEndElement();

					xmlWriter.WriteStartElement("wsid");
					xmlWriter.WriteAttributeString("Value", oMull.WSID.ToString());
					xmlWriter.WriteEndElement();

					// Each answer source is written as its integer only when it is set;
					// NotAnswered leaves the element out, and the same rule holds for the four
					// checks that follow.
					if (oMull.AnsweredBy != AnsweredBy.NotAnswered) {
						xmlWriter.WriteStartElement("answeredby");
						xmlWriter.WriteAttributeString("Value", Convert.ToString((int)oMull.AnsweredBy));
						xmlWriter.WriteEndElement();
					}

					if (oMull.MullValueAnsweredBy != AnsweredBy.NotAnswered) {
						xmlWriter.WriteStartElement("mullvalueansweredby");
						xmlWriter.WriteAttributeString("Value", Convert.ToString((int)oMull.MullValueAnsweredBy));
						xmlWriter.WriteEndElement();
					}

					if (oMull.MullTypeAnsweredBy != AnsweredBy.NotAnswered) {
						xmlWriter.WriteStartElement("mulltypeansweredby");
						xmlWriter.WriteAttributeString("Value", Convert.ToString((int)oMull.MullTypeAnsweredBy));
						xmlWriter.WriteEndElement();
					}


					if (oMull.MullOptionAnsweredBy != AnsweredBy.NotAnswered) {
						xmlWriter.WriteStartElement("mulloptionansweredby");
						xmlWriter.WriteAttributeString("Value", Convert.ToString((int)oMull.MullOptionAnsweredBy));
						xmlWriter.WriteEndElement();
					}

					if (oMull.MullMirrorAnsweredBy != AnsweredBy.NotAnswered) {
						xmlWriter.WriteStartElement("mullmirroransweredby");
						xmlWriter.WriteAttributeString("Value", Convert.ToString((int)oMull.MullMirrorAnsweredBy));
						xmlWriter.WriteEndElement();
					}


					// The visual indicator is written only outside stock-unit hashing, and a null
					// or empty indicator is skipped.
					if (ForStockUnitHashing && !string.IsNullOrEmpty(oMull.VisualIndicator)) {
						xmlWriter.WriteStartElement("visualindicator");
						xmlWriter.WriteAttributeString("Value", oMull.VisualIndicator);
						xmlWriter.WriteEndElement();
					}
					if (oMull.Locked) {
						xmlWriter.WriteStartElement("locked");
						xmlWriter.WriteAttributeString("Value", oMull.Locked.ToString());
						xmlWriter.WriteEndElement();
					}
					xmlWriter.WriteStartElement("value");
					xmlWriter.WriteAttributeString("Value", SerParams.FloatToString(oMull.Value));
					xmlWriter.WriteEndElement();
					// StartX and StartY are compared to exactly 0f, so only a position of exactly
					// zero is left out; a tiny offset such as 0.00001 is still written.
					if (oMull.StartX != 0f) {
						xmlWriter.WriteStartElement("startx");
						xmlWriter.WriteAttributeString("Value", SerParams.FloatToString(oMull.StartX));
						xmlWriter.WriteEndElement();
					}
					if (oMull.StartY != 0f) {
						xmlWriter.WriteStartElement("starty");
						xmlWriter.WriteAttributeString("Value", SerParams.FloatToString(oMull.StartY));
						xmlWriter.WriteEndElement();
					}
					xmlWriter.WriteStartElement("height");
					xmlWriter.WriteAttributeString("Value", SerParams.FloatToString(oMull.Height));
					xmlWriter.WriteEndElement();
					xmlWriter.WriteStartElement("width");
					xmlWriter.WriteAttributeString("Value", SerParams.FloatToString(oMull.Width));
					xmlWriter.WriteEndElement();

					// The tolerance is tested for exact float equality with 0.0001f, so any other
					// value, even one only nearly equal, is written.
					if (ForStockUnitHashing & oMull.CompareValueTolerance != 0.0001f) {
						xmlWriter.WriteStartElement("CompareValueTolerance");
						xmlWriter.WriteAttributeString("Value", SerParams.FloatToString(oMull.CompareValueTolerance));
						xmlWriter.WriteEndElement();
					}

					xmlWriter.WriteStartElement("mullorientation");
					xmlWriter.WriteAttributeString("Value", Convert.ToInt32(oMull.MullOrientation).ToString());
					xmlWriter.WriteEndElement();

					xmlWriter.WriteStartElement("mulltype");
					xmlWriter.WriteAttributeString("Value", Convert.ToInt32(oMull.MullType).ToString());
					xmlWriter.WriteEndElement();

					xmlWriter.WriteStartElement("visible");
					xmlWriter.WriteAttributeString("Value", oMull.Visible.ToString());
					xmlWriter.WriteEndElement();
					// The current answer's ID is written when the mull has an answer; with no
					// answer the element is absent.
					if ((oMull.CurrentAnswer != null)) {
						xmlWriter.WriteStartElement("currentanswerid");
						if ((oMull.CurrentAnswer != null)) {
							xmlWriter.WriteAttributeString("Value", oMull.CurrentAnswer.ID.ToString());
						} else {
							xmlWriter.WriteAttributeString("Value", Guid.Empty.ToString());
						}
						xmlWriter.WriteEndElement();
					}
					// The answer name element exists only outside stock-unit hashing, and in hash
					// output it is written empty, without the DisplayName attribute.
					if ((oMull.CurrentAnswer != null & ForStockUnitHashing)) {
						xmlWriter.WriteStartElement("answername");
						if (!ForHashCode) {
							xmlWriter.WriteAttributeString("Value", oMull.CurrentAnswer.DisplayName);
						}
						xmlWriter.WriteEndElement();
					}

					// These elements depend on the app configuration's extended mull database
					// setting, so the same mull serializes differently under different
					// configurations.
					if (m_oParadigmPlusAppConfig.UseExtendedMullDatabaseStructure) {
						xmlWriter.WriteStartElement("MullCustomAnswer");
						xmlWriter.WriteAttributeString("Value", Convert.ToInt32(oMull.MullCustomAnswer).ToString());
						xmlWriter.WriteEndElement();
						xmlWriter.WriteStartElement("customvalue");
						xmlWriter.WriteAttributeString("Value", oMull.IsCustom.ToString());
						xmlWriter.WriteEndElement();

						xmlWriter.WriteStartElement("xmullquestions");
						// The mull writes its questions into the open xmullquestions element,
						// using the shared writer and SerParams.
						oMull.GetQuestionSerialization(xmlWriter, SerParams);
						xmlWriter.WriteEndElement();

						if ((oMull.SelectedMullOption != null)) {
							xmlWriter.WriteStartElement("selectedmulloption");
							xmlWriter.WriteAttributeString("ID", oMull.SelectedMullOption.MullID.ToString());
							xmlWriter.WriteAttributeString("Name", oMull.SelectedMullOption.DisplayName);
							xmlWriter.WriteEndElement();
						}
					}

                    // The library object adds its own content for this mull, with false and the
                    // hash flag, before the mull element is closed.
                    this.LibraryObject.GetMullPKSerialization(oMull,xmlWriter,false,ForHashCode,SerParams);
					xmlWriter.WriteEndElement();
				}

				xmlWriter.WriteEndElement();
			}

			// Because == binds tighter than &, this reads as !m_bGrowSize & (ForStockUnitHashing
			// == true), so growsize appears only when it is false.
			if (!m_bGrowSize & ForStockUnitHashing == true) {
				xmlWriter.WriteStartElement("growsize");
				xmlWriter.WriteAttributeString("Value", m_bGrowSize.ToString()); 
				xmlWriter.WriteEndElement();
			}

			// Each tip-to-tip flag is written only in one state: masonry, brick mould and RO
			// visibility only when false, every other flag only when true, and the type only when
			// it is not NotSet.
			if ((ForStockUnitHashing == true)) {
				if (TipToTipVisible) {
					xmlWriter.WriteStartElement("tiptotipvisible");
					xmlWriter.WriteAttributeString("Value", TipToTipVisible.ToString());
					xmlWriter.WriteEndElement();
				}

				if (eTipToTipType != TipToTipTypes.NotSet) {
					xmlWriter.WriteStartElement("tiptotiptype");
					xmlWriter.WriteAttributeString("Value", Convert.ToInt32(eTipToTipType).ToString());
					xmlWriter.WriteEndElement();
				}
				if (!bTipToTipMasonryVisible) {
					xmlWriter.WriteStartElement("tiptotipmasonryvisible");
					xmlWriter.WriteAttributeString("Value", bTipToTipMasonryVisible.ToString());
					xmlWriter.WriteEndElement();
				}
				if (!bTipToTipBrickMouldVisible) {
					xmlWriter.WriteStartElement("tiptotipbrickmouldvisible");
					xmlWriter.WriteAttributeString("Value", bTipToTipBrickMouldVisible.ToString());
					xmlWriter.WriteEndElement();
				}
				if (bTipToTipSashOpeningVisible) {
					xmlWriter.WriteStartElement("tiptotipsashvisible");
					xmlWriter.WriteAttributeString("Value", bTipToTipSashOpeningVisible.ToString());
					xmlWriter.WriteEndElement();
				}
				if (bTipToTipGlassVisible) {
					xmlWriter.WriteStartElement("tiptotipglassvisible");
					xmlWriter.WriteAttributeString("Value", bTipToTipGlassVisible.ToString());
					xmlWriter.WriteEndElement();
				}

				if (bTipToTipInsideJambVisible) {
					xmlWriter.WriteStartElement("tiptotipinsidejambvisible");
					xmlWriter.WriteAttributeString("Value", bTipToTipInsideJambVisible.ToString());
					xmlWriter.WriteEndElement();
				}

				if (!bTipToTipROVisible) {
					xmlWriter.WriteStartElement("tiptotiprovisible");
					xmlWriter.WriteAttributeString("Value", bTipToTipROVisible.ToString());
					xmlWriter.WriteEndElement();
				}
				if (bTipToTipScreenVisible) {
					xmlWriter.WriteStartElement("TipToTipScreenVisible");
					xmlWriter.WriteAttributeString("Value", bTipToTipScreenVisible.ToString());
					xmlWriter.WriteEndElement();
				}
				if (bTipToTipGrilleVisible) {
					xmlWriter.WriteStartElement("TipToTipGrilleVisible");
					xmlWriter.WriteAttributeString("Value", bTipToTipGrilleVisible.ToString());
					xmlWriter.WriteEndElement();
				}
				if (bTipToTipUpperSashOnlyVisible) {
					xmlWriter.WriteStartElement("TipToTipUpperSashOnlyVisible");
					xmlWriter.WriteAttributeString("Value", bTipToTipUpperSashOnlyVisible.ToString());
					xmlWriter.WriteEndElement();
				}
				if (bTipToTipLowerSashOnlyVisible) {
					xmlWriter.WriteStartElement("TipToTipLowerSashOnlyVisible");
					xmlWriter.WriteAttributeString("Value", bTipToTipLowerSashOnlyVisible.ToString());
					xmlWriter.WriteEndElement();
				}
				if (TipToTipCallSizeVisible) {
					xmlWriter.WriteStartElement("TipToTipCallSizeVisible");
					xmlWriter.WriteAttributeString("Value", TipToTipCallSizeVisible.ToString());
					xmlWriter.WriteEndElement();
				}


				// Unlike the regular dimensions, the tip-to-tip list is not filtered through
				// SerParams, and the whole element is absent when SerParams.ForStockUnitHashing is
				// set.
				xmlWriter.WriteStartElement("tiptotipdimensions");

				// The explicit cast throws InvalidCastException if the stored collection is not a
				// ZALDETIAArrayList3, and the typed foreach casts each element to Dimension.
				foreach (Dimension a_dimension in (ZALDETIAArrayList3)m_oTipToTipDimensions) {
					xmlWriter.WriteStartElement("dimension");
					xmlWriter.WriteStartElement("id");
					xmlWriter.WriteAttributeString("Value", a_dimension.DimensionID.ToString());
					xmlWriter.WriteEndElement();
					if (a_dimension.AnsweredBy != AnsweredBy.NotAnswered) {
						xmlWriter.WriteStartElement("answeredby");
						xmlWriter.WriteAttributeString("Value", Convert.ToString((int)a_dimension.AnsweredBy));
						xmlWriter.WriteEndElement();
					}
					if (a_dimension.IncludeInAttributeDisplay) {
						xmlWriter.WriteStartElement("IncludeInAttributeDisplay");
						xmlWriter.WriteAttributeString("Value", a_dimension.IncludeInAttributeDisplay.ToString());
						xmlWriter.WriteEndElement();
					}
					if (a_dimension.CheckConsistency) {
						xmlWriter.WriteStartElement("CheckConsistency");
						xmlWriter.WriteAttributeString("Value", a_dimension.CheckConsistency.ToString());
						xmlWriter.WriteEndElement();
					}
					if (a_dimension.InconsistencyCheckLocked) {
						xmlWriter.WriteStartElement("InconsistencyCheckLocked");
						xmlWriter.WriteAttributeString("Value", a_dimension.InconsistencyCheckLocked.ToString());
						xmlWriter.WriteEndElement();
					}
					// Like the mull answer name, displayname stays as an empty element in hash
					// output, while backendname is always written with its value.
					xmlWriter.WriteStartElement("displayname");
					if (!ForHashCode) {
						xmlWriter.WriteAttributeString("Value", a_dimension.DisplayName);
					}
					xmlWriter.WriteEndElement();
					xmlWriter.WriteStartElement("backendname");
					xmlWriter.WriteAttributeString("Value", a_dimension.BackendName);
					xmlWriter.WriteEndElement();
					if ((a_dimension.CurrentAnswer != null)) {
						xmlWriter.WriteStartElement("currentanswerid");
						if ((a_dimension.CurrentAnswer != null)) {
							xmlWriter.WriteAttributeString("Value", a_dimension.CurrentAnswer.ID.ToString());
						} else {
							xmlWriter.WriteAttributeString("Value", Guid.Empty.ToString());
						}
						xmlWriter.WriteEndElement();
					}
					// The current answer's display name and backend name are each written only
					// outside stock-unit hashing, and in hash output they appear as empty
					// elements.
					if ((a_dimension.CurrentAnswer != null & ForStockUnitHashing)) {
						xmlWriter.WriteStartElement("CurrentAnswerDisplayName");
						if (!ForHashCode) {
							xmlWriter.WriteAttributeString("Value", a_dimension.CurrentAnswer.DisplayName);
						}
						xmlWriter.WriteEndElement();
					}
					if ((a_dimension.CurrentAnswer != null & ForStockUnitHashing)) {
						xmlWriter.WriteStartElement("CurrentAnswerBackendName");
						if (!ForHashCode) {
							xmlWriter.WriteAttributeString("Value", a_dimension.CurrentAnswer.BackendName);
						}
						xmlWriter.WriteEndElement();
					}
					if (!a_dimension.SyncWhenStacking) {
						xmlWriter.WriteStartElement("syncwhenstacking");
						xmlWriter.WriteAttributeString("Value", a_dimension.SyncWhenStacking.ToString());
						xmlWriter.WriteEndElement();
					}
					if (a_dimension.Locked) {
						xmlWriter.WriteStartElement("locked");
						xmlWriter.WriteAttributeString("Value", a_dimension.Locked.ToString());
						xmlWriter.WriteEndElement();
					}
					xmlWriter.WriteStartElement("value");
					xmlWriter.WriteAttributeString("Value", SerParams.FloatToString(a_dimension.Value));
					xmlWriter.WriteEndElement();
					xmlWriter.WriteStartElement("visible");
					xmlWriter.WriteAttributeString("Value", a_dimension.Visible.ToString());
					xmlWriter.WriteEndElement();
					xmlWriter.WriteStartElement("measurementkind");
					xmlWriter.WriteAttributeString("Value",  Convert.ToString((int) a_dimension.MeasurementKind));
					xmlWriter.WriteEndElement();

					xmlWriter.WriteEndElement();
				}

				xmlWriter.WriteEndElement();
			}

			// Regular dimensions pass through SerParams.GetDimensionsToSerialize, so the caller's
			// parameters decide which entries of m_oDimensions are written.
			xmlWriter.WriteStartElement("dimensions");

			foreach (Dimension a_dimension in (ZALDETIAArrayList3)SerParams.GetDimensionsToSerialize(m_oDimensions)) {
				xmlWriter.WriteStartElement("dimension");
				xmlWriter.WriteStartElement("id");
				xmlWriter.WriteAttributeString("Value", a_dimension.DimensionID.ToString());
				xmlWriter.WriteEndElement();
				// When SerParams.ForStockUnitHashing is set, each dimension shrinks to its id,
				// current answer id and value; the descriptive flags, answer source, display name,
				// visibility and measurement kind are written only otherwise.
				if (ForStockUnitHashing == true) {
					if (a_dimension.IncludeInAttributeDisplay) {
						xmlWriter.WriteStartElement("IncludeInAttributeDisplay");
						xmlWriter.WriteAttributeString("Value", a_dimension.IncludeInAttributeDisplay.ToString());
						xmlWriter.WriteEndElement();
					}
					if (a_dimension.CheckConsistency) {
						xmlWriter.WriteStartElement("CheckConsistency");
						xmlWriter.WriteAttributeString("Value", a_dimension.CheckConsistency.ToString());
						xmlWriter.WriteEndElement();
					}
					if (a_dimension.InconsistencyCheckLocked) {
						xmlWriter.WriteStartElement("InconsistencyCheckLocked");
						xmlWriter.WriteAttributeString("Value", a_dimension.InconsistencyCheckLocked.ToString());
						xmlWriter.WriteEndElement();
					}
					if (a_dimension.AnsweredBy != AnsweredBy.NotAnswered) {
						xmlWriter.WriteStartElement("answeredby");
						xmlWriter.WriteAttributeString("Value", Convert.ToString((int)a_dimension.AnsweredBy));
						xmlWriter.WriteEndElement();
					}
					xmlWriter.WriteStartElement("displayname");
					if (!ForHashCode) {
						xmlWriter.WriteAttributeString("Value", a_dimension.DisplayName);
					}
					xmlWriter.WriteEndElement();
				}

				// The current answer ID lies outside the ForStockUnitHashing guards, so it is
				// written in every mode whenever an answer exists.
				if ((a_dimension.CurrentAnswer != null)) {
					xmlWriter.WriteStartElement("currentanswerid");
					if ((a_dimension.CurrentAnswer != null)) {
						xmlWriter.WriteAttributeString("Value", a_dimension.CurrentAnswer.ID.ToString());
					} else {
						xmlWriter.WriteAttributeString("Value", Guid.Empty.ToString());
					}
					xmlWriter.WriteEndElement();
				}
				if ((a_dimension.CurrentAnswer != null & ForStockUnitHashing)) {
					xmlWriter.WriteStartElement("CurrentAnswerDisplayName");
					if (!ForHashCode) {
						xmlWriter.WriteAttributeString("Value", a_dimension.CurrentAnswer.DisplayName);
					}
					xmlWriter.WriteEndElement();
				}
				if ((a_dimension.CurrentAnswer != null & ForStockUnitHashing)) {
					xmlWriter.WriteStartElement("CurrentAnswerBackendName");
					if (!ForHashCode) {
						xmlWriter.WriteAttributeString("Value", a_dimension.CurrentAnswer.BackendName);
					}
					xmlWriter.WriteEndElement();
				}
				if (ForStockUnitHashing == true) {
					if (!a_dimension.SyncWhenStacking) {
						xmlWriter.WriteStartElement("syncwhenstacking");
						xmlWriter.WriteAttributeString("Value", a_dimension.SyncWhenStacking.ToString());
						xmlWriter.WriteEndElement();
					}
					if (a_dimension.Locked) {
						xmlWriter.WriteStartElement("locked");
						xmlWriter.WriteAttributeString("Value", a_dimension.Locked.ToString());
						xmlWriter.WriteEndElement();
					}
				}
				// Value is written whatever the flags are, so every serialized dimension carries
				// it.
				xmlWriter.WriteStartElement("value");
				xmlWriter.WriteAttributeString("Value", SerParams.FloatToString(a_dimension.Value));
				xmlWriter.WriteEndElement();
				if (ForStockUnitHashing & a_dimension.CompareValueTolerance != 0.0001f) {
					xmlWriter.WriteStartElement("CompareValueTolerance");
					xmlWriter.WriteAttributeString("Value", SerParams.FloatToString(a_dimension.CompareValueTolerance));
					xmlWriter.WriteEndElement();
				}
				if (ForStockUnitHashing == true) {
					xmlWriter.WriteStartElement("visible");
					xmlWriter.WriteAttributeString("Value", a_dimension.Visible.ToString());
					xmlWriter.WriteEndElement();

					xmlWriter.WriteStartElement("measurementkind");
                    xmlWriter.WriteAttributeString("Value", Convert.ToString((int)a_dimension.MeasurementKind));
					xmlWriter.WriteEndElement();

					if (a_dimension.ShowAlternateUOM) {
						xmlWriter.WriteStartElement("ShowAlternateUOM");
						xmlWriter.WriteAttributeString("Value", a_dimension.ShowAlternateUOM.ToString());
						xmlWriter.WriteEndElement();
					}
				}
				xmlWriter.WriteEndElement();
			}

			xmlWriter.WriteEndElement();

			// Each window set writes itself into the shared writer with SerParams; the windowsets
			// element is always present, and it is empty when there are no sets.
			xmlWriter.WriteStartElement("windowsets");
			foreach (AWindowset windowSet in windowSets) {
                windowSet.GetSerialization(SerParams, xmlWriter);
			}
			xmlWriter.WriteEndElement();

			// Subunits appear only when a stock-unit hashing method is active and at least one
			// subunit exists; with Off, or with no subunits, the element is absent.
			if (SerParams.StockUnitHashingMethod !=  ZensaVik.Off && SubUnits.Count > 0) {
                xmlWriter.WriteStartElement("subunits");
				foreach (AWindow subunit in SubUnits) {
					subunit.GetSerialization(false, SerParams, xmlWriter);
				}
				xmlWriter.WriteEndElement();
			}

			// Grouping is recalculated after the window sets and subunits are written but before
			// the groupings element. Only the groupings can reflect the new calculation, and the
			// recalculation runs even when no groupings are written.
			if (RecalculateGrouping) {
				CalcMullWindowGroups(LookAtWrapUnitSeparately);
			}

			// The BOM is recalculated only together with the grouping, so m_bGenerateBOM on its
			// own does nothing here.
			if (m_bGenerateBOM & RecalculateGrouping) {
				CalculateBOM();
			}

			// Both the groupings element and the additional-lines element depend on the stock-unit
			// hashing method not being Off.
			if (SerParams.StockUnitHashingMethod != ZensaVik.Off) {
				xmlWriter.WriteStartElement("windowgroupings");

				// A null grouping collection gives an empty windowgroupings element.
				if ((mullwindowgroup != null)) {
					foreach (AMullWindowGroup oMullWindowGroup in mullwindowgroup) {
						GenerateWindowGroupingXML(oMullWindowGroup, SerParams, true, xmlWriter);
					}
				}
				xmlWriter.WriteEndElement();

				xmlWriter.WriteStartElement("additionallines");
				// Each additional line adds one element, and in hash output the element carries no
				// ID, so only the number of lines shows.
				foreach (AVSACommon oLine in AdditionalLines) {
					xmlWriter.WriteStartElement("additionalline");
					if (!ForHashCode) {
						xmlWriter.WriteAttributeString("Value", oLine.ID.ToString());
					}
					xmlWriter.WriteEndElement();
				}
				xmlWriter.WriteEndElement();
			}

            // The library's window-group extension is written last, inside the root element, just
            // before that element is closed.
            this.LibraryObject.GetWindowGroupPKSerialization(this,xmlWriter,false,ForHashCode,SerParams);
			xmlWriter.WriteEndElement();

			xmlWriter.Flush();
			xmlWriter.Close();

			// The trace begun at the top is ended only on this normal path; an exception from any
			// nested call propagates without reaching it.
			WindowClassLibTraceHelper.EndDebugTrace(this);
			return xmlSB.ToString();
		}
	}
}
