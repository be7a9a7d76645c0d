/*
 * Scan-and-print-label screen built on FormUpdateWorkOrderStatusRevised, which supplies all of its
 * behaviour. This class only sets the form's size and caption, and sets FormFromStatus to
 * adFormScanLabelReport.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;
using ZALDETIA.InventoryManager;

namespace ZALDETIA.SchedulerNET.BarCoding
{
	public class FormScanLabelReportRevised : FormUpdateWorkOrderStatusRevised
	{
		/// <summary>
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;

		public FormScanLabelReportRevised()
		{
			InitializeComponent();
		}

		protected override void Dispose( bool disposing )
		{
			if( disposing )
			{
				if(components != null)
				{
					components.Dispose();
				}
			}
			base.Dispose( disposing );
		}

		private void InitializeComponent()
		{
			this.SuspendLayout();
			// 
			// FormScanLabelReportRevised
			// 
			this.AutoScaleDimensions = new System.Drawing.SizeF(6F, 13F);
			this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
			this.ClientSize = new System.Drawing.Size(785, 544);
			this.FormFromStatus = ZALDETIA.SchedulerNET.FormFrom.adFormScanLabelReport;
			this.Name = "FormScanLabelReportRevised";
			this.Text = "Scan Print Label";
			this.ResumeLayout(false);
		}
	}
}
