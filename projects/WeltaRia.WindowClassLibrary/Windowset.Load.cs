/*
 * Reads saved windowset XML back into a Windowset. LoadSerialization restores the set's own
 * settings, dimensions, layout questions, mulls and windows from a windowset element, reusing
 * objects already held when their IDs match and creating the rest. LoadStandardSerialization
 * rebuilds the window list from a standard's XML string. In both, a window comes from the data
 * access by its WID when that access is an IWindowDataAccess; otherwise it is a new Window sharing
 * the set's library object, config and data access. Mulls are read into the set's pool before side
 * lists and windows look them up, so that order matters.
 */
using System;
using System.Xml;
using TormeVex;
using TormeVex.Preferences;
using static WeltaRia.SerializationReader;

namespace WeltaRia
{
    public partial class Windowset
    {
        /// <summary>Reads back a windowset element as GetSerialization writes it, its windows included (the brand's window of each WID where the data access holds them).</summary>
        internal void LoadSerialization(XmlNode node)
        {
            // Stays set for the whole load and is cleared only after the library's setup hook
            // runs, so an exception from any read leaves it set.
            bLoadingWindowset = true;
            // Fields read with their current value as fallback keep it when the reader returns the
            // fallback. Fields with a constant fallback such as false, -1 or 0f take that
            // constant, so a reload does not carry their old values.
            wsid = Int(node, "wsid", wsid);
            ID = Id(node, "id", ID);
            m_gBackendID = Id(node, "BackendID", m_gBackendID);
            // A null from Text leaves the current name, whereas OverriddenStandardName and
            // VisualIndicator below are assigned directly and become null.
            m_sGroupName = Text(node, "wsgroupname") ?? m_sGroupName;
            Name = Text(node, "wsname") ?? Name;
            DisplayName = Text(node, "wsdisplayname") ?? DisplayName;
            SeriesName = Text(node, "seriesname") ?? SeriesName;
            m_iTreeID = Int(node, "treeid", -1);
            NumberWide = Int(node, "numberwide", NumberWide);
            NumberHigh = Int(node, "numberhigh", NumberHigh);
            SourceAssessment = Enum(node, "SourceAssessment", AssessmentOfSource.Undetermined);
            bXOffSetOverRide = Bool(node, "xoffsetoverride", false);
            bYOffSetOverRide = Bool(node, "yoffsetoverride", false);
            bShowStartXInDec = Bool(node, "showstartxindec", false);
            bShowStartYInDec = Bool(node, "showstartyindec", false);
            // Without a gridpositions element the previous positions remain.
            if (node["gridpositions"] != null)
                gridpositions = ReadGridPositions(node);
            eTipToTipType = Enum(node, "tiptotiptype", TipToTipTypes.None);
            bTipToTipMasonryVisible = Bool(node, "tiptotipmasonryvisible", true);
            bTipToTipBrickMouldVisible = Bool(node, "tiptotipbrickmouldvisible", true);
            bTipToTipSashOpeningVisible = Bool(node, "tiptotipsashvisible", false);
            bTipToTipGlassVisible = Bool(node, "tiptotipglassvisible", false);
            bTipToTipInsideJambVisible = Bool(node, "tiptotipinsidejambvisible", false);
            bTipToTipROVisible = Bool(node, "tiptotiprovisible", true);
            bTipToTipScreenVisible = Bool(node, "TipToTipScreenVisible", false);
            bTipToTipGrilleVisible = Bool(node, "TipToTipGrilleVisible", false);
            bTipToTipUpperSashOnlyVisible = Bool(node, "TipToTipUpperSashOnlyVisible", false);
            bTipToTipLowerSashOnlyVisible = Bool(node, "TipToTipLowerSashOnlyVisible", false);
            TipToTipCallSizeVisible = Bool(node, "TipToTipCallSizeVisible", false);
            bOverrideStandard = Bool(node, "overridestandard", false);
            sOverriddenStandardName = Text(node, "OverriddenStandardName");
            facing = Enum(node, "facing", facing);
            FacingAnsweredBy = Enum(node, "facingansweredby", AnsweredBy.Unanswered);
            stacktype = Enum(node, "stackingtype", stacktype);
            CustomMulling = Bool(node, "custommulling", false);
            bAutoCalculateWindowStartY = Bool(node, "autocalculatewindowstarty", true);
            bCustomMullsAdded = Bool(node, "custommullsadded", false);
            IsStandard = Bool(node, "isstandard", false);
            StandardID = Id(node, "standardid", Guid.Empty);
            HideAlignedWithMull = Bool(node, "hidealignedwithmull", false);
            HideCommonFrameMull = Bool(node, "HideCommonFrameMull", false);
            GrowSize = Bool(node, "growsize", GrowSize);
            StartY = Float(node, "starty", 0f);
            StartX = Float(node, "startx", 0f);
            VisualIndicator = Text(node, "visualindicator");
            bCenterStacked = Bool(node, "centerstacked", false);
            FlankerCallSizeAvailability = Enum(node, "FlankerCallSizeAvailability", WeltaRia.FlankerCallSizeAvailability.CanCallSize);

            // Read into the set's existing Dimensions list, while tip-to-tip dimensions below go
            // into a fresh list that replaces the old one.
            foreach (XmlNode d in Items(node, "dimensions", "dimension"))
                ReadDimension(d, Dimensions, AnsweredBy.Unanswered);
            foreach (XmlNode q in Items(node, "layoutquestions", "layoutquestion"))
            {
                // A missing id yields Guid.Empty, so all such questions share the one question
                // with that ID; an unknown ID gets a new question added before ReadQuestion fills
                // it.
                Guid id = Id(q, "id", Guid.Empty);
                Question question = LayoutQuestions.Find(x => x.QuestionID == id);
                if (question == null)
                {
                    question = new Question { QuestionID = id };
                    LayoutQuestions.Add(question);
                }
                ReadQuestion(q, question, AnsweredBy.Unanswered);
            }
            foreach (XmlNode m in Items(node, "mulls", "mull"))
                ReadMull(m, mulls, AnsweredBy.Unanswered);
            // Runs after the mulls loop so that IDs in the side lists resolve to mulls already in
            // the pool.
            LinkMulls(node, "leftmulls", "leftmull", LeftMulls, mulls);
            LinkMulls(node, "rightmulls", "rightmull", RightMulls, mulls);
            DimensionList tipToTip = new DimensionList();
            foreach (XmlNode d in Items(node, "tiptotipdimensions", "dimension"))
                ReadDimension(d, tipToTip, AnsweredBy.Unanswered);
            TipToTipDimensions = tipToTip;

            foreach (XmlNode w in Items(node, "windows", "window"))
            {
                Guid id = Id(w, "id", Guid.Empty);
                AWindow window = null;
                // Linear scan that keeps the last window with a matching ID.
                foreach (AWindow existing in Windows)
                    if (existing.ID == id)
                        window = existing;
                if (window == null)
                {
                    // Without a wid attribute WID 0 is requested; a null or non-AWindow result
                    // falls back to a new Window.
                    window = (DataAccess as Data.IWindowDataAccess)?.GetWindow(Int(w, "wid", 0), this) as AWindow
                        ?? new Window { LibraryObject = LibraryObject, ParadigmPlusAppConfig = ParadigmPlusAppConfig, DataAccess = DataAccess };
                    Windows.Add(window);
                }
                // The parent and the mull pool are in place before the window loads, so its own
                // mull references can resolve against this set's mulls.
                window.ParentWindowset = this;
                ((Window)window).LoadSerialization(w, mulls);
            }
            // The hook sees the fully loaded set while bLoadingWindowset is still true.
            LibraryObject?.RunWindowsetInitialSetup("LoadWindowsetPKSerialization", this, node);
            bLoadingWindowset = false;
        }

