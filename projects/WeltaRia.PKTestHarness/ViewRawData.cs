/*
 * Shows a string in a single rich text box. Initialize replaces the box's text, and Data reads
 * back whatever the box holds at that moment.
 */
using System.ComponentModel;
using System.Drawing;
using System.Windows.Forms;

namespace WeltaRia.PKTestHarness
{
    public class ViewRawData : UserControl
    {
        private RichTextBox richTextBox1;

        private Container components;

        public ViewRawData()
        {
            InitializeComponent();
        }

        public void Initialize(string data)
        {
            // Assigning Text replaces any earlier content rather than appending to it.
            richTextBox1.Text = data;
        }

        public string Data
        {
            get { return richTextBox1.Text; }
        }

        #region Component Designer generated code
        /// <summary>
        /// Required method for Designer support - do not modify
        /// the contents of this method with the code editor.
        /// </summary>
        private void InitializeComponent()
        {
            var resources = new System.ComponentModel.ComponentResourceManager(typeof(ViewRawData));
            this.richTextBox1 = new System.Windows.Forms.RichTextBox();
            this.SuspendLayout();
            // 
            // richTextBox1
            // 
            resources.ApplyResources(this.richTextBox1, "richTextBox1");
            this.richTextBox1.Name = "richTextBox1";
            // 
            // ViewRawData
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.richTextBox1);
            this.Name = "ViewRawData";
            this.ResumeLayout(false);

        }
        #endregion

        /// <summary>
        /// Disposes the components container only during explicit disposal, not when called from a
        /// finalizer.
        /// </summary>
        protected override void Dispose(bool disposing)
        {
            if (disposing)
            {
                if (components != null)
                {
                    components.Dispose();
                }
            }
            base.Dispose(disposing);
        }
    }
}
