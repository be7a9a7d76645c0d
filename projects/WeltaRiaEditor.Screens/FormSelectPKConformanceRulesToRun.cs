/*
 * Shows the production conformance rules in a checklist and opens the run form for the ticked
 * rules against one brand or all brands. Initialize must be called before the form is shown,
 * because the Load handler reads the stored app object to fill the rule list and the brand list.
 * Load shows the brand toolbar only when brands apply and more than one brand is loaded.
 * btnRun_Click then takes either the single loaded brand or the combo selection.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Drawing.Imaging;

using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Brands;
using TormeVex.ExtensionMethods;
using TormeVex.Geometry3D;
using TormeVex.PKConformanceRules;
using TormeVex.References;

namespace WeltaRiaEditor
{
	public partial class FormSelectPKConformanceRulesToRun : Form
	{
		#region Fields

		private EditorAppObject m_oAppObject;
		private clsApplicationObject m_oBrabeRenAppObject;
		/// <summary>
		/// Filled in Load from Brands and then HFBrands, and bound to the combo only when it holds
		/// more than one entry.
		/// </summary>
		private BrandList m_lBrands = new BrandList();
		/// <summary>
		/// Preselected in the combo when it is shown; stays null if the app object has no current
		/// brand.
		/// </summary>
		private Brand m_oInitialBrand;

		#endregion


		#region Constructor

		public FormSelectPKConformanceRulesToRun()
		{
			InitializeComponent();
            chklstConformanceRules.CheckedListBox.MultiColumn = false;
		}

		#endregion


		#region Public Methods

		public void Initialize(EditorAppObject appObject, clsApplicationObject brabeRenAppObject)
		{
			//preserve the app object so we can query the database for special objects
			m_oAppObject = appObject;
			m_oBrabeRenAppObject = brabeRenAppObject;

			if (m_oAppObject.CurrentBrand != null)
			{
				m_oInitialBrand = m_oAppObject.CurrentBrand;
			}

			this.Icon = appObject.AppIcon;
		}

		#endregion


		#region Operations

		private void btnRun_Click(object sender, EventArgs e)
		{
			PKConformanceRuleList lCheckedRules = new PKConformanceRuleList();

			if(chklstConformanceRules.CheckedListBox.CheckedItems != null && 
				chklstConformanceRules.CheckedListBox.CheckedItems.Count > 0)
			{
				foreach(PKConformanceRule oConformanceRule in chklstConformanceRules.CheckedListBox.CheckedItems)
				{
                    // Each checked rule is cloned, so the run form receives copies rather than the
                    // objects held by the checklist.
                    lCheckedRules.Add(oConformanceRule.Clone());
				}
			}

			if(lCheckedRules.Count > 0)
			{				
				Brand oBrandToUse = null;

				// With exactly one brand, Load removed the toolbar, so that brand is used
				// directly; with no brands the combo is never bound and the selection check below
				// stops the run.
				if (m_lBrands.Count == 1)
				{
					oBrandToUse = m_lBrands[0];
				}
				else
				{
					if (tscboBrands.SelectedItem == null)
					{
						MessageBox.Show("A brand must be selected for the rules to run against.", this.Text, MessageBoxButtons.OK);
						return;
					}

					oBrandToUse = (Brand)tscboBrands.SelectedItem;
				}

				// A brand with ID 0 stands for every brand, and the run form gets null for it.
				if (oBrandToUse.BrandID == 0)
				{
					// all brands selected so brand is null
					oBrandToUse = null;
				}

				using (FormRunPKConformanceRulesAgainstDB oForm = new FormRunPKConformanceRulesAgainstDB())
				{
					// we have all the brands so we filter on the selection
					oForm.Initialize(lCheckedRules, false, null, oBrandToUse, m_oAppObject, m_oBrabeRenAppObject);
					oForm.ShowDialog();
				}
			}
			else
			{
				MessageBox.Show("No rules were checked to be run.", Text, MessageBoxButtons.OK);
				return;
			}
		}

        private void FormSelectPKConformanceRulesToRun_Load(object sender, EventArgs e)
        {
            chklstConformanceRules.CheckedListBox.BeginUpdate();
            // Only rules for the Production context are listed; BeginUpdate and EndUpdate make the
            // list redraw once rather than after each add.
            foreach (PKConformanceRule oRule in m_oAppObject.DataAccess.GetPKConformanceRules(true,
                AvailableRuleContexts.Production))
            {
                chklstConformanceRules.AddItem(oRule);
            }
            chklstConformanceRules.CheckedListBox.EndUpdate();

            if (this.m_oAppObject.Brands != null)
            {
                this.m_lBrands.AddRange(m_oAppObject.Brands);
            }

            if (this.m_oAppObject.HFBrands != null)
            {
                this.m_lBrands.AddRange(m_oAppObject.HFBrands);
            }

            if ((m_oAppObject.HFBrands != null && m_oAppObject.HFBrands.Count > 0) ||
                m_oAppObject.Config.EnableBrands)
            {
                if (m_lBrands.Count > 1)
                {
                    tscboBrands.ComboBox.DataSource = m_lBrands;
                    tscboBrands.ComboBox.DisplayMember = "DisplayName";

                    if (m_oInitialBrand != null)
                    {
                        tscboBrands.SelectedItem = m_oInitialBrand;
                    }

                    return;
                }
            }

            // Reached when brands don't apply or at most one brand is loaded, so the brand picker
            // is taken off the form.
            if (this.Controls.Contains(tsTop))
            {
                this.Controls.Remove(tsTop);
            }
        }

		#endregion
	}
}
