/*
 * Rebuilds a window from its saved element. Plain values go onto the window through the forwarding
 * properties of the Members file, and mulls are linked to the owning set's mull list. Question
 * groups, questions and sub-units are matched by ID to ones already on the window and updated in
 * place; a new one is appended when none matches. Each sub-unit recurses into this method with the
 * same set mulls, after the PK library's setup hook has run for this window.
 */
using System;
using System.Linq;
using System.Xml;
using TormeVex;
using static WeltaRia.SerializationReader;

namespace WeltaRia
{
    public partial class Window
    {
        /// <summary>
        /// Reads back a window element as GetSerialization writes it: its kind, size, place and
        /// flags, its mulls (from the set's mulls), question groups, dimensions, grid positions and sub-units.
        /// </summary>
        internal void LoadSerialization(XmlNode node, MullList setMulls)
        {
            // WID, the IDs, width, height, shape, facing and unit count pass their current value
            // as the fallback; the other reads pass a constant.
            WID = Int(node, "wid", WID);
            m_iProductType = Enum(node, "producttype", ProductTypes.ufNone);
            m_iSeriesID = Int(node, "seriesid", 0);
            m_iSubUnitType = Enum(node, "subunittype", SubUnitTypes.ufNormal);
            m_iBaseProductType = Enum(node, "baseproducttype", ProductTypes.ufNone);
            m_iProductConfiguration = Enum(node, "productconfiguration", ProductConfigurations.ufNull);
            m_iLocation = Enum(node, "windowlocation", WindowLocation.Null);
            m_SubUnitShownSeparate = Bool(node, "subunitshownseparate", false);
            // A null from Text keeps the current sub-unit name. This must run before the next
            // line, whose fallback is the name just set here.
            m_sSubUnitName = Text(node, "subunitname") ?? m_sSubUnitName;
            SubUnitDisplayName = Text(node, "subunitdisplayname") ?? m_sSubUnitName;
            bStickyWidth = Bool(node, "stickywidth", false);
            gID = Id(node, "id", gID);
            gBackendID = Id(node, "BackendID", gBackendID);
            Width = Float(node, "width", Width);
            Height = Float(node, "height", Height);
            // SeqID changes only when a seqid element exists. Its text goes through int.Parse, so
            // non-numeric text throws FormatException after the fields above are already set.
            if (node["seqid"] != null)
                SeqID = int.Parse(node["seqid"].InnerText);
            sLongDescription = Text(node, "longdescription");
            sShortDescription = Text(node, "shortdescription") ?? sShortDescription;
            bWrapUnitSeparately = Bool(node, "wrapunitseparately", false);
            GrilleAppAnsweredBy = Enum(node, "grilleappansweredby", AnsweredBy.None);
            GrillePatternAnsweredBy = Enum(node, "grillepatternansweredby", AnsweredBy.None);
            Custom = Bool(node, "custom", false);
            fStartX = Float(node, "startx", 0f);
            bShowStartXInDec = Bool(node, "showstartxindec", false);
            fStartY = Float(node, "starty", 0f);
            VisualIndicator = Text(node, "visualindicator");
            m_iShape = Enum(node, "windowtype", m_iShape);
            facing = Enum(node, "facing", facing);
            bShowFacing = Bool(node, "showfacing", false);
            IsStandard = Bool(node, "isstandard", false);
            StandardID = Id(node, "standardid", Guid.Empty);
            NumberOfUnits = Int(node, "numberofunits", NumberOfUnits);
            CustomMulling = Bool(node, "custommulling", false);
            CustomUnitType = Text(node, "customunittype");
            sProductLine = Text(node, "productline");
            bAllwaysMirror = Bool(node, "allwaysmirror", false);
            assemblyType = Int(node, "assemblytype", 0);
            ApplyImageQuestionVisible = Bool(node, "ApplyImageQuestionVisible", false);
            // AppliedImage becomes null when the element is missing, while AppliedImagePath falls
            // back to an empty string, its property's initial value.
            AppliedImage = node["AppliedImage"]?.InnerText;
            AppliedImagePath = Text(node, "AppliedImagePath") ?? string.Empty;
            // setMulls comes from the parent set, or is an empty list when the string overload
            // finds no parent set.
            Windowset.LinkMulls(node, "leftmulls", "leftmull", LeftMulls, setMulls);
            Windowset.LinkMulls(node, "rightmulls", "rightmull", RightMulls, setMulls);
            Windowset.LinkMulls(node, "topmulls", "topmull", TopMulls, setMulls);
            Windowset.LinkMulls(node, "bottommulls", "bottommull", BottomMulls, setMulls);

            foreach (XmlNode g in Items(node, "questiongroups", "questiongroup"))
            {
                string name = Text(g, "name");
                Guid groupID = Id(g, "id", Guid.Empty);
                // A saved group matches by ID, and also by name only when the saved group has one.
                // With no match, a group with that ID and name is appended, so repeated loads
                // update rather than duplicate.
                QuestionGroup group = questionGroups.Find(x => x.ID == groupID && (name == null || x.Name == name));
                if (group == null)
                {
                    group = new QuestionGroup { ID = groupID, Name = name };
                    questionGroups.Add(group);
                }
                foreach (XmlNode q in Items(g, "questions", "question"))
                {
                    Guid id = Id(q, "id", Guid.Empty);
                    // Questions are matched by QuestionID within their group, and created when
                    // absent, before ReadQuestion fills them.
                    Question question = group.Questions.Find(x => x.QuestionID == id);
                    if (question == null)
                    {
                        question = new Question { QuestionID = id };
                        group.Questions.Add(question);
                    }
                    ReadQuestion(q, question, AnsweredBy.None);
                }
            }
            if (Dimensions == null)
                Dimensions = new DimensionList();
            foreach (XmlNode d in Items(node, "dimensions", "dimension"))
                ReadDimension(d, Dimensions, AnsweredBy.None);
            // Without a gridpositions element, the current grid positions are kept.
            if (node["gridpositions"] != null)
                GridPositions = ReadGridPositions(node);
            // The library hook runs after this window's values, mulls, questions and dimensions
            // are read and before any sub-unit loads. It is skipped when there is no library
            // object.
            LibraryObject?.RunWindowsetInitialSetup("LoadWindowPKSerialization", this, node);
            // The sub-units saved inside the window (the group's subunits element repeats them): each the
            // window's sub-unit of that ID, else the brand's of its WID through the data access, a plain one without.
            foreach (XmlNode s in Items(node, "subunits", "window"))
            {
                Guid id = Id(s, "id", Guid.Empty);
                AWindow subUnit = SubUnits.Cast<AWindow>().FirstOrDefault(x => x.ID == id);
                if (subUnit == null)
                {
                    // A plain window made here shares this window's library object, configuration
                    // and data access, and joins SubUnits before it loads.
                    subUnit = (DataAccess as Data.IWindowDataAccess)?.GetWindow(Int(s, "wid", 0), ParentWindowset) as AWindow
                        ?? new Window { LibraryObject = LibraryObject, ParadigmPlusAppConfig = ParadigmPlusAppConfig, DataAccess = DataAccess };
                    SubUnits.Add(subUnit);
                }
                // The parent links are set before the recursive load. The cast that follows
                // requires a sub-unit returned by the data access to be a Window.
                subUnit.ParentWindow = this;
                subUnit.ParentWindowset = ParentWindowset;
                ((Window)subUnit).LoadSerialization(s, setMulls);
            }
        }
    }
}
