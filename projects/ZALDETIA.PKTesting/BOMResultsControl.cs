/*
 * Lets a user view two BOM results from a ResultData side by side and diff them, and provides the
 * parsing, sorting and XML serialization that both this view and BomHelpers' equality checks use.
 * BOM data arrives as byte arrays that Zip.UnZipData turns into XML text, and BomHelpers uses the
 * Multi attributes under LineItemBOMs to decide whether to read it as a MultilevelBomList or as a
 * flat BOMGroupList. Either list is sorted and written as one XML string, so equal content yields
 * equal text. The control writes those strings to temp files for
 * CommonFunctions.DisplayUsingXmlDiff, BomHelpers.RunCompare runs XmlDiff on them itself, and
 * CompareDataBOM compares the strings directly. The group, item, instruction and MBOM item lists
 * each sort with a Name or ID comparer and nest their children's XML with WriteRaw.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Reflection;
using System.Text;
using System.Windows.Forms;
using System.IO;
using System.Xml;
using Microsoft.XmlDiffPatch;

using TormeVex;
using TormeVex.Features;
using PKTestingResources;

namespace ZALDETIA.PKTesting
{
    /// <summary>
    /// The left BOMControl (bomControl1) follows comboBom and the right one (bomControl2) follows
    /// comboCompare, and the compare button sends both selections to an XML diff viewer. LoadData
    /// must run before either combo box changes, because every handler reads oData.
    /// </summary>
    public class BOMResultsControl : UserControl
    {
        //===============================================================================
        // Enums
        //===============================================================================
        private enum BomTypes
        {
            /// <summary>
            /// The enum order fixes the combo box order: Enum.GetValues yields Saved, PK1, PK2, so
            /// Saved is at index 0 and PK1 at index 1, which LoadData relies on.
            /// </summary>
            Saved,
            PK1,
            PK2
        };
        //===============================================================================
        // Instance Variables
        //===============================================================================
        private ResultData oData;
        /// <summary>
        /// Folder of this assembly, set once in the constructor; RunCompare writes its temp files
        /// there.
        /// </summary>
        private string sAppPath;
        private System.Windows.Forms.Panel panel1;
        private System.Windows.Forms.ComboBox comboBom;
        private System.Windows.Forms.Panel panel2;
        private System.Windows.Forms.Label label1;
        private System.Windows.Forms.ComboBox comboCompare;
        private System.Windows.Forms.Button butCompare;
        private System.Windows.Forms.Panel panel3;
        private System.Windows.Forms.Splitter splitter1;
        private System.Windows.Forms.Panel panelLeftBOM;
        private BOMControl bomControl2;
        private BOMControl bomControl1;
        /// <summary>
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.Container components = null;

        //===============================================================================
        // Constructors
        //===============================================================================
        public BOMResultsControl()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();

            // Initialize the variables
            sAppPath = Assembly.GetAssembly(typeof(ZALDETIA.PKTesting.BOMResultsControl)).Location;
            // The folder of this assembly: temp files are created there.
            sAppPath = Path.GetDirectoryName(sAppPath);

            bomControl1.ShowOverride = false;
            bomControl2.ShowOverride = false;
        }

        //===============================================================================
        // Instance Methods
        //===============================================================================
        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            // Child components are released only on explicit disposal, not when this runs from a
            // finalizer.
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }

        public void Clear()
        { }
        //------------------------------------------------------------------------------
        public void LoadData(ResultData data, PkTestingClass oTest)
        {
            // oData is stored first because setting SelectedIndex below raises
            // SelectedIndexChanged, and those handlers read oData.
            oData = data;
            LoadComboBoxes(oTest);
            // Two items means PK2 was removed because ComparePKVersions is false, so the views
            // open as Saved against PK1. With three items only the left view is set, and
            // comboCompare keeps no selection until the user picks one.
            if (this.comboBom.Items.Count == 2)
            {
                comboBom.SelectedIndex = 0;
                comboCompare.SelectedIndex = 1;
            }
            else
            {
                comboBom.SelectedIndex = 0;
            }
        }

        #region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(BOMResultsControl));
            this.panel1 = new System.Windows.Forms.Panel();
            this.butCompare = new System.Windows.Forms.Button();
            this.comboCompare = new System.Windows.Forms.ComboBox();
            this.label1 = new System.Windows.Forms.Label();
            this.comboBom = new System.Windows.Forms.ComboBox();
            this.panel2 = new System.Windows.Forms.Panel();
            this.panel3 = new System.Windows.Forms.Panel();
            this.bomControl2 = new BOMControl();
            this.splitter1 = new System.Windows.Forms.Splitter();
            this.panelLeftBOM = new System.Windows.Forms.Panel();
            this.bomControl1 = new BOMControl();
            this.panel1.SuspendLayout();
            this.panel2.SuspendLayout();
            this.panel3.SuspendLayout();
            this.panelLeftBOM.SuspendLayout();
            this.SuspendLayout();
            // 
            // panel1
            // 
            this.panel1.Controls.Add(this.butCompare);
            this.panel1.Controls.Add(this.comboCompare);
            this.panel1.Controls.Add(this.label1);
            this.panel1.Controls.Add(this.comboBom);
            resources.ApplyResources(this.panel1, "panel1");
            this.panel1.Name = "panel1";
            // 
            // butCompare
            // 
            resources.ApplyResources(this.butCompare, "butCompare");
            this.butCompare.Name = "butCompare";
            this.butCompare.Click += new System.EventHandler(this.butCompare_Click);
            // 
            // comboCompare
            // 
            this.comboCompare.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.comboCompare, "comboCompare");
            this.comboCompare.Name = "comboCompare";
            this.comboCompare.SelectedIndexChanged += new System.EventHandler(this.comboCompare_SelectedIndexChanged);
            // 
            // label1
            // 
            resources.ApplyResources(this.label1, "label1");
            this.label1.Name = "label1";
            // 
            // comboBom
            // 
            this.comboBom.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            resources.ApplyResources(this.comboBom, "comboBom");
            this.comboBom.Name = "comboBom";
            this.comboBom.SelectedIndexChanged += new System.EventHandler(this.comboBom_SelectedIndexChanged);
            // 
            // panel2
            // 
            this.panel2.Controls.Add(this.panel3);
            this.panel2.Controls.Add(this.splitter1);
            this.panel2.Controls.Add(this.panelLeftBOM);
            resources.ApplyResources(this.panel2, "panel2");
            this.panel2.Name = "panel2";
            // 
            // panel3
            // 
            this.panel3.Controls.Add(this.bomControl2);
            resources.ApplyResources(this.panel3, "panel3");
            this.panel3.Name = "panel3";
            // 
            // bomControl2
            // 
            resources.ApplyResources(this.bomControl2, "bomControl2");
            this.bomControl2.Name = "bomControl2";
            // 
            // splitter1
            // 
            resources.ApplyResources(this.splitter1, "splitter1");
            this.splitter1.Name = "splitter1";
            this.splitter1.TabStop = false;
            // 
            // panelLeftBOM
            // 
            this.panelLeftBOM.Controls.Add(this.bomControl1);
            resources.ApplyResources(this.panelLeftBOM, "panelLeftBOM");
            this.panelLeftBOM.Name = "panelLeftBOM";
            // 
            // bomControl1
            // 
            resources.ApplyResources(this.bomControl1, "bomControl1");
            this.bomControl1.Name = "bomControl1";
            // 
            // BOMResultsControl
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.panel2);
            this.Controls.Add(this.panel1);
            this.Name = "BOMResultsControl";
            this.panel1.ResumeLayout(false);
            this.panel2.ResumeLayout(false);
            this.panel3.ResumeLayout(false);
            this.panelLeftBOM.ResumeLayout(false);
            this.ResumeLayout(false);

        }
        #endregion
        //------------------------------------------------------------------------------
        private void LoadComboBoxes(PkTestingClass oTest)
        {
            // Both lists are rebuilt on each load so repeated calls never duplicate items.
            this.comboBom.Items.Clear();
            this.comboCompare.Items.Clear();

            // The items are the boxed enum values themselves, so the handlers can cast
            // SelectedItem straight back to BomTypes.
            foreach (object obj in Enum.GetValues(typeof(BomTypes)))
            {
                this.comboBom.Items.Add(obj);
                this.comboCompare.Items.Add(obj);
            }

            if (!oTest.ComparePKVersions)
            {
                // Remove finds the item because boxed enum values compare equal by value.
                this.comboBom.Items.Remove(BomTypes.PK2);
                this.comboCompare.Items.Remove(BomTypes.PK2);
            }
        }
        //------------------------------------------------------------------------------
        private void comboBom_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Each case shows the matching byte array from oData in the left view, with the same
            // false argument in all three cases.
            switch ((BomTypes)this.comboBom.SelectedItem)
            {
                case BomTypes.Saved:
                    bomControl1.LoadData(oData.BomSavedResult, false);
                    break;

                case BomTypes.PK1:
                    bomControl1.LoadData(oData.BomPKResult1, false);
                    break;

                case BomTypes.PK2:
                    bomControl1.LoadData(oData.BomPKResult2, false);
                    break;
            }
        }
        //------------------------------------------------------------------------------
        private void butCompare_Click(object sender, EventArgs e)
        {
            // Both combos need a selection. Picking the same source on both sides is allowed and
            // compares that source with itself.
            if (this.comboBom.SelectedIndex > -1 && this.comboCompare.SelectedIndex > -1)
            {
                byte[] bom1 = null;
                byte[] bom2 = null;

                // The selection maps to bytes just as in the SelectedIndexChanged handlers. A
                // source without data stays null, and RunCompare then shows a message instead of a
                // diff.
                switch ((BomTypes)this.comboBom.SelectedItem)
                {
                    case BomTypes.Saved:
                        bom1 = oData.BomSavedResult;
                        break;

                    case BomTypes.PK1:
                        bom1 = oData.BomPKResult1;
                        break;

                    case BomTypes.PK2:
                        bom1 = oData.BomPKResult2;
                        break;
                }

                switch ((BomTypes)this.comboCompare.SelectedItem)
                {
                    case BomTypes.Saved:
                        bom2 = oData.BomSavedResult;
                        break;

                    case BomTypes.PK1:
                        bom2 = oData.BomPKResult1;
                        break;

                    case BomTypes.PK2:
                        bom2 = oData.BomPKResult2;
                        break;
                }
                RunCompare(bom1, bom2);
            }
        }
        //------------------------------------------------------------------------------
        private void RunCompare(byte[] bom1, byte[] bom2)
        {
            // Only null arrays stop the diff. Empty arrays still go through and parse into empty
            // lists, which serialize to a bare TopLevel element.
            if (bom1 != null && bom2 != null)
            {
                string bom1S = null;
                string bom2S = null;
                // Each temp file gets a fresh GUID name, so repeated compares never reuse a path.
                // The names have no extension and sit beside the assembly.
                string TempFile = sAppPath + "\\" + Guid.NewGuid().ToString();
                string TempFile2 = sAppPath + "\\" + Guid.NewGuid().ToString();
                string TempDiffFilename = sAppPath + "\\" + Guid.NewGuid().ToString();

                // The format is chosen from bom1 alone, and bom2 is parsed the same way whatever
                // it holds.
                if (BomHelpers.IsMultiLevelBom(bom1))
                {
                    MultilevelBomList alBom1 = BomHelpers.LoadBomList(bom1);
                    MultilevelBomList alBom2 = BomHelpers.LoadBomList(bom2);

                    // Both sides are sorted before serializing so equal content comes out in the
                    // same order, and the diff shows changes in content rather than in ordering.
                    alBom1.Sort();
                    alBom2.Sort();

                    bom1S = GetBomString(alBom1);
                    bom2S = GetBomString(alBom2);
                }
                else
                {
                    BOMGroupList alBom1 = BomHelpers.LoadFlatBomList(bom1);
                    BOMGroupList alBom2 = BomHelpers.LoadFlatBomList(bom2);

                    alBom1.SortMe();
                    alBom2.SortMe();

                    bom1S = GetBomString(alBom1);
                    bom2S = GetBomString(alBom2);
                }

                // Both strings are written to disk for DisplayUsingXmlDiff, which also receives
                // the third path for its diff output.
                WriteFile(TempFile, bom1S);
                WriteFile(TempFile2, bom2S);
                CommonFunctions.DisplayUsingXmlDiff(this.ParentForm.Icon, TempFile, TempFile2, TempDiffFilename);

                // Errors from deletion are swallowed, so a locked or missing temp file raises
                // nothing after the diff has been shown.
                try
                {
                    File.Delete(TempFile);
                    File.Delete(TempFile2);
                }
                catch { }

                // Delete our temp diff output file.
                try
                {
                    File.Delete(TempDiffFilename);
                }
                catch { }
            }
            else
            {
                MessageBox.Show(this, PKTestingResources.Strings.NoBOMInformationForOneOrMoreResults);
            }
        }
        //------------------------------------------------------------------------------
        private string GetBomString(MultilevelBomList alBOM)
        {
            // Unlike BomHelpers.GetBomString, this version always writes the TopLevel wrapper, so
            // an empty list still yields the opening and closing tags on two lines.
            StringBuilder Serialization = new StringBuilder();
            Serialization.Append("<TopLevel>");
            Serialization.Append(System.Environment.NewLine);
            foreach (MultilevelBom oBom in alBOM)
            {
                Serialization.Append(oBom.GetSerialization());
            }
            Serialization.Append("</TopLevel>");
            Serialization.Append(System.Environment.NewLine);
            return Serialization.ToString();
        }
        //------------------------------------------------------------------------------
        private string GetBomString(BOMGroupList alBOM)
        {
            // Same wrapper as the multilevel overload, applied to flat BOM groups.
            StringBuilder Serialization = new StringBuilder();
            Serialization.Append("<TopLevel>");
            Serialization.Append(System.Environment.NewLine);
            foreach (BOMGroup bomGroup in alBOM)
            {
                Serialization.Append(bomGroup.GetSerialization());
            }
            Serialization.Append("</TopLevel>");
            Serialization.Append(System.Environment.NewLine);
            return Serialization.ToString();
        }
        //------------------------------------------------------------------------------
        private void WriteFile(string FileName, string Data)
        {
            // The false argument makes the writer overwrite any existing file instead of appending
            // to it.
            StreamWriter sfile = new StreamWriter(FileName, false);
            sfile.Write(Data);
            sfile.Close();
        }
        //------------------------------------------------------------------------------
        private void comboCompare_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Mirrors the comboBom handler, but for the right-hand view.
            switch ((BomTypes)this.comboCompare.SelectedItem)
            {
                case BomTypes.Saved:
                    bomControl2.LoadData(oData.BomSavedResult, false);
                    break;

                case BomTypes.PK1:
                    bomControl2.LoadData(oData.BomPKResult1, false);
                    break;

                case BomTypes.PK2:
                    bomControl2.LoadData(oData.BomPKResult2, false);
                    break;
            }
        }
    }

    //===============================================================================
    // Public Static Methods
    //===============================================================================
    public static class BomHelpers
    {
        //------------------------------------------------------------------------------
        public static bool CompareDataBOM(byte[] Bom1, byte[] Bom2)
        {
            // Results starts true and turns false only when the two canonical strings differ by
            // ordinal equality. Two null or empty inputs both parse to empty flat lists, serialize
            // to empty strings, and so compare equal.
            bool Results = true;
            if (BomHelpers.IsMultiLevelBom(Bom1))
            {

                MultilevelBomList alBom1 = BomHelpers.LoadBomList(Bom1);
                MultilevelBomList alBom2 = BomHelpers.LoadBomList(Bom2);

                alBom1.Sort();
                alBom2.Sort();

                if (BomHelpers.GetBomString(alBom1) != BomHelpers.GetBomString(alBom2))
                {
                    Results = false;
                }
            }
            else
            {
                BOMGroupList alBom1 = BomHelpers.LoadFlatBomList(Bom1);
                BOMGroupList alBom2 = BomHelpers.LoadFlatBomList(Bom2);

                alBom1.SortMe();
                alBom2.SortMe();

                if (BomHelpers.GetBomString(alBom1) != BomHelpers.GetBomString(alBom2))
                {
                    Results = false;
                }
            }
            return Results;
        }

        //------------------------------------------------------------------------------
        public static bool RunCompare(byte[] bom1, byte[] bom2)
        {
            // Results stays false when either array is null.
            bool Results = false;
            if (bom1 != null && bom2 != null)
            {
                string bom1S = null;
                string bom2S = null;

                string ExecPath = Assembly.GetAssembly(typeof(BomHelpers)).Location;
                // Cutting the assembly path at its last backslash leaves its folder, which is
                // where the temp files go.
                ExecPath = ExecPath.Substring(0, ExecPath.LastIndexOf("\\"));
                string TempFile = ExecPath + "\\" + Guid.NewGuid().ToString();
                string TempFile2 = ExecPath + "\\" + Guid.NewGuid().ToString();

                if (BomHelpers.IsMultiLevelBom(bom1))
                {
                    MultilevelBomList alBom1 = BomHelpers.LoadBomList(bom1);
                    MultilevelBomList alBom2 = BomHelpers.LoadBomList(bom2);

                    alBom1.Sort();
                    alBom2.Sort();

                    bom1S = BomHelpers.GetBomString(alBom1);
                    bom2S = BomHelpers.GetBomString(alBom2);
                }
                else
                {
                    BOMGroupList alBom1 = BomHelpers.LoadFlatBomList(bom1);
                    BOMGroupList alBom2 = BomHelpers.LoadFlatBomList(bom2);

                    alBom1.SortMe();
                    alBom2.SortMe();

                    bom1S = BomHelpers.GetBomString(alBom1);
                    bom2S = BomHelpers.GetBomString(alBom2);
                }

                // GetBomString returns an empty string for an empty list. So both empty gives
                // true, exactly one empty gives false, and only then is XML diffed. For example,
                // if bom1 has no groups and bom2 has one, the result is false and no file is
                // written.
                if (bom1S.Length == 0 && bom2S.Length == 0)
                {
                    // true, Both empty so exit
                    Results = true;
                }

                else if (bom1S.Length == 0 || bom2S.Length == 0)
                {
                    // false, One has boms and one does not so exit
                    Results = false;
                }

                else if (bom1S.Length > 0 && bom2S.Length > 0)
                {
                    // true/false, compare XML
                    CommonFunctions.WriteFile(TempFile, bom1S);
                    // XmlDiff compares files here, so both strings are written to disk first.
                    CommonFunctions.WriteFile(TempFile2, bom2S);

                    // Sibling order and comments are ignored, so two BOMs holding the same
                    // elements in a different order still compare as identical.
                    XmlDiff xmlDiff = new XmlDiff(XmlDiffOptions.IgnoreChildOrder | XmlDiffOptions.IgnoreComments);
                    // Precise selects XmlDiff's full tree comparison rather than its faster walk.
                    xmlDiff.Algorithm = XmlDiffAlgorithm.Precise;
                    // The diffgram goes into a StringBuilder that is never read; only the boolean
                    // that Compare returns is used.
                    XmlWriter diffGramWriter = XmlWriter.Create(new StringBuilder(), XmlSettingHelper.GetSettings());

                    // true indentical
                    Results = xmlDiff.Compare(TempFile, TempFile2, false, diffGramWriter);

                    // Each temp file is removed after Compare returns, checking first that it
                    // still exists.
                    if (File.Exists(TempFile))
                    {
                        File.Delete(TempFile);
                    }

                    if (File.Exists(TempFile2))
                    {
                        File.Delete(TempFile2);
                    }
                }
            }

            return Results;
        }
        //------------------------------------------------------------------------------
        public static string GetBomString(BOMGroupList alBOM)
        {
            StringBuilder Serialization = new StringBuilder();
            // The TopLevel wrapper is written only for a non-empty list. An empty list therefore
            // gives an empty string, which RunCompare's length checks depend on.
            bool Add = alBOM.Count > 0;
            if (Add)
            {
                Serialization.Append("<TopLevel>");
                Serialization.Append(System.Environment.NewLine);
            }

            foreach (BOMGroup bomGroup in alBOM)
            {
                Serialization.Append(bomGroup.GetSerialization());
            }

            if (Add)
            {
                Serialization.Append("</TopLevel>");
                Serialization.Append(System.Environment.NewLine);
            }
            return Serialization.ToString();
        }
        //------------------------------------------------------------------------------
        public static string GetBomString(MultilevelBomList alBOM)
        {
            StringBuilder Serialization = new StringBuilder();
            // Same rule as the flat overload: the TopLevel wrapper is written only when there is
            // at least one BOM.
            bool Add = alBOM.Count > 0;
            if (Add)
            {
                Serialization.Append("<TopLevel>");
                Serialization.Append(System.Environment.NewLine);
            }

            foreach (MultilevelBom oBom in alBOM)
            {
                Serialization.Append(oBom.GetSerialization());
            }

            if (Add)
            {
                Serialization.Append("</TopLevel>");
                Serialization.Append(System.Environment.NewLine);
            }
            return Serialization.ToString();
        }
        //------------------------------------------------------------------------------
        public static bool IsMultiLevelBom(byte[] data)
        {
            // Null or empty data counts as not multilevel, which sends callers to the flat loader.
            bool Results = false;
            if (data != null && data.Length != 0)
            {
                // The bytes become XML text through Zip.UnZipData and are parsed; text that is not
                // well-formed XML makes LoadXml throw.
                string strData = Zip.UnZipData(data);
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(strData);
                XmlNode rootNode = doc.DocumentElement;

                if (rootNode != null)
                {
                    XmlNode nodeBoms = rootNode.SelectSingleNode("LineItemBOMs");
                    if (nodeBoms != null)
                    {
                        // The method returns true as soon as any child of LineItemBOMs has a Multi
                        // value that parses as true. Each child visited must carry a Multi
                        // attribute holding "true" or "false" in any letter case; otherwise the
                        // lookup or Boolean.Parse throws.
                        foreach (XmlNode Node in nodeBoms.ChildNodes)
                        {
                            if (Boolean.Parse(Node.Attributes["Multi"].Value))
                            {
                                Results = true;
                                break;
                            }
                        }
                    }
                }
            }
            return Results;
        }
        //------------------------------------------------------------------------------
        public static BOMGroupList LoadFlatBomList(byte[] data)
        {
            // The result is never null. Missing data, a missing root or a missing LineItemBOMs
            // node each give an empty list.
            BOMGroupList alBom = new BOMGroupList();
            if (data != null && data.Length != 0)
            {
                string strData = Zip.UnZipData(data);
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(strData);
                XmlNode rootNode = doc.DocumentElement;

                if (rootNode != null)
                {
                    XmlNode nodeBoms = rootNode.SelectSingleNode("LineItemBOMs");
                    if (nodeBoms != null)
                    {
                        // Groups from every line item go into one list in document order. Each
                        // line item adds its CommonBOMGroups children first, then the BOMGroups
                        // children of each Windows child; which line item or window a group came
                        // from is not kept.
                        foreach (XmlNode nodeLineItemBOM in nodeBoms.ChildNodes)
                        {
                            XmlNode nodeBOMs = nodeLineItemBOM.SelectSingleNode("CommonBOMGroups");
                            if (nodeBOMs != null)
                            {
                                foreach (XmlNode nodeBOMGroup in nodeBOMs.ChildNodes)
                                {
                                    BOMGroup oBOMGroup = new BOMGroup();
                                    // Each group is parsed again from its own OuterXml through
                                    // BOMGroup.LoadSerialization(string).
                                    oBOMGroup.LoadSerialization(nodeBOMGroup.OuterXml);
                                    alBom.Add(oBOMGroup);
                                }
                            }

                            nodeBOMs = nodeLineItemBOM.SelectSingleNode("Windows");
                            if (nodeBOMs != null)
                            {
                                foreach (XmlNode Node in nodeBOMs.ChildNodes)
                                {
                                    XmlNode nodeBOMGroups = Node.SelectSingleNode("BOMGroups");
                                    if (nodeBOMGroups != null)
                                    {
                                        foreach (XmlNode nodeBOMGroup in nodeBOMGroups.ChildNodes)
                                        {
                                            BOMGroup oBOMGroup = new BOMGroup();
                                            oBOMGroup.LoadSerialization(nodeBOMGroup.OuterXml);
                                            alBom.Add(oBOMGroup);
                                        }
                                    }
                                }
                            }
                        }
                    }
                }
            }
            return alBom;
        }
        //------------------------------------------------------------------------------
        public static MultilevelBomList LoadBomList(byte[] data)
        {
            // strData stays null for null or empty input, which skips parsing and returns an empty
            // list.
            string strData = null;
            MultilevelBomList alMultiBom = new MultilevelBomList();
            if (data != null && data.Length != 0)
            {
                strData = Zip.UnZipData(data);
            }
            if (strData != null)
            {
                XmlDocument doc = new XmlDocument();
                doc.LoadXml(strData);
                XmlNode rootNode = doc.DocumentElement;
                if (rootNode != null)
                {
                    // GroupIndex starts at 1 and rises for every LineItemBOMs child, including
                    // non-multilevel ones that add nothing. For example, with children non-multi
                    // then multi, the multi child's BOMs get index 2.
                    int GroupIndex = 1;
                    int WindowIndex;
                    XmlNode nodes;
                    XmlNode nodeBoms = rootNode.SelectSingleNode("LineItemBOMs");
                    if (nodeBoms != null)
                    {
                        foreach (XmlNode Node in nodeBoms.ChildNodes)
                        {
                            // WindowIndex restarts at 1 for each line item and rises for every
                            // Windows child, even one without a BOMS node, so the second window
                            // always gets 2.
                            WindowIndex = 1;
                            if (Boolean.Parse(Node.Attributes["Multi"].Value))
                            {
                                nodes = Node.SelectSingleNode("CommonBOMS");
                                if (nodes != null)
                                {
                                    // Common BOMs are the grandchildren of CommonBOMS, each loaded
                                    // from its own OuterXml and tagged Common, with no window
                                    // index assigned.
                                    foreach (XmlNode nodeBOMGroups in nodes.ChildNodes)
                                    {
                                        foreach (XmlNode Nde in nodeBOMGroups.ChildNodes)
                                        {
                                            MultilevelBom oBom = new MultilevelBom();
                                            oBom.LoadSerialization(Nde.OuterXml);
                                            oBom.MullWindowGroupIndex = GroupIndex;
                                            oBom.BomLevel = MultilevelBomLevelTypes.Common;
                                            BOMVarianceExceptionHelpers.SetMultilevelBomAssemblyProperties(oBom);
                                            alMultiBom.Add(oBom);
                                        }
                                    }
                                }

                                nodes = Node.SelectSingleNode("Windows");
                                if (nodes != null)
                                {
                                    foreach (XmlNode nodeWin in nodes.ChildNodes)
                                    {
                                        XmlNode nodeBOMs = nodeWin.SelectSingleNode("BOMS");
                                        if (nodeBOMs != null)
                                        {
                                            foreach (XmlNode nodeBOM in nodeBOMs.ChildNodes)
                                            {
                                                MultilevelBom oBom = new MultilevelBom();
                                                // Window BOMs load from the InnerXml of each BOMS
                                                // child, so LoadSerialization receives that child's
                                                // content without its own enclosing element.
                                                oBom.LoadSerialization(nodeBOM.InnerXml);
                                                oBom.MullWindowGroupIndex = GroupIndex;
                                                oBom.BomLevel = MultilevelBomLevelTypes.Window;
                                                oBom.WindowIndex = WindowIndex;
                                                BOMVarianceExceptionHelpers.SetMultilevelBomAssemblyProperties(oBom);
                                                alMultiBom.Add(oBom);
                                            }
                                        }
                                        WindowIndex++;
                                    }
                                }
                            }
                            GroupIndex++;
                        }
                    }
                }
            }
            return alMultiBom;
        }
    }

    public class BOMGroupList : List<BOMGroup>
    {
        //------------------------------------------------------------------------------
        public void SortMe()
        {
            // Sorting is recursive: groups sort by Name, then each group's items sort, and each
            // item in turn sorts its instructions and MBOM items. List.Sort is not stable, so
            // entries with equal keys may end up in either order.
            this.Sort(new BOMGroupComparer());

            foreach (BOMGroup bomGroup in this)
            {
                bomGroup.BomItemList.SortMe();
            }
        }
        //------------------------------------------------------------------------------
        public string GetSerialization()
        {
            StringBuilder resultsXML = new StringBuilder();
            // Each group's XML goes in through WriteRaw, so it is inserted as ready-made markup,
            // neither escaped nor checked by this writer.
            XmlWriter resultsWriter = XmlWriter.Create(resultsXML, XmlSettingHelper.GetSettings());
            resultsWriter.WriteStartElement("BOMGroupList");
            foreach (BOMGroup bomGroup in this)
            {
                resultsWriter.WriteRaw(bomGroup.GetSerialization());
            }

            resultsWriter.WriteEndElement();
            resultsWriter.Flush();
            resultsWriter.Close();

            return resultsXML.ToString();
        }
        //------------------------------------------------------------------------------
        public void LoadSerialization(string sXML)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(sXML);
            // Every child node of the root becomes one BOMGroup and is appended to the existing
            // contents; the root's own name is not checked.
            foreach (XmlNode nodeGroup in doc.DocumentElement.ChildNodes)
            {
                BOMGroup bomGroup = new BOMGroup();
                bomGroup.LoadSerialization(nodeGroup);
                this.Add(bomGroup);
            }
        }
    }

    public class BOMItemList : List<BOMItem>
    {
        //------------------------------------------------------------------------------
        public void SortMe()
        {
            // Items sort by Name, then each item's instruction list and MBOM item list are sorted
            // in place.
            this.Sort(new BOMItemComparer());

            foreach (BOMItem bomItem in this)
            {
                bomItem.bomInstructionList.SortMe();
                bomItem.MBomItemList.SortMe();
            }
        }
        //------------------------------------------------------------------------------
        public string GetSerialization()
        {
            StringBuilder resultsXML = new StringBuilder();
            XmlWriter resultsWriter = XmlWriter.Create(resultsXML, XmlSettingHelper.GetSettings());
            // Each item's XML is nested raw inside a BOMItemList element, in the list's current
            // order.
            resultsWriter.WriteStartElement("BOMItemList");
            foreach (BOMItem bomItem in this)
            {
                resultsWriter.WriteRaw(bomItem.GetSerialization());
            }

            resultsWriter.WriteEndElement();
            resultsWriter.Flush();
            resultsWriter.Close();

            return resultsXML.ToString();
        }
        //------------------------------------------------------------------------------
        public void LoadSerialization(string sXML)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(sXML);
            // Every child node of the root becomes a BOMItem appended to the list; existing
            // entries are kept.
            foreach (XmlNode nodeItem in doc.DocumentElement.ChildNodes)
            {
                BOMItem bomItem = new BOMItem();
                bomItem.LoadSerialization(nodeItem);
                this.Add(bomItem);
            }
        }
    }

    public class BOMInstructionList : List<BOMInstruction>
    {
        //------------------------------------------------------------------------------
        public void SortMe()
        {
            // Instructions sort by Name only, because they have no nested lists.
            this.Sort(new BOMInstructionComparer());
        }
        //------------------------------------------------------------------------------
        public string GetSerialization()
        {
            StringBuilder resultsXML = new StringBuilder();
            XmlWriter resultsWriter = XmlWriter.Create(resultsXML, XmlSettingHelper.GetSettings());
            resultsWriter.WriteStartElement("BOMInstructionList");
            foreach (BOMInstruction bomItem in this)
            {
                resultsWriter.WriteRaw(bomItem.GetSerialization());
            }

            resultsWriter.WriteEndElement();
            resultsWriter.Flush();
            resultsWriter.Close();

            return resultsXML.ToString();
        }
        //------------------------------------------------------------------------------
        public void LoadSerialization(string sXML)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(sXML);
            foreach (XmlNode nodeItem in doc.DocumentElement.ChildNodes)
            {
                BOMInstruction bomInst = new BOMInstruction();
                bomInst.LoadSerialization(nodeItem);
                this.Add(bomInst);
            }
        }
    }

    public class MBOMItemList : List<MBOMItem>
    {
        //------------------------------------------------------------------------------
        public void SortMe()
        {
            // MBOM items sort by ID, not by Name.
            this.Sort(new MBOMItemComparer());
        }
        //------------------------------------------------------------------------------
        public string GetSerialization()
        {
            StringBuilder resultsXML = new StringBuilder();
            XmlWriter resultsWriter = XmlWriter.Create(resultsXML, XmlSettingHelper.GetSettings());
            resultsWriter.WriteStartElement("MBOMItemList");
            foreach (MBOMItem bomItem in this)
            {
                resultsWriter.WriteRaw(bomItem.GetSerialization());
            }

            resultsWriter.WriteEndElement();
            resultsWriter.Flush();
            resultsWriter.Close();

            return resultsXML.ToString();
        }
        //------------------------------------------------------------------------------
        public void LoadSerialization(string sXML)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(sXML);
            foreach (XmlNode nodeItem in doc.DocumentElement.ChildNodes)
            {
                MBOMItem bomInst = new MBOMItem();
                bomInst.LoadSerialization(nodeItem);
                this.Add(bomInst);
            }
        }
    }

    public class BOMItemComparer : IComparer<BOMItem>
    {
        public int Compare(BOMItem x, BOMItem y)
        {
            // string.Compare uses the current culture and puts null before any string, so unnamed
            // items sort first.
            return string.Compare(x.Name, y.Name);
        }
    }

    public class BOMGroupComparer : IComparer<BOMGroup>
    {
        public int Compare(BOMGroup x, BOMGroup y)
        {
            return string.Compare(x.Name, y.Name);
        }
    }

    public class BOMInstructionComparer : IComparer<BOMInstruction>
    {
        public int Compare(BOMInstruction x, BOMInstruction y)
        {
            return string.Compare(x.Name, y.Name);
        }
    }
   
    public class MBOMItemComparer : IComparer<MBOMItem>
    {
        public int Compare(MBOMItem x, MBOMItem y)
        {
            // IDs compare as strings, so "10" sorts before "9".
            return string.Compare(x.ID, y.ID);
        }
    }

    /// <summary>
    /// A named group of BOM items; it serializes to a BOMGroup element with Name and BomItemList
    /// children.
    /// </summary>
    public class BOMGroup
    {
        //===============================================================================
        // Instance Variables
        //===============================================================================
        private string m_sName;
        private BOMItemList m_alBomItemList;

        //-------------------------------------------------------------------------------
        public BOMGroup()
        {
            // The item list exists from construction, so sorting and serializing can use it
            // without a null check unless the setter assigns null.
            m_alBomItemList = new BOMItemList();
        }
        //-------------------------------------------------------------------------------
        public string Name
        {
            get { return m_sName; }
            set { m_sName = value; }
        }
        //-------------------------------------------------------------------------------
        public BOMItemList BomItemList
        {
            get { return m_alBomItemList; }
            set { m_alBomItemList = value; }
        }
        //-------------------------------------------------------------------------------
        public string GetSerialization()
        {
            StringBuilder resultsXML = new StringBuilder();
            XmlWriter resultsWriter = XmlWriter.Create(resultsXML, XmlSettingHelper.GetSettings());
            resultsWriter.WriteStartElement("BOMGroup");
            resultsWriter.WriteStartElement("Name");
            // WriteString escapes characters such as < and &; a null Name leaves the element
            // empty.
            resultsWriter.WriteString(Name);
            resultsWriter.WriteEndElement(); // end Name

            resultsWriter.WriteStartElement("BomItemList");
            // The item list's own XML, already wrapped in BOMItemList, nests inside the
            // BomItemList element.
            resultsWriter.WriteRaw(BomItemList.GetSerialization());
            resultsWriter.WriteEndElement(); // end BomItemList

            resultsWriter.WriteEndElement();
            resultsWriter.Flush();
            resultsWriter.Close();

            return resultsXML.ToString();
        }
        //-------------------------------------------------------------------------------
        public void LoadSerialization(string serialization)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(serialization);
            LoadSerialization(doc.DocumentElement);
        }
        //-------------------------------------------------------------------------------
        public void LoadSerialization(XmlNode node)
        {
            // Name is read from the first attribute of the Name child, not from its text. A Name
            // child with no attributes causes an exception, and a missing Name child leaves the
            // property unchanged.
            XmlNode nodeItems = node.SelectSingleNode("Name");
            if (nodeItems != null)
            {
                this.Name = nodeItems.Attributes[0].Value;
            }

            // Items come from a BomItems child parsed through its OuterXml and are appended to
            // whatever the list already holds.
            nodeItems = node.SelectSingleNode("BomItems");
            if (nodeItems != null)
            {
                m_alBomItemList.LoadSerialization(nodeItems.OuterXml);
            }
        }
    }

    public class BOMItem
    {
        //===============================================================================
        // Instance Variables
        //===============================================================================
        private string m_sName;
        /// <summary>
        /// Value is serialized and loaded like Name but plays no part in sorting.
        /// </summary>
        private string m_sValue;
        private BOMInstructionList m_alBOMInstructionList;
        private MBOMItemList m_alMBOMItemList;

        //-------------------------------------------------------------------------------
        public BOMItem()
        {
            // Both child lists are created up front so SortMe and GetSerialization can walk them
            // directly.
            m_alBOMInstructionList = new BOMInstructionList();
            m_alMBOMItemList = new MBOMItemList();
        }
        //-------------------------------------------------------------------------------
        public string Name
        {
            get { return m_sName; }
            set { m_sName = value; }
        }
        //-------------------------------------------------------------------------------
        public string Value
        {
            get { return m_sValue; }
            set { m_sValue = value; }
        }
        //-------------------------------------------------------------------------------
        public BOMInstructionList bomInstructionList
        {
            get { return this.m_alBOMInstructionList; }
            set { m_alBOMInstructionList = value; }
        }
        //-------------------------------------------------------------------------------
        public MBOMItemList MBomItemList
        {
            get { return m_alMBOMItemList; }
            set { m_alMBOMItemList = value; }
        }
        //-------------------------------------------------------------------------------
        public string GetSerialization()
        {
            StringBuilder resultsXML = new StringBuilder();
            XmlWriter resultsWriter = XmlWriter.Create(resultsXML, XmlSettingHelper.GetSettings());
            // The element order is fixed: Name, Value, BomInstructionList, then MBomItemList. The
            // canonical string comparisons depend on this staying the same.
            resultsWriter.WriteStartElement("BOMItem");
            resultsWriter.WriteStartElement("Name");
            resultsWriter.WriteString(Name);
            resultsWriter.WriteEndElement(); // end Name

            resultsWriter.WriteStartElement("Value");
            resultsWriter.WriteString(Value);
            resultsWriter.WriteEndElement(); // end Value

            resultsWriter.WriteStartElement("BomInstructionList");
            resultsWriter.WriteRaw(bomInstructionList.GetSerialization());
            resultsWriter.WriteEndElement(); // end BomInstructionList

            resultsWriter.WriteStartElement("MBomItemList");
            resultsWriter.WriteRaw(MBomItemList.GetSerialization());
            resultsWriter.WriteEndElement(); // end MBomItemList

            resultsWriter.WriteEndElement();
            resultsWriter.Flush();
            resultsWriter.Close();

            return resultsXML.ToString();
        }
        //-------------------------------------------------------------------------------
        public void LoadSerialization(string serialization)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(serialization);
            LoadSerialization(doc.DocumentElement);
        }
        //-------------------------------------------------------------------------------
        public void LoadSerialization(XmlNode node)
        {
            // Name and Value are each read from the first attribute of their child element, as in
            // BOMGroup.
            XmlNode nodeItems = node.SelectSingleNode("Name");
            if (nodeItems != null)
            {
                this.Name = nodeItems.Attributes[0].Value;
            }

            nodeItems = node.SelectSingleNode("Value");
            if (nodeItems != null)
            {
                Value = nodeItems.Attributes[0].Value;
            }

            // Instructions and MBomItems children fill their lists by appending, and each is
            // parsed again from its OuterXml.
            nodeItems = node.SelectSingleNode("Instructions");
            if (nodeItems != null)
            {
                m_alBOMInstructionList.LoadSerialization(nodeItems.OuterXml);
            }

            nodeItems = node.SelectSingleNode("MBomItems");
            if (nodeItems != null)
            {
                m_alMBOMItemList.LoadSerialization(nodeItems.OuterXml);
            }
        }
    }

    public class BOMInstruction
    {
        //===============================================================================
        // Instance Variables
        //===============================================================================
        private string m_sName;
        private string m_sValue;

        //-------------------------------------------------------------------------------
        public string Name
        {
            get { return m_sName; }
            set { m_sName = value; }
        }
        //-------------------------------------------------------------------------------
        public string Value
        {
            get { return m_sValue; }
            set { m_sValue = value; }
        }
        //-------------------------------------------------------------------------------
        public string GetSerialization()
        {
            StringBuilder resultsXML = new StringBuilder();
            XmlWriter resultsWriter = XmlWriter.Create(resultsXML, XmlSettingHelper.GetSettings());
            // An instruction serializes only its Name and Value, with no nested lists.
            resultsWriter.WriteStartElement("BOMInstruction");
            resultsWriter.WriteStartElement("Name");
            resultsWriter.WriteString(Name);
            resultsWriter.WriteEndElement(); // end Name

            resultsWriter.WriteStartElement("Value");
            resultsWriter.WriteString(Value);
            resultsWriter.WriteEndElement(); // end Value

            resultsWriter.WriteEndElement();
            resultsWriter.Flush();
            resultsWriter.Close();

            return resultsXML.ToString();
        }
        //-------------------------------------------------------------------------------
        public void LoadSerialization(string serialization)
        {
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(serialization);
            LoadSerialization(doc.DocumentElement);
        }
        //-------------------------------------------------------------------------------
        public void LoadSerialization(XmlNode node)
        {
            // A missing Name or Value child leaves that property as it was, which is null on a new
            // instance.
            XmlNode nodeItems = node.SelectSingleNode("Name");
            if (nodeItems != null)
            {
                this.Name = nodeItems.Attributes[0].Value;
            }

            nodeItems = node.SelectSingleNode("Value");
            if (nodeItems != null)
            {
                Value = nodeItems.Attributes[0].Value;
            }
        }
    }
}
