/*
 * Shows a dialog that lists discounts and pricing modifiers in two categories of a property
 * control, adding only entries flagged visible. The constructor does all the work: it wires F1
 * help, fills each category, then calls UpdateMe. Discount labels get a percentage of the list
 * price appended, built by GetDiscountAmount. The OK button closes the dialog with
 * DialogResult.OK.
 */
#region Using directives

using System;
using System.Windows.Forms;
using System.Drawing;
using System.ComponentModel;

using System.Resources;

using WeltaRia.PKTestHarness.Resources;
using TormeVex.ErrorHandling;
using ZALDETIA.Controls.PropControl;
using TormeVex.NameValue;
#endregion

namespace WeltaRia.PKTestHarness
{
	public class FormDiscount : System.Windows.Forms.Form
	{
		private const string HELP_FILE_NAME = "BrabeRen.chm";
		private const string HELP_FILE_TOPIC = "BrabeRen/Intro_to_BrabeRen/Introduction_to_BrabeRen.htm";

        private ZALDETIA.Controls.PropControl.PropControl propControl1;
		private System.Windows.Forms.Button btnOK;
		private System.Windows.Forms.HelpProvider hpHelpProvider = null;
		public FormDiscount(clsNameValueVisibleList oalDiscounts, clsNameValueVisibleList oalPriceModifiers, double ListPrice)
		{
			InitializeComponent();
			hpHelpProvider = new HelpProvider();
			// The caption help button appears only because InitializeComponent turns off the
			// minimize and maximize boxes.
			this.HelpButton = true;
			hpHelpProvider.HelpNamespace = HELP_FILE_NAME;
			hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
			hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
			hpHelpProvider.SetShowHelp(this, true);
            Guid gDiscount = this.propControl1.AddCategory(Strings.DiscountsHeading);
			foreach(clsNameValueVisible oDisc in oalDiscounts)
			{
				if(oDisc.Visible)
				{
					
                    // Double.Parse uses the current culture and throws if a visible discount's
                    // Value is not numeric.
                    PropAttributeItem oTmp = new PropAttributeItem(
						oDisc.DisplayName + GetDiscountAmount(ListPrice, Double.Parse(oDisc.Value)),
						oDisc.Value);
                    oTmp.Type = PropAttributeType.Normal;					
					this.propControl1.AddCategoryAttribute(gDiscount, ref oTmp);					
				}
			}

            Guid gMods = this.propControl1.AddCategory(Strings.PricingModifiersHeading);
			foreach(clsNameValueVisible oMod in oalPriceModifiers)
			{
				if(oMod.Visible)
				{					
                    PropAttributeItem oTmp = new PropAttributeItem(oMod.DisplayName, oMod.Value);
					oTmp.Type = PropAttributeType.Normal;
					this.propControl1.AddCategoryAttribute(gMods, ref oTmp);
				}
			}
			propControl1.UpdateMe();

		}

		/// <summary>
		/// Clean up any resources being used.
		/// </summary>
		protected override void Dispose( bool disposing )
		{				
			base.Dispose(disposing);
		}

		/// <summary>
		/// Returns the discount as a percentage of the list price, rounded to two places; for
		/// example, a list price of 200 and a discount of 25 give " ( 12.5% ) ".
		/// </summary>
		private string GetDiscountAmount(double ListPrice, double DiscountAmt)
		{
			string strReturn = "";
			// A zero or negative input returns an empty label suffix, which also avoids dividing
			// by a zero list price.
			if((DiscountAmt > 0) && (ListPrice > 0))
			{
				double dblPercent = (DiscountAmt / ListPrice) * 100;
				strReturn = " ( " + Math.Round(dblPercent,2).ToString() + "% ) ";
			}
			return strReturn;
		}

		#region Windows Form Designer generated code
		/// <summary>
		/// Required method for Designer support - do not modify
		/// the contents of this method with the code editor.
		/// </summary>
		private void InitializeComponent()
		{
            System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormDiscount));
            this.propControl1 = new ZALDETIA.Controls.PropControl.PropControl();
            this.btnOK = new System.Windows.Forms.Button();
            this.SuspendLayout();
            // 
            // propControl1
            // 
            resources.ApplyResources(this.propControl1, "propControl1");
            this.propControl1.AutoAdvanceToAnyProperty = false;
            this.propControl1.BackColor = System.Drawing.SystemColors.ControlLightLight;
            this.propControl1.EnableAutoAdvance = false;
            this.propControl1.GoToNextControlOnEnter = false;
            this.propControl1.HelpDisabled = false;
            this.propControl1.HideSelection = true;
            this.propControl1.Name = "propControl1";
            this.propControl1.SelectedID = new System.Guid("00000000-0000-0000-0000-000000000000");
            // 
            // btnOK
            // 
            resources.ApplyResources(this.btnOK, "btnOK");
            this.btnOK.DialogResult = System.Windows.Forms.DialogResult.OK;
            this.btnOK.Name = "btnOK";
            this.AcceptButton = this.btnOK;
            // 
            // FormDiscount
            // 
            resources.ApplyResources(this, "$this");
            this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
            this.Controls.Add(this.btnOK);
            this.Controls.Add(this.propControl1);
            this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.SizableToolWindow;
            this.MaximizeBox = false;
            this.MinimizeBox = false;
            this.Name = "FormDiscount";
            this.ResumeLayout(false);

		}
		#endregion
	}
}
