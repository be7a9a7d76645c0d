/*
 * Shows a dialog of report options built from an XML description, then turns the user's choices
 * into a ReportOptions object and an XML string. Each child of the description's Categories
 * element becomes the dimensions radio pair, the line-edit date picker, or a generated checkbox.
 * Its starting value comes from the element's Default attribute, or from the XML saved on the last
 * run of the same report ID when the config allows it. Pressing Next writes the choices out and,
 * if saving is on, stores the same XML in user preferences so GetDefaultValue can read it back
 * next time.
 */
using System;
using System.IO;
using System.Windows.Forms;

using ZALDETIA.ApplicationObject;
using TormeVex;

namespace ZALDETIA.BraberenUI
{
  public class FormReportOptions : Form
  {
    //Help File Topic 
    private HelpProvider? hpHelpProvider;
    /// <summary>
    /// The constructor registers this topic of the compiled help file for the whole form.
    /// </summary>
    private const string HELP_FILE_NAME = "BrabeRen.chm";
    private const string HELP_FILE_TOPIC = "BrabeRen/Intro_to_BrabeRen/Introduction_to_BrabeRen.htm";

    /// <summary>
    /// Each flag is set only when an option of its kind has Enabled="true". LoadReportOptions uses
    /// the flags for panel visibility and to decide whether the dialog needs showing at all.
    /// </summary>
    private bool m_bShowDimensions = false;
    private bool m_bShowDateSelection = false;
    private bool m_bShowOptionCheckboxes = false;

    /// <summary>
    /// UpdateReportOptions parses this again to copy the PictureSizes element into its output, so
    /// it must still hold the caller's XML when that runs.
    /// </summary>
    private string m_sReportOptionsXml;

    clsApplicationObject m_oAppObject;

    /// <summary>
    /// UpdateReportOptions fills this in. If that method never runs, it keeps whatever the
    /// ReportOptions constructor sets.
    /// </summary>
    ReportOptions m_oReportOptions = new ReportOptions();
    bool m_bHasOptions = false;

    /// <summary>
    /// Stays Guid.Empty when the report ID does not parse, and that turns off both loading and
    /// saving of remembered settings.
    /// </summary>
    Guid m_gReportID;

    //store default values from last use of this report.
    string m_sReportDefaults;

    /// <summary>
    /// Suffix for generated checkbox names. It counts every checkbox added, so the names stay
    /// unique within one form.
    /// </summary>
    int m_iCustomCounter = 0;

    /// <summary>
    /// Designer-managed controls, created and laid out in InitializeComponent.
    /// </summary>
    private System.ComponentModel.IContainer components;
    private Panel pnlDateSelection;
    private Panel pnlDimensions;
    private Panel pnlCheckboxes;
    private Panel pnlButtons;
    private Button btnCancel;
    private Button btnNext;
    private GroupBox gbxDateSelection;
    private GroupBox gbxDimensions;
    private GroupBox gbxOptions;
    private DateTimePicker dtpLineEdit;
    private RadioButton rbtnFrameSize;
    private RadioButton rbtnRoughOpening;
    private ToolTip ttpInfo;
    private TableLayoutPanel tlpOptions;

    /// <summary>
    /// The order matters. Controls must exist before LoadReportOptions configures them, and saved
    /// defaults must be loaded before it so GetDefaultValue can see them.
    /// </summary>
    public FormReportOptions(System.Drawing.Icon icon, string reportID, string ReportOptionsXml, clsApplicationObject AppObject)
    {
      InitializeComponent();
      hpHelpProvider = new HelpProvider
      {
        HelpNamespace = HELP_FILE_NAME
      };
      // The caption help button appears because the designer turns off both MaximizeBox and
      // MinimizeBox.
      HelpButton = true;
      hpHelpProvider.SetHelpKeyword(this, HELP_FILE_TOPIC);
      hpHelpProvider.SetHelpNavigator(this, HelpNavigator.Topic);
      hpHelpProvider.SetShowHelp(this, true);

      Icon = icon;
      m_sReportOptionsXml = ReportOptionsXml;
      m_oAppObject = AppObject;

      if (TryParseGuid(reportID, out m_gReportID))
      {
        TryLoadReportDefaults();
      }

      LoadReportOptions();
    }

