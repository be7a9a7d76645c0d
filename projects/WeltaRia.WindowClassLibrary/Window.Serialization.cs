/*
 * Writes one window, and everything attached to it, as a single nested XML element through the
 * caller's XmlWriter, in a fixed element order. It recurses into sub-units, so a tree of windows
 * becomes one nested document. Two switches from the serialization parameters shape the output.
 * Hash mode keeps much of the element layout but leaves out identity values such as IDs, display
 * names and start positions, while stock-unit hashing drops descriptive elements altogether.
 * Grille data on every glass is rebuilt partway through, before the grille pattern and the glasses
 * are written, and the writer is left just after the closing window tag.
 */
using System;
using System.Collections;
using System.Xml;

using TormeVex;
using ZALDETIA.Services;
using WeltaRia;
using ZALDETIA.Services.WebServices;
using ZALDETIA.TraceTool;
using ZALDETIA.Services.PKError;

namespace WeltaRia
{
	public partial class Window : AWindow 
	{
        #region Methods

        /// <summary>
        /// Writes the serialization data for the window, including its window element
        /// </summary>
        public sealed override void GetSerialization(bool ForStandard, PKSerializationParams SerParams, XmlWriter myXmlTextWriter)
        {
            // The trace opened here is closed by EndDebugTrace at the very end of the method.
            // There is no try/finally around the body, so the trace is closed only when every
            // write and every child serialization in between returns without throwing.
            WindowClassLibTraceHelper.AddDebugTrace(this, "Window GetSerialiazation");
            // In hash mode many elements are still written but without their Value attribute. IDs,
            // display names, positions and the version are dropped, so two windows that differ
            // only in identity produce the same elements.
            bool bForHashCode = SerParams.ForHashCode;
            // bIncludeFullDescription is false only for stock-unit hashing, and it is independent
            // of hash mode. For example, ForStockUnitHashing true with ForHashCode false drops
            // width, height, names and descriptions, but it still writes the version, the window
            // gID and any non-zero start positions.
            bool bIncludeFullDescription = !SerParams.ForStockUnitHashing;

            // Every later element nests inside this window element, including sub-units and what
            // the library object adds at the end. The version attribute is written only outside
            // hash mode, so it never enters hash input.
            myXmlTextWriter.WriteStartElement("window");
            if (!bForHashCode)
                myXmlTextWriter.WriteAttributeString("Version", 7.ToString());

            // Write the window record ID
            WriteRecordID(myXmlTextWriter);

            // The split list is written only for a window loaded from a template whose SplitList
            // is non-null and non-empty. A null or empty list produces no splitlist element, not
            // an empty one. Each entry becomes a subunittype child holding the enum's integer
            // value. The same element name is used below, directly under window, for the window's
            // own sub-unit type; only the nesting tells the two apart.
            if (m_LoadedFromTemplate && m_CurrentTemplates.SplitList != null && m_CurrentTemplates.SplitList.Length > 0)
            {
                myXmlTextWriter.WriteStartElement("splitlist", null);
                foreach (SubUnitTypes st in m_CurrentTemplates.SplitList)
                {
                    myXmlTextWriter.WriteStartElement("subunittype", null);
                    myXmlTextWriter.WriteAttributeString("Value", ((int)st).ToString());
                    myXmlTextWriter.WriteEndElement();
                }
                myXmlTextWriter.WriteEndElement();
            }
            // Each enum setting from here down to productconfiguration is written as its integer
            // value, and only when it differs from the default member that its test names. These
            // settings are not gated on either hashing flag, so they contribute to every hash.
            // Because integers are stored, renumbering any of these enums changes the output.
            if (m_iProductType != ProductTypes.ufNone)
            {
                myXmlTextWriter.WriteStartElement("producttype", null);
                myXmlTextWriter.WriteAttributeString("Value", ((int)m_iProductType).ToString());
                myXmlTextWriter.WriteEndElement();

            }
            // A series ID of zero counts as unset and writes nothing; any other value is written
            // through ToString.
            if (m_iSeriesID != 0)
            {
                myXmlTextWriter.WriteStartElement("seriesid", null);
                myXmlTextWriter.WriteAttributeString("Value", m_iSeriesID.ToString());
                myXmlTextWriter.WriteEndElement();

            }
            if (m_iSubUnitType != SubUnitTypes.ufNormal)
            {
                myXmlTextWriter.WriteStartElement("subunittype", null);
                myXmlTextWriter.WriteAttributeString("Value", ((int)m_iSubUnitType).ToString());
                myXmlTextWriter.WriteEndElement();

            }
            if (m_iBaseProductType != ProductTypes.ufNone)
            {
                myXmlTextWriter.WriteStartElement("baseproducttype", null);
                myXmlTextWriter.WriteAttributeString("Value", ((int)m_iBaseProductType).ToString());
                myXmlTextWriter.WriteEndElement();

            }
            if (m_iProductConfiguration != ProductConfigurations.ufNull)
            {
                myXmlTextWriter.WriteStartElement("productconfiguration", null);
                myXmlTextWriter.WriteAttributeString("Value", ((int)m_iProductConfiguration).ToString());
                myXmlTextWriter.WriteEndElement();

            }
            // Location is gated on bIncludeFullDescription as well as on its Null default, so
            // stock-unit hashing ignores where the window sits.
            if (m_iLocation != WindowLocation.Null && bIncludeFullDescription)
            {
                myXmlTextWriter.WriteStartElement("windowlocation", null);
                myXmlTextWriter.WriteAttributeString("Value", ((int)m_iLocation).ToString());
                myXmlTextWriter.WriteEndElement();

            }
            // Boolean flags of this kind are written only when true, and then as the text True
            // from bool.ToString. A false flag leaves no element, so false is expressed only by
            // the element being absent.
            if (m_SubUnitShownSeparate && bIncludeFullDescription)
            {
                myXmlTextWriter.WriteStartElement("subunitshownseparate", null);
                myXmlTextWriter.WriteAttributeString("Value", m_SubUnitShownSeparate.ToString());
                myXmlTextWriter.WriteEndElement();
            }

            // A null sub-unit name and an empty one are treated alike and write nothing.
            if (m_sSubUnitName != null && m_sSubUnitName.Length > 0 && bIncludeFullDescription)
            {
                myXmlTextWriter.WriteStartElement("subunitname", null);
                myXmlTextWriter.WriteAttributeString("Value", m_sSubUnitName);
                myXmlTextWriter.WriteEndElement();
            }

            //Serialize the SubUnitDisplayName
            if (bIncludeFullDescription && !string.Equals(m_sSubUnitName, this.SubUnitDisplayName))
            {
                // The static string.Equals treats two nulls as equal and compares by value. So
                // this element appears only when the display name really differs from
                // m_sSubUnitName. Name "Left" with display name "Left" writes nothing, while a
                // null name with display name "Left" writes subunitdisplayname with Value "Left".
                myXmlTextWriter.WriteStartElement("subunitdisplayname", null);
                myXmlTextWriter.WriteAttributeString("Value", this.SubUnitDisplayName);
                myXmlTextWriter.WriteEndElement();
            }

            if (bStickyWidth && bIncludeFullDescription)
            {
                myXmlTextWriter.WriteStartElement("stickywidth", null);
                myXmlTextWriter.WriteAttributeString("Value", bStickyWidth.ToString());
                myXmlTextWriter.WriteEndElement();
            }
            // The id element is always written, but the gID attribute appears only outside hash
            // mode. The element sequence therefore stays the same in both modes, while the
            // window's own identity stays out of the hash input.
            myXmlTextWriter.WriteStartElement("id", null);
            if (!bForHashCode)
            {
                myXmlTextWriter.WriteAttributeString("Value", this.gID.ToString());
            }
            myXmlTextWriter.WriteEndElement();
            // Support backend to front end ID mapping
            if (bIncludeFullDescription && !bForHashCode)
            {
                // BackendID is left out entirely in both hashing modes, unlike id, which remains
                // as an empty element. It appears only in full, non-hash output.
                myXmlTextWriter.WriteStartElement("BackendID", null);
                myXmlTextWriter.WriteAttributeString("Value", this.gBackendID.ToString());
                myXmlTextWriter.WriteEndElement();
            }
            if (bIncludeFullDescription)
            {
                // Width, height and every other float in this method go through
                // SerParams.FloatToString. The number format is therefore chosen by the parameter
                // object and is the same for all float elements.
                myXmlTextWriter.WriteStartElement("width", null);
                myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(Width));
                myXmlTextWriter.WriteEndElement();
            }
            if (bIncludeFullDescription)
            {
                myXmlTextWriter.WriteStartElement("height", null);
                myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(Height));
                myXmlTextWriter.WriteEndElement();
            }
            if (bIncludeFullDescription)
            {
                // seqid is the one scalar here that is written as element text rather than as a
                // Value attribute, so it appears as the content of the seqid element. Anything
                // that reads it must look at the element content, not at an attribute.
                myXmlTextWriter.WriteStartElement("seqid", null);
                myXmlTextWriter.WriteString(SeqID.ToString());
                myXmlTextWriter.WriteEndElement();
            }
            if (bIncludeFullDescription)
            {
                // Each description is written only when it is non-null and non-empty. Both sit
                // under the full-description gate, so stock-unit hashing ignores them.
                if (sLongDescription != null && sLongDescription.Length > 0)
                {
                    myXmlTextWriter.WriteStartElement("longdescription", null);
                    myXmlTextWriter.WriteAttributeString("Value", sLongDescription);
                    myXmlTextWriter.WriteEndElement();
                }

                if (sShortDescription != null && sShortDescription.Length > 0)
                {
                    myXmlTextWriter.WriteStartElement("shortdescription", null);
                    myXmlTextWriter.WriteAttributeString("Value", sShortDescription);
                    myXmlTextWriter.WriteEndElement();
                }
            }