        /// <summary>
        /// Reads back a windowsetstandard element as GetStandardSerialization writes it: its windows, each the
        /// brand's window of its WID loaded with its own window standard, at its grid positions; its vertical mulls.
        /// </summary>
        public override string LoadStandardSerialization(string sXML, bool CheckPKUpdate, clsPreferencesList Preferences)
        {
            var document = new XmlDocument();
            document.LoadXml(sXML);
            var dataAccess = DataAccess as Data.IWindowDataAccess;
            // Unlike LoadSerialization, existing windows are dropped and every window is created
            // anew.
            Windows.Clear();
            foreach (XmlNode w in Items(document.DocumentElement, "windows", "window"))
            {
                AWindow window = dataAccess?.GetWindow(Int(w, "wid", 0), this) as AWindow
                    ?? new Window { LibraryObject = LibraryObject, ParadigmPlusAppConfig = ParadigmPlusAppConfig, DataAccess = DataAccess };
                window.ParentWindowset = this;
                Windows.Add(window);
                Guid standardID = Id(w, "standardid", Guid.Empty);
                // The window standard is loaded only with a non-empty ID and an IWindowDataAccess.
                // StandardID and grid positions are assigned either way.
                if (standardID != Guid.Empty && dataAccess != null)
                    window.LoadSerialization(dataAccess.GetWindowStandard(standardID), CheckPKUpdate);
                window.StandardID = standardID;
                window.GridPositions = ReadGridPositions(w);
            }
            foreach (XmlNode m in Items(document.DocumentElement, "mulls", "mull"))
                ReadMull(m, mulls, AnsweredBy.Unanswered).Orientation = MullOrientations.Vertical;
            // The result is always an empty string.
            return string.Empty;
        }

        /// <summary>Points the set's X offset reference at the group's set of the saved ID, once the group's sets are all read.</summary>
        internal void LinkXOffSetRef(XmlNode node)
        {
            Guid id = Id(node, "xoffsetrefid", Guid.Empty);
            // An empty ID, no parent group or no set with that ID in the group all leave the
            // reference null.
            oXOffSetRef = id == Guid.Empty ? null : ParentWindowGroup?.WindowSets.Find(ws => ws.ID == id);
        }

        /// <summary>Points a side's mull list at the mulls of the pool whose IDs the element lists.</summary>
        internal static void LinkMulls(XmlNode node, string list, string item, MullList side, MullList pool)
        {
            // An absent element leaves the side list untouched; a present one, even with no items,
            // clears it first.
            XmlElement e = node[list];
            if (e == null)
                return;
            side.Clear();
            foreach (XmlElement m in e.SelectNodes(item))
            {
                // GetAttribute returns an empty string for a missing Value, and the Guid
                // constructor throws FormatException on that or on malformed text.
                Guid id = new Guid(m.GetAttribute("Value"));
                // An ID not found in the pool gets a placeholder Mull carrying only that ID, so
                // the side list keeps its entry.
                side.Add(pool.Find(x => x.MullID == id) ?? new Mull { MullID = id });
            }
        }
    }
}