    /// <summary>
    /// Replaces the resource-supplied caption only when the configured title is non-empty.
    /// </summary>
    private void FormReportOptions_Load(object sender, System.EventArgs e)
    {
      if (m_oAppObject.AppConfig != null && m_oAppObject.AppConfig.ReportOptionsTitle != null && m_oAppObject.AppConfig.ReportOptionsTitle.Length > 0)
      {
        Text = m_oAppObject.AppConfig.ReportOptionsTitle;
      }
    }

    /// <summary>
    /// Builds the controls from the options XML. When there is nothing to ask, it marks the dialog
    /// as already answered with OK.
    /// </summary>
    private void LoadReportOptions()
    {
      System.Xml.XmlDocument oReportOptions = new System.Xml.XmlDocument();

      try
      {
        if (m_sReportOptionsXml != null && m_sReportOptionsXml.Length > 0)
        {
          oReportOptions.LoadXml(m_sReportOptionsXml);

          // Categories is looked for directly under the root. Without it no controls are built,
          // all flags stay false, and the form answers OK at once.
          System.Xml.XmlNode? oCategories = oReportOptions.DocumentElement.SelectSingleNode("Categories");

          if (oCategories != null)
          {
            foreach (System.Xml.XmlNode Options in oCategories.ChildNodes)
            {
              UpdateControls(Options);
            }
          }

          pnlDimensions.Visible = m_bShowDimensions;
          pnlDateSelection.Visible = m_bShowDateSelection;
          pnlCheckboxes.Visible = m_bShowOptionCheckboxes;

          //if none of the options are enabled, do not popup form - just set object.

          if (!m_bShowOptionCheckboxes && !m_bShowDimensions && !m_bShowDateSelection)
          {
            // No panel is visible, so UpdateReportOptions writes every option as disabled. The
            // caller still gets an object and XML, and custom checkboxes carry their default
            // Checked values into both.
            UpdateReportOptions();
            this.DialogResult = DialogResult.OK;
          }
        }
        else
        {
          //if no options at all, do not popup empty form
          DialogResult = DialogResult.OK;
        }

      }
      catch
      {
        // Malformed XML, a missing attribute or a non-boolean value all land here.
        // UpdateReportOptions is skipped, so AvailableReportOptions keeps its initial values.
        DialogResult = DialogResult.OK;
      }
    }

    /// <summary>
    /// Dispatches on the integer ReportOptionEnumeration attribute; a missing or non-numeric value
    /// throws to LoadReportOptions. Tags are set even for disabled categories so
    /// UpdateReportOptions still writes their elements.
    /// </summary>
    private void UpdateControls(System.Xml.XmlNode Options)
    {
      System.Xml.XmlNode targetNode = Options;

      string defaultValue = GetDefaultValue(targetNode);
      switch ((ReportOptionTypes)int.Parse(targetNode.Attributes["ReportOptionEnumeration"].Value))
      {
        case ReportOptionTypes.Dimensions:
          {
            gbxDimensions.Tag = targetNode.Name;

            if (bool.Parse(targetNode.Attributes["Enabled"].Value))
            {
              m_bShowDimensions = true;

              //see if default value is saved -- uses Name instead of Text property. 
              //Name always remains static
              if (defaultValue.Equals("Frame Size"))
              {
                rbtnFrameSize.Checked = true;
              }
              else
              {
                rbtnRoughOpening.Checked = true;
              }
              m_bHasOptions = true;
            }
          }
          break;

        case ReportOptionTypes.LineItemsByDate:
          {
            dtpLineEdit.Tag = targetNode.Name;

            if (bool.Parse(targetNode.Attributes["Enabled"].Value))
            {
              m_bShowDateSelection = true;
              dtpLineEdit.Enabled = true;

              //see if default value is saved
              dtpLineEdit.Checked = bool.Parse(defaultValue);

              m_bHasOptions = true;
            }
          }
          break;

        default:
          {
            // Every other enumeration value becomes a generated checkbox.
            CreateCustomOption(targetNode, defaultValue);
          }
          break;
      }
    }