            if (bWrapUnitSeparately && bIncludeFullDescription)
            {
                myXmlTextWriter.WriteStartElement("wrapunitseparately", null);
                myXmlTextWriter.WriteAttributeString("Value", bWrapUnitSeparately.ToString());
                myXmlTextWriter.WriteEndElement();
            }

            // The two grille AnsweredBy values are written whenever they differ from
            // AnsweredBy.None. There is no check on either hashing flag, so both values contribute
            // to both kinds of hash.
            if (this.GrilleAppAnsweredBy != AnsweredBy.None)
            {
                myXmlTextWriter.WriteStartElement("grilleappansweredby", null);
                myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)this.GrilleAppAnsweredBy));
                myXmlTextWriter.WriteEndElement();
            }

            if (this.GrillePatternAnsweredBy != AnsweredBy.None)
            {
                myXmlTextWriter.WriteStartElement("grillepatternansweredby", null);
                myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)this.GrillePatternAnsweredBy));
                myXmlTextWriter.WriteEndElement();
            }

            if (Custom && bIncludeFullDescription)
            {
                myXmlTextWriter.WriteStartElement("custom", null);
                myXmlTextWriter.WriteAttributeString("Value", Custom.ToString());
                myXmlTextWriter.WriteEndElement();
            }

            // Start positions and the decimal-display flag are written only outside hash mode, so
            // moving a window never changes its hash. A coordinate of exactly zero writes no
            // element. showstartxindec also needs full description, whereas the coordinates do
            // not.
            if (!bForHashCode)
            {
                if (fStartX != 0)
                {
                    myXmlTextWriter.WriteStartElement("startx", null);
                    myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(fStartX));
                    myXmlTextWriter.WriteEndElement();
                }
                if (bShowStartXInDec && bIncludeFullDescription)
                {
                    myXmlTextWriter.WriteStartElement("showstartxindec", null);
                    myXmlTextWriter.WriteAttributeString("Value", bShowStartXInDec.ToString());
                    myXmlTextWriter.WriteEndElement();
                }
                if (fStartY != 0)
                {
                    myXmlTextWriter.WriteStartElement("starty", null);
                    myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(fStartY));
                    myXmlTextWriter.WriteEndElement();
                }
            }

            // IsNullOrEmpty gives the same null-or-empty rule that the other string elements spell
            // out with a null test and a Length test.
            if (bIncludeFullDescription && !string.IsNullOrEmpty(VisualIndicator))
            {
                myXmlTextWriter.WriteStartElement("visualindicator", null);
                myXmlTextWriter.WriteAttributeString("Value", VisualIndicator);
                myXmlTextWriter.WriteEndElement();
            }

            // windowtype has no condition: every window element carries the integer value of
            // m_iShape, in every mode.
            myXmlTextWriter.WriteStartElement("windowtype", null);
            myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)m_iShape));
            myXmlTextWriter.WriteEndElement();

            // Facing is written in every case but one: stock-unit hashing, with a
            // ParadigmPlusAppConfig present whose ResolveADPStockUnitMatching is true. The tests
            // short-circuit, so libraryobject is not read at all when ForStockUnitHashing is
            // false.
            if (!SerParams.ForStockUnitHashing || libraryobject.ParadigmPlusAppConfig == null || !((ParadigmPlusAppConfig)(this.libraryobject.ParadigmPlusAppConfig)).ResolveADPStockUnitMatching)
            {
                myXmlTextWriter.WriteStartElement("facing", null);
                myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)facing));
                myXmlTextWriter.WriteEndElement();
            }

            if (bShowFacing && bIncludeFullDescription)
            {
                myXmlTextWriter.WriteStartElement("showfacing", null);
                myXmlTextWriter.WriteAttributeString("Value", bShowFacing.ToString());
                myXmlTextWriter.WriteEndElement();
            }

            if (IsStandard && bIncludeFullDescription)
            {
                myXmlTextWriter.WriteStartElement("isstandard", null);
                myXmlTextWriter.WriteAttributeString("Value", IsStandard.ToString());
                myXmlTextWriter.WriteEndElement();
            }

            if (bIncludeFullDescription)
            {
                // GetStandardID is called only for full-description output. Guid.Empty is treated
                // as "no standard" and writes nothing.
                Guid standardID = this.GetStandardID();
                if (standardID != Guid.Empty)
                {
                    myXmlTextWriter.WriteStartElement("standardid", null);
                    myXmlTextWriter.WriteAttributeString("Value", standardID.ToString());
                    myXmlTextWriter.WriteEndElement();
                }

            }

            if (bIncludeFullDescription)
            {
                // numberofunits is written whenever full description is on, including when
                // NumberOfUnits is zero, unlike most numeric elements above.
                myXmlTextWriter.WriteStartElement("numberofunits", null);
                myXmlTextWriter.WriteAttributeString("Value", NumberOfUnits.ToString());
                myXmlTextWriter.WriteEndElement();
            }

            if (CustomMulling && bIncludeFullDescription)
            {
                myXmlTextWriter.WriteStartElement("custommulling", null);
                myXmlTextWriter.WriteAttributeString("Value", CustomMulling.ToString());
                myXmlTextWriter.WriteEndElement();
            }

            if (CustomUnitType != null && CustomUnitType.Length > 0 && bIncludeFullDescription)
            {
                myXmlTextWriter.WriteStartElement("customunittype", null);
                myXmlTextWriter.WriteAttributeString("Value", CustomUnitType);
                myXmlTextWriter.WriteEndElement();
            }

            if (sProductLine != null && sProductLine.Length > 0 && bIncludeFullDescription)
            {
                myXmlTextWriter.WriteStartElement("productline", null);
                myXmlTextWriter.WriteAttributeString("Value", sProductLine);
                myXmlTextWriter.WriteEndElement();
            }

            if (bAllwaysMirror && bIncludeFullDescription)
            {
                myXmlTextWriter.WriteStartElement("allwaysmirror", null);
                myXmlTextWriter.WriteAttributeString("Value", bAllwaysMirror.ToString());
                myXmlTextWriter.WriteEndElement();
            }

            // assemblyType is compared with zero and converted with Convert.ToInt32, so any
            // non-zero value is stored in its integer form.
            if (assemblyType != 0 && bIncludeFullDescription)
            {
                myXmlTextWriter.WriteStartElement("assemblytype", null);
                myXmlTextWriter.WriteAttributeString("Value", Convert.ToInt32(assemblyType).ToString());
                myXmlTextWriter.WriteEndElement();
            }

            if (ApplyImageQuestionVisible && bIncludeFullDescription)
            {
                myXmlTextWriter.WriteStartElement("ApplyImageQuestionVisible", null);
                myXmlTextWriter.WriteAttributeString("Value", ApplyImageQuestionVisible.ToString());
                myXmlTextWriter.WriteEndElement();
            }

            // The applied image is not gated on either hashing flag. When AppliedImage is set and
            // GetAppliedImageSerialization returns true, the string it filled in through the ref
            // parameter is written as a CDATA section. When it returns false, no AppliedImage
            // element appears.
            if (AppliedImage != null)
            {
                string serializedimage = null;
                if(GetAppliedImageSerialization(ref serializedimage))
                {
                    myXmlTextWriter.WriteStartElement("AppliedImage", null);
                    myXmlTextWriter.WriteCData(serializedimage);
                    myXmlTextWriter.WriteEndElement();
                }
            }

            // Unlike the image data, the image path is left out of both kinds of hash.
            if (AppliedImagePath != string.Empty && bIncludeFullDescription && !bForHashCode)
            {
                myXmlTextWriter.WriteStartElement("AppliedImagePath", null);
                myXmlTextWriter.WriteAttributeString("Value", AppliedImagePath);
                myXmlTextWriter.WriteEndElement();
            }

            // SkipMulls drops all four mull lists. Otherwise each side gets its container element
            // even when it holds no mulls. In hash mode each mull is written without its MullID,
            // so only the number of mulls per side reaches the hash. For example, two left mulls
            // give two leftmull elements in either mode, differing only in whether they carry a
            // Value attribute.
            if (!SerParams.SkipMulls)
            {
                myXmlTextWriter.WriteStartElement("leftmulls", null);
                foreach (Mull m in leftmulls)
                {
                    myXmlTextWriter.WriteStartElement("leftmull", null);
                    if (!bForHashCode)
                    {
                        myXmlTextWriter.WriteAttributeString("Value", m.MullID.ToString());
                    }
                    myXmlTextWriter.WriteEndElement();
                }
                myXmlTextWriter.WriteEndElement();

                myXmlTextWriter.WriteStartElement("rightmulls", null);
                foreach (Mull m in rightmulls)
                {
                    myXmlTextWriter.WriteStartElement("rightmull", null);
                    if (!bForHashCode)
                    {
                        myXmlTextWriter.WriteAttributeString("Value", m.MullID.ToString());
                    }
                    myXmlTextWriter.WriteEndElement();
                }
                myXmlTextWriter.WriteEndElement();

                myXmlTextWriter.WriteStartElement("topmulls", null);
                foreach (Mull m in topmulls)
                {
                    myXmlTextWriter.WriteStartElement("topmull", null);
                    if (!bForHashCode)
                    {
                        myXmlTextWriter.WriteAttributeString("Value", m.MullID.ToString());
                    }
                    myXmlTextWriter.WriteEndElement();
                }
                myXmlTextWriter.WriteEndElement();

                // Sides are written in the fixed order left, right, top, bottom. Within a side,
                // mulls follow the order in which their list enumerates them, so reordering a list
                // changes the output text.
                myXmlTextWriter.WriteStartElement("bottommulls", null);
                foreach (Mull m in bottommulls)
                {
                    myXmlTextWriter.WriteStartElement("bottommull", null);
                    if (!bForHashCode)
                    {
                        myXmlTextWriter.WriteAttributeString("Value", m.MullID.ToString());
                    }
                    myXmlTextWriter.WriteEndElement();
                }
                myXmlTextWriter.WriteEndElement();
            }

            // The questiongroups container is always written, even when no group inside it
            // qualifies.
            myXmlTextWriter.WriteStartElement("questiongroups");
            QuestionGroupList groups = this.questionGroups;
            // Outside hash mode, groups are written in their stored order. In hash mode a copy of
            // the list is sorted with QuestionGroupComparerByBackendName, so the hash does not
            // depend on group order. Because only the copy is sorted, the window's own
            // questionGroups list keeps its order.
            if (SerParams.ForHashCode)
            {
                //Let us put in some comparer classes
                groups = new QuestionGroupList(questionGroups);
                groups.Sort(new QuestionGroupComparerByBackendName());
            }



            foreach (QuestionGroup qg in groups)
            {
                // GetQuestionsToSerialize decides which questions of the group are written, and
                // its result, not qg.Questions, drives the inner loop. In hash mode, a group whose
                // filtered list is empty is skipped entirely. In normal output every group
                // appears, even one with an empty questions element.
                QuestionList qlist = SerParams.GetQuestionsToSerialize(qg.Questions);
                if (SerParams.ForHashCode == false || qlist.Count > 0)
                {
                    myXmlTextWriter.WriteStartElement("questiongroup");
                    if (bIncludeFullDescription)
                    {
                        myXmlTextWriter.WriteStartElement("name", null);
                        myXmlTextWriter.WriteAttributeString("Value", qg.Name);
                        myXmlTextWriter.WriteEndElement();
                    }
                    // The group ID is written in both modes, so unlike the window id it enters the
                    // hash.
                    myXmlTextWriter.WriteStartElement("id", null);
                    myXmlTextWriter.WriteAttributeString("Value", qg.ID.ToString());
                    myXmlTextWriter.WriteEndElement();
                    myXmlTextWriter.WriteStartElement("questions");
                    // Each question always gets its id. The flag elements that follow need full
                    // description and appear only when they differ from their defaults.
                    // SyncWhenStacking is the inverted case: it is written only when it is false.
                    foreach (Question q in qlist)
                    {
                        myXmlTextWriter.WriteStartElement("question");
                        myXmlTextWriter.WriteStartElement("id", null);
                        myXmlTextWriter.WriteAttributeString("Value", q.QuestionID.ToString());
                        myXmlTextWriter.WriteEndElement();
                        if (bIncludeFullDescription)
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

                            // stoptype and answeredby are enum integers, written only when they
                            // differ from NOSTOP and None. commonlocked is written only when it
                            // differs from Unlocked.
                            if (q.StopType != StopTypeEnum.NOSTOP)
                            {
                                myXmlTextWriter.WriteStartElement("stoptype", null);
                                myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)q.StopType));
                                myXmlTextWriter.WriteEndElement();
                            }

                            if (q.AnsweredBy != AnsweredBy.None)
                            {
                                myXmlTextWriter.WriteStartElement("answeredby", null);
                                myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)q.AnsweredBy));
                                myXmlTextWriter.WriteEndElement();
                            }

                            if (q.CommonLocked != CommonLock.Unlocked)
                            {
                                myXmlTextWriter.WriteStartElement("commonlocked", null);
                                myXmlTextWriter.WriteAttributeString("Value", ((int)q.CommonLocked).ToString());
                                myXmlTextWriter.WriteEndElement();
                            }

                            // For questions, ufPercentP counts as the default, so only other
                            // CommonLogicValue values are written. The dimension section below
                            // writes commonlogicvalue whatever its value.
                            if (q.CommonLogicValue != CommonLogicValues.ufPercentP)
                            {
                                myXmlTextWriter.WriteStartElement("commonlogicvalue", null);
                                myXmlTextWriter.WriteAttributeString("Value", ((int)q.CommonLogicValue).ToString());
                                myXmlTextWriter.WriteEndElement();
                            }


                            if (q.Locked)
                            {
                                myXmlTextWriter.WriteStartElement("locked", null);
                                myXmlTextWriter.WriteAttributeString("Value", q.Locked.ToString());
                                myXmlTextWriter.WriteEndElement();
                            }

                            if (!q.SyncWhenStacking)
                            {
                                myXmlTextWriter.WriteStartElement("syncwhenstacking", null);
                                myXmlTextWriter.WriteAttributeString("Value", q.SyncWhenStacking.ToString());
                                myXmlTextWriter.WriteEndElement();
                            }

                            // displayname and visible are written for every question under full
                            // description. In hash mode displayname stays as an empty element,
                            // while visible keeps its True or False text and so enters the hash.
                            myXmlTextWriter.WriteStartElement("displayname", null);
                            if (!bForHashCode)
                            {
                                myXmlTextWriter.WriteAttributeString("Value", q.DisplayName);
                            }
                            myXmlTextWriter.WriteEndElement();
                            myXmlTextWriter.WriteStartElement("visible", null);
                            myXmlTextWriter.WriteAttributeString("Value", q.Visible.ToString());
                            myXmlTextWriter.WriteEndElement();
                        }
                        // The current answer is recorded by its ID whenever one is set, whatever
                        // the flags, so the chosen answer always counts toward a hash. A question
                        // with no current answer writes no currentanswerid element.
                        if (q.CurrentAnswer != null)
                        {
                            myXmlTextWriter.WriteStartElement("currentanswerid", null);
                            
                            
                            if(q.CurrentAnswer!= null)
                            myXmlTextWriter.WriteAttributeString("Value",q.CurrentAnswer.ID.ToString());
                            else
                                myXmlTextWriter.WriteAttributeString("Value", Guid.Empty.ToString());
                            myXmlTextWriter.WriteEndElement();

                           
                        }

                            // answername needs full description. In hash mode it is written as an
                            // empty element, without the answer's display name.
                            if ( q.CurrentAnswer != null && bIncludeFullDescription)
                        

                        {
                            myXmlTextWriter.WriteStartElement("answername", null);
                            if (!bForHashCode)
                            {
                                myXmlTextWriter.WriteAttributeString("Value", q.CurrentAnswer.DisplayName);
                            }
                            myXmlTextWriter.WriteEndElement();
                        }
                       
                        // currentfloatvalue is written for every question in every mode. In this
                        // list, currentstringvalue appears only when it is non-null and non-empty.
                        myXmlTextWriter.WriteStartElement("currentfloatvalue", null);
                        myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(q.CurrentFloatValue));
                        myXmlTextWriter.WriteEndElement();
                        if (q.CurrentStringValue != null && q.CurrentStringValue.Length > 0)
                        {
                            myXmlTextWriter.WriteStartElement("currentstringvalue", null);
                            myXmlTextWriter.WriteAttributeString("Value", q.CurrentStringValue);
                            myXmlTextWriter.WriteEndElement();
                        }
                        if (q.DeletesGlass && bIncludeFullDescription)
                        {
                            myXmlTextWriter.WriteStartElement("deleteglass", null);
                            myXmlTextWriter.WriteAttributeString("Value", q.DeletesGlass.ToString());
                            myXmlTextWriter.WriteEndElement();
                        }
                        // The tolerance is compared with 0.0001f by exact float equality. Only a
                        // value that is exactly that float leaves the element out; 0.00010001f,
                        // for example, would be written.
                        if (bIncludeFullDescription && q.CompareValueTolerance != 0.0001f)
                        {
                            myXmlTextWriter.WriteStartElement("CompareValueTolerance", null);
                            myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(q.CompareValueTolerance));
                            myXmlTextWriter.WriteEndElement();
                        }

                        myXmlTextWriter.WriteEndElement();



                    }
                    // The first close ends the questions element and the second ends
                    // questiongroup, matching the two opens before the question loop.
                    myXmlTextWriter.WriteEndElement();
                    myXmlTextWriter.WriteEndElement();
                }
            }
            myXmlTextWriter.WriteEndElement();

            // Stained glass supplies its own serialization, and WriteRaw inserts that string
            // as-is, without escaping or well-formedness checks. The string must therefore already
            // be valid XML content, or the surrounding document becomes malformed.
            if (oStainedGlass != null && bIncludeFullDescription)
            {
                myXmlTextWriter.WriteStartElement("stainedglass");
                myXmlTextWriter.WriteRaw(oStainedGlass.GetSerialization());
                myXmlTextWriter.WriteEndElement();
            }

            // CreateGrilleData runs on every glass, in every mode, before any grille or glass
            // output. Because of this order, HaveGlassGrilleData and each glass's GetSerialization
            // run only after it has been called.
            if (glass != null)
            {
                foreach (Glass g in glass)
                {
                    g.CreateGrilleData(); //this is done to ensure that the decorations are properly applied.
                }
            }
            // This element is written only when the grille question group is missing or hidden,
            // and in that case its Visible attribute is always False. A null group gives false
            // from the null test, and a hidden group gives false from Visible. A visible group
            // writes nothing here.
            if ((GrilleQuestionGroup == null) || (GrilleQuestionGroup.Visible == false))
            {
                myXmlTextWriter.WriteStartElement("GrilleQuestionGroup", null);
                myXmlTextWriter.WriteAttributeString("Visible", (GrilleQuestionGroup != null && GrilleQuestionGroup.Visible).ToString());
                myXmlTextWriter.WriteEndElement();
            }

            // The grille app's GAI value is written in every mode, so it counts toward hashes. Its
            // display name appears only outside hash mode, inside a displayname element that is
            // always present. Its visible element appears only when the app is hidden.
            if (grilleapp != null)
            {
                myXmlTextWriter.WriteStartElement("grilleapp");
                myXmlTextWriter.WriteStartElement("gai", null);
                myXmlTextWriter.WriteAttributeString("Value", grilleapp.GAI.ToString());
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("displayname", null);
                if (!bForHashCode)
                {
                    myXmlTextWriter.WriteAttributeString("Value", grilleapp.DisplayName);
                }
                myXmlTextWriter.WriteEndElement();
                if (grilleapp.Visible == false)
                {
                    myXmlTextWriter.WriteStartElement("visible", null);
                    myXmlTextWriter.WriteAttributeString("Value", grilleapp.Visible.ToString());
                    myXmlTextWriter.WriteEndElement();
                }
                // questiondisplayname copies the display name of the grille type question when
                // both the group and that question exist, and it is not gated on either hashing
                // flag.
                if (this.GrilleQuestionGroup != null && this.GrilleQuestionGroup.GrilleTypeQuestion != null)
                {
                    myXmlTextWriter.WriteStartElement("questiondisplayname", null);
                    myXmlTextWriter.WriteAttributeString("Value", this.GrilleQuestionGroup.GrilleTypeQuestion.DisplayName);
                    myXmlTextWriter.WriteEndElement();
                }
                myXmlTextWriter.WriteStartElement("questions");

                // Grille app questions pass through the same GetQuestionsToSerialize filter, but
                // this list differs from the group list. It has no commonlocked, commonlogicvalue,
                // syncwhenstacking or deleteglass. showindec is written only when ShowInDEC is
                // false. currentstringvalue is written for every question, even when it is empty.
                foreach (Question q in SerParams.GetQuestionsToSerialize(grilleapp.Questions))
                {
                    myXmlTextWriter.WriteStartElement("question");
                    myXmlTextWriter.WriteStartElement("id", null);
                    myXmlTextWriter.WriteAttributeString("Value", q.QuestionID.ToString());
                    myXmlTextWriter.WriteEndElement();
                    if (bIncludeFullDescription)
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

                        if (q.StopType != StopTypeEnum.NOSTOP)
                        {
                            myXmlTextWriter.WriteStartElement("stoptype", null);
                            myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)q.StopType));
                            myXmlTextWriter.WriteEndElement();
                        }

                        if (q.AnsweredBy != AnsweredBy.None)
                        {
                            myXmlTextWriter.WriteStartElement("answeredby", null);
                            myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)q.AnsweredBy));
                            myXmlTextWriter.WriteEndElement();
                        }
                        myXmlTextWriter.WriteStartElement("displayname", null);
                        if (!bForHashCode)
                        {
                            myXmlTextWriter.WriteAttributeString("Value", q.DisplayName);
                        }
                        myXmlTextWriter.WriteEndElement();
                        if (q.Locked)
                        {
                            myXmlTextWriter.WriteStartElement("locked", null);
                            myXmlTextWriter.WriteAttributeString("Value", q.Locked.ToString());
                            myXmlTextWriter.WriteEndElement();
                        }

                        myXmlTextWriter.WriteStartElement("visible", null);
                        myXmlTextWriter.WriteAttributeString("Value", q.Visible.ToString());
                        myXmlTextWriter.WriteEndElement();
                        if (!q.ShowInDEC)
                        {
                            myXmlTextWriter.WriteStartElement("showindec", null);
                            myXmlTextWriter.WriteAttributeString("Value", q.ShowInDEC.ToString());
                            myXmlTextWriter.WriteEndElement();
                        }
                    }
                    if (q.CurrentAnswer != null)
                    {
                        myXmlTextWriter.WriteStartElement("currentanswerid", null);

                            if(q.CurrentAnswer!= null)
                        myXmlTextWriter.WriteAttributeString("Value", q.CurrentAnswer.ID.ToString());

                             else
                                  myXmlTextWriter.WriteAttributeString("Value",Guid.Empty.ToString());
                            myXmlTextWriter.WriteEndElement();

                        // Here answername is written only when it can carry the name, so in hash
                        // mode it is absent rather than empty, unlike in the question-group list.
                        if (bIncludeFullDescription && !bForHashCode)
                        {
                            myXmlTextWriter.WriteStartElement("answername", null);
                            myXmlTextWriter.WriteAttributeString("Value", q.CurrentAnswer.DisplayName);
                            myXmlTextWriter.WriteEndElement();
                        }
                    }
                    myXmlTextWriter.WriteStartElement("currentfloatvalue", null);
                    myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(q.CurrentFloatValue));
                    myXmlTextWriter.WriteEndElement();
                    myXmlTextWriter.WriteStartElement("currentstringvalue", null);

                    myXmlTextWriter.WriteAttributeString("Value", q.CurrentStringValue);
                    myXmlTextWriter.WriteEndElement();

                    if (bIncludeFullDescription && q.CompareValueTolerance != 0.0001f)
                    {
                        myXmlTextWriter.WriteStartElement("CompareValueTolerance", null);
                        myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(q.CompareValueTolerance));
                        myXmlTextWriter.WriteEndElement();
                    }
                    myXmlTextWriter.WriteEndElement();
                }
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteEndElement();
            }
            //GrilleApp - done

            if (grillepattern != null)
            {
                // The grille pattern follows the grille app. gpi is always written, the display
                // name only outside hash mode, visible only when hidden, and questiondisplayname
                // only when the grille pattern question exists.
                myXmlTextWriter.WriteStartElement("grillepattern");
                myXmlTextWriter.WriteStartElement("gpi", null);
                myXmlTextWriter.WriteAttributeString("Value", grillepattern.GPI.ToString());
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteStartElement("displayname", null);
                if (!bForHashCode)
                {
                    myXmlTextWriter.WriteAttributeString("Value", grillepattern.DisplayName);
                }
                myXmlTextWriter.WriteEndElement();
                if (grillepattern.Visible == false)
                {
                    myXmlTextWriter.WriteStartElement("visible", null);
                    myXmlTextWriter.WriteAttributeString("Value", grillepattern.Visible.ToString());
                    myXmlTextWriter.WriteEndElement();
                }
                if (this.GrilleQuestionGroup != null && this.GrilleQuestionGroup.GrillePatternQuestion != null)
                {
                    myXmlTextWriter.WriteStartElement("questiondisplayname", null);
                    myXmlTextWriter.WriteAttributeString("Value", this.GrilleQuestionGroup.GrillePatternQuestion.DisplayName);
                    myXmlTextWriter.WriteEndElement();
                }

                // Pattern questions are written only when no glass reports grille data, and
                // HaveGlassGrilleData is checked after CreateGrilleData has run on every glass.
                // When they are written, excludefromhash, answeredby, locked and showindec have no
                // condition under full description. So false and None values are written out here,
                // unlike in the other question lists.
                if (!HaveGlassGrilleData())
                {
                    //Serialize the Grille Pattern Questions only if the glass has no grille data.

                    myXmlTextWriter.WriteStartElement("questions");
                    foreach (Question q in SerParams.GetQuestionsToSerialize(grillepattern.Questions))
                    {
                        myXmlTextWriter.WriteStartElement("question");
                        myXmlTextWriter.WriteStartElement("id", null);
                        myXmlTextWriter.WriteAttributeString("Value", q.QuestionID.ToString());
                        myXmlTextWriter.WriteEndElement();
                        if (bIncludeFullDescription)
                        {

                            myXmlTextWriter.WriteStartElement("excludefromhash", null);
                            myXmlTextWriter.WriteAttributeString("Value", q.ExcludeFromHash.ToString());
                            myXmlTextWriter.WriteEndElement();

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

                            if (q.StopType != StopTypeEnum.NOSTOP)
                            {
                                myXmlTextWriter.WriteStartElement("stoptype", null);
                                myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)q.StopType));
                                myXmlTextWriter.WriteEndElement();
                            }
                            myXmlTextWriter.WriteStartElement("answeredby", null);
                            myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)q.AnsweredBy));
                            myXmlTextWriter.WriteEndElement();
                            myXmlTextWriter.WriteStartElement("displayname", null);
                            if (!bForHashCode)
                            {
                                myXmlTextWriter.WriteAttributeString("Value", q.DisplayName);
                            }
                            myXmlTextWriter.WriteEndElement();
                            myXmlTextWriter.WriteStartElement("locked", null);
                            myXmlTextWriter.WriteAttributeString("Value", q.Locked.ToString());
                            myXmlTextWriter.WriteEndElement();
                            myXmlTextWriter.WriteStartElement("visible", null);
                            myXmlTextWriter.WriteAttributeString("Value", q.Visible.ToString());
                            myXmlTextWriter.WriteEndElement();
                            myXmlTextWriter.WriteStartElement("showindec", null);
                            myXmlTextWriter.WriteAttributeString("Value", q.ShowInDEC.ToString());
                            myXmlTextWriter.WriteEndElement();
                        }
                        if (q.CurrentAnswer != null )
                        {
                            myXmlTextWriter.WriteStartElement("currentanswerid", null);
                            
                            if(q.CurrentAnswer!= null)
                               myXmlTextWriter.WriteAttributeString("Value",q.CurrentAnswer.ID.ToString());
                            else
                                myXmlTextWriter.WriteAttributeString("Value", Guid.Empty.ToString());
                            myXmlTextWriter.WriteEndElement();
                             
                            
                        }
                        myXmlTextWriter.WriteStartElement("currentfloatvalue", null);
                        myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(q.CurrentFloatValue));
                        myXmlTextWriter.WriteEndElement();
                        myXmlTextWriter.WriteStartElement("currentstringvalue", null);

                        myXmlTextWriter.WriteAttributeString("Value", q.CurrentStringValue);
                        myXmlTextWriter.WriteEndElement();

                        if (bIncludeFullDescription && q.CompareValueTolerance != 0.0001f)
                        {
                            myXmlTextWriter.WriteStartElement("CompareValueTolerance", null);
                            myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(q.CompareValueTolerance));
                            myXmlTextWriter.WriteEndElement();
                        }
                        myXmlTextWriter.WriteEndElement();
                    }
                    myXmlTextWriter.WriteEndElement();
                }

                // The current and original grille bars each write themselves through
                // GrilleBar.GetSerialization, which receives the hash flag directly. Both bar
                // lists and the truncation history are skipped for stock-unit hashing.
                if (bIncludeFullDescription)
                {
                    myXmlTextWriter.WriteStartElement("grillebars");
                    foreach (GrilleBar gb in grillepattern.GrilleBars)
                    {
                        gb.GetSerialization(bForHashCode, myXmlTextWriter);
                    }
                    myXmlTextWriter.WriteEndElement();
                }

                if (bIncludeFullDescription)
                {
                    myXmlTextWriter.WriteStartElement("grillebarsoriginal", null);
                    foreach (GrilleBar gb in grillepattern.GrilleBarsOriginal)
                    {
                        gb.GetSerialization(bForHashCode, myXmlTextWriter);
                    }
                    myXmlTextWriter.WriteEndElement();
                }

                if (bIncludeFullDescription)
                {
                    myXmlTextWriter.WriteStartElement("truncationhistory", null);
                    // TruncationHistory holds one ArrayList per bar. The foreach over int unboxes
                    // each entry, so every entry must be a boxed int, or the loop throws
                    // InvalidCastException. Each list becomes a barhistory element with one
                    // deletedchildindex per entry, in list order.
                    foreach (ArrayList deletedChildrenMulled in grillepattern.TruncationHistory)
                    {
                        myXmlTextWriter.WriteStartElement("barhistory", null);

                        //deleted child indexes along a single bar
                        foreach (int index in deletedChildrenMulled)
                        {
                            myXmlTextWriter.WriteStartElement("deletedchildindex");
                            myXmlTextWriter.WriteAttributeString("Value", index.ToString());
                            myXmlTextWriter.WriteEndElement();
                        }
                        myXmlTextWriter.WriteEndElement();
                    }
                    myXmlTextWriter.WriteEndElement();
                }

                // The selected connection points are appended with WriteRaw before grillepattern
                // closes, and no flag is checked. Their serialization must be well-formed XML, and
                // it takes part in every hash.
                myXmlTextWriter.WriteRaw(grillepattern.SelectedConnectionPoints.GetSerialization());
                myXmlTextWriter.WriteEndElement();
            }

            // The glasses container is always written, and a null glass list leaves it empty. Each
            // glass serializes itself with the full SerParams, so both hashing flags reach the
            // glass code unchanged.
            myXmlTextWriter.WriteStartElement("glasses");
            if (glass != null)
            {
                foreach (Glass g in glass)
                {
                    g.GetSerialization(SerParams, myXmlTextWriter);
                }
            }
            myXmlTextWriter.WriteEndElement();

            myXmlTextWriter.WriteStartElement("dimensions");
            // GetDimensionsToSerialize filters the dimensions. Unlike question groups, no sorting
            // step follows in hash mode, so dimensions appear in the order that list returns.
            DimensionList dims = SerParams.GetDimensionsToSerialize(dimensions);

            foreach (Dimension d in dims)
            {
                myXmlTextWriter.WriteStartElement("dimension");
                myXmlTextWriter.WriteStartElement("id", null);
                myXmlTextWriter.WriteAttributeString("Value", d.DimensionID.ToString());
                myXmlTextWriter.WriteEndElement();
                if (bIncludeFullDescription)
                {
                    // Under full description these four dimension flags follow the question rule:
                    // each is written only when it differs from None or false.
                    if (d.AnsweredBy != AnsweredBy.None)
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
                }
                // A dimension's current answer ID is written whenever a current answer exists, in
                // every mode, just as for questions.
                if (d.CurrentAnswer != null)
                {
                    myXmlTextWriter.WriteStartElement("currentanswerid", null);
                    if(d.CurrentAnswer!= null)
                       myXmlTextWriter.WriteAttributeString("Value", d.CurrentAnswer.ID.ToString());
                    else
                        myXmlTextWriter.WriteAttributeString("Value", Guid.Empty.ToString());
                  
                    myXmlTextWriter.WriteEndElement();

                   
                }

                    // Dimensions record both the display name and the backend name of the current
                    // answer under full description. In hash mode each is written as an empty
                    // element.
                    if (d.CurrentAnswer != null && bIncludeFullDescription)
                {
                    myXmlTextWriter.WriteStartElement("CurrentAnswerDisplayName", null);
                    if (!bForHashCode)
                    {
                        myXmlTextWriter.WriteAttributeString("Value", d.CurrentAnswer.DisplayName);
                    }
                    myXmlTextWriter.WriteEndElement();
                }

                   


                    if(d.CurrentAnswer != null && bIncludeFullDescription)
                {
                    myXmlTextWriter.WriteStartElement("CurrentAnswerBackendName", null);
                    if (!bForHashCode)
                    {
                        myXmlTextWriter.WriteAttributeString("Value", d.CurrentAnswer.BackendName);
                    }
                    myXmlTextWriter.WriteEndElement();
                }
                // commonlogicvalue is written for every dimension under full description,
                // including ufPercentP. commonlocked, syncwhenstacking and locked still follow the
                // write-only-when-non-default rule.
                if (bIncludeFullDescription)
                {
                    if (d.CommonLocked != CommonLock.Unlocked)
                    {
                        myXmlTextWriter.WriteStartElement("commonlocked", null);
                        myXmlTextWriter.WriteAttributeString("Value", ((int)d.CommonLocked).ToString());
                        myXmlTextWriter.WriteEndElement();
                    }
                    myXmlTextWriter.WriteStartElement("commonlogicvalue", null);
                    myXmlTextWriter.WriteAttributeString("Value", ((int)d.CommonLogicValue).ToString());
                    myXmlTextWriter.WriteEndElement();
                    if (!d.SyncWhenStacking)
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
                // The dimension value is written in every mode, so it always takes part in a hash.
                myXmlTextWriter.WriteStartElement("value", null);
                myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(d.Value));
                myXmlTextWriter.WriteEndElement();

                if (d.CompareValueTolerance != 0.0001f && bIncludeFullDescription)
                {
                    myXmlTextWriter.WriteStartElement("CompareValueTolerance", null);
                    myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(d.CompareValueTolerance));
                    myXmlTextWriter.WriteEndElement();
                }

                // visible, displayname, measurementkind and questiontype are written for every
                // dimension under full description, and displayname is empty in hash mode.
                // convertuom, stoptype and ShowAlternateUOM appear only when they are set.
                if (bIncludeFullDescription)
                {
                    myXmlTextWriter.WriteStartElement("visible", null);
                    myXmlTextWriter.WriteAttributeString("Value", d.Visible.ToString());
                    myXmlTextWriter.WriteEndElement();
                    if (d.ConvertUOM)
                    {
                        myXmlTextWriter.WriteStartElement("convertuom", null);
                        myXmlTextWriter.WriteAttributeString("Value", d.ConvertUOM.ToString());
                        myXmlTextWriter.WriteEndElement();
                    }

                    myXmlTextWriter.WriteStartElement("displayname", null);
                    if (!bForHashCode)
                    {
                        myXmlTextWriter.WriteAttributeString("Value", d.DisplayName);
                    }
                    myXmlTextWriter.WriteEndElement();
                    myXmlTextWriter.WriteStartElement("measurementkind", null);
                    myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)d.MeasurementKind));
                    myXmlTextWriter.WriteEndElement();
                    myXmlTextWriter.WriteStartElement("questiontype", null);
                    myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)d.QuestionType));
                    myXmlTextWriter.WriteEndElement();

                    if (d.StopType != StopTypeEnum.NOSTOP)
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
                // This flag is evaluated once per dimension. The answer list is written unless a
                // ParadigmPlusAppConfig exists and its SerializeDimensionAnswerList is false, so a
                // window with no library object, or with no config, writes it. Hash mode never
                // writes the list, whatever the config says.
                bool bSerializeDimensionAnswers = (libraryobject == null || libraryobject.ParadigmPlusAppConfig == null || ((ParadigmPlusAppConfig)libraryobject.ParadigmPlusAppConfig).SerializeDimensionAnswerList);
                if (bForHashCode == false && bSerializeDimensionAnswers)
                {
                    myXmlTextWriter.WriteStartElement("dimensionanswers");
                    // Each answer is written with its display name, float value, ID and visibility
                    // in that fixed order, with no filtering and no dependence on
                    // bIncludeFullDescription.
                    foreach (Answer a in d.Answers)
                    {
                        myXmlTextWriter.WriteStartElement("dimensionanswer");
                        myXmlTextWriter.WriteStartElement("displayname", null);
                        myXmlTextWriter.WriteAttributeString("Value", a.DisplayName);
                        myXmlTextWriter.WriteEndElement();
                        myXmlTextWriter.WriteStartElement("floatvalue", null);
                        myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(a.FloatValue));
                        myXmlTextWriter.WriteEndElement();
                        myXmlTextWriter.WriteStartElement("id", null);
                        myXmlTextWriter.WriteAttributeString("Value", a.ID.ToString());
                        myXmlTextWriter.WriteEndElement();
                        myXmlTextWriter.WriteStartElement("visible", null);
                        myXmlTextWriter.WriteAttributeString("Value", a.Visible.ToString());
                        myXmlTextWriter.WriteEndElement();
                        myXmlTextWriter.WriteEndElement();
                    }
                    myXmlTextWriter.WriteEndElement();
                }
                myXmlTextWriter.WriteEndElement();
            }
            myXmlTextWriter.WriteEndElement();
            if (bIncludeFullDescription)
            {
                // Grid positions are written only under full description, column before row for
                // each position, in the list's enumeration order.
                myXmlTextWriter.WriteStartElement("gridpositions");
                foreach (GridPosition pos in gridpositions)
                {
                    myXmlTextWriter.WriteStartElement("gridposition");
                    myXmlTextWriter.WriteStartElement("col", null);
                    myXmlTextWriter.WriteAttributeString("Value", pos.Column.ToString());
                    myXmlTextWriter.WriteEndElement();
                    myXmlTextWriter.WriteStartElement("row", null);
                    myXmlTextWriter.WriteAttributeString("Value", pos.Row.ToString());
                    myXmlTextWriter.WriteEndElement();
                    myXmlTextWriter.WriteEndElement();
                }
                myXmlTextWriter.WriteEndElement();
            }

            // The wrapping section is written only when serializing for a standard and this window
            // has no ParentWindow, and in that case ParentWrapping must be set. Its groups are
            // read directly, not through GetQuestionsToSerialize, so no filtering or sorting
            // applies. No group id is written.
            if (ForStandard && ParentWindow == null)
            {
                myXmlTextWriter.WriteStartElement("wrapping");
                myXmlTextWriter.WriteStartElement("questiongroups");
                foreach (QuestionGroup qg in ParentWrapping.QuestionGroups)
                {
                    myXmlTextWriter.WriteStartElement("questiongroup");
                    myXmlTextWriter.WriteStartElement("name", null);
                    myXmlTextWriter.WriteAttributeString("Value", qg.Name);
                    myXmlTextWriter.WriteEndElement();
                    myXmlTextWriter.WriteStartElement("questions");
                    // Wrapping questions are not gated on bIncludeFullDescription. Display name,
                    // visibility and value elements appear even for stock-unit hashing, and only
                    // the name attributes are dropped in hash mode.
                    foreach (Question q in qg.Questions)
                    {
                        myXmlTextWriter.WriteStartElement("question");
                        myXmlTextWriter.WriteStartElement("id", null);
                        myXmlTextWriter.WriteAttributeString("Value", q.QuestionID.ToString());
                        myXmlTextWriter.WriteEndElement();
                        myXmlTextWriter.WriteStartElement("displayname", null);
                        if (!bForHashCode)
                        {
                            myXmlTextWriter.WriteAttributeString("Value", q.DisplayName);
                        }
                        myXmlTextWriter.WriteEndElement();
                        if (q.AnsweredBy != AnsweredBy.None)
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
                        if (!q.SyncWhenStacking)
                        {
                            myXmlTextWriter.WriteStartElement("syncwhenstacking", null);
                            myXmlTextWriter.WriteAttributeString("Value", q.SyncWhenStacking.ToString());
                            myXmlTextWriter.WriteEndElement();
                        }
                        if (q.StopType != StopTypeEnum.NOSTOP)
                        {
                            myXmlTextWriter.WriteStartElement("stoptype", null);
                            myXmlTextWriter.WriteAttributeString("Value", Convert.ToString((int)q.StopType));
                            myXmlTextWriter.WriteEndElement();
                        }
                        if (q.CurrentAnswer != null)
                        {
                            myXmlTextWriter.WriteStartElement("currentanswerid", null);

                            if(q.CurrentAnswer!= null)
                                  myXmlTextWriter.WriteAttributeString("Value",q.CurrentAnswer.ID.ToString());

                             else
                                  myXmlTextWriter.WriteAttributeString("Value",Guid.Empty.ToString());
                            myXmlTextWriter.WriteEndElement();

                           
                        }

                        // In the wrapping section, answername needs only a current answer; there
                        // is no full-description check.
                        if (q.CurrentAnswer != null)
                        {
                            myXmlTextWriter.WriteStartElement("answername", null);
                            if (!bForHashCode)
                            {
                                myXmlTextWriter.WriteAttributeString("Value", q.CurrentAnswer.DisplayName);
                            }
                            myXmlTextWriter.WriteEndElement();
                        }

                        // Both current-value elements are written for every wrapping question, and
                        // the string value is written even when it is empty.
                        myXmlTextWriter.WriteStartElement("currentfloatvalue", null);
                        myXmlTextWriter.WriteAttributeString("Value", SerParams.FloatToString(q.CurrentFloatValue));
                        myXmlTextWriter.WriteEndElement();
                        myXmlTextWriter.WriteStartElement("currentstringvalue", null);

                        myXmlTextWriter.WriteAttributeString("Value", q.CurrentStringValue);
                        myXmlTextWriter.WriteEndElement();

                        myXmlTextWriter.WriteEndElement();
                    }
                    myXmlTextWriter.WriteEndElement();
                    myXmlTextWriter.WriteEndElement();
                }
                myXmlTextWriter.WriteEndElement();
                myXmlTextWriter.WriteEndElement();
            }
            // Sub-units are written recursively, in list order, each receiving the same
            // ForStandard and SerParams. Every nested window therefore follows the same flag
            // rules, and its own window element nests inside subunits. A null or empty list writes
            // no subunits element.
            if (m_SubUnits != null && m_SubUnits.Count > 0)
            {
                myXmlTextWriter.WriteStartElement("subunits");
                foreach (AWindow subUnit in m_SubUnits)
                {
                    subUnit.GetSerialization(ForStandard, SerParams, myXmlTextWriter);
                }
                myXmlTextWriter.WriteEndElement();
            }

            // The library object adds its own serialization last, while the window element is
            // still open, so anything it writes becomes the final children of window.
            LibraryObject.GetWindowPKSerialization(this, myXmlTextWriter, ForStandard, bForHashCode, SerParams);
            myXmlTextWriter.WriteEndElement();
            WindowClassLibTraceHelper.EndDebugTrace(this);
        }

        #endregion
    }
}
