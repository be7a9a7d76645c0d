namespace ZALDETIA.ItemMasterControl
{
    partial class CtrlForecasting
    {
        /// <summary> 
        /// Required designer variable.
        /// </summary>
        private System.ComponentModel.IContainer components = null;

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        /// <param name="disposing">true if managed resources should be disposed; otherwise, false.</param>
        protected override void Dispose(bool disposing)
        {
            if (disposing && (components != null))
            {
                components.Dispose();
            }
            base.Dispose(disposing);
        }

        #region Component Designer generated code

        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            System.Windows.Forms.DataVisualization.Charting.ChartArea chartArea1 = new System.Windows.Forms.DataVisualization.Charting.ChartArea();
            System.Windows.Forms.DataVisualization.Charting.Legend legend1 = new System.Windows.Forms.DataVisualization.Charting.Legend();
            System.Windows.Forms.DataVisualization.Charting.Series series1 = new System.Windows.Forms.DataVisualization.Charting.Series();
            this.groupBoxDateRange = new System.Windows.Forms.GroupBox();
            this.labelTo = new System.Windows.Forms.Label();
            this.labelFrom = new System.Windows.Forms.Label();
            this.dtFrom = new System.Windows.Forms.DateTimePicker();
            this.dtTo = new System.Windows.Forms.DateTimePicker();
            this.tcMain = new System.Windows.Forms.TabControl();
            this.tpNotUsed = new System.Windows.Forms.TabPage();
            this.chk3D = new System.Windows.Forms.CheckBox();
            this.splitContainerMain = new System.Windows.Forms.SplitContainer();
            this.labelChartType = new System.Windows.Forms.Label();
            this.comboBoxChartType = new System.Windows.Forms.ComboBox();
            this.chartNew = new System.Windows.Forms.DataVisualization.Charting.Chart();
            this.groupBoxDateRange.SuspendLayout();
            this.tcMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerMain)).BeginInit();
            this.splitContainerMain.Panel1.SuspendLayout();
            this.splitContainerMain.Panel2.SuspendLayout();
            this.splitContainerMain.SuspendLayout();
            ((System.ComponentModel.ISupportInitialize)(this.chartNew)).BeginInit();
            this.SuspendLayout();
            // 
            // groupBoxDateRange
            // 
            this.groupBoxDateRange.Controls.Add(this.labelTo);
            this.groupBoxDateRange.Controls.Add(this.labelFrom);
            this.groupBoxDateRange.Controls.Add(this.dtFrom);
            this.groupBoxDateRange.Controls.Add(this.dtTo);
            this.groupBoxDateRange.Location = new System.Drawing.Point(4, 3);
            this.groupBoxDateRange.Name = "groupBoxDateRange";
            this.groupBoxDateRange.Size = new System.Drawing.Size(520, 44);
            this.groupBoxDateRange.TabIndex = 12;
            this.groupBoxDateRange.TabStop = false;
            this.groupBoxDateRange.Text = "Date Range";
            // 
            // labelTo
            // 
            this.labelTo.Location = new System.Drawing.Point(264, 20);
            this.labelTo.Name = "labelTo";
            this.labelTo.Size = new System.Drawing.Size(32, 13);
            this.labelTo.TabIndex = 14;
            this.labelTo.Text = "To:";
            // 
            // labelFrom
            // 
            this.labelFrom.Location = new System.Drawing.Point(8, 20);
            this.labelFrom.Name = "labelFrom";
            this.labelFrom.Size = new System.Drawing.Size(40, 13);
            this.labelFrom.TabIndex = 13;
            this.labelFrom.Text = "From:";
            // 
            // dtFrom
            // 
            this.dtFrom.Location = new System.Drawing.Point(52, 16);
            this.dtFrom.Name = "dtFrom";
            this.dtFrom.Size = new System.Drawing.Size(200, 20);
            this.dtFrom.TabIndex = 12;
            this.dtFrom.CloseUp += new System.EventHandler(this.dtFrom_CloseUp);
            this.dtFrom.ValueChanged += new System.EventHandler(this.dtFrom_ValueChanged);
            this.dtFrom.DropDown += new System.EventHandler(this.dtFrom_DropDown);
            // 
            // dtTo
            // 
            this.dtTo.Location = new System.Drawing.Point(308, 16);
            this.dtTo.Name = "dtTo";
            this.dtTo.Size = new System.Drawing.Size(200, 20);
            this.dtTo.TabIndex = 11;
            this.dtTo.CloseUp += new System.EventHandler(this.dtTo_CloseUp);
            this.dtTo.ValueChanged += new System.EventHandler(this.dtTo_ValueChanged);
            this.dtTo.DropDown += new System.EventHandler(this.dtTo_DropDown);
            // 
            // tcMain
            // 
            this.tcMain.Controls.Add(this.tpNotUsed);
            this.tcMain.Dock = System.Windows.Forms.DockStyle.Fill;
            this.tcMain.Location = new System.Drawing.Point(0, 0);
            this.tcMain.Name = "tcMain";
            this.tcMain.SelectedIndex = 0;
            this.tcMain.Size = new System.Drawing.Size(859, 291);
            this.tcMain.TabIndex = 14;
            this.tcMain.SelectedIndexChanged += new System.EventHandler(this.tcMain_SelectedIndexChanged);
            // 
            // tpNotUsed
            // 
            this.tpNotUsed.Location = new System.Drawing.Point(4, 22);
            this.tpNotUsed.Name = "tpNotUsed";
            this.tpNotUsed.Size = new System.Drawing.Size(851, 265);
            this.tpNotUsed.TabIndex = 0;
            this.tpNotUsed.Text = "tabs are dynamically generated";
            this.tpNotUsed.UseVisualStyleBackColor = true;
            // 
            // chk3D
            // 
            this.chk3D.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.chk3D.AutoSize = true;
            this.chk3D.Checked = true;
            this.chk3D.CheckState = System.Windows.Forms.CheckState.Checked;
            this.chk3D.Location = new System.Drawing.Point(747, 261);
            this.chk3D.Name = "chk3D";
            this.chk3D.Size = new System.Drawing.Size(105, 17);
            this.chk3D.TabIndex = 2;
            this.chk3D.Text = "Show 3D display";
            this.chk3D.UseVisualStyleBackColor = true;
            this.chk3D.CheckedChanged += new System.EventHandler(this.graphOptions_Changed);
            // 
            // splitContainerMain
            // 
            this.splitContainerMain.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            this.splitContainerMain.Location = new System.Drawing.Point(0, 53);
            this.splitContainerMain.Name = "splitContainerMain";
            this.splitContainerMain.Orientation = System.Windows.Forms.Orientation.Horizontal;
            // 
            // splitContainerMain.Panel1
            // 
            this.splitContainerMain.Panel1.Controls.Add(this.tcMain);
            // 
            // splitContainerMain.Panel2
            // 
            this.splitContainerMain.Panel2.Controls.Add(this.labelChartType);
            this.splitContainerMain.Panel2.Controls.Add(this.comboBoxChartType);
            this.splitContainerMain.Panel2.Controls.Add(this.chartNew);
            this.splitContainerMain.Panel2.Controls.Add(this.chk3D);
            this.splitContainerMain.Size = new System.Drawing.Size(859, 583);
            this.splitContainerMain.SplitterDistance = 291;
            this.splitContainerMain.TabIndex = 18;
            // 
            // labelChartType
            // 
            this.labelChartType.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.labelChartType.AutoSize = true;
            this.labelChartType.Location = new System.Drawing.Point(511, 264);
            this.labelChartType.Name = "labelChartType";
            this.labelChartType.Size = new System.Drawing.Size(58, 13);
            this.labelChartType.TabIndex = 5;
            this.labelChartType.Text = "Chart type:";
            // 
            // comboBoxChartType
            // 
            this.comboBoxChartType.Anchor = ((System.Windows.Forms.AnchorStyles)((System.Windows.Forms.AnchorStyles.Bottom | System.Windows.Forms.AnchorStyles.Right)));
            this.comboBoxChartType.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList;
            this.comboBoxChartType.FormattingEnabled = true;
            this.comboBoxChartType.Items.AddRange(new object[] {
            "Area",
            "Line",
            "Spline",
            "SplineArea"});
            this.comboBoxChartType.Location = new System.Drawing.Point(575, 261);
            this.comboBoxChartType.Name = "comboBoxChartType";
            this.comboBoxChartType.Size = new System.Drawing.Size(154, 21);
            this.comboBoxChartType.TabIndex = 4;
            this.comboBoxChartType.SelectedIndexChanged += new System.EventHandler(this.comboBoxChartType_SelectedIndexChanged);
            // 
            // chartNew
            // 
            this.chartNew.Anchor = ((System.Windows.Forms.AnchorStyles)((((System.Windows.Forms.AnchorStyles.Top | System.Windows.Forms.AnchorStyles.Bottom) 
            | System.Windows.Forms.AnchorStyles.Left) 
            | System.Windows.Forms.AnchorStyles.Right)));
            chartArea1.Name = "ChartArea1";
            this.chartNew.ChartAreas.Add(chartArea1);
            legend1.Name = "Legend1";
            this.chartNew.Legends.Add(legend1);
            this.chartNew.Location = new System.Drawing.Point(0, 3);
            this.chartNew.Name = "chartNew";
            series1.ChartArea = "ChartArea1";
            series1.Legend = "Legend1";
            series1.Name = "Series1";
            this.chartNew.Series.Add(series1);
            this.chartNew.Size = new System.Drawing.Size(852, 252);
            this.chartNew.TabIndex = 3;
            this.chartNew.Text = "chart1";
            // 
            // CtrlForecasting
            // 
            this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.groupBoxDateRange);
            this.Controls.Add(this.splitContainerMain);
            this.Name = "CtrlForecasting";
            this.Size = new System.Drawing.Size(859, 636);
            this.groupBoxDateRange.ResumeLayout(false);
            this.tcMain.ResumeLayout(false);
            this.splitContainerMain.Panel1.ResumeLayout(false);
            this.splitContainerMain.Panel2.ResumeLayout(false);
            this.splitContainerMain.Panel2.PerformLayout();
            ((System.ComponentModel.ISupportInitialize)(this.splitContainerMain)).EndInit();
            this.splitContainerMain.ResumeLayout(false);
            ((System.ComponentModel.ISupportInitialize)(this.chartNew)).EndInit();
            this.ResumeLayout(false);

        }

        #endregion

        private System.Windows.Forms.GroupBox groupBoxDateRange;
        private System.Windows.Forms.Label labelTo;
        private System.Windows.Forms.DateTimePicker dtTo;
        private System.Windows.Forms.Label labelFrom;
        private System.Windows.Forms.DateTimePicker dtFrom;
        private System.Windows.Forms.TabControl tcMain;
        private System.Windows.Forms.TabPage tpNotUsed;
        private System.Windows.Forms.SplitContainer splitContainerMain;
        private System.Windows.Forms.CheckBox chk3D;
        private System.Windows.Forms.DataVisualization.Charting.Chart chartNew;
        private System.Windows.Forms.Label labelChartType;
        private System.Windows.Forms.ComboBox comboBoxChartType;
    }
}
