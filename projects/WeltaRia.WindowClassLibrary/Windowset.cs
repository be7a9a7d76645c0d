/*
 * Changes a window set's vertical mulls and writes the set out as XML. Each SetVerticalMull
 * overload finds the mull with the given ID in vmulls, snapshots it with Clone, edits it and
 * passes the old and new states to the library object. It can repeat the change on the mull
 * GetMirroredMull pairs with that ID, and then refreshes the window wrapping and the parent
 * group's mull window groups. The Facing setter pushes a new facing down to every window in the
 * grid and can swap the two end (flanker) windows, relinking their mulls. The serialization
 * methods build XML in a StringBuilder through an XmlWriter that must be flushed and closed before
 * the text is read.
 */
using WeltaRia;
using System;
using System.Collections.Generic;
using System.Text;
using System.Windows.Forms;
using System.Xml;
using System.Linq;
using System.Runtime.CompilerServices;

using PK = WeltaRia.PKConstants;
using PKDivOpt = WeltaRia.PKConstants.DivisionOption;
using PKFac = WeltaRia.PKConstants.Facing;
using TormeVex;


namespace WeltaRia
{
    public partial class Windowset : AWindowset
    {
        /// <summary>
        /// Gives a vertical mull a plain numeric value. The matching mull takes Value and Width,
        /// loses its list answer and is marked answered by FLOW. The MullType argument is not read;
        /// the mirror takes the source mull's type instead. Only the first mull with a matching ID
        /// is changed, because the loop breaks on it.
        /// </summary>
        public override void SetVerticalMull(Guid MullID, float Value, MullTypes MullType, bool Mirror)
        {
            WindowClassLibTraceHelper.AddDebugTrace(this, "Windowset SetVerticalMull");
            int i = 0;
            Mull mirrormull;
            // Starts as CB so that, if no mull matches MullID, a mirrored mull would be switched
            // to CB.
            MullTypes mirrormulltype = MullTypes.CB;
            foreach (Mull m in this.vmulls)
            {
                if (m.MullID == MullID)
                {
                    // The clone is taken before any edit, so temp holds the old state that
                    // BeforeChangeMullWidth compares against m.
                    Mull temp = (Mull)m.Clone();
                    m.Value = Value;
                    m.Width = Value;
                    // Clearing CurrentAnswer leaves the mull carrying the typed value alone rather
                    // than a selection-list answer.
                    m.CurrentAnswer = null;
                    m.MullValueAnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    m.AnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    if (this.libraryobject != null)
                    {
                        this.libraryobject.BeforeChangeMullWidth(temp, m, this.oParentWindowGroup, this);
                    }
                    // Keeps the source mull's type so the mirror can be given the same type below.
                    mirrormulltype = m.MullType;
                    break;
                }
                else
                {
                    i++;
                }
            }
            if (Mirror)
            {
                // A null result means the mull has no mirrored partner, and the mirror branch does
                // nothing.
                mirrormull = this.GetMirroredMull(MullID);
                if (mirrormull != null)
                {
                    // The type is changed first and reported through BeforeChangeMullType. temp is
                    // then re-cloned so the later width call compares against the state after the
                    // type change, not the original one.
                    Mull temp = (Mull)mirrormull.Clone();
                    mirrormull.MullType = mirrormulltype;
                    if (temp.MullType != mirrormull.MullType && this.libraryobject != null)
                    {
                        this.libraryobject.BeforeChangeMullType(temp, mirrormull, this.oParentWindowGroup, this);
                        temp = (Mull)mirrormull.Clone();
                    }
                    mirrormull.Value = Value;
                    mirrormull.Width = Value;
                    mirrormull.CurrentAnswer = null;
                    mirrormull.AnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    mirrormull.MullValueAnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    // Only the mirror is marked with MullMirrorAnsweredBy, recording that the
                    // mirroring set its value.
                    mirrormull.MullMirrorAnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    if (this.libraryobject != null)
                    {
                        this.libraryobject.BeforeChangeMullWidth(temp, mirrormull, this.oParentWindowGroup, this);
                    }
                }
            }
            // While the set is loading, the wrapping and group recalculation are skipped. Outside
            // loading they run once, after both mulls have changed, so the recalculation sees the
            // final pair.
            if (!this.bLoadingWindowset)
            {
                this.FillWindowsWrap();
                if (this.oParentWindowGroup != null)
                {
                    this.oParentWindowGroup.CalcMullWindowGroups(false);
                }
            }
            WindowClassLibTraceHelper.EndDebugTrace(this);
        }
        /// <summary>
        /// Works like the value overload but sets the mull's CurrentAnswer and leaves Value and
        /// Width untouched. Unlike that overload, the mirror is given the MullType argument rather
        /// than the source mull's type.
        /// </summary>
        public override void SetVerticalMull(Guid MullID, Answer answer, MullTypes MullType, bool Mirror)
        {
            WindowClassLibTraceHelper.AddDebugTrace(this, "Windowset SetVerticalMull");
            int i = 0;
            Mull mirrormull;
            foreach (Mull m in this.vmulls)
            {
                if (m.MullID == MullID)
                {
                    Mull temp = (Mull)m.Clone();

                    m.CurrentAnswer = answer;
                    m.MullValueAnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    m.AnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    if (this.libraryobject != null)
                    {
                        this.libraryobject.BeforeChangeMullWidth(temp, m, this.oParentWindowGroup, this);
                    }
                    break;
                }
                else
                {
                    i++;
                }
            }

            if (Mirror)
            {
                // The mirror gets the same answer object as the source mull, after any type change
                // has been reported.
                mirrormull = this.GetMirroredMull(MullID);
                if (mirrormull != null)
                {
                    Mull temp = (Mull)mirrormull.Clone();

                    mirrormull.MullType = MullType;
                    if (temp.MullType != mirrormull.MullType && this.libraryobject != null)
                    {
                        this.libraryobject.BeforeChangeMullType(temp, mirrormull, this.oParentWindowGroup, this);
                        // Re-cloning after the type change means BeforeChangeMullWidth sees only
                        // the answer change, not the type change again.
                        temp = (Mull)mirrormull.Clone();
                    }
                    mirrormull.CurrentAnswer = answer;
                    mirrormull.MullValueAnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    mirrormull.AnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    mirrormull.MullMirrorAnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    if (this.libraryobject != null)
                    {
                        this.libraryobject.BeforeChangeMullWidth(temp, mirrormull, this.oParentWindowGroup, this);
                    }
                }
            }
            if (!this.bLoadingWindowset)
            {
                this.FillWindowsWrap();
                if (this.oParentWindowGroup != null)
                {
                    this.oParentWindowGroup.CalcMullWindowGroups(false);
                }
            }
            WindowClassLibTraceHelper.EndDebugTrace(this);
        }