    /// <summary>
    /// Starts from the node's Default attribute. If remembered XML exists, its element with the
    /// same name as the node overrides that value, through a Checked child or an AnswerEnum child.
    /// </summary>
    private string GetDefaultValue(System.Xml.XmlNode targetNode)
    {
      string result = targetNode.Attributes["Default"].Value;

      if (!string.IsNullOrEmpty(m_sReportDefaults))
      {
        System.Xml.XmlDocument oDoc = new System.Xml.XmlDocument();
        oDoc.LoadXml(m_sReportDefaults);
        var updateNode = oDoc.DocumentElement?.SelectSingleNode(targetNode.Name);
        if (updateNode != null)
        {
          var checkedNode = updateNode.SelectSingleNode("Checked");
          if (checkedNode != null) result = checkedNode.InnerText;

          var answerEnumNode = updateNode.SelectSingleNode("AnswerEnum");
          if (answerEnumNode != null)
          {
            // AnswerEnum holds the integer of a PrintDimensionsType, as written by
            // UpdateReportOptions. It is mapped back to the label that UpdateControls compares
            // against.
            PrintDimensionsType printDims = (PrintDimensionsType)int.Parse(answerEnumNode.InnerText);
            switch (printDims)
            {
              case PrintDimensionsType.RoughOpening:
                result = "Rough Opening";
                break;
              case PrintDimensionsType.FrameSize:
                result = "Frame Size";
                break;
              default:
                // NoPrint or an unknown number yields empty, which UpdateControls treats as Rough
                // Opening.
                result = string.Empty;
                break;
            }

          }
        }
      }

      return result;
    }
    private void CreateCustomOption(System.Xml.XmlNode WorkNode, string defaultValue)
    {
      System.Xml.XmlNode OptionNode = WorkNode;

      // Any failure while reading the node's attributes abandons this one option without stopping
      // the others.
      try
      {
        System.Windows.Forms.CheckBox myOption = new System.Windows.Forms.CheckBox
        {
          AutoSize = true,
          Name = "cbxTest" + m_iCustomCounter.ToString(),
          TabIndex = 8,
          UseVisualStyleBackColor = true,
          Tag = OptionNode.Name,
          Text = OptionNode.Attributes["HeaderName"].Value,
          Checked = bool.Parse(defaultValue)
        };
        // The checkbox is added whether or not it is enabled, so disabled options are still
        // written out by UpdateReportOptions.
        tlpOptions.Controls.Add(myOption);

        m_iCustomCounter++;

        if (bool.Parse(OptionNode.Attributes["Enabled"].Value))
        {
          m_bShowOptionCheckboxes = true;
          m_bHasOptions = true;
        }
        else
        {
          // Hiding the checkbox is what later marks it Enabled=false in the output XML.
          myOption.Visible = false;
        }
      }
      catch
      {
      }
    }

    /// <summary>
    /// Valid only after UpdateReportOptions has run, either on Next or automatically when no option
    /// is enabled.
    /// </summary>
    public ReportOptions AvailableReportOptions
    {
      get
      {
        return m_oReportOptions;
      }
    }

    /// <summary>
    /// True when at least one category was enabled, whether or not the user has answered yet.
    /// </summary>
    public bool HasOptions
    {
      get
      {
        return m_bHasOptions;
      }
    }

    /// <summary>
    /// A null or badly formatted string gives false and Guid.Empty.
    /// </summary>
    private bool TryParseGuid(string s, out Guid result)
    {
      bool tryResult = true;
      try
      {
        Guid g = new System.Guid(s);
        result = g;
      }
      catch
      {
        result = Guid.Empty;
        tryResult = false;
      }

      return tryResult;
    }

    /// <summary>
    /// Leaves m_sReportDefaults empty unless the config saves report settings and this report ID
    /// has an entry. If the lookup throws, it falls back to empty.
    /// </summary>
    private void TryLoadReportDefaults()
    {
      m_sReportDefaults = string.Empty;

      if (m_oAppObject.AppConfig.SaveSelectedReportSettings)
      {
        try 
        {
          var list = m_oAppObject.User.ApplicationPreferences.SelectedReportSettings;
          list?.TryGetValue(m_gReportID, out m_sReportDefaults);
        } 
        catch 
        {
          m_sReportDefaults = string.Empty;
        }
      }
    }

