using System.Drawing;
using System.ComponentModel;
using System.Windows.Forms;
using ZALDETIA.SchedulerNET;
using ZALDETIA.ApplicationObject;


namespace ZALDETIA.SchedulerNET
{
	/// <summary>
	/// Summary description for CalendarControl.
	/// </summary>
	public class CalendarControl : System.Windows.Forms.UserControl
	{
		
		
		
		
		/// <summary>
		/// Holds the static weekday header; it is the only child control.
		/// </summary>
		private System.Windows.Forms.Label label1;

		/// <summary> 
		/// Required designer variable.
		/// </summary>
		private System.ComponentModel.Container components = null;
		
        /// <summary>
        /// The weekday strip is fixed text set in InitializeComponent; nothing here changes it at
        /// run time, so any relabelling has to be done through the label.
        /// </summary>
        public CalendarControl()
        {
            // This call is required by the Windows.Forms Designer.
            InitializeComponent();
        }

        /// <summary> 
        /// Clean up any resources being used.
        /// </summary>
        protected override void Dispose( bool disposing )
        {
            // Only dispose managed components when called from Dispose(), not from the finalizer,
            // where they may already be gone.
            if( disposing )
            {
                if (components != null) 
                {
                    components.Dispose();
                }
            }
            base.Dispose( disposing );
        }

		#region Component Designer generated code
        /// <summary> 
        /// Required method for Designer support - do not modify 
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            this.label1 = new System.Windows.Forms.Label();
            this.SuspendLayout();
            // 
            // label1
            // 
            this.label1.Location = new System.Drawing.Point(136, 8);
            this.label1.Name = "label1";
            this.label1.Size = new System.Drawing.Size(520, 23);
            this.label1.TabIndex = 0;
            this.label1.Text = "Mon | Tue | Wed | Thur | Fri | Sat | Sun";
            this.label1.TextAlign = System.Drawing.ContentAlignment.MiddleCenter;
            // 
            // CalendarControl
            // 
            this.Controls.AddRange(new System.Windows.Forms.Control[] {
                                                                          this.label1});
            this.Name = "CalendarControl";
            this.Size = new System.Drawing.Size(744, 32);
            this.ResumeLayout(false);

        }
		#endregion
		




	}
}