        /// <summary>
        /// Changes a mull's type without touching any mirror, then brings the mull's value or
        /// answer in line with the new type. It never checks bLoadingWindowset, so it recalculates
        /// the wrapping and groups even while loading.
        /// </summary>
        [Obsolete("SetVerticalMull(MullID,MullType) has been replaced with SetVerticalMull(MullID,MullType,Mirror)")]
        public override void SetVerticalMull(Guid MullID, MullTypes MullType)
        {
            WindowClassLibTraceHelper.AddDebugTrace(this, "Windowset SetVerticalMull");
            foreach (Mull m in this.vmulls)
            {
                if (m.MullID == MullID)
                {
                    Mull temp = (Mull)m.Clone();

                    m.MullType = MullType;
                    m.AnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    m.MullValueAnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    // Only CB, MID and NEAR_CABINET are brought in line. Other types keep their
                    // value and answer as they are.
                    switch (m.MullType)
                    {
                        case MullTypes.CB:
                        case MullTypes.MID:
                        case MullTypes.NEAR_CABINET:
                            // For a selection list, the current value is kept if a visible answer
                            // of the new type has exactly that FloatValue. Otherwise the first
                            // answer in the list is taken, whatever its type or visibility. An
                            // empty list leaves CurrentAnswer unchanged.
                            if (m.QuestionType == MullQuestionTypes.SELECTIONLIST)
                            {
                                bool bFoundAnswer = false;
                                foreach (MullAnswer answer in m.Answers)
                                {
                                    if (m.Value == answer.FloatValue && answer.mullType == m.MullType && answer.Visible)
                                    {
                                        bFoundAnswer = true;
                                        break;
                                    }
                                }
                                if (!bFoundAnswer)
                                {
                                    if (m.Answers.Count > 0)
                                    {
                                        m.CurrentAnswer = m.Answers[0];
                                    }
                                }
                            }
                            else
                            {
                                // For a free value, anything outside MinValue to MaxValue falls
                                // back to MinValue. For example, with Min 1, Max 4 and Value 5,
                                // the value becomes 1, while 3 stays 3.
                                if (m.Value > m.MaxValue || m.Value < m.MinValue)
                                {
                                    m.Value = m.MinValue;
                                }
                            }
                            break;
                    }
                    if (this.libraryobject != null)
                    {
                        this.libraryobject.BeforeChangeMullType(temp, m, this.oParentWindowGroup, this);
                    }
                    break;
                }
            }
            // Runs unconditionally, after the type change has been reported to the library object.
            this.FillWindowsWrap();
            if (this.oParentWindowGroup != null)
            {
                this.oParentWindowGroup.CalcMullWindowGroups(false);
            }
            WindowClassLibTraceHelper.EndDebugTrace(this);
        }
        /// <summary>
        /// Sets a mull's type and, when Mirror is set, copies the result onto its mirrored mull.
        /// The source-mull pass works out what the mirror should get: an answer (bUseMirrorAnswer
        /// with mirroranswer) or a plain value (mirrorvalue), plus the custom flag. If no mull
        /// matches MullID, these keep their starting values, so a found mirror gets no answer,
        /// value and width -1, and IsCustom false.
        /// </summary>
        public override void SetVerticalMull(Guid MullID, MullTypes MullType, bool Mirror)
        {
            WindowClassLibTraceHelper.AddDebugTrace(this, "Windowset SetVerticalMull");
            int i = 0;
            Mull mirrormull = null;
            Answer mirroranswer = null; 
            // -1 is only the starting value. It is overwritten from the source mull's final Value
            // whenever a mull matches.
            float mirrorvalue = -1.0f;
            bool bUseMirrorAnswer = false;
            bool bUseMirrorCustomValue = false;
            foreach (Mull m in this.vmulls)
            {
                if (m.MullID == MullID)
                {
                    Mull temp = (Mull)m.Clone();
                    
                    m.MullType = MullType;
                    m.AnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    m.MullValueAnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    switch (m.MullType)
                    {
                        // A TB mull becomes a custom value. Its width follows its value and its
                        // list answer is dropped, so the mirror copies the plain value.
                        case MullTypes.TB:
                            {
                                m.IsCustom = true;
                                m.Width = m.Value;
                                m.CurrentAnswer = null;
                                bUseMirrorAnswer = false;
                                mirrorvalue = m.Value;
                                mirroranswer = null;

                                break;
                            }
                        
                        case MullTypes.CB:
                        case MullTypes.MID:
                        case MullTypes.NEAR_CABINET:
                            // For a selection list, the answer is the first visible answer of the
                            // new type whose ID is among the selected mull option's MullValueIDs.
                            // With no selected option, or no such answer, the first answer in the
                            // list is used, and an empty list leaves no answer. Either way the
                            // mirror is told to copy the answer instead of the value.
                            if (m.QuestionType == MullQuestionTypes.SELECTIONLIST)
                            {
                                bool bFoundAnswer = false;
                                foreach (MullAnswer answer in m.Answers)
                                {
                                    if (answer.Visible && answer.mullType == m.MullType)
                                    {
                                        if (m.SelectedMullOption != null)
                                        {
                                            if (m.SelectedMullOption.MullValueIDs.Contains(answer.ID))
                                            {
                                                bFoundAnswer = true;
                                                mirroranswer = answer;
                                                bUseMirrorAnswer = true;
                                                m.CurrentAnswer = mirroranswer;
                                                break;
                                            }   
                                        }
                                    }
                                }
                                if (!bFoundAnswer)
                                {
                                    if (m.Answers.Count > 0)
                                    {
                                        m.CurrentAnswer = m.Answers[0];
                                        mirroranswer = m.Answers[0];
                                        bUseMirrorAnswer = true;
                                    }
                                }
                            }
                            else
                            {
                                // For a free value, an out-of-range value falls back to MinValue,
                                // e.g. Min 1, Max 4, Value 0 gives 1. The mirror then copies that
                                // value.
                                if (m.Value > m.MaxValue || m.Value < m.MinValue)
                                {
                                    m.Value = m.MinValue;
                                    bUseMirrorAnswer = false;
                                    mirrorvalue = m.Value;
                                }
                            }
                            break;
                    }
                    // Read after the switch, so the mirror gets the source mull's final custom
                    // flag, including the one set for TB, and its final value.
                    bUseMirrorCustomValue = m.IsCustom;
                    mirrorvalue = m.Value;
                    if (this.libraryobject != null)
                    {
                        this.libraryobject.BeforeChangeMullType(temp, m, this.oParentWindowGroup, this);
                    }
                    break;
                }
                // The counter advances only for mulls passed over, because the matching one breaks
                // out first.
                i++;
            }
            if (Mirror)
            {
                mirrormull = this.GetMirroredMull(MullID);
                if (mirrormull != null)
                {
                    Mull temp = (Mull)mirrormull.Clone();

                    // Type first, then a fresh snapshot, so the width notification covers only the
                    // value, answer and custom changes below.
                    mirrormull.MullType = MullType;
                    if (temp.MullType != mirrormull.MullType && this.libraryobject != null)
                    {
                        this.libraryobject.BeforeChangeMullType(temp, mirrormull, this.oParentWindowGroup, this);
                        temp = (Mull)mirrormull.Clone();
                    }
                    // Assigned even when null, so a mirror that had a list answer loses it when
                    // the source ends up with a plain value.
                    mirrormull.CurrentAnswer = mirroranswer;
                    // Value and Width are copied only in the plain-value case. With an answer, the
                    // mirror's value is left for that answer to govern.
                    if (!bUseMirrorAnswer)
                    {
                        mirrormull.Value = mirrorvalue;
                        mirrormull.Width = mirrorvalue;
                    }
                    mirrormull.IsCustom = bUseMirrorCustomValue;
                    mirrormull.MullValueAnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    mirrormull.MullMirrorAnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    mirrormull.AnsweredBy = ObjectBaseConstants.AnsweredBy.FLOW;
                    if (this.libraryobject != null)
                    {
                        this.libraryobject.BeforeChangeMullWidth(temp, mirrormull, this.oParentWindowGroup, this);
                    }
                }
            }
            // As in the obsolete overload, this runs whether or not the set is loading.
            this.FillWindowsWrap();
            if (this.oParentWindowGroup != null)
            {
                this.oParentWindowGroup.CalcMullWindowGroups(false);
            }
            WindowClassLibTraceHelper.EndDebugTrace(this);
        }