    /// <summary>
    /// Serializes the current control state as a ReportOptions root, with one element per tagged
    /// category and one per generated checkbox. Along the way it fills the matching properties of
    /// m_oReportOptions.
    /// </summary>
    private void UpdateReportOptions()
    {
      System.Text.StringBuilder sbReportOptions = new System.Text.StringBuilder();

      System.Xml.XmlWriter XmlWriter = System.Xml.XmlWriter.Create(sbReportOptions, XmlSettingHelper.GetSettings());
      XmlWriter.WriteStartDocument();
      XmlWriter.WriteStartElement("ReportOptions");

      // Only categories present in the input XML received a Tag, so absent ones produce no
      // element.
      if (gbxDimensions.Tag != null)
      {
        XmlWriter.WriteStartElement(gbxDimensions.Tag.ToString());
        XmlWriter.WriteStartElement("Enabled");
        if (pnlDimensions.Visible)
        {
          XmlWriter.WriteString("true");
          XmlWriter.WriteEndElement();
          XmlWriter.WriteStartElement("AnswerEnum");
          if (rbtnRoughOpening.Checked)
          {
            m_oReportOptions.PrintDimensions = PrintDimensionsType.RoughOpening;
            XmlWriter.WriteString(((int)PrintDimensionsType.RoughOpening).ToString());
            XmlWriter.WriteEndElement();
          }
          else if (rbtnFrameSize.Checked)
          {
            m_oReportOptions.PrintDimensions = PrintDimensionsType.FrameSize;
            XmlWriter.WriteString(((int)PrintDimensionsType.FrameSize).ToString());
            XmlWriter.WriteEndElement();
          }
          else
          {
            m_oReportOptions.PrintDimensions = PrintDimensionsType.NoPrint;
            XmlWriter.WriteString(((int)PrintDimensionsType.NoPrint).ToString());
            XmlWriter.WriteEndElement();
          }
        }
        else
        {
          // The XML records NoPrint, but m_oReportOptions.PrintDimensions is left unchanged on
          // this path.
          XmlWriter.WriteString("false");
          XmlWriter.WriteEndElement();
          XmlWriter.WriteStartElement("AnswerEnum");
          XmlWriter.WriteString(((int)PrintDimensionsType.NoPrint).ToString());
          XmlWriter.WriteEndElement();
        }
        XmlWriter.WriteEndElement();
      }

      if (dtpLineEdit.Tag != null)
      {
        XmlWriter.WriteStartElement(dtpLineEdit.Tag.ToString());
        XmlWriter.WriteStartElement("Enabled");
        if (pnlDateSelection.Visible)
        {
          XmlWriter.WriteString("true");
          XmlWriter.WriteEndElement();

          XmlWriter.WriteStartElement("Checked");
          m_oReportOptions.PrintLinesByDate = dtpLineEdit.Checked;
          m_oReportOptions.LastEditDate = dtpLineEdit.Value;

          XmlWriter.WriteString(m_oReportOptions.PrintLinesByDate.ToString());
          XmlWriter.WriteEndElement();

          XmlWriter.WriteStartElement("AnswerDate");
          // ToShortDateString formats with the current culture.
          XmlWriter.WriteString(m_oReportOptions.LastEditDate.ToShortDateString());
          XmlWriter.WriteEndElement();

        }
        else
        {
          XmlWriter.WriteString("false");
          XmlWriter.WriteEndElement();
          XmlWriter.WriteStartElement("Checked");
          XmlWriter.WriteString("false");
          XmlWriter.WriteEndElement();
        }
        XmlWriter.WriteEndElement();
      }

      foreach (System.Windows.Forms.Control control in tlpOptions.Controls)
      {
        if (control is CheckBox checkBox && checkBox.Tag != null)
        {
          XmlWriter.WriteStartElement(checkBox.Tag.ToString());
          XmlWriter.WriteStartElement("Enabled");
          if (checkBox.Enabled)
          {
            // Visible is false here for options whose Enabled attribute was false.
            if (checkBox.Visible)
            {
              XmlWriter.WriteString("true");
            }
            else
            {
              XmlWriter.WriteString("false");
            }
            XmlWriter.WriteEndElement();

            XmlWriter.WriteStartElement("Checked");
            XmlWriter.WriteString(checkBox.Checked.ToString());
            XmlWriter.WriteEndElement();
          }
          else
          {
            XmlWriter.WriteString("false");
            XmlWriter.WriteEndElement();

            XmlWriter.WriteStartElement("Checked");
            XmlWriter.WriteString(checkBox.Checked.ToString());
            XmlWriter.WriteEndElement();
          }
          XmlWriter.WriteEndElement();

          try
          {
            // The tag is matched case-insensitively against ReportOptionTypes names. For example,
            // a tag of "coverpage" maps to CoverPage and sets IncludeCoverPage.
            ReportOptionTypes AssertOption = (ReportOptionTypes)Enum.Parse(typeof(ReportOptionTypes), checkBox.Tag.ToString(), true);
            UpdateReportOptionsObject(AssertOption, checkBox.Checked);
          }
          catch
          {
            //If it ends up here, it is not a checkbox item we have encountered before and the Report Options Type is not parsable.
          }
        }
      }

      System.Xml.XmlDocument oReportOptions = new System.Xml.XmlDocument();
      oReportOptions.LoadXml(m_sReportOptionsXml);
      // The XmlDocument indexer returns the root element only when it is named ReportOptions.
      System.Xml.XmlNode? oReportOptionsNode = oReportOptions["ReportOptions"];

      if (oReportOptionsNode != null && oReportOptionsNode.InnerText.Length > 0)
      {
        System.Xml.XmlNode? PictureSizesNode = oReportOptionsNode["PictureSizes"];
        if (PictureSizesNode != null && PictureSizesNode.InnerText.Length > 0)
        {
          // PictureSizes is copied verbatim, because this form has no control for it.
          XmlWriter.WriteRaw(PictureSizesNode.OuterXml);
        }
      }

      XmlWriter.WriteEndElement();
      XmlWriter.WriteEndDocument();
      XmlWriter.Flush();
      // Close flushes the writer before the builder's text is read below.
      XmlWriter.Close();

      m_oReportOptions.ReportOptionsXml = sbReportOptions.ToString();

      //if toggled, remember these selections for next time
      if (m_oAppObject.AppConfig.SaveSelectedReportSettings && m_gReportID != Guid.Empty)
      {
        // A user with no saved list gets a new one, which is then assigned back and saved.
        var reportSettings = m_oAppObject.User.ApplicationPreferences.SelectedReportSettings ?? new ApplicationPrefs.ReportSettingsList();
        reportSettings.SetReportSettings(m_gReportID, m_oReportOptions.ReportOptionsXml);

        m_oAppObject.User.ApplicationPreferences.SelectedReportSettings = reportSettings;
        m_oAppObject.User.ApplicationPreferences.Save();
      }
    }

