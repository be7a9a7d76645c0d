/*
 * Edits the source of a detail-drawing rule action: an image file, an EDML model, 3D parametrics
 * or a web 3D drawing. ReloadCustomFunctions fills the model list and the source-type choices from
 * the data access layer and configuration, so Initialize must run first to supply the app object.
 * LoadRuleDetails moves the action's flags and names into the controls, and SaveDetailsToRule
 * writes them back. AreRuleDetailsValid checks them before a save. The event handlers keep only
 * one source filled at a time, and SelectedDetailDrawingUpdated can lock the choice to an image.
 */
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using TormeVex;
using ZALDETIA.CommonUI;
using WeltaRia;
using ZALDETIA.Versioning;

using Strings = WeltaRiaEditor.RuleBuilder.UI.Strings;

namespace WeltaRiaEditor.RuleBuilder.UI.TargetActionConditionRuleControls.ActionControls
{
    public partial class DetailDrawingActionControl : BaseControl
    {
        public event EventHandler SelectedEDMLModelNameChanged;

        private DetailDrawing m_oSelectedDetailDrawing = null;

        /// <summary>
        /// These display strings are also the keys compared in validation, load and the save
        /// switch, so changing one text changes the matching in all three; the saved rule stores
        /// flags and names, not these strings.
        /// </summary>
        private const string EDML_MODEL_STRING = "EDML Model";
        private const string IMAGE_FILE_STRING = "Image File";
        private const string DRAWING_3D_STRING = "3D Drawing Parametrics";
        private const string DRAWING_WEB3D_STRING = "Web 3D Drawing";

        /// <summary>
        /// Set only by Initialize; ReloadCustomFunctions, the image-path lookup and both image
        /// handlers dereference it.
        /// </summary>
        private EditorAppObject _appObject;

        public DetailDrawingActionControl()
        {
            InitializeComponent();

            // set up binding list
            this.EDMLModelNames = new BindingList<System.Collections.Generic.KeyValuePair<int, string>>();

            // set up binding 
            this.cbxEDMLModelNames.DisplayMember = "Value";
            // Both members are "Value", so SelectedValue is the model name string, not the int
            // key; LoadRuleDetails selects by name and SaveDetailsToRule reads the name back.
            this.cbxEDMLModelNames.ValueMember = "Value";
            this.cbxEDMLModelNames.DataSource = this.EDMLModelNames;

        }

        public void Initialize(EditorAppObject appObject)
        {
            _appObject = appObject;

        }

        /// <summary>
        /// A binding list of a keyvalue pair of the property id and the property alias
        /// </summary>
        public BindingList<System.Collections.Generic.KeyValuePair<int, string>> EDMLModelNames { get; private set; }

        public override RuleDetailControlTypes Type
        {
            // Marks this as an action detail control.
            get { return RuleDetailControlTypes.Action; }
        }

        public override bool AreRuleDetailsValid(RuleDefinition SourceRuleDef, ref RuleDetailValidationErrorManager ValidationErrors)
        {
            // The checks run in order and only the first failing one is reported, e.g. image
            // source with an empty path adds ImageFileNeeded and skips the rest. A null selection
            // fails the first two comparisons and reaches the last branch.
            bool bSuccessful = true;

            if((string)this.cboSourceType.SelectedItem == IMAGE_FILE_STRING && string.IsNullOrEmpty(this.txtImageName.Text))
            {
                ValidationErrors.AddMessage(Strings.ImageFileNeeded);
                bSuccessful = false;
            }
            else if((string)this.cboSourceType.SelectedItem == EDML_MODEL_STRING && 
                m_oSelectedDetailDrawing.Type == DetailDrawingType.Drawing &&
                (cbxEDMLModelNames.SelectedValue == null))
            {
                ValidationErrors.AddMessage(Strings.EDMLmodelNeeded);
                bSuccessful = false;
            }
            else if(this.cboSourceType.SelectedItem == null)
            {
                ValidationErrors.AddMessage(Strings.SourceTypeNeeded);
                bSuccessful = false;
            }

            return bSuccessful;
        }