        /// <summary>
        /// Plain accessors over backing fields. The sealed ones below cannot be overridden by
        /// subclasses of this window set.
        /// </summary>
        public override bool AllowCenterStack
        {
            get
            {
                return this.bAllowCenterStack;
            }
            set
            {
                this.bAllowCenterStack = value;
            }
        }

        public override bool CenterStacked
        {
            get
            {
                return this.bCenterStacked;
            }
            set
            {
                this.bCenterStacked = value;
            }
        }


        public override Range StackRange
        {
            get
            {
                return this.stackrange;
            }
            set
            {
                this.stackrange = value;
            }
        }

        public sealed override bool ShowStartXInDec
        {
            get
            {
                return this.bShowStartXInDec;
            }
            set
            {
                this.bShowStartXInDec = value;
            }
        }

        public sealed override bool ShowStartYInDec
        {
            get
            {
                return this.bShowStartYInDec;
            }
            set
            {
                this.bShowStartYInDec = value;
            }
        }
        
        public override StackingTypes StackingType 
        {
            get
            {
                return this.stacktype;
            }
            set
            {
                this.stacktype = value;
            }
        }

        /// <summary>
        /// Returns true only when the facing actually changes. In that case it goes through the
        /// Facing setter, with its window updates and flanker swap, and records who answered. When
        /// the facing is unchanged, FacingAnsweredBy keeps its old value.
        /// </summary>
        public override bool SetFacingAndFacingAnsweredBy(FacingTypes facingType, ObjectBaseConstants.AnsweredBy answeredBy)
        {
            if (Facing != facingType)
            {
                Facing = facingType;
                FacingAnsweredBy = answeredBy;
                return true;
            }
            return false;
        }

