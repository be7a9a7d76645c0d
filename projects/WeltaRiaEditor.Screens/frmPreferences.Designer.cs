using System;
using System.ComponentModel;
using System.Windows.Forms;
using System.Drawing;

namespace WeltaRiaEditor
{
    public partial class frmPreferences : System.Windows.Forms.Form
    {
        private System.ComponentModel.IContainer components = null;

        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        void InitializeComponent()
        {
            this.components = new System.ComponentModel.Container();
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(frmPreferences));
            this.butSave = new System.Windows.Forms.Button();
            this.butCancel = new System.Windows.Forms.Button();
            this.buttonEdit = new System.Windows.Forms.Button();
            this.butFilter = new System.Windows.Forms.Button();
            this.tcGroups = new System.Windows.Forms.TabControl();
            this.tpDefault = new System.Windows.Forms.TabPage();
            this.contextStripTabs = new System.Windows.Forms.ContextMenuStrip(this.components);
            this.addTabToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.deleteTabToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.changeNameToolStripMenuItem = new System.Windows.Forms.ToolStripMenuItem();
            this.butQuestions = new System.Windows.Forms.Button();
            this.lstHeaders = new System.Windows.Forms.ListBox();
            this.butAdd = new System.Windows.Forms.Button();
            this.butDelete = new System.Windows.Forms.Button();
            this.groupBox1 = new System.Windows.Forms.GroupBox();
            this.tcGroups.SuspendLayout();
            this.contextStripTabs.SuspendLayout();
            this.groupBox1.SuspendLayout();
            this.SuspendLayout();
            // 
            // butSave
            // 
            resources.ApplyResources(this.butSave, "butSave");
            this.butSave.Name = "butSave";
            this.butSave.Click += new System.EventHandler(this.butSave_Click);
            // 
            // butCancel
            // 
            resources.ApplyResources(this.butCancel, "butCancel");
            this.butCancel.Name = "butCancel";
            this.butCancel.Click += new System.EventHandler(this.butCancel_Click);
            // 
            // buttonEdit
            // 
            resources.ApplyResources(this.buttonEdit, "buttonEdit");
            this.buttonEdit.Name = "buttonEdit";
            this.buttonEdit.Click += new System.EventHandler(this.buttonEdit_Click);
            // 
            // butFilter
            // 
            resources.ApplyResources(this.butFilter, "butFilter");
            this.butFilter.Name = "butFilter";
            this.butFilter.Click += new System.EventHandler(this.butFilter_Click);
            // 
            // tcGroups
            // 
            this.tcGroups.Controls.Add(this.tpDefault);
            resources.ApplyResources(this.tcGroups, "tcGroups");
            this.tcGroups.Name = "tcGroups";
            this.tcGroups.SelectedIndex = 0;
            this.tcGroups.SelectedIndexChanged += new System.EventHandler(this.tcGroups_SelectedIndexChanged);
            this.tcGroups.MouseDown += new System.Windows.Forms.MouseEventHandler(this.tcGroups_MouseDown);
            // 
            // tpDefault
            // 
            resources.ApplyResources(this.tpDefault, "tpDefault");
            this.tpDefault.Name = "tpDefault";
            this.tpDefault.UseVisualStyleBackColor = true;
            // 
            // contextStripTabs
            // 
            this.contextStripTabs.Items.AddRange(new System.Windows.Forms.ToolStripItem[] {
            this.addTabToolStripMenuItem,
            this.deleteTabToolStripMenuItem,
            this.changeNameToolStripMenuItem});
            this.contextStripTabs.Name = "contextStripTabs";
            resources.ApplyResources(this.contextStripTabs, "contextStripTabs");
            // 
            // addTabToolStripMenuItem
            // 
            this.addTabToolStripMenuItem.Name = "addTabToolStripMenuItem";
            resources.ApplyResources(this.addTabToolStripMenuItem, "addTabToolStripMenuItem");
            this.addTabToolStripMenuItem.Click += new System.EventHandler(this.addTabToolStripMenuItem_Click);
            // 
            // deleteTabToolStripMenuItem
            // 
            this.deleteTabToolStripMenuItem.Name = "deleteTabToolStripMenuItem";
            resources.ApplyResources(this.deleteTabToolStripMenuItem, "deleteTabToolStripMenuItem");
            this.deleteTabToolStripMenuItem.Click += new System.EventHandler(this.deleteTabToolStripMenuItem_Click);
            // 
            // changeNameToolStripMenuItem
            // 
            this.changeNameToolStripMenuItem.Name = "changeNameToolStripMenuItem";
            resources.ApplyResources(this.changeNameToolStripMenuItem, "changeNameToolStripMenuItem");
            this.changeNameToolStripMenuItem.Click += new System.EventHandler(this.changeNameToolStripMenuItem_Click);
            // 
            // butQuestions
            // 
            resources.ApplyResources(this.butQuestions, "butQuestions");
            this.butQuestions.Name = "butQuestions";
            this.butQuestions.Click += new System.EventHandler(this.butQuestions_Click);
            // 
            // lstHeaders
            // 
            resources.ApplyResources(this.lstHeaders, "lstHeaders");
            this.lstHeaders.Name = "lstHeaders";
            this.lstHeaders.DoubleClick += new System.EventHandler(this.lstHeaders_DoubleClick);
            // 
            // butAdd
            // 
            resources.ApplyResources(this.butAdd, "butAdd");
            this.butAdd.Name = "butAdd";
            this.butAdd.Click += new System.EventHandler(this.butAdd_Click);
            // 
            // butDelete
            // 
            resources.ApplyResources(this.butDelete, "butDelete");
            this.butDelete.Name = "butDelete";
            this.butDelete.Click += new System.EventHandler(this.butDelete_Click);
            // 
            // groupBox1
            // 
            this.groupBox1.Controls.Add(this.butDelete);
            this.groupBox1.Controls.Add(this.butAdd);
            this.groupBox1.Controls.Add(this.lstHeaders);
            this.groupBox1.Controls.Add(this.butQuestions);
            resources.ApplyResources(this.groupBox1, "groupBox1");
            this.groupBox1.Name = "groupBox1";
            this.groupBox1.TabStop = false;
            // 
            // frmPreferences
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBox1);
            this.Controls.Add(this.tcGroups);
            this.Controls.Add(this.butFilter);
            this.Controls.Add(this.butSave);
            this.Controls.Add(this.buttonEdit);
            this.Controls.Add(this.butCancel);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "frmPreferences";
            this.ShowInTaskbar = false;
            this.tcGroups.ResumeLayout(false);
            this.contextStripTabs.ResumeLayout(false);
            this.groupBox1.ResumeLayout(false);
            this.ResumeLayout(false);

        }

        private System.Windows.Forms.Button butSave;
        private System.Windows.Forms.Button butCancel;
        private System.Windows.Forms.Button buttonEdit;
        private System.Windows.Forms.Button butFilter;
        private System.Windows.Forms.TabControl tcGroups;
        private System.Windows.Forms.TabPage tpDefault;
        private System.Windows.Forms.ContextMenuStrip contextStripTabs;
        private System.Windows.Forms.ToolStripMenuItem addTabToolStripMenuItem;
        private System.Windows.Forms.ToolStripMenuItem deleteTabToolStripMenuItem;
        private System.Windows.Forms.Button butQuestions;
        private System.Windows.Forms.ListBox lstHeaders;
        private System.Windows.Forms.Button butAdd;
        private System.Windows.Forms.Button butDelete;
        private System.Windows.Forms.GroupBox groupBox1;
        private System.Windows.Forms.ToolStripMenuItem changeNameToolStripMenuItem;
    }
}