        public override bool LoadRuleDetails(RuleDefinition SourceRuleDef, ref RuleDetailLoadErrorManager LoadErrors)
        {
            bool bSuccessful = true;
            if(SourceRuleDef.RuleType == SimpleRuleTypes.DetailDrawingDrawingRuleAction)
            {
                DetailDrawingDrawingRuleAction oDDAction = SourceRuleDef.ActionInformation as DetailDrawingDrawingRuleAction;
                if(oDDAction != null)
                {
                    // The branches are tried in priority order, so a 3D flag wins over any stored
                    // name; if no flag or name is set, the controls are left as they are and the
                    // load still succeeds.
                    if(oDDAction.Is3D)
                    {
                        this.cboSourceType.SelectedItem = DRAWING_3D_STRING;
                        this.cbxEDMLModelNames.SelectedIndex          = -1;
                        this.txtImageName.Clear();
                    }
                    else if(!string.IsNullOrEmpty(oDDAction.EDMLModelName))
                    {
                        // The model is selected before the source type; setting the source type to
                        // EDML then clears the image text and shows the model panel without
                        // touching the model selection.
                        this.cbxEDMLModelNames.SelectedValue = oDDAction.EDMLModelName;
                        this.cboSourceType.SelectedItem = EDML_MODEL_STRING;
                    }
                    else if (!string.IsNullOrEmpty(oDDAction.ImageName))
                    {
                        // Setting the source type first runs its handler, which hides the model
                        // panel and clears the model, before the stored path is filled in.
                        this.cboSourceType.SelectedItem = IMAGE_FILE_STRING;
                        this.txtImageName.Text = oDDAction.ImageName;
                    }
                    else if (oDDAction.IsWeb3D)
                    {
                        this.cboSourceType.SelectedItem = DRAWING_WEB3D_STRING;
                        this.cbxEDMLModelNames.SelectedIndex = -1;
                        this.txtImageName.Clear();
                    }
                }
                else
                {
                    // Reached when the rule type matches but its action data is not a
                    // DetailDrawingDrawingRuleAction.
                    bSuccessful = false;
                    LoadErrors.AddMessage(Strings.NoEDMLmodelOrImageAvailableForRule);
                }
            }
            else
            {
                bSuccessful = false;
                LoadErrors.AddMessage(Strings.RuleTypeDoesNotMatchDetailDrawingControlExpected);
            }

            return bSuccessful;
        }

        public override bool SaveDetailsToRule(RuleDefinition SourceRuleDef, ref RuleDetailSaveErrorManager SaveErrors)
        {
            bool bSuccessful = true;
            if (SourceRuleDef.RuleType == SimpleRuleTypes.DetailDrawingDrawingRuleAction)
            {
                // A direct cast, unlike the as-cast in LoadRuleDetails, so an action of another
                // type throws here instead of adding a save error.
                DetailDrawingDrawingRuleAction oDDAction = (DetailDrawingDrawingRuleAction)SourceRuleDef.ActionInformation;
                //Clear out any settings first.  Otherwise, we'll possibly load up a rule in the future that isn't what they thought it should be.
                oDDAction.Is3D = false;
                oDDAction.RunParametric = false;
                oDDAction.ImageName = null;
                oDDAction.EDMLModelName = null;
                oDDAction.IsWeb3D = false;

                string selectedItem = (string)cboSourceType.SelectedItem;

                // A null selection matches no case and reaches the default branch, so
                // AreRuleDetailsValid is expected to have rejected it first.
                switch (selectedItem)
                {
                    case DRAWING_3D_STRING:
                        oDDAction.Is3D = true;
                        // RunParametric is set only with 3D; LoadRuleDetails reads just Is3D, so
                        // the pair is written together here.
                        oDDAction.RunParametric = true;
                        break;
                    case DRAWING_WEB3D_STRING:
                        oDDAction.IsWeb3D = true;
                        break;
                    case IMAGE_FILE_STRING:
                        oDDAction.ImageName = this.txtImageName.Text;
                        break;
                    case EDML_MODEL_STRING:
                        // The model name is stored only under EDML; with no model selected, null
                        // is saved.
                        oDDAction.EDMLModelName = this.cbxEDMLModelNames.SelectedValue != null ? this.cbxEDMLModelNames.SelectedValue.ToString() : null;
                        break;
                    default:
                        throw new System.ApplicationException("Unrecognized source type");
                }
            }
            else
            {
                bSuccessful = false;
                SaveErrors.AddMessage("The rule type doesn't match a type the detail drawing action control can save to.");
            }
            
            return bSuccessful;
        }