        public override ObjectBaseConstants.AnsweredBy FacingAnsweredBy { get; set; }

        /// <summary>
        /// Setting a different facing stores it, gives every window in the grid the same facing and
        /// may swap the flanker windows. Setting the current facing does nothing but trace.
        /// </summary>
        public override FacingTypes Facing
        {
            get
            {
                return this.facing;
            }
            set
            {
                WindowClassLibTraceHelper.AddDebugTrace(this, "Windowset Facing Set");
                if (value != this.Facing)
                {
                    this.facing = value;
                    foreach (AWindow oWin in this.grid.Windows)
                    {
                        oWin.Facing = value;
                    }

                    // Flankers are swapped unless the app config turns SwapFlankersOnFacingChange
                    // off, or CalculateStartYsVersion is OFF. That version is read from the parent
                    // group when there is one, and from the app config otherwise.
                    bool useFlankers = true;
                    if (m_oSeldaVexAppConfig != null)
                    {
                        useFlankers = m_oSeldaVexAppConfig.SwapFlankersOnFacingChange;
                    }
                    if (oParentWindowGroup != null)
                    {
                        if (oParentWindowGroup.CalculateStartYsVersion == CalculateStartYsVersions.OFF)
                        {
                            useFlankers = false;
                        }
                    }
                    else
                    {
                        if (m_oSeldaVexAppConfig != null && m_oSeldaVexAppConfig.CalculateStartYsVersion == CalculateStartYsVersions.OFF)
                        {
                            useFlankers = false;
                        }
                    }

                    // A set one window wide has no flankers, so NumberWide must exceed 1. Only the
                    // two end windows trade places: [A,B,C] becomes [B], then [B,A], then [C,B,A],
                    // and middle windows keep their order.
                    if (useFlankers && this.NumberWide > 1)
                    {
                        AWindow first;
                        AWindow last;


                        //change the flanker windows
                        last = this.grid.Windows[this.grid.Windows.Count - 1];
                        first = this.grid.Windows[0];
                        this.grid.Windows.Remove(last);
                        this.grid.Windows.Remove(first);
                        this.grid.Windows.Add(first);
                        this.grid.Windows.Insert(0, last);
                        //now fix the mull references
                        if (last.LeftMull != null)
                        {
                            // The window moved to the left end is unhooked from the mull on its
                            // old left. It is then hooked to the set's first mull as its right
                            // mull, or left with no right mull when the set has no mulls.
                            last.LeftMull.RightWindows.Remove(last);
                            
                        }
                        last.LeftMull = null;
                        if (this.mulls.Count > 0)
                        {
                            last.RightMull = this.mulls[0];
                            this.mulls[0].LeftWindows.Add(last);
                        }
                        else
                        {
                            last.RightMull = null;
                        }
                        // The window moved to the right end is unhooked from its old right mull
                        // and hooked to the last mull as its left mull. When there are no mulls,
                        // its LeftMull is left as it was.
                        if (first.RightMull != null)
                        {
                            first.RightMull.LeftWindows.Remove(first);
                        }
                        first.RightMull = null;
                        if (this.mulls.Count > 0)
                        {
                            first.LeftMull = this.mulls[this.mulls.Count - 1];
                            this.mulls[this.mulls.Count - 1].RightWindows.Add(first);
                        }
                    }
                }
                WindowClassLibTraceHelper.EndDebugTrace(this);
            }
        }