    /// <summary>
    /// Tags without a case here are left only in the XML.
    /// </summary>
    private void UpdateReportOptionsObject(ReportOptionTypes Option, bool Value)
    {
      switch (Option)
      {
        case ReportOptionTypes.CoverPage:
          m_oReportOptions.IncludeCoverPage = Value;
          break;
        case ReportOptionTypes.GenerateCost:
          m_oReportOptions.GenerateCost = Value;
          break;
        case ReportOptionTypes.LineItemLinkedTitleDrawings:
          m_oReportOptions.RenderLIMAdditionalDrawings = Value;
          break;
        case ReportOptionTypes.LineItemPrices:
          m_oReportOptions.LineItemPrices = Value;
          break;
        case ReportOptionTypes.LineItemTitleDrawings:
          m_oReportOptions.RenderLIAdditionalDrawings = Value;
          break;
        case ReportOptionTypes.Pictures:
          m_oReportOptions.PictureGraphic = Value;
          break;
        case ReportOptionTypes.LineItemsByDate:
          m_oReportOptions.PrintLinesByDate = Value;
          break;
        case ReportOptionTypes.ShowQuestion:
          m_oReportOptions.ShowQA = Value;
          break;
        case ReportOptionTypes.Totals:
          m_oReportOptions.TotalsOnReport = Value;
          break;
        case ReportOptionTypes.ImageDimensions:
          m_oReportOptions.ImageDimensions = Value;
          break;
        default:
          break;
      }
    }