        protected virtual void OnSelectedEDMLModelNameChanged()
        {
            // Raising the event with no subscribers does nothing.
            if(this.SelectedEDMLModelNameChanged != null)
            {
                SelectedEDMLModelNameChanged(this, new EventArgs());
            }
        }

        public override void ReloadCustomFunctions()
        {
            // The configuration is loaded on every reload, so a change to Enable3DWebDrawing shows
            // up the next time the list is rebuilt.
            PKToolsConfig _config = new PKToolsConfig(PKToolsConfig.PKTools.BUSINESS_LOGIC);
            _config.LoadConfiguration();

            // The current model name is saved before the list is cleared so the same model can be
            // reselected if the reloaded list still has it.
            string edmlModelName = null;
            if (cbxEDMLModelNames.SelectedValue != null)
            {
                edmlModelName = cbxEDMLModelNames.SelectedValue.ToString();
            }

            bool keep = false;
            EDMLModelNames.Clear();
            foreach (var model in _appObject.DataAccess.GetEDMLModels())
            {
                EDMLModelNames.Add(model);
                if (edmlModelName != null && model.Value.Equals(edmlModelName))
                {
                    keep = true;
                    // Reselects by name, since the new entries may not be the same objects as
                    // before.
                    cbxEDMLModelNames.SelectedValue = model.Value;
                }                    
            }

            if (EDMLModelNames.Count == 0)
            {
                // With no models the panel is hidden here, and EDML is also left out of the source
                // choices below.
                this.pnlEdmlModel.Visible = false;                
            }

            var pkVersion = _appObject.DataAccess.StandardPKVersion;
            // An empty version skips this test, so images are hidden only when a known version
            // ranks below the threshold; the same test decides below whether the image choice is
            // offered.
            if (!string.IsNullOrEmpty(pkVersion) &&  ApplicationVersioning.VersionLessThan(ApplicationVersioning.CreateVersionFromText(pkVersion), ApplicationVersioning.CreateVersionFromText("3.5.1018.20")))
            {
                this.pnlImage.Visible = false;
               if (EDMLModelNames.Count == 0) MessageBox.Show("There are no EDML models available and this PK version does not support images. You will not be able to add rules.");
            }

            if (!keep)
            {
                // If the old name is gone, or nothing was selected, the model combo is left with
                // no selection.
                cbxEDMLModelNames.SelectedIndex = -1;
            }

            //Reload combo box items

            //Save off the currently selected item
            var previousItem = cboSourceType.SelectedItem;

            //Clear the combo box
            cboSourceType.Items.Clear();

            //Add image
            if (string.IsNullOrEmpty(pkVersion) ||
                !ApplicationVersioning.VersionLessThan(ApplicationVersioning.CreateVersionFromText(pkVersion), ApplicationVersioning.CreateVersionFromText("3.5.1018.20")))
            {               
                // Clearing the items drops the selection, so the previous choice is restored at
                // the end only if it is added again; otherwise the source stays empty and
                // validation reports SourceTypeNeeded.
                cboSourceType.Items.Add(IMAGE_FILE_STRING);
            }

            //Add EDML
            if (EDMLModelNames.Count > 0)
            {
                cboSourceType.Items.Add(EDML_MODEL_STRING);
            }

            //Add 3D parametric
            cboSourceType.Items.Add(DRAWING_3D_STRING);

            // 3D parametrics is always offered, while web 3D depends on the configuration flag.
            if (_config.Enable3DWebDrawing)
            {
                cboSourceType.Items.Add(DRAWING_WEB3D_STRING);
            }
            
            //If there's a previously selected item and it's still in the list, select it again.                                            
            if(previousItem != null && cboSourceType.Items.Contains(previousItem))
            {
                cboSourceType.SelectedItem = previousItem;
            }
        }

        private void cbxEDMLModelNames_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Subscribers are notified on every selection change, including resets to -1, while
            // the image path is cleared only when a real model is picked, keeping the two sources
            // exclusive.
            this.OnSelectedEDMLModelNameChanged();
            if (cbxEDMLModelNames.SelectedIndex != -1)
            {
                txtImageName.Text = string.Empty;
            }
        }

