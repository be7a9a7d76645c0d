/*
 * Lists a quote's assessment lines grouped by product and turns clicks on them into edit requests
 * for the host. InitializeForQuote builds a map from each configured product to its lines, filing
 * every line that has touch quote data under the product with the same ProductId. The combo box
 * then picks one product, and ShowLines rebuilds one row per line of that product. Row buttons
 * only raise events. The host does the editing and passes a returned line back through
 * UpdateGridAfterConfigureLine. InitializeForQuote must run first, since selecting and updating
 * both read the map and the configurations it stores.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Input;
using System.Windows.Media;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia.Data;
using Strings = WeltaRia.PKTestHarness.Resources.Strings;
using WeltaRia.ProgrammingPoints;
using ZALDETIA.GeneralUI;

namespace WeltaRia.TouchQuote
{
    /// <summary>
    /// The grid itself always passes null for the column, the row and the additional lines, and
    /// sets mullingWorkflow true only from the stacked-units button.
    /// </summary>
    public delegate void InitiateEditAssessmentEventHandler(AssessmentTQColumn oTQColumn, clsLineItemMaster oExistingLine, RowDefinition oExistingRow, List<clsLineItemMaster> AdditionalCheckedLines, bool mullingWorkflow);

    /// <summary>The assessment lines of one product of the grid, in the quote's order.</summary>
    public class AssessmentProductLines
    {
        /// <summary>
        /// Lines stay in the order they were added, which is the quote's LineItemMasters order; an
        /// update replaces a line at its own position.
        /// </summary>
        private readonly List<clsLineItemMaster> m_oLines = new List<clsLineItemMaster>();

        public void Add(clsLineItemMaster line) { m_oLines.Add(line); }
        public int LineCount() { return m_oLines.Count; }
        /// <summary>
        /// This returns the stored list itself, not a copy, so UpdateGridAfterConfigureLine's
        /// indexed assignment changes the grid's data directly.
        /// </summary>
        public List<clsLineItemMaster> GetLines() { return m_oLines; }
    }

    /// <summary>The grid's watermark image; the branded one, when the user's look has one.</summary>
    public class AssessmentWatermarkImage : Image
    {
        /// <summary>
        /// This only forwards to Source; it keeps no image of its own.
        /// </summary>
        public ImageSource BrandedSource { get { return Source; } set { Source = value; } }
    }

    /// <summary>
    /// The touch quote assessment grid (the harness's assessments window): the quote's assessment lines of the chosen
    /// product, one row each, with the buttons that ask the window to edit the row's assessment, its mulled
    /// (stacked) assessment or its configuration.
    /// </summary>
    public class ucTouchQuoteAssessmentGrid : UserControl, ITouchQuoteForWindowsViewControl
    {
        public event InitiateEditAssessmentEventHandler OnInitiateEditAssessment;
        public event InitiateEditAssessmentEventHandler OnInitiateEditMullAssessment;
        public event EventHandler<clsLineItemMaster> OnInitiateEditConfiguration;

        /// <summary>
        /// The keys are the configured products. Because the indexer assigns, a product equal to
        /// one already present keeps a single entry.
        /// </summary>
        public Dictionary<AssessmentTQProduct, AssessmentProductLines> m_oProductInfo;
        public ITouchQuoteForWindowHost HostForm { get; set; }
        public AProgrammingPoints ProgrammingPoints { get; set; }
        public DockPanel dpBottomRightButtons { get; set; }
        public AssessmentButton btnBottomCancel { get; set; }
        /// <summary>
        /// This image is added to the grid before the product panel, so it lies underneath the rows
        /// at a fifth of full opacity.
        /// </summary>
        public AssessmentWatermarkImage imgDataGridBackground { get; } = new AssessmentWatermarkImage { Stretch = Stretch.Uniform, Opacity = 0.2 };

        public bool InTouchMode { get; private set; }
        public bool QuoteIsDirty { get; set; }
        public bool IsReadOnly { get; private set; }
        public bool HidePrice { get; private set; }
        public bool IsDisplaying { get; set; }
        /// <summary>
        /// This is always false, so the window treats the grid as an ordinary view and not as a
        /// modal.
        /// </summary>
        public bool IsModal { get { return false; } }
        public clsQuotation CurrentQuote { get; private set; }
        public clsLineItemMaster MostRecentlyEditedLine { get; set; }
        public AssessmentTQProduct CurrentProduct { get; private set; }
        public int CurrentBrandId { get; private set; }

        private List<AssessmentTQGridConfiguration> m_oConfigurations;
        private readonly ComboBox cboProducts = new ComboBox { DisplayMemberPath = "WSDisplayName" };
        private readonly StackPanel spLines = new StackPanel();

        public ucTouchQuoteAssessmentGrid(bool InTouchMode)
        {
            this.InTouchMode = InTouchMode;
            // When the selection is cleared, SelectedItem is null, and SelectProduct(null) empties
            // the rows.
            cboProducts.SelectionChanged += (sender, e) => SelectProduct(cboProducts.SelectedItem as AssessmentTQProduct);
            DockPanel.SetDock(cboProducts, Dock.Top);
            DockPanel dpMain = new DockPanel();
            dpMain.Children.Add(cboProducts);
            dpMain.Children.Add(new ScrollViewer { Content = spLines, VerticalScrollBarVisibility = ScrollBarVisibility.Auto });
            Grid grdMain = new Grid();
            grdMain.Children.Add(imgDataGridBackground);
            grdMain.Children.Add(dpMain);
            Content = grdMain;
        }

        public void SetStyles(ResourceDictionary styles)
        {
            // A null dictionary is ignored; each call adds one more merged dictionary and removes
            // none.
            if (styles != null)
                Resources.MergedDictionaries.Add(styles);
        }

        /// <summary>Shows the quote's lines under the configured products: each line under the product its touch quote data names.</summary>
        public void InitializeForQuote(clsQuotation quote, List<AssessmentTQGridConfiguration> configurations, bool readOnly, bool hidePrice)
        {
            CurrentQuote = quote;
            m_oConfigurations = configurations;
            IsReadOnly = readOnly;
            HidePrice = hidePrice;
            // The map is rebuilt on every call, so lines from an earlier quote are dropped.
            m_oProductInfo = new Dictionary<AssessmentTQProduct, AssessmentProductLines>();
            foreach (AssessmentTQProduct product in configurations.SelectMany(x => x.Products))
                m_oProductInfo[product] = new AssessmentProductLines();
            // AddToProduct skips any line with no touch quote data and any line whose product is
            // not configured.
            foreach (clsLineItemMaster line in quote.LineItemMasters)
                AddToProduct(line);
            cboProducts.ItemsSource = m_oProductInfo.Keys.ToList();
            // Selecting index 0 raises SelectionChanged, which draws the first product's rows.
            // With no products the index is -1 and nothing is drawn.
            cboProducts.SelectedIndex = m_oProductInfo.Count > 0 ? 0 : -1;
        }

        /// <summary>A line the configurator returned: a new one joins its product, an edited one (a line of its ID,
        /// which the quote's EditLineItemMaster replaces) takes its row; either way it is the one edited last.</summary>
        public void UpdateGridAfterConfigureLine(clsLineItemMaster line)
        {
            // This finds the first product whose lines hold the ID. If no product holds it, the
            // line is treated as new. A new line that AddToProduct skips still becomes the most
            // recently edited line and still marks the quote dirty.
            List<clsLineItemMaster> lines = m_oProductInfo.Values.Select(x => x.GetLines()).FirstOrDefault(x => x.Exists(l => l.LineItemMasterID == line.LineItemMasterID));
            if (lines == null)
                AddToProduct(line);
            else
                lines[lines.FindIndex(l => l.LineItemMasterID == line.LineItemMasterID)] = line;
            MostRecentlyEditedLine = line;
            QuoteIsDirty = true;
            // Only the selected product's rows are redrawn; a line filed under another product
            // shows up once that product is chosen.
            ShowLines();
        }

        /// <summary>A touch outside a row leaves nothing open: the rows open nothing in place.</summary>
        public void ProcessPreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
        }

        private void AddToProduct(clsLineItemMaster line)
        {
            if (line.TouchQuote == null)
                return;
            // Products are matched by ProductId, so the first configured product with that ID
            // receives the line.
            AssessmentTQProduct product = m_oProductInfo.Keys.FirstOrDefault(x => x.ProductId == line.TouchQuote.ProductId);
            if (product != null)
                m_oProductInfo[product].Add(line);
        }

        private void SelectProduct(AssessmentTQProduct product)
        {
            CurrentProduct = product;
            // The brand comes from the configuration listing the product, and is 0 when there is
            // none.
            AssessmentTQGridConfiguration configuration = product == null ? null : m_oConfigurations.FirstOrDefault(x => x.Products.Contains(product));
            CurrentBrandId = configuration == null ? 0 : configuration.BrandID;
            ShowLines();
        }

        private void ShowLines()
        {
            // The panel is cleared first so that each redraw replaces the rows rather than adding
            // to them.
            spLines.Children.Clear();
            if (CurrentProduct == null)
                return;
            foreach (clsLineItemMaster line in m_oProductInfo[CurrentProduct].GetLines())
            {
                // Each button's handler captures its own row's line.
                clsLineItemMaster rowLine = line;
                DockPanel row = new DockPanel();
                Button btnConfigure = new Button { Content = Strings.TQConfigure };
                // Configure is docked right first, so it sits at the far right, with the
                // stacked-units button to its left.
                btnConfigure.Click += (sender, e) => OnInitiateEditConfiguration?.Invoke(this, rowLine);
                DockPanel.SetDock(btnConfigure, Dock.Right);
                row.Children.Add(btnConfigure);
                // A line with more than one line item, or with a stacked-unit configuration, gets
                // the stacked-units button; for example, a line holding two items gets it.
                if (rowLine.TouchQuote.HasAssessmentStackedUnitConfiguration() || rowLine.LineItemCount() > 1)
                {
                    Button btnMull = new Button { Content = Strings.TQStackedUnits };
                    btnMull.Click += (sender, e) => OnInitiateEditMullAssessment?.Invoke(null, rowLine, null, null, true);
                    DockPanel.SetDock(btnMull, Dock.Right);
                    row.Children.Add(btnMull);
                }
                // The assessment button is added last, so it fills the width the docked buttons
                // leave free.
                Button btnAssessment = new Button { Content = rowLine.Number + "  " + rowLine.Description, HorizontalContentAlignment = HorizontalAlignment.Left };
                btnAssessment.Click += (sender, e) => OnInitiateEditAssessment?.Invoke(null, rowLine, null, null, false);
                row.Children.Add(btnAssessment);
                spLines.Children.Add(row);
            }
        }
    }
}