    /// <summary>
    /// btnNext's DialogResult is OK, so the dialog closes with OK after this runs. Cancel closes
    /// without updating or saving anything.
    /// </summary>
    private void btnNext_Click(object sender, System.EventArgs e)
    {
      UpdateReportOptions();
    }

    protected override void Dispose(bool disposing)
    {
      if (disposing && (components != null))
      {
        components.Dispose();
      }
      base.Dispose(disposing);
    }

    /// <summary>
    /// Designer layout. Texts, sizes and positions come from the form's resources, and the date
    /// picker shows a checkbox whose state becomes PrintLinesByDate.
    /// </summary>
    private void InitializeComponent()
    {
      this.components = new System.ComponentModel.Container();
      System.ComponentModel.ComponentResourceManager resources = new System.ComponentModel.ComponentResourceManager(typeof(FormReportOptions));
      this.pnlDateSelection = new System.Windows.Forms.Panel();
      this.gbxDateSelection = new System.Windows.Forms.GroupBox();
      this.dtpLineEdit = new System.Windows.Forms.DateTimePicker();
      this.pnlDimensions = new System.Windows.Forms.Panel();
      this.gbxDimensions = new System.Windows.Forms.GroupBox();
      this.rbtnFrameSize = new System.Windows.Forms.RadioButton();
      this.rbtnRoughOpening = new System.Windows.Forms.RadioButton();
      this.pnlCheckboxes = new System.Windows.Forms.Panel();
      this.gbxOptions = new System.Windows.Forms.GroupBox();
      this.tlpOptions = new System.Windows.Forms.TableLayoutPanel();
      this.pnlButtons = new System.Windows.Forms.Panel();
      this.btnNext = new System.Windows.Forms.Button();
      this.btnCancel = new System.Windows.Forms.Button();
      this.ttpInfo = new System.Windows.Forms.ToolTip(this.components);
      this.pnlDateSelection.SuspendLayout();
      this.gbxDateSelection.SuspendLayout();
      this.pnlDimensions.SuspendLayout();
      this.gbxDimensions.SuspendLayout();
      this.pnlCheckboxes.SuspendLayout();
      this.gbxOptions.SuspendLayout();
      this.pnlButtons.SuspendLayout();
      this.SuspendLayout();
      // 
      // pnlDateSelection
      // 
      resources.ApplyResources(this.pnlDateSelection, "pnlDateSelection");
      this.pnlDateSelection.Controls.Add(this.gbxDateSelection);
      this.pnlDateSelection.Name = "pnlDateSelection";
      // 
      // gbxDateSelection
      // 
      resources.ApplyResources(this.gbxDateSelection, "gbxDateSelection");
      this.gbxDateSelection.Controls.Add(this.dtpLineEdit);
      this.gbxDateSelection.Name = "gbxDateSelection";
      this.gbxDateSelection.TabStop = false;
      // 
      // dtpLineEdit
      // 
      this.dtpLineEdit.Checked = false;
      resources.ApplyResources(this.dtpLineEdit, "dtpLineEdit");
      this.dtpLineEdit.Name = "dtpLineEdit";
      this.dtpLineEdit.ShowCheckBox = true;
      this.ttpInfo.SetToolTip(this.dtpLineEdit, resources.GetString("dtpLineEdit.ToolTip"));
      this.dtpLineEdit.Value = new System.DateTime(2006, 5, 12, 0, 0, 0, 0);
      // 
      // pnlDimensions
      // 
      resources.ApplyResources(this.pnlDimensions, "pnlDimensions");
      this.pnlDimensions.Controls.Add(this.gbxDimensions);
      this.pnlDimensions.Name = "pnlDimensions";
      // 
      // gbxDimensions
      // 
      resources.ApplyResources(this.gbxDimensions, "gbxDimensions");
      this.gbxDimensions.Controls.Add(this.rbtnFrameSize);
      this.gbxDimensions.Controls.Add(this.rbtnRoughOpening);
      this.gbxDimensions.Name = "gbxDimensions";
      this.gbxDimensions.TabStop = false;
      this.ttpInfo.SetToolTip(this.gbxDimensions, resources.GetString("gbxDimensions.ToolTip"));
      // 
      // rbtnFrameSize
      // 
      resources.ApplyResources(this.rbtnFrameSize, "rbtnFrameSize");
      this.rbtnFrameSize.Name = "rbtnFrameSize";
      this.rbtnFrameSize.TabStop = true;
      this.rbtnFrameSize.UseVisualStyleBackColor = true;
      // 
      // rbtnRoughOpening
      // 
      resources.ApplyResources(this.rbtnRoughOpening, "rbtnRoughOpening");
      this.rbtnRoughOpening.Name = "rbtnRoughOpening";
      this.rbtnRoughOpening.TabStop = true;
      this.rbtnRoughOpening.UseVisualStyleBackColor = true;
      // 
      // pnlCheckboxes
      // 
      resources.ApplyResources(this.pnlCheckboxes, "pnlCheckboxes");
      this.pnlCheckboxes.Controls.Add(this.gbxOptions);
      this.pnlCheckboxes.Name = "pnlCheckboxes";
      // 
      // gbxOptions
      // 
      resources.ApplyResources(this.gbxOptions, "gbxOptions");
      this.gbxOptions.Controls.Add(this.tlpOptions);
      this.gbxOptions.Name = "gbxOptions";
      this.gbxOptions.TabStop = false;
      // 
      // tlpOptions
      // 
      resources.ApplyResources(this.tlpOptions, "tlpOptions");
      this.tlpOptions.Name = "tlpOptions";
      // 
      // pnlButtons
      // 
      resources.ApplyResources(this.pnlButtons, "pnlButtons");
      this.pnlButtons.Controls.Add(this.btnNext);
      this.pnlButtons.Controls.Add(this.btnCancel);
      this.pnlButtons.Name = "pnlButtons";
      // 
      // btnNext
      // 
      resources.ApplyResources(this.btnNext, "btnNext");
      this.btnNext.DialogResult = System.Windows.Forms.DialogResult.OK;
      this.btnNext.Name = "btnNext";
      this.ttpInfo.SetToolTip(this.btnNext, resources.GetString("btnNext.ToolTip"));
      this.btnNext.UseVisualStyleBackColor = true;
      this.btnNext.Click += new System.EventHandler(this.btnNext_Click);
      // 
      // btnCancel
      // 
      resources.ApplyResources(this.btnCancel, "btnCancel");
      this.btnCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel;
      this.btnCancel.Name = "btnCancel";
      this.ttpInfo.SetToolTip(this.btnCancel, resources.GetString("btnCancel.ToolTip"));
      this.btnCancel.UseVisualStyleBackColor = true;
      // 
      // FormReportOptions
      // 
      resources.ApplyResources(this, "$this");
      this.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font;
      this.Controls.Add(this.pnlCheckboxes);
      this.Controls.Add(this.pnlButtons);
      this.Controls.Add(this.pnlDateSelection);
      this.Controls.Add(this.pnlDimensions);
      this.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle;
      this.MaximizeBox = false;
      this.MinimizeBox = false;
      this.Name = "FormReportOptions";
      this.ShowInTaskbar = false;
      this.Load += new System.EventHandler(this.FormReportOptions_Load);
      this.pnlDateSelection.ResumeLayout(false);
      this.pnlDateSelection.PerformLayout();
      this.gbxDateSelection.ResumeLayout(false);
      this.pnlDimensions.ResumeLayout(false);
      this.pnlDimensions.PerformLayout();
      this.gbxDimensions.ResumeLayout(false);
      this.gbxDimensions.PerformLayout();
      this.pnlCheckboxes.ResumeLayout(false);
      this.pnlCheckboxes.PerformLayout();
      this.gbxOptions.ResumeLayout(false);
      this.gbxOptions.PerformLayout();
      this.pnlButtons.ResumeLayout(false);
      this.ResumeLayout(false);
      this.PerformLayout();
    }
  }
}