        private void txtImageName_Leave(object sender, EventArgs e)
        {
            if (!string.IsNullOrEmpty(txtImageName.Text))
            {
                String imgPath = GetInitialImageDirectory();
                // Stored paths are kept relative to the brand image folder with a leading
                // backslash, e.g. "logo.png" becomes "\logo.png" and is checked at the image path
                // plus "\logo.png".
                if (!txtImageName.Text.StartsWith("\\"))
                {
                    txtImageName.Text = "\\" + txtImageName.Text;
                }
                if (System.IO.File.Exists(imgPath + txtImageName.Text))
                {
                    cbxEDMLModelNames.SelectedIndex = -1;
                }
                else
                {
                    // A path that doesn't exist in the folder is rejected and cleared, so an
                    // invalid name never stays in the box after focus leaves.
                    ZALDETIABox.Show("The image file must be in the image directory of the current brand.", "Image file not valid for brand", MessageBoxButtons.OK);
                    txtImageName.Text = string.Empty;
                }
            }
        }

        private String GetInitialImageDirectory()
        {
            // Resolves the image folder of the app object's current brand; both the typed and the
            // browsed path are checked against it.
            return _appObject.GetPKImagePath(_appObject.CurrentBrand);
        }

        private void btnBrowse_Click(object sender, EventArgs e)
        {
            System.Windows.Forms.OpenFileDialog fileDialog = new OpenFileDialog();
            String imgPath = GetInitialImageDirectory();
            fileDialog.InitialDirectory = imgPath;          

            if (fileDialog.ShowDialog() == System.Windows.Forms.DialogResult.OK)
            {
                var startIndex = fileDialog.FileName.IndexOf(imgPath, StringComparison.InvariantCultureIgnoreCase);
                // An index of 0 at a folder boundary means the chosen file's path lies in the image
                // folder, compared case-insensitively. Any other result rejects the file.
                if (startIndex == 0 && (imgPath.EndsWith(System.IO.Path.DirectorySeparatorChar.ToString()) ||
                    (fileDialog.FileName.Length > imgPath.Length && fileDialog.FileName[imgPath.Length] == System.IO.Path.DirectorySeparatorChar)))
                {
                    // Recomputes the same start, so this is 0 plus the folder length; e.g. folder
                    // "C:\Img" and file "C:\Img\a\b.png" give index 6 and the text "\a\b.png",
                    // while "C:\Img2\x.png" fails the boundary test above.
                    startIndex = fileDialog.FileName.IndexOf(imgPath, StringComparison.InvariantCultureIgnoreCase) + imgPath.Length;
                    txtImageName.Text = fileDialog.FileName.Substring(startIndex);
                    // Choosing an image clears the model so only one source stays filled.
                    cbxEDMLModelNames.SelectedIndex = -1;
                }
                else
                {
                    ZALDETIABox.Show("You must choose an image file in the image directory of the current brand.", "Image file not valid for brand", MessageBoxButtons.OK);
                }
            }
        }

        public void SelectedDetailDrawingUpdated(DetailDrawing drawing)
        {
            // Stored for the EDML check in AreRuleDetailsValid. A null drawing changes nothing
            // else, so the combo keeps whatever enabled state it had.
            m_oSelectedDetailDrawing = drawing;
            if(m_oSelectedDetailDrawing != null)
            {
                if (m_oSelectedDetailDrawing.Type == DetailDrawingType.BITMAP)
                {
                    // A bitmap drawing can only take an image, so the choice is forced and locked;
                    // the change handler shows the image panel.
                    cboSourceType.SelectedItem = IMAGE_FILE_STRING;
                    cboSourceType.Enabled = false;
                }
                else
                {
                    cboSourceType.Enabled = true;
                }
            }
        }

        private void cboSourceType_SelectedIndexChanged(object sender, EventArgs e)
        {
            // Image and EDML each show their own panel and clear the other source's value; any
            // other choice, or none, hides and clears both, since 3D and web 3D need neither.
            if((string)this.cboSourceType.SelectedItem == IMAGE_FILE_STRING)
            {
                this.pnlImage.Visible = true;
                this.cbxEDMLModelNames.SelectedIndex = -1;
                this.pnlEdmlModel.Visible = false;
            }
            else if ((string)this.cboSourceType.SelectedItem == EDML_MODEL_STRING)
            {
                this.pnlEdmlModel.Visible = true;
                this.txtImageName.Clear();
                this.pnlImage.Visible = false;
            }
            else
            {
                this.txtImageName.Clear();
                this.pnlImage.Visible = false;
                this.cbxEDMLModelNames.SelectedIndex = -1;
                this.pnlEdmlModel.Visible = false;
            }
            
        }
    }
}
