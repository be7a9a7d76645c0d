/*
 * Rebuilds a window group from the XML its serializer writes, with a root that must be named
 * windowgroup. Group settings are read first, then the group's mulls and dimensions, then each
 * window set, which is found by ID or created and added. A second pass over the sets runs
 * LinkXOffSetRef. The mulled groups are then recomputed and matched to the saved windowgrouping
 * nodes by their first window's ID, so the windows must already be loaded.
 */
using System;
using System.Linq;
using System.Xml;
using TormeVex;
using TormeVex.Preferences;
using static WeltaRia.SerializationReader;

namespace WeltaRia
{
    public partial class WindowGroup
    {
        /// <summary>
        /// Reads back what GetSerialization writes: the group's settings, mulls and dimensions, then
        /// each window set (the group's set of that ID, else the brand's of its WSID through the data
        /// access, a plain one without) with its windows, then each mulled group's wrapping answers. Returns the
        /// load messages: an empty messages node when writeMessagesNode is set.
        /// </summary>
        public string LoadSerialization(XmlDocument oDoc, bool CheckPKUpdate, bool NewLineItemIDs, clsPreferencesList oPrefs, bool writeMessagesNode)
        {
            // EndDebugTrace below is reached only on success, so an exception while reading leaves
            // this trace open.
            WindowClassLibTraceHelper.AddDebugTrace(this, "WindowGroup LoadSerialization");
            XmlElement root = oDoc.DocumentElement;
            // Any other root, or an empty document, is refused before any field is changed.
            if (root == null || root.Name != "windowgroup")
                throw new XmlException("The document is not a window group: its root is " + (root == null ? "missing" : root.Name) + ".");

            // The ID is replaced only when the element exists, and text that is not a GUID makes
            // the Guid constructor throw.
            if (root["ID"] != null)
                ID = new Guid(root["ID"].InnerText);
            if (root["rotationangle"] != null)
                RotationAngle = float.Parse(root["rotationangle"].GetAttribute("value"), System.Globalization.CultureInfo.InvariantCulture);
            ConfiguratorPostProcessData = root["ConfiguratorPostProcessData"]?.InnerText;
            // A missing element falls back to Actual, and MullingWorkflow below falls back to
            // Standard. A present one is parsed as an int and cast, and a C# enum cast also
            // accepts numbers that name no member.
            m_eCalculateStartYsVersion = root["CalculateStartYsVersion"] == null ? CalculateStartYsVersions.Actual : (CalculateStartYsVersions)int.Parse(root["CalculateStartYsVersion"].InnerText);
            StartYCalculationsMullGenerationPKManaged = root["StartYCalculationsMullGenerationPKManaged"] != null && bool.Parse(root["StartYCalculationsMullGenerationPKManaged"].InnerText);
            m_eMullingWorkflow = root["MullingWorkflow"] == null ? MullingWorkflows.Standard : (MullingWorkflows)int.Parse(root["MullingWorkflow"].InnerText);
            // Only the text 0 turns this off. A missing element, 1 or any other text leaves it
            // true.
            ShowWindowSetDimensionsFirstOnUXConfigurator = root["ShowWindowSetDimensionsFirstOnUXConfigurator"] == null || root["ShowWindowSetDimensionsFirstOnUXConfigurator"].InnerText != "0";

            foreach (XmlNode node in Items(root, "mulls", "mull"))
                ReadMull(node, mulls, AnsweredBy.NotAnswered);
            m_bGrowSize = Bool(root, "growsize", true);
            eTipToTipType = Enum(root, "tiptotiptype", TipToTipTypes.NotSet);
            bTipToTipMasonryVisible = Bool(root, "tiptotipmasonryvisible", true);
            bTipToTipBrickMouldVisible = Bool(root, "tiptotipbrickmouldvisible", true);
            bTipToTipSashOpeningVisible = Bool(root, "tiptotipsashvisible", false);
            bTipToTipGlassVisible = Bool(root, "tiptotipglassvisible", false);
            bTipToTipInsideJambVisible = Bool(root, "tiptotipinsidejambvisible", false);
            bTipToTipROVisible = Bool(root, "tiptotiprovisible", true);
            bTipToTipScreenVisible = Bool(root, "TipToTipScreenVisible", false);
            bTipToTipGrilleVisible = Bool(root, "TipToTipGrilleVisible", false);
            bTipToTipUpperSashOnlyVisible = Bool(root, "TipToTipUpperSashOnlyVisible", false);
            bTipToTipLowerSashOnlyVisible = Bool(root, "TipToTipLowerSashOnlyVisible", false);
            TipToTipCallSizeVisible = Bool(root, "TipToTipCallSizeVisible", false);
            // Tip-to-tip dimensions are collected in a fresh list and converted, so the field is
            // replaced rather than added to. Ordinary dimensions go straight into Dimensions.
            DimensionList tipToTip = new DimensionList();
            foreach (XmlNode node in Items(root, "tiptotipdimensions", "dimension"))
                ReadDimension(node, tipToTip, AnsweredBy.NotAnswered);
            m_oTipToTipDimensions = Windowset.ToArrayList(tipToTip);
            foreach (XmlNode node in Items(root, "dimensions", "dimension"))
                ReadDimension(node, Dimensions, AnsweredBy.NotAnswered);

            foreach (XmlNode node in Items(root, "windowsets", "windowset"))
            {
                Guid id = Id(node, "id", Guid.Empty);
                AWindowset windowset = WindowSets.Find(ws => ws.ID == id);
                if (windowset == null)
                {
                    // A plain Windowset sharing the group's library object, config and data access
                    // is made in two cases: when there is no data access, or when the data access
                    // returns something that is not an AWindowset.
                    windowset = DataAccess?.GetWindowSet(Int(node, "wsid", 0)) as AWindowset
                        ?? new Windowset { LibraryObject = LibraryObject, ParadigmPlusAppConfig = ParadigmPlusAppConfig, DataAccess = DataAccess };
                    WindowSets.Add(windowset);
                }
                // The parent is set before the set reads its own node, and the cast requires every
                // set here to be a Windowset.
                windowset.ParentWindowGroup = this;
                ((Windowset)windowset).LoadSerialization(node);
            }
            // In this second pass every saved set is already in WindowSets, whatever its order in
            // the document. An ID that finds no Windowset is skipped.
            foreach (XmlNode node in Items(root, "windowsets", "windowset"))
                (WindowSets.Find(ws => ws.ID == Id(node, "id", Guid.Empty)) as Windowset)?.LinkXOffSetRef(node);

            // A copy gets a fresh group ID after the saved one was read, so the saved ID does not
            // survive.
            if (NewLineItemIDs)
                ID = Guid.NewGuid();
            // Mulled groups are recomputed from the loaded windows, and the saved groupings only
            // add data to them.
            CalcMullWindowGroups(false);
            // The mulled groups as saved (windowgroupings, where the save wrote them): each one's ID, its common's
            // group name, product code, descriptions and special order flags, and wrapping answers, on the group now
            // made of the same windows.
            if (root["windowgroupings"] != null)
                mullWindowGroups.RemoveAll(g => !Items(root, "windowgroupings", "windowgrouping").Cast<XmlNode>().Any(node => g.Windows.Count > 0 && g.Windows[0].ID == FirstWindowID(node)));
            // Each saved grouping is paired with the rebuilt group whose first window has the same
            // ID. A grouping with no match is passed over.
            foreach (XmlNode node in Items(root, "windowgroupings", "windowgrouping"))
            {
                AMullWindowGroup unit = mullWindowGroups.Find(g => g.Windows.Count > 0 && g.Windows[0].ID == FirstWindowID(node));
                if (unit == null)
                    continue;
                // With NewLineItemIDs (a copy) the unit keeps its new ID: the saved one is its source's line item ID.
                unit.ID = NewLineItemIDs ? unit.ID : Id(node, "id", unit.ID);
                if (unit.CommonDLL != null)
                {
                    // A saved field replaces the current one only when present, so a missing
                    // element keeps what the common held.
                    unit.CommonDLL.GroupName = Text(node, "groupname") ?? unit.CommonDLL.GroupName;
                    unit.CommonDLL.ProductCode = Text(node, "productcode") ?? unit.CommonDLL.ProductCode;
                    unit.CommonDLL.ShortDescription = Text(node, "shortdescription") ?? unit.CommonDLL.ShortDescription;
                    unit.CommonDLL.LongDescription = Text(node, "longdescription") ?? unit.CommonDLL.LongDescription;
                    unit.CommonDLL.CustomProcess = Bool(node, "customprocess", unit.CommonDLL.CustomProcess);
                    unit.CommonDLL.UserSelectedCustomProcess = Bool(node, "userselectedcustomprocess", unit.CommonDLL.UserSelectedCustomProcess);
                }
                foreach (XmlNode groupNode in Items(node, "questiongroups", "questiongroup"))
                {
                    // When the wrapping or its group with that ID is missing, the loop runs over
                    // an empty node list, so group is never dereferenced while null.
                    QuestionGroup group = unit.WrappingDLL?.QuestionGroups.Find(g => g.ID == Id(groupNode, "id", Guid.Empty));
                    foreach (XmlNode questionNode in group == null ? new XmlDocument().ChildNodes : Items(groupNode, "questions", "question"))
                    {
                        // Saved questions whose ID the group no longer has are ignored.
                        Question question = group.Questions.Find(q => q.QuestionID == Id(questionNode, "id", Guid.Empty));
                        if (question != null)
                            ReadQuestion(questionNode, question, AnsweredBy.ABY_BOTH_STACK_W_FIRST);
                    }
                }
            }
            // The library hook runs last, after all sets and mulled groups are loaded, and
            // receives the whole root.
            LibraryObject?.RunWindowsetInitialSetup("LoadWindowGroupPKSerialization", this, root);
            WindowClassLibTraceHelper.EndDebugTrace(this);
            return writeMessagesNode ? "<messages />" : string.Empty;
        }

        /// <summary>The ID of a saved mulled group's first window.</summary>
        private static Guid FirstWindowID(XmlNode grouping)
        {
            // A grouping with no windows yields Guid.Empty.
            XmlNode first = Items(grouping, "windows", "window").Cast<XmlNode>().FirstOrDefault();
            return first == null ? Guid.Empty : Id(first, "id", Guid.Empty);
        }
    }
}
