using System;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex;

// Written from their caller (ZALDETIA.SchedulerNET.BaseSchedulesModuleRevised's ReleaseToWIPControl: its Paperwork, Machine and Label Release tabs).
// Shaped as CutListRelease beside them: a Select All box over a checked list, the ticks passed on to the host
// through ItemCheck, SkipAction raised while Select All ticks every row.
namespace ZALDETIA.SchedulerNET
{
    /// <summary>The three lists' common layout and ticks.</summary>
    public class ReleaseListControl : UserControl
    {
        public ItemCheckEventHandler ItemCheck;

        private readonly CheckBox ckxAll = new CheckBox { Text = "Select All", Dock = DockStyle.Top, Name = "ckxAll" };
        private readonly ListView lvItems = new ListView { CheckBoxes = true, Dock = DockStyle.Fill, FullRowSelect = true, MultiSelect = false, View = System.Windows.Forms.View.Details, Name = "lvItems" };

        protected ReleaseListControl(params string[] Columns)
        {
            foreach (string column in Columns)
                lvItems.Columns.Add(column, column == "Qty" ? 60 : 200);
            lvItems.ItemCheck += delegate(object sender, ItemCheckEventArgs e) { if (ItemCheck != null) ItemCheck(sender, e); };
            ckxAll.CheckedChanged += delegate
            {
                SkipAction = true;
                foreach (ListViewItem item in lvItems.Items)
                    item.Checked = ckxAll.Checked;
                SkipAction = false;
            };
            Controls.Add(lvItems);
            Controls.Add(ckxAll);
        }

        public bool SkipAction { get; set; }

        public ListView ListDetail => lvItems;

        /// <summary>One row per item, its texts in column order; rows already there are replaced.</summary>
        protected void Populate(IEnumerable Items, Func<object, string[]> Texts)
        {
            lvItems.BeginUpdate();
            lvItems.Items.Clear();
            foreach (object oItem in Items)
                lvItems.Items.Add(new ListViewItem(Texts(oItem)) { Tag = oItem });
            lvItems.EndUpdate();
        }

        protected List<object> CheckedTags()
        {
            List<object> tags = new List<object>();
            foreach (ListViewItem item in lvItems.Items)
                if (item.Checked)
                    tags.Add(item.Tag);
            return tags;
        }

        protected bool AnyChecked => lvItems.CheckedItems.Count > 0;

        /// <summary>As CutListRelease's CheckAllLabel: the list is enabled only while everything is ticked.</summary>
        protected void MarkAll(bool Checked)
        {
            lvItems.Enabled = Checked;
            ckxAll.Checked = Checked;
        }

        protected static string[] ReportTexts(object Report)
        {
            IActiveReport oReport = (IActiveReport)Report;
            return new string[] { oReport.Name, oReport.PrinterName, oReport.QuantityToPrint.ToString() };
        }
    }

    /// <summary>The paperwork reports a release prints.</summary>
    public class PaperworkRelease : ReleaseListControl
    {
        public event EventHandler ViewPaperwork;
        public event EventHandler PrintPaperwork;

        public PaperworkRelease() : base("Name", "Printer Name", "Qty") { }

        public void Initialize(ArrayList paperworkReports) { Populate(paperworkReports, ReportTexts); }

        public ArrayList GetCheckedPaperwork() { return new ArrayList(CheckedTags()); }

        public bool ReleasePaperwork => AnyChecked;

        public void CheckAllPaperwork(bool checkvalue) { MarkAll(checkvalue); }
    }

    /// <summary>The machines a release writes output files for.</summary>
    public class MachineRelease : ReleaseListControl
    {
        public MachineRelease() : base("Name", "Description") { }

        public void Initialize(List<MachineSchedule> machines)
        {
            Populate(machines, m => new string[] { ((MachineSchedule)m).MachineName, string.Empty });
        }

        public List<MachineSchedule> GetCheckedMachines() { return CheckedTags().ConvertAll(m => (MachineSchedule)m); }

        public bool ReleaseMachine => AnyChecked;

        public void CheckAllMachine(bool checkvalue) { MarkAll(checkvalue); }
    }

    /// <summary>The label reports a release prints.</summary>
    public class LabelRelease : ReleaseListControl
    {
        public event EventHandler ViewPaperwork;
        public event EventHandler PrintPaperwork;

        public LabelRelease() : base("Name", "Printer Name", "Qty") { }

        public void Initialize(ArrayList labelReports) { Populate(labelReports, ReportTexts); }

        public ArrayList GetCheckedLabels() { return new ArrayList(CheckedTags()); }

        public bool ReleaseLabel => AnyChecked;

        public void CheckAllLabel(bool checkvalue) { MarkAll(checkvalue); }
    }
}