        #region SNS/PK General Properties

        #region SnS/Pk gridposition properties
        public sealed override GridPositionList GridPositions
        {
            get
            {
                return this.gridpositions;
            }
            set
            {
                this.gridpositions = value;
            }
        }
        #endregion

        #endregion

        #region SNS/PK Get Serialization methods
        //Serializes into a standard serialization type of structure
        public sealed override string GetStandardSerialization()
        {
            // Writes the set as a windowsetstandard document at version 1. It holds the set's wsid
            // and, for each window, its record ID, its grid positions as column/row pairs and its
            // standard ID. The vertical mulls are added only when MullsDefineStandard is set.
            WindowClassLibTraceHelper.AddDebugTrace(this, "Windowset GetStanardSerialization");
            StringBuilder tempsb = new StringBuilder();
            XmlWriter xtr = XmlWriter.Create(tempsb, XmlSettingHelper.GetSettings());
            xtr.WriteStartElement("windowsetstandard");
            xtr.WriteAttributeString("Version", 1.ToString());

            // Floats are written with the invariant culture, so 1.5 is written as "1.5" whatever
            // the machine's locale.
            System.IFormatProvider ifp = System.Globalization.CultureInfo.InvariantCulture;

            xtr.WriteStartElement("wsid");
            xtr.WriteAttributeString("Value", this.wsid.ToString());
            xtr.WriteEndElement();


            xtr.WriteStartElement("windows");

            foreach (AWindow win in this.Windows)
            {
                xtr.WriteStartElement("window");

                win.WriteRecordID(xtr);

                xtr.WriteStartElement("gridpositions");
                foreach (GridPosition GP in win.GridPositions)
                {
                    xtr.WriteStartElement("gridposition");
                    xtr.WriteStartElement("col");
                    xtr.WriteAttributeString("Value", GP.Column.ToString());
                    xtr.WriteEndElement();
                    xtr.WriteStartElement("row");
                    xtr.WriteAttributeString("Value", GP.Row.ToString());
                    xtr.WriteEndElement();
                    xtr.WriteEndElement();
                }
                xtr.WriteEndElement();
                xtr.WriteStartElement("standardid");
                xtr.WriteAttributeString("Value", win.GetStandardID().ToString());
                xtr.WriteEndElement();

                xtr.WriteEndElement();
            }

            xtr.WriteEndElement();

            if (this.MullsDefineStandard)
            {
                xtr.WriteStartElement("mulls");

                foreach (Mull m in this.vmulls)
                {
                    xtr.WriteStartElement("mull");
                    xtr.WriteStartElement("mullid");
                    xtr.WriteAttributeString("Value", m.MullID.ToString());
                    xtr.WriteEndElement();
                    xtr.WriteStartElement("answeredby");
                    // Enums are stored as their integer values, so reordering these enums would
                    // change what reads back.
                    xtr.WriteAttributeString("Value", Convert.ToString((int)m.AnsweredBy));
                    xtr.WriteEndElement();
                    xtr.WriteStartElement("mullvalueansweredby");
                    xtr.WriteAttributeString("Value", Convert.ToString((int)(m.MullValueAnsweredBy)));
                    xtr.WriteEndElement();
                    xtr.WriteStartElement("mulltypeansweredby");
                    xtr.WriteAttributeString("Value", Convert.ToString((int)(m.MullTypeAnsweredBy)));
                    xtr.WriteEndElement();
                    xtr.WriteStartElement("mulloptionansweredby");
                    xtr.WriteAttributeString("Value", Convert.ToString((int)(m.MullOptionAnsweredBy)));
                    xtr.WriteEndElement();
                    xtr.WriteStartElement("mullmirroransweredby");
                    xtr.WriteAttributeString("Value", Convert.ToString((int)(m.MullMirrorAnsweredBy)));
                    xtr.WriteEndElement();
                    if (!String.IsNullOrEmpty(m.VisualIndicator))
                    {
                        xtr.WriteStartElement("visualindicator");
                        xtr.WriteAttributeString("Value", m.VisualIndicator);
                        xtr.WriteEndElement();
                    }
                    xtr.WriteStartElement("mulltype");
                    xtr.WriteAttributeString("Value", Convert.ToString((int)m.MullType));
                    xtr.WriteEndElement();
                    xtr.WriteStartElement("locked");
                    xtr.WriteAttributeString("Value", m.Locked.ToString());
                    xtr.WriteEndElement();
                    xtr.WriteStartElement("value");
                    xtr.WriteAttributeString("Value", m.Value.ToString(ifp));
                    xtr.WriteEndElement();
                    xtr.WriteStartElement("startx");
                    xtr.WriteAttributeString("Value", m.StartX.ToString(ifp));
                    xtr.WriteEndElement();
                    xtr.WriteStartElement("starty");
                    xtr.WriteAttributeString("Value", m.StartY.ToString(ifp));
                    xtr.WriteEndElement();
                    xtr.WriteStartElement("visualindicator");
                    xtr.WriteAttributeString("Value", m.VisualIndicator);
                    xtr.WriteEndElement();
                    xtr.WriteStartElement("height");
                    xtr.WriteAttributeString("Value", m.Height.ToString(ifp));
                    xtr.WriteEndElement();
                    xtr.WriteStartElement("width");
                    xtr.WriteAttributeString("Value", m.Width.ToString(ifp));
                    xtr.WriteEndElement();
                    // A mull with no current answer writes neither currentanswerid nor answername.
                    if(m.CurrentAnswer != null)
                    {
                        xtr.WriteStartElement("currentanswerid");
                        if (m.CurrentAnswer != null)
                        {
                            xtr.WriteAttributeString("Value", m.CurrentAnswer.ID.ToString());
                        }
                        else
                        {
                            xtr.WriteAttributeString("Value", Guid.Empty.ToString());
                        }
                        xtr.WriteEndElement();
                    }                    
                    if (m.CurrentAnswer != null)
                    {
                        xtr.WriteStartElement("answername");
                        xtr.WriteAttributeString("Value", m.CurrentAnswer.DisplayName);
                        xtr.WriteEndElement();
                    }

                    // The extended mull structure adds the custom-answer flag as 0 or 1, the
                    // custom-value flag, the mull's questions and any selected mull option's ID
                    // and display name.
                    if (this.m_oSeldaVexAppConfig.UseExtendedMullDatabaseStructure)
                        {
                            xtr.WriteStartElement("MullCustomAnswer");
                            xtr.WriteAttributeString("Value", Convert.ToInt32(m.MullCustomAnswer).ToString());
                            xtr.WriteEndElement();
                            xtr.WriteStartElement("customvalue");
                            xtr.WriteAttributeString("Value", m.IsCustom.ToString());
                            xtr.WriteEndElement();
                            xtr.WriteStartElement("xmullquestions");
                            m.GetQuestionSerialization(ref xtr);
                            xtr.WriteEndElement();
                            if (m.SelectedMullOption != null)
                            {
                                xtr.WriteStartElement("selectedmulloption");
                                xtr.WriteAttributeString("ID", m.SelectedMullOption.MullID.ToString());
                                xtr.WriteAttributeString("Name", m.SelectedMullOption.DisplayName);
                                xtr.WriteEndElement();
                            }
                        }
                    xtr.WriteEndElement();
                    
                }
                xtr.WriteEndElement();
            }
            xtr.WriteEndElement();
            // The writer must be flushed and closed before reading the builder, or buffered output
            // would be missing from the returned string.
            xtr.Flush();
            xtr.Close();
            WindowClassLibTraceHelper.EndDebugTrace(this);
            return tempsb.ToString();
        }

