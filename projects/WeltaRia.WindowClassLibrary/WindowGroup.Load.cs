using System;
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
        /// access, a plain one without) with its windows. Returns the
        /// load messages: an empty messages node when writeMessagesNode is set.
        /// </summary>
        public string LoadSerialization(XmlDocument oDoc, bool CheckPKUpdate, bool NewLineItemIDs, clsPreferencesList oPrefs, bool writeMessagesNode)
        {
            WindowClassLibTraceHelper.AddDebugTrace(this, "WindowGroup LoadSerialization");
            XmlElement root = oDoc.DocumentElement;
            if (root == null || root.Name != "windowgroup")
                throw new XmlException("The document is not a window group: its root is " + (root == null ? "missing" : root.Name) + ".");

            if (root["ID"] != null)
                ID = new Guid(root["ID"].InnerText);
            if (root["rotationangle"] != null)
                RotationAngle = float.Parse(root["rotationangle"].GetAttribute("value"), System.Globalization.CultureInfo.InvariantCulture);
            ConfiguratorPostProcessData = root["ConfiguratorPostProcessData"]?.InnerText;
            m_eCalculateStartYsVersion = root["CalculateStartYsVersion"] == null ? CalculateStartYsVersions.Actual : (CalculateStartYsVersions)int.Parse(root["CalculateStartYsVersion"].InnerText);
            StartYCalculationsMullGenerationPKManaged = root["StartYCalculationsMullGenerationPKManaged"] != null && bool.Parse(root["StartYCalculationsMullGenerationPKManaged"].InnerText);
            m_eMullingWorkflow = root["MullingWorkflow"] == null ? MullingWorkflows.Standard : (MullingWorkflows)int.Parse(root["MullingWorkflow"].InnerText);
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
                    windowset = DataAccess?.GetWindowSet(Int(node, "wsid", 0)) as AWindowset
                        ?? new Windowset { LibraryObject = LibraryObject, ParadigmPlusAppConfig = ParadigmPlusAppConfig, DataAccess = DataAccess };
                    WindowSets.Add(windowset);
                }
                windowset.ParentWindowGroup = this;
                ((Windowset)windowset).LoadSerialization(node);
            }

            if (NewLineItemIDs)
                ID = Guid.NewGuid();
            CalcMullWindowGroups(false);
            WindowClassLibTraceHelper.EndDebugTrace(this);
            return writeMessagesNode ? "<messages />" : string.Empty;
        }
    }
}