        //Wrappers for normal serialization that call the newer serialization with a params header
        public sealed override string GetSerialization(bool forHashCode)
        {
            // Passes no boneyard matching, matching level 0 and no boneyard mulls into the
            // four-argument overload.
            return GetSerialization(forHashCode, false, 0, false);
        }
        public sealed override string GetSerialization(bool forHashCode, bool UseBoneyardMatching, int iMatchingLevel, bool BoneyardIncludeMulls)
        {
            // The params object is filled from forHashCode and from the app config's
            // ResolveADPStockUnitMatching setting.
            PKSerializationParams parameters = new PKSerializationParams();
            parameters.ForHashCode = forHashCode;
            parameters.ResolveADPStockUnitMatching = this.m_oSeldaVexAppConfig.ResolveADPStockUnitMatching;
            return GetSerialization(parameters);
        }

        //This serialization function takes a serialization params object.  Use that for parameters, not the other outdated ones
        public sealed override string GetSerialization(PKSerializationParams SerParams)
        {
            StringBuilder tempsb = new StringBuilder();
            XmlWriter xtr = XmlWriter.Create(tempsb, XmlSettingHelper.GetSettings());
            // The overload that takes the writer produces the XML body. This wrapper only owns the
            // writer and returns the finished text.
            GetSerialization(SerParams, xtr);
            xtr.Flush();
            xtr.Close();
            return tempsb.ToString();
        }
        #endregion
    }

}
