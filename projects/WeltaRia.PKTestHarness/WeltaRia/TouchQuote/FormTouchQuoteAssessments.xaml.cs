/*
 * Hosts a touch-oriented WPF window that shows one quote's assessment lines in a grid control and
 * runs a configurator to create, copy, edit, mull and build those lines, then feeds each returned
 * line back into the quote's pricing and the grid. Configurator runs happen on BackgroundWorker
 * threads: the UI thread sites a progress overlay and packs the arguments into an object array,
 * and the completion handler reads the shared ConfiguratorReturnedLine and
 * ConfiguratorReturnedException properties before removing the overlay. Overlays, message boxes
 * and dialogs are kept in a list used as a stack, whose last entry is drawn on top, is the only
 * one reachable by Tab and receives clicks on the mask. Styles come from a static resource
 * dictionary built once from encrypted XAML files, and it must exist before Initialize applies any
 * style. Closing goes through Finish, Cancel or the window's Closing event, and each of these
 * checks the current view and whether the quote has unsaved changes.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Data;
using System.Xml;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Animation;
using System.Windows.Media.Imaging;
using System.Threading.Tasks;
using System.IO;
using System.Reflection;
using System.Xml.Linq;
using System.Diagnostics;
using System.Xml.Serialization;

using ZALDETIA.Errorhandler;
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.Brands;
using ZALDETIA.CallOldParadigm;
using ZALDETIA.GeneralUI;
using System.Windows.Threading;
using TormeVex.Security;
using ZALDETIA.ConfiguratorBusinessLogic;
using ZALDETIA.HelperClasses;
using WeltaRia.ProgrammingPoints;
using Span = System.Windows.Documents.Span;
using Form = System.Windows.Forms.Form;
using Screen = System.Windows.Forms.Screen;
using TormeVex.PerformanceData;

namespace WeltaRia.TouchQuote
{
    public partial class FormTouchQuoteAssessments : WPFWindowWrapper, IAssessmentConfiguratorController, ITouchQuoteForWindowHost
    {
        private List<Guid> m_oCurrentlyOpenProjectsAndQuotes = new List<Guid>();
        private List<Guid> m_oNewQuotesInsideThisProject = new List<Guid>();

        /// <summary>
        /// Stack of modal overlays in the order they were sited; the last entry is the topmost one,
        /// and several methods index it directly, so callers must not assume it is non-empty unless
        /// something was sited first.
        /// </summary>
        private List<UserControl> m_oCurrentlyDisplayingModalUserControls = new List<UserControl>();

        /// <summary>
        /// Current project quote. Nothing in this file assigns it.
        /// </summary>
        public clsQuotation m_oCurrentProject;
        public bool m_IsNewProject;
        /// <summary>
        /// The quote shown in the grid. ResetOnViewChange clears it and
        /// ShowAssessmentViewForQuoteAsync then sets it, and the configurator workers, pricing
        /// handlers and UpdateFloatingButtons all read it, so it must be non-null whenever the grid
        /// view is active.
        /// </summary>
        public clsQuotation m_oQuote;
        private AProgrammingPoints m_oProgrammingPoints;
        /// <summary>
        /// Configurator settings used by every CallConfigurator this window creates;
        /// InitializeForPKTestHarness overwrites the assembly, class name and PK DLL type on it.
        /// </summary>
        public ConfiguratorStruct m_oWindowAndDoorConfiguratorInfo;
        /// <summary>
        /// Brands whose IDs are sent to GetAssessmentGridConfiguration. In simulation mode it holds
        /// only the brand passed in at initialization; otherwise it is rebuilt whenever the quote's
        /// client differs from m_gClientIDForBrandInfo.
        /// </summary>
        public List<Brand> m_oNomenclatureBrandInfo;
        private ConfiguratorDataAccessModes m_eDataAccessMode;
        public int m_iCompiledPKDLLType;
        public IntPtr m_iParentWindowHandle;
        /// <summary>
        /// One-second timer that keeps the window fitted to the screen's working area;
        /// RunPostUploadFinishLogic disables it before the window closes.
        /// </summary>
        private DispatcherTimer FormSizeTimer;
        /// <summary>
        /// Client of the quote the brand list was last loaded for, so that reopening a quote for
        /// the same client skips reloading brands.
        /// </summary>
        private Guid m_gClientIDForBrandInfo;

        /// <summary>
        /// Which view is showing; SetContentView updates it, and the finish, cancel and closing
        /// logic branch on it.
        /// </summary>
        private CurrentFormView m_eCurrentFormView;

        private ucTouchQuoteAssessmentGrid ctlGrid;

        /// <summary>
        /// Used by Initialize when the stored user configuration has no title bar color.
        /// </summary>
        const string DEFAULT_TITLE_BAR_RGB = "4DBDFB"; // Default to bluish color
        private bool InTouchMode;
        ImageSource BrandedWatermarkSource;

        public static DependencyProperty ActiveIconColorProperty = DependencyProperty.Register("ActiveIconColor", typeof(Color), typeof(FormTouchQuoteAssessments));
        public static DependencyProperty InactiveIconColorProperty = DependencyProperty.Register("InactiveIconColor", typeof(Color), typeof(FormTouchQuoteAssessments));
        public static DependencyProperty ProjectInformationIconColorProperty = DependencyProperty.Register("ProjectInformationIconColor", typeof(Color), typeof(FormTouchQuoteAssessments));
        string m_sTitleBarColor;

        public static DependencyProperty SlideOutWidthAbsoluteProperty = DependencyProperty.Register("SlideOutWidthAbsolute", typeof(double), typeof(FormTouchQuoteAssessments));
        public static DependencyProperty SlideOutWidthPercentageProperty = DependencyProperty.Register("SlideOutWidthPercentage", typeof(double), typeof(FormTouchQuoteAssessments));

        /// <summary>
        /// Application object passed in at initialization; most pricing, security and configuration
        /// calls go through it.
        /// </summary>
        public clsApplicationObject AppObject { get; private set; }
        private float CustomerDiscount { get; set; }

        public AProgrammingPoints ProgrammingPoints { get { return m_oProgrammingPoints; } }

        public bool IsReadOnly { get; set; }
        public bool ApplicationIsDisabled { get { return false; } }

        public TouchQuoteAssessmentsContext ApplicationContext { get; private set; }
        /// <summary>
        /// Dirty state comes from the grid control, which the grid sets when lines change and
        /// ResetOnViewChange clears.
        /// </summary>
        public bool QuoteIsDirty { get { return ctlGrid.QuoteIsDirty; } }
        /// <summary>
        /// Set true by Save and false by Finish before the close, so whoever inspects the window
        /// after it closes can tell which button ended it.
        /// </summary>
        public bool SaveRequested { get; private set; }

        /// <summary>
        /// WinForms form that owns this window; its handle picks the screen the window is fitted
        /// to.
        /// </summary>
        Form MyParentForm { get; set; }
        /// <summary>
        /// Written by a background configurator worker and read by the completion handler on the UI
        /// thread; each run clears it before starting and after finishing.
        /// </summary>
        clsLineItemMaster ConfiguratorReturnedLine { get; set; }
        /// <summary>
        /// Exception caught inside a background worker; the completion handler shows it instead of
        /// processing a returned line.
        /// </summary>
        Exception ConfiguratorReturnedException { get; set; }

        bool FormIsLoaded { get; set; }

        /// <summary>
        /// Guards reads and writes of the static FormStyles dictionary, which all instances share.
        /// </summary>
        static object m_oStyleLocker = new object();

        public double SlideOutWidthAbsolute
        {
            get { return (double)GetValue(SlideOutWidthAbsoluteProperty); }
            set { SetValue(SlideOutWidthAbsoluteProperty, value); }
        }

        public double SlideOutWidthPercentage
        {
            get { return (double)GetValue(SlideOutWidthPercentageProperty); }
            set { SetValue(SlideOutWidthPercentageProperty, value); }
        }

        public Color ActiveIconColor
        {
            get { return (Color)GetValue(ActiveIconColorProperty); }
            set { SetValue(ActiveIconColorProperty, value); }
        }

        public Color InactiveIconColor
        {
            get { return (Color)GetValue(InactiveIconColorProperty); }
            set { SetValue(InactiveIconColorProperty, value); }
        }

        public Color ProjectInformationIconColor
        {
            get { return (Color)GetValue(ProjectInformationIconColorProperty); }
            set { SetValue(ProjectInformationIconColorProperty, value); }
        }

        /// <summary>
        /// Built once per process by EnsureStyleDictionaryBuilt and then reused by every instance
        /// and by the styled child controls.
        /// </summary>
        static ResourceDictionary FormStyles { get; set; }

        private enum CurrentFormView
        {
            ProjectList,
            ProjectInformation,
            QuoteList,
            AssessmentLineGrid,
            Presentations
        }

        private enum UploadResult
        {
            NoUpload,
            UploadCanceled,
            UploadHalted,
            UploadCompleted
        }

        public DateTime ApplicationStartupDate { get; private set; }

        public Stopwatch ApplicationStopwatch { get; private set; }

        /// <summary>
        /// Builds a new SpinnerUIProperties object from the current dependency property values on
        /// every read, so later changes to those properties are not reflected in an object already
        /// handed out.
        /// </summary>
        public object SpinnerUIProperties
        {
            get
            {
                return new SpinnerUIProperties(OptionSpinnerOptionHeight, OptionSpinnerSelectedFontSize, OptionSpinnerFontSizeDecreaseMultiplier, OptionSpinnerEdgeTextColor,
                    OptionSpinnerUITimerMilliseconds, OptionSpinnerWaitUpdateValueFromUIMilliseconds, OptionSpinnerOffsetShiftFactor, OptionSpinnerHorizontalPadding, OptionSpinnerHorizontalMargin);
            }
        }

        public static DependencyProperty OptionSpinnerOptionHeightProperty = DependencyProperty.Register("OptionSpinnerOptionHeight", typeof(double), typeof(FormTouchQuoteAssessments));
        public static DependencyProperty OptionSpinnerEdgeTextColorProperty = DependencyProperty.Register("OptionSpinnerEdgeTextColor", typeof(Color), typeof(FormTouchQuoteAssessments));
        public static DependencyProperty OptionSpinnerSelectedFontSizeProperty = DependencyProperty.Register("OptionSpinnerSelectedFontSize", typeof(double), typeof(FormTouchQuoteAssessments));
        public static DependencyProperty OptionSpinnerFontSizeDecreaseMultiplierProperty = DependencyProperty.Register("OptionSpinnerFontSizeDecreaseMultiplier", typeof(double), typeof(FormTouchQuoteAssessments));
        public static DependencyProperty OptionSpinnerUITimerMillisecondsProperty = DependencyProperty.Register("OptionSpinnerUITimerMilliseconds", typeof(int), typeof(FormTouchQuoteAssessments));
        public static DependencyProperty OptionSpinnerWaitUpdateValueFromUIMillisecondsProperty = DependencyProperty.Register("OptionSpinnerWaitUpdateValueFromUIMilliseconds", typeof(int), typeof(FormTouchQuoteAssessments));
        public static DependencyProperty OptionSpinnerOffsetShiftFactorProperty = DependencyProperty.Register("OptionSpinnerOffsetShiftFactor", typeof(double), typeof(FormTouchQuoteAssessments));
        public static DependencyProperty OptionSpinnerHorizontalPaddingProperty = DependencyProperty.Register("OptionSpinnerHorizontalPadding", typeof(double), typeof(FormTouchQuoteAssessments));
        public static DependencyProperty OptionSpinnerHorizontalMarginProperty = DependencyProperty.Register("OptionSpinnerHorizontalMargin", typeof(double), typeof(FormTouchQuoteAssessments));

        public int OptionSpinnerUITimerMilliseconds
        {
            get { return (int)GetValue(OptionSpinnerUITimerMillisecondsProperty); }
            set { SetValue(OptionSpinnerUITimerMillisecondsProperty, value); }
        }

        public int OptionSpinnerWaitUpdateValueFromUIMilliseconds
        {
            get { return (int)GetValue(OptionSpinnerWaitUpdateValueFromUIMillisecondsProperty); }
            set { SetValue(OptionSpinnerWaitUpdateValueFromUIMillisecondsProperty, value); }
        }

        public double OptionSpinnerOffsetShiftFactor
        {
            get { return (double)GetValue(OptionSpinnerOffsetShiftFactorProperty); }
            set { SetValue(OptionSpinnerOffsetShiftFactorProperty, value); }
        }

        public double OptionSpinnerOptionHeight
        {
            get { return (double)GetValue(OptionSpinnerOptionHeightProperty); }
            set { SetValue(OptionSpinnerOptionHeightProperty, value); }
        }

        public double OptionSpinnerHorizontalPadding
        {
            get { return (double)GetValue(OptionSpinnerHorizontalPaddingProperty); }
            set { SetValue(OptionSpinnerHorizontalPaddingProperty, value); }
        }

        public double OptionSpinnerHorizontalMargin
        {
            get { return (double)GetValue(OptionSpinnerHorizontalMarginProperty); }
            set { SetValue(OptionSpinnerHorizontalMarginProperty, value); }
        }

        public Color OptionSpinnerEdgeTextColor
        {
            get { return (Color)GetValue(OptionSpinnerEdgeTextColorProperty); }
            set { SetValue(OptionSpinnerEdgeTextColorProperty, value); }
        }

        public double OptionSpinnerSelectedFontSize
        {
            get { return (double)GetValue(OptionSpinnerSelectedFontSizeProperty); }
            set { SetValue(OptionSpinnerSelectedFontSizeProperty, value); }
        }

        public double OptionSpinnerFontSizeDecreaseMultiplier
        {
            get { return (double)GetValue(OptionSpinnerFontSizeDecreaseMultiplierProperty); }
            set { SetValue(OptionSpinnerFontSizeDecreaseMultiplierProperty, value); }
        }

        /// <summary>
        /// Sets up only what does not depend on the application object or quote;
        /// InitializeForPKTestHarness must be called before the window is loaded, because
        /// Initialize and Form_Loaded need AppObject, the quote and the styles.
        /// </summary>
        public FormTouchQuoteAssessments()
        {
            InitializeComponent();
            ApplicationStartupDate = DateTime.Now;
            ApplicationStopwatch = new Stopwatch();
            ApplicationStopwatch.Start();

            InTouchMode = UIHelper.IsTouchEnabledMachine();
            // A WPF element can have only one logical parent, so spProjectInfo is detached from
            // the slide-out grid before it becomes the scroll viewer's content.
            grdSlideOut.Children.Remove(spProjectInfo);
            scrollProjectInfo.SetScrollViewerContent(spProjectInfo);

            // The grid is created here but placed in the window later by SetContentView; its three
            // edit events route into EditRow, EditMullRow and EditRowConfiguration.
            ctlGrid = new ucTouchQuoteAssessmentGrid(InTouchMode);
            ctlGrid.OnInitiateEditAssessment += EditRow;
            ctlGrid.OnInitiateEditMullAssessment += EditMullRow;
            ctlGrid.OnInitiateEditConfiguration += EditRowConfiguration;
            m_oNomenclatureBrandInfo = new List<Brand>();
        }

        /// <summary>
        /// Stores the caller's objects, forces simulation mode, points the configurator settings at
        /// the fixed assembly and class names, seeds the brand list with the single brand given,
        /// and then runs Initialize to load UI configuration and styles.
        /// </summary>
        public void InitializeForPKTestHarness(clsApplicationObject AppObject, clsQuotation Quote, AProgrammingPoints ProgrammingPoints, ConfiguratorStruct ConfiguratorInfo, Brand BrandInfo, ConfiguratorDataAccessModes DataAccessMode, int CompiledPKDLLType, Form MyParentForm, IntPtr ParentWindowHandle)
        {
            InitializeComponent();
            this.AppObject = AppObject;
            this.m_oQuote = Quote;
            // -1 is the value later handed to the global-changes workflow as the customer
            // discount.
            this.CustomerDiscount = -1;
            this.m_oProgrammingPoints = ProgrammingPoints;
            // Simulation mode makes InitializeBrandInformationAsync skip brand loading and makes
            // GetCallConfigurator and the workers pass debug and data-access settings to the
            // configurator.
            this.ApplicationContext = TouchQuoteAssessmentsContext.SimulationMode;
            m_oWindowAndDoorConfiguratorInfo = ConfiguratorInfo;
            m_oWindowAndDoorConfiguratorInfo.AssemblyName = "Configurator.dll";
            m_oWindowAndDoorConfiguratorInfo.ClassName = "WeltaRia.WindowAndDoorConfigurator";
            m_oWindowAndDoorConfiguratorInfo.CompiledPKDLLType = CompiledPKDLLType;
            // In simulation mode this single brand is the only entry, because
            // InitializeBrandInformationAsync never clears the list in that mode.
            m_oNomenclatureBrandInfo.Add(BrandInfo);
            this.m_eDataAccessMode = DataAccessMode;
            this.m_iCompiledPKDLLType = CompiledPKDLLType;
            this.m_iParentWindowHandle = ParentWindowHandle;

            this.MyParentForm = MyParentForm;

            Initialize();
            // Hidden only until UpdateFloatingButtons runs for the grid view, which makes Save
            // visible again whenever the grid is not read-only.
            btnBottomSave.Visibility = System.Windows.Visibility.Hidden;
        }


        /// <summary>
        /// Returns the grid configurations for the quote's brands, or null after telling the user
        /// that no products are available. Outside simulation mode it first reloads brands through
        /// a configurator when the client changed. With an empty brand list, a null or empty
        /// result, or configurations that all lack products, it shows the message and returns null;
        /// when not standalone it also closes the window with a false dialog result.
        /// </summary>
        private async Task<List<AssessmentTQGridConfiguration>> InitializeBrandInformationAsync(clsQuotation quote)
        {
            if (ApplicationContext != TouchQuoteAssessmentsContext.SimulationMode)
            {
                if (m_oNomenclatureBrandInfo == null || quote.ClientID != m_gClientIDForBrandInfo)
                {
                    //Load brands for quote
                    BrandList oBrands = new BrandList();
                    CallConfigurator oCallConfigurator = new CallConfigurator(m_oWindowAndDoorConfiguratorInfo, AppObject, m_oProgrammingPoints, quote, null);
                    oCallConfigurator.WebContext = WebConfiguratorContext.WindowView;
                    oBrands = oCallConfigurator.GetBrands(oBrands, false, true);

                    m_oNomenclatureBrandInfo.Clear();

                    // With real catalogs, every brand that does not define nomenclature is used;
                    // otherwise only the first brand that defines nomenclature is used, and the
                    // break stops after it. For brands A(nomenclature), B, C(nomenclature) that
                    // gives B in the first case and A in the second.
                    if (AppObject.AppConfig.TouchQuoteUsesRealCatalogs)
                    {
                        //IT3577 - Use the standard catalog
                        foreach (Brand oBrand in oBrands)
                        {
                            if (!oBrand.DefinesNomenclature)
                            {
                                m_oNomenclatureBrandInfo.Add(oBrand);
                            }
                        }
                    }
                    else
                    {
                        foreach (Brand oBrand in oBrands)
                        {
                            if (oBrand.DefinesNomenclature)
                            {
                                m_oNomenclatureBrandInfo.Add(oBrand);
                                break;
                            }
                        }
                    }

                    // Recorded only after a successful reload, so a different client on the next
                    // quote triggers another load.
                    m_gClientIDForBrandInfo = quote.ClientID;
                }
            }

            List<AssessmentTQGridConfiguration> oConfigurations = null;
            if (m_oNomenclatureBrandInfo.Count > 0)
            {
                // A second configurator is built through GetCallConfigurator so that the window
                // handle and simulation settings apply to the configuration request.
                CallConfigurator oCallConfigurator = GetCallConfigurator(GetWindowHandle().Handle, quote);
                oConfigurations = oCallConfigurator.GetAssessmentGridConfiguration(m_oNomenclatureBrandInfo.Select(x => x.BrandID).ToList());
            }

            // The message is also shown when no configuration has any products.
            if (oConfigurations == null || oConfigurations.Count == 0 || oConfigurations.All(x => x.Products == null || !x.Products.Any()))
            {
                await ShowMessageBoxAsync(WeltaRia.PKTestHarness.Resources.Strings.NoAvailableProductsForAssessments, System.Windows.Forms.MessageBoxButtons.OK);
                // Standalone keeps the window open so the user can pick another quote; in the
                // other contexts the window closes before the caller learns the result.
                if (ApplicationContext != TouchQuoteAssessmentsContext.Standalone)
                {
                    RunPostUploadFinishLogic(false, true);
                }
                return null;
            }

            return oConfigurations;
        }

        /// <summary>
        /// Loads the user's title bar color and watermark from local data, builds the shared style
        /// dictionary and applies named styles to the header, slide-out and bottom buttons, and
        /// hands the grid its host, programming points and button panel. EnsureStyleDictionaryBuilt
        /// must run before the first GetStyle call here.
        /// </summary>
        private void Initialize()
        {
            string sHash;
            byte[] brandedWatermarkBytes;
            byte[] unbrandedWatermarkBytes;
            // The hash and unbranded watermark bytes are read but not used below.
            AppObject.LocalDataAccess.LoadTouchQuoteUIConfiguration(AppObject.User.UserID, out m_sTitleBarColor, out sHash, out unbrandedWatermarkBytes, out brandedWatermarkBytes);

            if (m_sTitleBarColor == null)
            {
                m_sTitleBarColor = DEFAULT_TITLE_BAR_RGB;
            }

            // The branded watermark is decoded from its bytes; Freeze makes the image read-only so
            // it can be shared freely. Any decoding failure is swallowed, leaving
            // BrandedWatermarkSource null.
            if (brandedWatermarkBytes != null)
            {
                try
                {
                    MemoryStream oStream = new MemoryStream(brandedWatermarkBytes);
                    oStream.Position = 0;
                    var image = new BitmapImage();
                    image.BeginInit();
                    image.StreamSource = oStream;
                    image.EndInit(); image.Freeze();
                    BrandedWatermarkSource = image;
                }
                catch { }
            }

            // The main menu button shows only in standalone mode at start; SetContentView adjusts
            // it again for each view.
            SetHeaderButtonsVisibility(ApplicationContext == TouchQuoteAssessmentsContext.Standalone);

            // The grid receives references to this window and to the bottom button panel and
            // Cancel button, so it can reach back into the host.
            ctlGrid.HostForm = this;
            ctlGrid.ProgrammingPoints = m_oProgrammingPoints;
            ctlGrid.dpBottomRightButtons = dpBottomRightButtons;
            ctlGrid.btnBottomCancel = btnBottomCancel;
            // The title bar color is only applied when the dictionary is built, so a later
            // instance with a different color reuses the dictionary built with the first color.
            EnsureStyleDictionaryBuilt(AppObject.AppConfig.DebugAppPath, m_sTitleBarColor);
            this.Style = UIHelper.GetStyle(StyleTarget.GlobalForm, "AssessmentsMain", FormStyles);

            // An absolute slide-out width wins; otherwise Form_LayoutUpdated sizes it by
            // percentage.
            if (SlideOutWidthAbsolute > 0) grdSlideOut.Width = SlideOutWidthAbsolute;

            rectTopLine.Style = UIHelper.GetStyle(StyleTarget.Rectangle, "FormHeader", FormStyles);
            btnMainMenu.Style = UIHelper.GetStyle(StyleTarget.Button, "FormMenus", FormStyles);
            tbQuoteName.Style = UIHelper.GetStyle(StyleTarget.TextBlock, "QuoteName", FormStyles);
            rowFormHeader.Style = UIHelper.GetStyle(StyleTarget.RowDefinition, "FormHeader", FormStyles);

            btnBottomFinish.Style = UIHelper.GetStyle(StyleTarget.Button, "Checkmark", FormStyles);
            btnBottomNew.Style = UIHelper.GetStyle(StyleTarget.Button, "Add", FormStyles);
            btnBottomSave.Style = UIHelper.GetStyle(StyleTarget.Button, "Save", FormStyles);

            scrollProjectInfo.Initialize(UIHelper.GetStyle(StyleTarget.GlobalForm, "TouchScrollViewerInlineSlideOut", FormStyles), InTouchMode);
            spFixedOptions.Style = UIHelper.GetStyle(StyleTarget.StackPanel, "FixedSlideOutOptions", FormStyles);
            brdFixedOptions.Style = UIHelper.GetStyle(StyleTarget.Border, "FixedSlideOutOptions", FormStyles);


            grdSlideOut.Style = UIHelper.GetStyle(StyleTarget.Grid, "SlideOut", FormStyles);
            brdSlideOutNoContent.Style = UIHelper.GetStyle(StyleTarget.Border, "SlideOutNoContent", FormStyles);

            spApplicationName.Style = UIHelper.GetStyle(StyleTarget.StackPanel, "SlideOutApplicationName", FormStyles);
            imgApplicationName.Style = UIHelper.GetStyle(StyleTarget.Image, "SlideOutApplicationName", FormStyles);
            tbApplicationName.Style = UIHelper.GetStyle(StyleTarget.TextBlock, "SlideOutApplicationName", FormStyles);
            brdApplicationName.Style = UIHelper.GetStyle(StyleTarget.Border, "SlideOutApplicationName", FormStyles);

            ctlGrid.imgDataGridBackground.BrandedSource = BrandedWatermarkSource;
            ctlGrid.SetStyles(FormStyles);
        }

        /// <summary>
        /// Only the main menu button is affected; Collapsed removes it from layout rather than
        /// leaving a gap.
        /// </summary>
        private void SetHeaderButtonsVisibility(bool Visible)
        {
            Visibility VisNew = Visible ? Visibility.Visible : Visibility.Collapsed;
            btnMainMenu.Visibility = VisNew;
        }

        /// <summary>
        /// Swaps the content area's child. Passing null marks the current child, if it is a view
        /// control, as no longer displaying and empties the area. With a control, ViewType must be
        /// non-null, since reading its Value otherwise throws; the control is marked displaying,
        /// the header button is shown or hidden for it, and the current view is recorded.
        /// </summary>
        private void SetContentView(ITouchQuoteForWindowsViewControl ViewControl, CurrentFormView? ViewType)
        {
            if (ViewControl == null)
            {
                if (brdContentView.Child is ITouchQuoteForWindowsViewControl)
                {
                    ((ITouchQuoteForWindowsViewControl)brdContentView.Child).IsDisplaying = false;
                }
            }
            else
            {
                var ViewTypeValue = ViewType.Value;
                ViewControl.IsDisplaying = true;

                SetHeaderButtonsVisibility(ShowUpperLeftButton(ViewControl, ViewTypeValue));
                m_eCurrentFormView = ViewTypeValue;
            }

            brdContentView.Child = (UIElement)ViewControl;
        }

        /// <summary>
        /// Decides the header button's visibility in this order: hidden in any non-standalone
        /// context, shown for presentations, and otherwise shown only for non-modal views.
        /// </summary>
        private bool ShowUpperLeftButton(ITouchQuoteForWindowsViewControl ViewControl, CurrentFormView ViewType)
        {
            bool visible;
            if (ApplicationContext != TouchQuoteAssessmentsContext.Standalone)
            {
                // In TQAssessments or TQADD mode we always force the login user to enter a quote, so there is no reason
                // to ever allow to get to the list of quotes. Okay, when in TQADD the user could push the back button from the 
                // keyboard, but not much we can do about that at this time. We have to change the navigation state to not allow that.
                visible = false;
            }
            else if (ViewType == CurrentFormView.Presentations)
            {
                // We force this here so that the user can pick a quote (or the same quote) even though quote pricing is out of date
                visible = true;
            }
            else
            {
                visible = !ViewControl.IsModal;
            }

            return visible;
        }

        /// <summary>
        /// Loads brand configurations for the quote, resets the previous view, and shows the quote
        /// in the grid. Returns false if the quote is null or no configurations are available;
        /// Form_Loaded closes the window on false.
        /// </summary>
        private async Task<bool> ShowAssessmentViewForQuoteAsync(clsQuotation quote)
        {
            if (quote == null)
            {
                await ShowMessageBoxAsync(WeltaRia.PKTestHarness.Resources.Strings.FailedToLoadQuote, System.Windows.Forms.MessageBoxButtons.OK);
                return false;
            }

            List<AssessmentTQGridConfiguration> oConfigurations = await InitializeBrandInformationAsync(quote);
            if (oConfigurations == null)
            {
                return false;
            }

            // The grid is always opened editable from this path.
            bool readOnly = false;
            // The reset clears m_oQuote, so it must run before the new quote is stored on the next
            // line.
            ResetOnViewChange();

            m_oQuote = quote;
            ctlGrid.InitializeForQuote(quote, oConfigurations, readOnly, ShouldHidePriceInGrid());
            tbQuoteName.Text = quote.QuotationName;
            SetContentView(ctlGrid, CurrentFormView.AssessmentLineGrid);
            // Runs after SetContentView so that the current view is already AssessmentLineGrid and
            // m_oQuote is set.
            UpdateFloatingButtons();

            return true;
        }

        /// <summary>
        /// Outside standalone mode prices are always hidden. In standalone mode the decision goes
        /// to the application object, forced when the configuration disallows hiding customer
        /// pricing, and with Guid.Empty as the client when the grid has no current quote.
        /// </summary>
        private bool ShouldHidePriceInGrid()
        {
            if (ApplicationContext != TouchQuoteAssessmentsContext.Standalone)
            {
                return true;
            }
            bool force = !AppObject.AppConfig.AllowHideCustomerPricing;
            return AppObject.HideCustomerPrice(ctlGrid.CurrentQuote == null ? Guid.Empty : ctlGrid.CurrentQuote.ClientID, force);
        }

        /// <summary>
        /// Clears per-quote state before another view or quote is shown: the most recently edited
        /// line, the quote, the dirty flag, the button panel margin and the content view, and hides
        /// the touch keyboard.
        /// </summary>
        private void ResetOnViewChange()
        {
            ctlGrid.MostRecentlyEditedLine = null;
            m_oQuote = null;
            ctlGrid.QuoteIsDirty = false;
            dpBottomRightButtons.Margin = new System.Windows.Thickness(0);
            SetContentView(null, null);
            UIHelper.HideTouchKeyboard();
        }

        /// <summary>
        /// In the grid view, buttons follow read-only state: a read-only grid shows only Cancel
        /// styled as close, an editable grid shows New, Finish and Save, and Cancel shows in
        /// standalone mode. Project, quote and presentation views change only the menu style, and
        /// any other view throws.
        /// </summary>
        public void UpdateFloatingButtons()
        {
            string strOrientation = "SlideOut";
            if (m_eCurrentFormView == CurrentFormView.AssessmentLineGrid)
            {
                btnBottomCancel.Visibility = ctlGrid.IsReadOnly || ApplicationContext == TouchQuoteAssessmentsContext.Standalone ? Visibility.Visible : Visibility.Collapsed;
                btnBottomNew.Visibility = ctlGrid.IsReadOnly ? Visibility.Collapsed : Visibility.Visible;
                btnBottomFinish.Visibility = ctlGrid.IsReadOnly ? Visibility.Collapsed : Visibility.Visible;
                btnBottomSave.Visibility = ctlGrid.IsReadOnly ? Visibility.Collapsed : Visibility.Visible;
                btnBottomAdditional.Visibility = Visibility.Hidden;
                btnBottomCancel.Style = UIHelper.GetStyle(StyleTarget.Button, ctlGrid.IsReadOnly ? "XClose" : "XCancel", FormStyles);
                // Needs m_oQuote set, which holds whenever the grid view was reached through
                // ShowAssessmentViewForQuoteAsync.
                tbQuoteName.Text = m_oQuote.QuotationName;
            }
            else if (m_eCurrentFormView != CurrentFormView.ProjectList &&
                      m_eCurrentFormView != CurrentFormView.ProjectInformation &&
                      m_eCurrentFormView != CurrentFormView.QuoteList &&
                      m_eCurrentFormView != CurrentFormView.Presentations)
            {
                throw new Exception("Unexpected context: " + m_eCurrentFormView.ToString());
            }

            // strOrientation never changes, so the menu style is always looked up as
            // MainMenuSlideOut.
            btnMainMenu.Style = UIHelper.GetStyle(StyleTarget.Button, "MainMenu" + strOrientation, FormStyles);
        }

        /// <summary>
        /// Runs the same path as the New button, so it does nothing unless the grid view is
        /// showing.
        /// </summary>
        public void TriggerNew()
        {
            btnNewObject_Click(null, null);
        }

        /// <summary>
        /// Builds a configurator for the quote with a one-entry hashtable keyed by the configurator
        /// ID, the window view context and the given parent window handle. In simulation mode it
        /// also passes the configurator version, the data access mode and debug mode.
        /// </summary>
        private CallConfigurator GetCallConfigurator(IntPtr FormHandle, clsQuotation quote)
        {
            // Populate the configurator struct hash
            Hashtable htConfigurators = new Hashtable();
            ConfiguratorStruct Config = m_oWindowAndDoorConfiguratorInfo;
            htConfigurators.Add(Config.ConfiguratorID, Config);

            CallConfigurator oCallConfigurator = new CallConfigurator(m_oWindowAndDoorConfiguratorInfo, AppObject, m_oProgrammingPoints, quote, htConfigurators);
            oCallConfigurator.WebContext = WebConfiguratorContext.WindowView;
            oCallConfigurator.ParentWindowHandle = FormHandle;
            if (ApplicationContext == TouchQuoteAssessmentsContext.SimulationMode)
            {
                oCallConfigurator.gWindowAndDoorNoAppDomain = m_oWindowAndDoorConfiguratorInfo.Version;
                oCallConfigurator.DataAccessMode = m_eDataAccessMode;
                oCallConfigurator.DebugMode = true;
            }
            return oCallConfigurator;
        }


        /// <summary>
        /// Handles a request to reconfigure an existing line. When the line still has an assessment
        /// without a configuration, it is built from the assessment instead of edited; otherwise
        /// the configurator edits the line without keeping prices, and on success the edited line
        /// goes through AfterConfigureLine.
        /// </summary>
        public void EditRowConfiguration(object sender, clsLineItemMaster oExistingLine)
        {
            // Users holding this security key have the configure action suppressed, so the request
            // is ignored.
            if (AppObject.User.ValidateSecurity("HideTouchQuoteForWindowsConfigureButton")) { return; }

            // Check to see if there is anything to do.
            if (oExistingLine.HasAssessmentWithoutConfiguration())
            {
                LineItemMasterList oLIMs = new LineItemMasterList();
                oLIMs.Add(oExistingLine);
                DoBuild(oLIMs);
                return;
            }

            CallConfigurator oCallConfigurator = GetCallConfigurator(GetWindowHandle().Handle, m_oQuote);

            CallConfiguratorEditParams oParams = new CallConfiguratorEditParams();
            oParams.KeepCustomerPrices = false;
            oParams.KeepPrices = false;
            oParams.LineItemMaster = oExistingLine;
            oParams.LockMullType = false;
            oParams.ConfiguratorCalledFromPurchaseView = false;
            oParams.AllowMultiSelect = false;
            oParams.AllowChangeBrandOnEdit = true;
            oParams.ReadOnly = ctlGrid.IsReadOnly;

            if (ApplicationContext == TouchQuoteAssessmentsContext.SimulationMode)
            {
                oParams.OverrideConfiguratorStruct = m_oWindowAndDoorConfiguratorInfo;
            }

            // The configurator updates the line's assessment from the new configuration only in
            // standalone mode.
            oCallConfigurator.UpdateAssessmentBasedOnConfiguration = ApplicationContext == TouchQuoteAssessmentsContext.Standalone;
            bool boolResult = false;
            // An exception is shown in the error dialog and leaves boolResult false, so nothing is
            // applied to the quote.
            try
            {
                boolResult = oCallConfigurator.CallConfiguratorEditLineItemMaster(oParams);
            }
            catch (Exception ex)
            {
                ErrorHandler eh = new ErrorHandler(ex);
                eh.ShowDialog();
            }

            if (boolResult)
            {
                AfterConfigureLine(oParams.LineItemMaster);
                UpdateFloatingButtons();
            }
        }

        /// <summary>
        /// Applies a configured line to the quote and grid. A line whose ID is not yet in the quote
        /// goes through HandleNewConfiguration and bContinue stays true; an existing line goes
        /// through HandleEditConfiguration, whose result decides whether the grid is refreshed and
        /// is returned to the caller.
        /// </summary>
        private bool AfterConfigureLine(clsLineItemMaster afterLine)
        {
            bool bContinue = true;
            clsLineItemMaster BeforeLine = m_oQuote.LineItemMasters.GetLineItemMaster(afterLine.LineItemMasterID);
            if (BeforeLine == null)
            {
                HandleNewConfiguration(BeforeLine, afterLine);
            }
            else
            {
                bContinue = HandleEditConfiguration(BeforeLine, afterLine);
            }

            if (bContinue)
                ctlGrid.UpdateGridAfterConfigureLine(afterLine);
            return bContinue;
        }

        /// <summary>
        /// Reprices an edited line and, if the programming point accepts it, replaces the quote's
        /// copy, reapplies any tiered promotion to the brand's other lines and keeps the old line
        /// number. Returns false without touching the quote when the programming point rejects the
        /// edit.
        /// </summary>
        private bool HandleEditConfiguration(clsLineItemMaster BeforeLine, clsLineItemMaster AfterLine)
        {
            bool bContinue = false;
            bool UseCustomerListPriceCodes = AppObject.UseCustomerListPriceCodes(m_oQuote.ClientID);
            // Margin is recalculated on the edited line before the programming point sees it, so
            // the point judges the repriced line.
            RecalculateMargin(m_oQuote, AfterLine, UseCustomerListPriceCodes, m_oProgrammingPoints, AppObject);

            if (m_oProgrammingPoints.AfterEditLineItem(m_oQuote, AfterLine, AppObject))
            {
                // Replace the before line with the after line.
                m_oQuote.EditLineItemMaster(AfterLine);

                // Update the margin factor with a tiered promotion (if there is one)
                LineItemMasterList oLineItemMastersToUpdate = m_oQuote.GetLineItemMastersToReprice(AfterLine.BrandID, true);

                // The edited line is removed from the update list so the tiered promotion does not
                // update it a second time.
                if (oLineItemMastersToUpdate.Contains(AfterLine))
                {
                    oLineItemMastersToUpdate.Remove(AfterLine);
                }

                PricingHelper.UpdateMarginWithTieredPromotion(m_oProgrammingPoints, m_oQuote, AppObject, UseCustomerListPriceCodes, m_oQuote.GetLineItemMastersToReprice(AfterLine.BrandID), AfterLine.BrandID, true, oLineItemMastersToUpdate);

                // The edited line gets the number of the line it replaces, so its position in the
                // quote is kept.
                AfterLine.Number = BeforeLine.Number;
                bContinue = true;
            }

            return bContinue;
        }

        /// <summary>
        /// Recalculates one line's margin between the before and after programming points, so the
        /// points can adjust inputs before UpdateMarginFromQuote and see the result after it.
        /// </summary>
        static private void RecalculateMargin(clsQuotation Quote, clsLineItemMaster Line, bool UseCustomerListPriceCodes, AProgrammingPoints ProgrammingPoints, clsApplicationObject AppObject)
        {
            BeforeUpdateMarginParameters oPriceParams = new BeforeUpdateMarginParameters(BeforeUpdateMarginParametersTypes.LineItemMaster,
                                                            Quote,
                                                            Line,
                                                            null, AppObject, true);
            ProgrammingPoints.BeforeUpdateMargin(oPriceParams);

            AppObject.UpdateMarginFromQuote(Line, Quote, true, UseCustomerListPriceCodes);

            // Same, don't care if they set stuff, because we won't show it anyway.
            AfterUpdateMarginParameters oPriceParams2 = new AfterUpdateMarginParameters(AfterUpdateMarginParametersTypes.LineItemMaster,
                                                            Quote,
                                                            Line,
                                                            null, AppObject);
            ProgrammingPoints.AfterUpdateMargin(oPriceParams2);
        }

        /// <summary>
        /// Prepares a brand-new line: marks who created it, tags it with the grid's current
        /// product, and sets price adjustment, unit of measure, creator, prefinish and margin
        /// preferences on each line item. Margin is recalculated now only when the brand has no
        /// tiered pricing; with tiered pricing the promotion is applied after the line joins the
        /// quote. Nothing is added if AfterNewLineItem rejects the line.
        /// </summary>
        private void HandleNewConfiguration(clsLineItemMaster BeforeLine, clsLineItemMaster AfterLine)
        {
            AfterLine.CreatedByInternalUser = AppObject.User.Manufacturer;
            AfterLine.TouchQuote.ProductId = ctlGrid.CurrentProduct.ProductId;
            foreach (clsLineItem oLineItem in AfterLine.LineItems)
            {
                oLineItem.PriceAdjustmentFactor = m_oQuote.PriceAdjustmentFactor;
                oLineItem.SetWindowAndDoorConfiguratorUnitOfMeasure();
                AfterLine.SetCreatedByInternalUser(oLineItem, AppObject.User.Manufacturer);
                // A quote with prefinish defaulted marks each new item prefinished; otherwise the
                // item's flag is left as the configurator set it.
                if (m_oQuote.PrefinishDefaulted)
                {
                    oLineItem.PreFinished = true;
                }
                PricingShared.SetMarginPreferences(m_oQuote, oLineItem, true, AppObject, AfterLine.BrandID);
            }

            bool UseCustomerListPriceCodes = AppObject.UseCustomerListPriceCodes(m_oQuote.ClientID);
            DoesTieredPricingExistForBrandParameters oTieredPricingExistsParams = new DoesTieredPricingExistForBrandParameters(m_oQuote, AfterLine.BrandID);
            if (!m_oProgrammingPoints.DoesTieredPricingExistForBrand(oTieredPricingExistsParams))
            {
                RecalculateMargin(m_oQuote, AfterLine, UseCustomerListPriceCodes, m_oProgrammingPoints, AppObject);
            }

            if (m_oProgrammingPoints.AfterNewLineItem(m_oQuote, AfterLine, AppObject))
            {
                if (BeforeLine == null)
                {
                    m_oQuote.AddLineItemMaster(AfterLine);
                }
                else
                {
                    m_oQuote.EditLineItemMaster(AfterLine);
                }

                // Update the margin factor with a tiered promotion (if there is one)
                if (m_oProgrammingPoints.DoesTieredPricingExistForBrand(oTieredPricingExistsParams))
                {
                    LineItemMasterList oLineItemMastersToUpdateMargin = m_oQuote.GetLineItemMastersToReprice(AfterLine.BrandID);
                    PricingHelper.UpdateMarginWithTieredPromotion(m_oProgrammingPoints, m_oQuote, AppObject, UseCustomerListPriceCodes, oLineItemMastersToUpdateMargin, AfterLine.BrandID, true, oLineItemMastersToUpdateMargin);
                }

                NewLineItemInfo afterInfo = new NewLineItemInfo(AppObject, m_oQuote);
                m_oProgrammingPoints.AfterNewLineItemForReal(afterInfo);

                // A line with exactly one item takes that item's quantity; lines with several
                // items keep their own quantity.
                if (AfterLine.LineItemCount() == 1)
                {
                    AfterLine.Quantity = ((clsLineItem)AfterLine.LineItems[0]).Quantity;
                }
            }
        }

        /// <summary>
        /// Sites a progress overlay showing the message; it stays until something unsites it, which
        /// for configurator runs is AssessmentConfiguratorWorkerCompleted.
        /// </summary>
        private void SiteBackgroundOperationMessage(string Message)
        {
            ucSignificantOperation oControl = new ucSignificantOperation(FormStyles, ApplicationStopwatch);
            oControl.SetCurrentState(Message);
            SiteModalUserControl(oControl);
        }

        /// <summary>
        /// Both branches run the mulled-line configurator; configured stacked units are opened for
        /// editing, unconfigured ones start as new stacked units.
        /// </summary>
        public void EditMullRow(AssessmentTQColumn oTQColumn, clsLineItemMaster oExistingLine, RowDefinition oExistingRow, List<clsLineItemMaster> AdditionalCheckedLines, bool mullingWorkflow)
        {
            if (!oExistingLine.TouchQuote.HasAssessmentStackedUnitConfiguration())
            {
                // Stacked Mull isn't configured, so run the assessment configurator as if a stacked unit was just dragged out to a mull; allowing the user to configure each stacked Unit
                RunAssessmentConfiguratorForMulledLine(oExistingLine, false);
                return;
            }
            // Stacked Mull is configured, run the configurator in edit stacked unit mode
            RunAssessmentConfiguratorForMulledLine(oExistingLine, true);
        }

        /// <summary>
        /// Starts an edit of an existing line on a background worker after showing a progress
        /// overlay. The shared result properties are cleared first so a leftover value from an
        /// earlier run cannot be applied.
        /// </summary>
        public void EditRow(AssessmentTQColumn oTQColumn, clsLineItemMaster oExistingLine, RowDefinition oExistingRow, List<clsLineItemMaster> AdditionalCheckedLines, bool mullingWorkflow)
        {
            SiteBackgroundOperationMessage(WeltaRia.PKTestHarness.Resources.Strings.InitializingAssessment);
            ConfiguratorReturnedLine = null;
            ConfiguratorReturnedException = null;
            BackgroundWorker oBWEditLine = new BackgroundWorker();
            oBWEditLine.DoWork += oBWEditLine_DoWork;
            oBWEditLine.RunWorkerCompleted += oBWEditLine_RunWorkerCompleted;
            // Element order must match the unpacking in oBWEditLine_DoWork. The window handle is
            // read here on the UI thread, and the sixth element is always false, so the worker
            // takes the line-level read-only branch.
            oBWEditLine.RunWorkerAsync(new object[] { oTQColumn, oExistingLine, oExistingRow, GetWindowHandle().Handle, AdditionalCheckedLines, false });
        }

        /// <summary>
        /// Runs on a worker thread. It builds edit parameters for the line, sets up cross-line
        /// change tracking when other checked lines are present and the edit is writable, and calls
        /// the configurator. On success it returns the change manager and additional lines in
        /// e.Result and stores the edited line; any exception is stored rather than rethrown, so
        /// e.Error stays null.
        /// </summary>
        void oBWEditLine_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                object[] oParams = (object[])e.Argument;
                AssessmentTQColumn oTQColumn = (AssessmentTQColumn)(oParams[0]);
                clsLineItemMaster oExistingLine = (clsLineItemMaster)(oParams[1]);
                RowDefinition oExistingRow = (RowDefinition)(oParams[2]);
                IntPtr FormHandle = (IntPtr)(oParams[3]);
                List<clsLineItemMaster> oAdditionalLines = (List<clsLineItemMaster>)(oParams[4]);
                bool mullingWorkflow = (bool)(oParams[5]);

                CallConfiguratorEditParams oParams2 = new CallConfiguratorEditParams();
                oParams2.AllowMultiSelect = false;
                oParams2.AllowChangeBrandOnEdit = true;
                oParams2.ConfiguratorCalledFromPurchaseView = false;
                oParams2.LineItemMaster = oExistingLine;
                oParams2.UpdatePreferences = false;
                oParams2.InAssessmentMode = AssessmentModes.EditExistingLine;

                // For a line-level edit the configurator opens read-only when the grid is, or when
                // the line is fully configured and the configuration makes configured assessments
                // read-only. With an editable grid, a configured line and that setting on, the
                // edit is read-only.
                if (mullingWorkflow)
                {
                    oParams2.ReadOnly = ctlGrid.IsReadOnly;
                }
                else
                {
                    // Line level, allow unread only locking
                    oParams2.ReadOnly = ctlGrid.IsReadOnly || (!oExistingLine.HasAssessmentWithoutConfiguration() && AppObject.AppConfig.TouchQuoteAssessmentsAreReadOnlyOnceConfigured);
                }

                // With no column given, no section is preselected in the configurator.
                if (oTQColumn != null)
                { 
                    oParams2.SelectedSectionID = oTQColumn.ColumnID;
                    oParams2.SelectedSectionName = oTQColumn.Header;
                    oParams2.SelectedSectionSpecialColumnType = oTQColumn.SpecialColumnType;
                }

                if (ApplicationContext == TouchQuoteAssessmentsContext.SimulationMode)
                {
                    oParams2.OverrideConfiguratorStruct = m_oWindowAndDoorConfiguratorInfo;
                }

                CallConfigurator oCallConfigurator = GetCallConfigurator(FormHandle, m_oQuote);
                oCallConfigurator.AssessmentConfiguratorController = this;
                // Cross-line changes are tracked only when the edit can change something and there
                // are other lines to apply them to.
                if (!(oParams2.ReadOnly) && oAdditionalLines != null && oAdditionalLines.Count > 0)
                {
                    oCallConfigurator.UserConfigurationChanges = ZALDETIA.GlobalChanges.UserConfigurationChangesSessionData.InitializeUserConfigurationChanges(UserConfigurationChangeWorkflows.TouchQuoteForWindowsAssessment, AppObject, m_oQuote, true);
                }

                if (oCallConfigurator.CallConfiguratorEditLineItemMaster(oParams2))
                {
                    e.Result = new object[] { oCallConfigurator.UserConfigurationChanges, oAdditionalLines };

                    ConfiguratorReturnedLine = oParams2.LineItemMaster;
                }
            }
            catch (Exception ex)
            {
                this.ConfiguratorReturnedException = ex;
            }
        }

        /// <summary>
        /// Runs on the UI thread after the edit worker. It first applies the edited line and
        /// removes the progress overlay, then, if the configurator produced suggested changes and
        /// there are additional lines, runs the global-changes workflow on a thread-pool thread
        /// behind another overlay, applies every changed line, calls the after-global-changes
        /// point, and shows a results dialog for lines where a configuration was attempted.
        /// </summary>
        async void oBWEditLine_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            UserConfigurationChangeManager oUserChanges = null;
            List<clsLineItemMaster> oAdditionalLinesToApply = null;
            clsLineItemMaster oEditedLIM = null;

            // e.Result is null when the configurator returned false, which leaves both locals null
            // and skips the global-changes step.
            if (!e.Cancelled && e.Error == null)
            {
                object[] oMgrAndAdditional = ((object[])(e.Result));
                if (oMgrAndAdditional != null)
                {
                    oUserChanges = (UserConfigurationChangeManager)oMgrAndAdditional[0];
                    oAdditionalLinesToApply = (List<clsLineItemMaster>)oMgrAndAdditional[1];
                }
                oEditedLIM = ConfiguratorReturnedLine;
            }

            // Must run before the global-changes overlay is sited, because it unsites the control
            // at index 0 of the overlay list.
            AssessmentConfiguratorWorkerCompleted(true);

            if (oUserChanges != null)
            {
                if (oUserChanges.HasSuggestedChanges(UserConfigurationChangeWorkflows.TouchQuoteForWindowsAssessment) && oAdditionalLinesToApply != null && oAdditionalLinesToApply.Count > 0)
                {
                    // Fire a event to indicate another iteration of this dialog has fired (assuming the performance logger has been initialized)
                    if (AddPerformanceDataStatic.AddPerformanceDataObject != null)
                        AddPerformanceDataStatic.AddPerformanceDataObject.InsertPerformanceRecordOperationTotals(OperationType.GlobalChangesThread, true, ConfiguratorTypes.TouchQuoteForWindowsConfigurator, 1, false);

                    ucSignificantOperation oSitedControl = new ucSignificantOperation(FormStyles, ApplicationStopwatch);
                    oSitedControl.SetCurrentState(WeltaRia.PKTestHarness.Resources.Strings.ApplyingCrossLineConfiguration);
                    SiteModalUserControl(oSitedControl);

                   

                    List<clsLineItemMaster> oChangedLIMs = null;
                    Dictionary<Guid, GlobalChangesResultInfoList> results = null;
                    // The workflow runs off the UI thread and reports progress through
                    // UpdateApplyGlobalChangeThreadedDialog, with the sited overlay passed as the
                    // state object.
                    await Task.Run(() =>
                    {
                        ZALDETIA.GlobalChanges.GCNewWorkFlow oWorkFlow = new ZALDETIA.GlobalChanges.GCNewWorkFlow();
                        oWorkFlow.Initialize(m_oQuote, m_oProgrammingPoints, AppObject);
                        results = oWorkFlow.GlobalChangesAfterEditWorkflowForAssessment(oEditedLIM, oUserChanges.GetSuggestedChanges(UserConfigurationChangeWorkflows.TouchQuoteForWindowsAssessment), oAdditionalLinesToApply, GetCallConfigurator(IntPtr.Zero, m_oQuote), out oChangedLIMs, UpdateApplyGlobalChangeThreadedDialog, oSitedControl, CustomerDiscount);
                    });

                    UnsiteModalUserControl(oSitedControl);

                    if (oChangedLIMs != null)
                    {
                        // Each changed line goes through the same path as a normal configurator
                        // result, so pricing and grid updates match a manual edit.
                        foreach (clsLineItemMaster oChanged in oChangedLIMs)
                        {
                            AfterConfigureLine(oChanged);
                        }
                    }

                    m_oProgrammingPoints.AfterGlobalChanges(m_oQuote, this.AppObject);

                    List<Guid> changedLIMsWithConfiguration = new List<Guid>();
                    // A line is reported when any of its results is something other than
                    // NoConfigurationAttempted; lines where every result is
                    // NoConfigurationAttempted are left out of the dialog.
                    foreach (var lims in results)
                    {
                        if (lims.Value.Any(x => x.ResultCode != GlobalChangeResult.NoConfigurationAttempted))
                        {
                            changedLIMsWithConfiguration.Add(lims.Key);
                        }
                    }

                    if (changedLIMsWithConfiguration.Count > 0)
                    {
                        var oDialogControl = new ucGlobalChangeResults(FormStyles, m_oQuote, changedLIMsWithConfiguration, this);
                        await RunModalDialogControlAsync(oDialogControl);
                    }
                }

            }
        }

        /// <summary>
        /// Progress callback for the global-changes workflow; State must be the
        /// ucSignificantOperation sited for that run. The format receives the line number, then the
        /// index, then the maximum.
        /// </summary>
        void UpdateApplyGlobalChangeThreadedDialog(int Index, int Max, int LineNumber, object State)
        {
            ucSignificantOperation oControl = (ucSignificantOperation)State;
            oControl.SetCurrentState(string.Format(WeltaRia.PKTestHarness.Resources.Strings.ApplyingGlobalChangesToLine, LineNumber, Index, Max));
        }

        /// <summary>
        /// Starts a new assessment line from the grid view only. If no line was edited yet, the
        /// last line of the current product becomes the copy source. The before-new point may veto;
        /// without a copy source a blank line is created, otherwise the user picks Yes to copy it,
        /// No for a blank line, or Cancel to stop.
        /// </summary>
        private async void btnNewObject_Click(object sender, RoutedEventArgs e)
        {
            if (m_eCurrentFormView == CurrentFormView.AssessmentLineGrid) //Must be viewing the line item list grid
            {
                // The product info lookup must not be null and must hold lines for the current
                // product, so an empty product leaves MostRecentlyEditedLine null and skips the
                // copy prompt.
                if (ctlGrid.MostRecentlyEditedLine == null && ctlGrid.m_oProductInfo != null && ctlGrid.CurrentProduct != null && ctlGrid.m_oProductInfo[ctlGrid.CurrentProduct].LineCount() > 0)
                {
                    ctlGrid.MostRecentlyEditedLine = ctlGrid.m_oProductInfo[ctlGrid.CurrentProduct].GetLines().Last();
                }
                BeforeTQNewAssessmentLineParam oBeforeNewParams = new BeforeTQNewAssessmentLineParam(AppObject, m_oQuote);
                if (m_oProgrammingPoints.BeforeTQNewAssessmentLine(oBeforeNewParams))
                {
                    if (ctlGrid.MostRecentlyEditedLine == null)
                    {
                        RunAssessmentConfiguratorForNewLine(false, false, false, (int)(ctlGrid.CurrentBrandId));
                    }
                    else
                    {
                        System.Windows.Forms.DialogResult eResult = await ShowMessageBoxAsync(WeltaRia.PKTestHarness.Resources.Strings.TQ4WinOSCopyTheLastLine, System.Windows.Forms.MessageBoxButtons.YesNoCancel);
                        if (eResult != System.Windows.Forms.DialogResult.Cancel)
                        {
                            RunAssessmentConfiguratorForNewLine(eResult == System.Windows.Forms.DialogResult.Yes, false, false, (int)(ctlGrid.CurrentBrandId));
                        }
                    }
                }
            }
        }

        /// <summary>
        /// The slide-out counts as open only when its grid is Visible.
        /// </summary>
        private bool SlideOutMenuIsOpen()
        {
            return grdSlideOut.Visibility == Visibility.Visible;
        }

        /// <summary>
        /// Places a modal control over the whole main grid in column 1, aligns it from its
        /// attribute, optionally sizes it to a height-to-width ratio, pushes it on the overlay
        /// stack, and then refreshes Z order, hides the bottom buttons, shows the click mask and
        /// limits Tab to the new control.
        /// </summary>
        private void SiteModalUserControl(UserControl ModalUserControl)
        {
            IModalUserControl oControlObject = ModalUserControl as IModalUserControl;

            // Put in the correct spot
            Grid.SetRow(ModalUserControl, 0);
            Grid.SetRowSpan(ModalUserControl, grdMain.RowDefinitions.Count);// we have to add the extra rows that wraps the menu, paradigm grid area, and the button bar
            Grid.SetColumn(ModalUserControl, 1);
            Grid.SetColumnSpan(ModalUserControl, 1);

            // Apply any custom alignment
            TouchQuoteModalUserControlAttribute oPlacementDefinition = GetModalUserControlProperties(ModalUserControl);

            HorizontalAlignment desiredHorizontal = oPlacementDefinition.HorizontalAlignmentWithinParent;
            // A control asked to hug one side but aligned Center or Stretch is moved to the right;
            // Left or Right are kept.
            if (oPlacementDefinition.AlignToOneSideHorizontally && desiredHorizontal != HorizontalAlignment.Left && desiredHorizontal != HorizontalAlignment.Right)
            {
                desiredHorizontal = HorizontalAlignment.Right;
            }

            VerticalAlignment desiredVertical = oPlacementDefinition.VerticalAlignmentWithinParent;
            ModalUserControl.HorizontalAlignment = desiredHorizontal;
            ModalUserControl.VerticalAlignment = desiredVertical;

            // Ratio sizing uses the window's current ActualHeight and ActualWidth, so it reflects
            // the size at the time of siting only.
            if (oControlObject != null)
            {
                if (oControlObject.ExpandToHeightWidthRatio != null)
                {
                    SiteByHeightToWidthRatio(this.ActualHeight, ActualWidth, ModalUserControl.Margin, ModalUserControl, oControlObject.ExpandToHeightWidthRatio.Value);
                }
            }

            // Added to the list before the Z order refresh so it becomes the topmost entry.
            m_oCurrentlyDisplayingModalUserControls.Add(ModalUserControl);
            grdMain.Children.Add(ModalUserControl);
            UpdateModalUserControlZIndexValues();

            dpBottomRightButtons.Visibility = System.Windows.Visibility.Hidden;
            btnViewMask.Visibility = Visibility.Visible;
            SetIsTabStop();
        }

        /// <summary>
        /// Gives lower overlays Z indexes 1 to n-1, puts the mask above them and the top overlay
        /// above the mask, so only the top overlay sits above the mask. With three overlays:
        /// indexes 0 and 1 get 1 and 2, the mask gets 4, the top overlay gets 5. With none, only
        /// the mask is set, to 1.
        /// </summary>
        private void UpdateModalUserControlZIndexValues()
        {
            var nCount = m_oCurrentlyDisplayingModalUserControls.Count;
            for (int n = 0; n < nCount - 1; n++)
            {
                Panel.SetZIndex(m_oCurrentlyDisplayingModalUserControls[n], n + 1);
            }

            Panel.SetZIndex(btnViewMask, nCount + 1);
            if (nCount > 0)
            {
                Panel.SetZIndex(m_oCurrentlyDisplayingModalUserControls[nCount - 1], nCount + 2);
            }
        }

        /// <summary>
        /// Removes a control from the stack and the grid, re-layers the rest, and keeps the mask
        /// and hidden buttons while other overlays remain; with none left the mask hides and the
        /// bottom buttons return. The control is then disposed if it implements IDisposable.
        /// </summary>
        private void UnsiteModalUserControl(UserControl ModalUserControl)
        {
            m_oCurrentlyDisplayingModalUserControls.Remove(ModalUserControl);
            grdMain.Children.Remove(ModalUserControl);
            UpdateModalUserControlZIndexValues();

            if (m_oCurrentlyDisplayingModalUserControls.Count > 0)
            {
                btnViewMask.Visibility = Visibility.Visible;
                dpBottomRightButtons.Visibility = Visibility.Hidden;
            }
            else
            {
                btnViewMask.Visibility = Visibility.Hidden;
                dpBottomRightButtons.Visibility = System.Windows.Visibility.Visible;
            }

            SetIsTabStop();
            if (ModalUserControl != null && ModalUserControl is IDisposable)
            {
                ((IDisposable)ModalUserControl).Dispose();
            }
        }

        /// <summary>
        /// Recomputes Tab reachability for the whole main grid after the overlay stack changes.
        /// </summary>
        private void SetIsTabStop()
        {
            SetIsTabStopRecursive(grdMain, null);
        }

        /// <summary>
        /// With no inherited value, a direct child of grdMain is a tab stop only if it is the
        /// topmost overlay, or always when no overlay is sited. Each descendant then inherits its
        /// ancestor's value, so everything under a lower overlay or under the main content is
        /// skipped by Tab while an overlay shows.
        /// </summary>
        private void SetIsTabStopRecursive(DependencyObject ParentElement, bool? NewValue)
        {
            var nChildCount = VisualTreeHelper.GetChildrenCount(ParentElement);
            for (int n = 0; n < nChildCount; n++)
            {
                var child = VisualTreeHelper.GetChild(ParentElement, n);

                bool? ChildValue = NewValue;
                if (!ChildValue.HasValue)
                {
                    if (m_oCurrentlyDisplayingModalUserControls.Count > 0)
                    {
                        ChildValue = m_oCurrentlyDisplayingModalUserControls[m_oCurrentlyDisplayingModalUserControls.Count - 1] == child;
                    }
                    else
                    {
                        ChildValue = true;
                    }
                }
                KeyboardNavigation.SetIsTabStop(child, ChildValue.Value);
                SetIsTabStopRecursive(child, ChildValue);
            }
        }

        /// <summary>
        /// Starts the stacked-unit configurator for a mulled line on a background worker; it
        /// completes through the new-line handler, so no global-changes step follows.
        /// </summary>
        private void RunAssessmentConfiguratorForMulledLine(clsLineItemMaster oExistingLine, bool editMulledUnit)
        {
            SiteBackgroundOperationMessage(WeltaRia.PKTestHarness.Resources.Strings.InitializingAssessment);
            ConfiguratorReturnedLine = null;
            ConfiguratorReturnedException = null;
            BackgroundWorker oBWEditLine = new BackgroundWorker();
            oBWEditLine.DoWork += oBWNewLine_DoWorkMull;
            oBWEditLine.RunWorkerCompleted += oBWNewLine_RunWorkerCompleted;
            oBWEditLine.RunWorkerAsync(new object[] { GetWindowHandle().Handle, oExistingLine, editMulledUnit });
        }

        /// <summary>
        /// Starts the configurator for a new line on a background worker behind a progress overlay;
        /// the most recently edited line is passed only when copying from it.
        /// </summary>
        private void RunAssessmentConfiguratorForNewLine(bool CopyFromPrevousLine, bool ClearDimensionsAndLocation, bool mullingWorkflow, int brandId)
        {
            SiteBackgroundOperationMessage(WeltaRia.PKTestHarness.Resources.Strings.InitializingAssessment);
            ConfiguratorReturnedLine = null;
            ConfiguratorReturnedException = null;
            BackgroundWorker oBWNewLine = new BackgroundWorker();
            oBWNewLine.DoWork += oBWNewLine_DoWork;
            oBWNewLine.RunWorkerCompleted += oBWNewLine_RunWorkerCompleted;
            clsLineItemMaster previousLineItemMaster = CopyFromPrevousLine ? ctlGrid.MostRecentlyEditedLine : null;
            // Element order must match the unpacking in oBWNewLine_DoWork.
            oBWNewLine.RunWorkerAsync(new object[] { GetWindowHandle().Handle, previousLineItemMaster, ClearDimensionsAndLocation, mullingWorkflow, brandId });
        }

        /// <summary>
        /// New and mulled runs only apply the returned line; they have no cross-line step.
        /// </summary>
        void oBWNewLine_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
            AssessmentConfiguratorWorkerCompleted(false);
        }

        /// <summary>
        /// Shared completion for all configurator workers. A stored exception is shown; otherwise a
        /// returned line is applied through AfterConfigureLine. Both shared properties are cleared,
        /// the overlay at index 0 is unsited and the buttons refresh.
        /// </summary>
        void AssessmentConfiguratorWorkerCompleted(bool ForEdit)
        {
            if (ConfiguratorReturnedException != null)
            {
                ErrorHandler eh = new ErrorHandler(ConfiguratorReturnedException);
                eh.ShowDialog(GetWindowHandle());
            }
            else if (ConfiguratorReturnedLine != null)
            {
                AfterConfigureLine(ConfiguratorReturnedLine);
            }

            ConfiguratorReturnedLine = null;
            ConfiguratorReturnedException = null;

            // Assumes the overlay list is non-empty and that index 0 is the overlay for this run,
            // which is the progress message sited at the start or the control Site swapped in for
            // it.
            UnsiteModalUserControl(m_oCurrentlyDisplayingModalUserControls[0]);
            UpdateFloatingButtons();
        }

        /// <summary>
        /// Worker for mulled lines. To edit, it clones the existing line and moves the stacked
        /// configuration into the clone's unit configuration so the configurator edits it as a
        /// normal unit; otherwise it starts from a fresh line. On success the resulting unit
        /// configuration is written back as the original line's stacked configuration, and the
        /// original line, not the clone, is returned.
        /// </summary>
        private void oBWNewLine_DoWorkMull(object sender, DoWorkEventArgs e)
        {
            try
            {
                object[] oParams = (object[])e.Argument;
                IntPtr oFormHandle = (IntPtr)(oParams[0]);
                clsLineItemMaster oExistingLIM = (clsLineItemMaster)(oParams[1]);
                bool editMulledUnit = (bool)oParams[2];

                clsLineItemMaster newLIM;
                AssessmentModes assessmentMode = AssessmentModes.NewLineAllProducts;

                if (editMulledUnit)
                {
                    newLIM = oExistingLIM.SmartClone(oExistingLIM.Number);
                    newLIM.TouchQuote.AssessmentUnitConfigurationNative = oExistingLIM.TouchQuote.AssessmentStackedUnitConfigurationNative;
                    newLIM.UnitConfigurationNative = oExistingLIM.UnitConfigurationNative;
                    assessmentMode = AssessmentModes.EditExistingLine;
                }
                else
                {
                    newLIM = LineItemMasterHelper.CreateLIMObjectForNewLine(m_oQuote, false, AppObject);
                }
                // Brand -1 is passed to the configurator for stacked units.
                newLIM.BrandID = -1;

                CallConfigurator oCallConfigurator = GetCallConfigurator(oFormHandle, m_oQuote);
                oCallConfigurator.AssessmentConfiguratorController = this;


                CallConfiguratorNewParams oParams2 = new CallConfiguratorNewParams()
                {
                    AllowMultiSelect = false,
                    IsDealerQuoteLine = false,
                    LineItemMaster = newLIM,
                    QuickCode = string.Empty,
                    SpecialOrder = false,
                    UpdatePreferences = false,
                    PreferenceConfiguration = null,
                    ConfiguratorCalledFromPurchaseView = false,

                    InAssessmentMode = assessmentMode,
                    TQUsesStandardCatalog = AppObject.AppConfig.TouchQuoteUsesRealCatalogs,
                    AssessmentNomenclatureID = ctlGrid.CurrentProduct.NomenclatureID,
                    StartWithExistingConfiguration = editMulledUnit,
                    ClearDimensionsAndLocation = false
                };
                if (oCallConfigurator.NewLineItemMasterSingle(oParams2))
                {
                    // Put the stacked configuration back on the original line that the cloned line was created from
                    oExistingLIM.TouchQuote.AssessmentStackedUnitConfigurationNative = oParams2.LineItemMaster.TouchQuote.AssessmentUnitConfigurationNative;
                    // Returning the original line means AfterConfigureLine finds it in the quote
                    // and takes the edit path.
                    ConfiguratorReturnedLine = oExistingLIM;
                }
            }
            catch (Exception ex)
            {
                this.ConfiguratorReturnedException = ex;
            }
        }

        /// <summary>
        /// Worker for new lines. It creates a line for the quote with the chosen brand, optionally
        /// seeds its assessment data and unit configuration from a previous line, tags it with the
        /// grid's current product, and runs the configurator in copy or new-line mode. When copying
        /// succeeds, installation charges and any stacked configuration are carried over from the
        /// previous line.
        /// </summary>
        private void oBWNewLine_DoWork(object sender, DoWorkEventArgs e)
        {
            try
            {
                object[] oParams = (object[])e.Argument;
                IntPtr oFormHandle = (IntPtr)(oParams[0]);
                clsLineItemMaster oPreviousLineItemMaster = (clsLineItemMaster)(oParams[1]);
                bool bClearDimensionsAndLocation = (bool)oParams[2];
                bool mullingWorkflow = (bool)oParams[3];
                int brandId = (int)oParams[4];
                clsLineItemMaster oLIM = LineItemMasterHelper.CreateLIMObjectForNewLine(m_oQuote, false, AppObject);

                oLIM.BrandID = brandId;

                bool bCopyFromPreviousLine = oPreviousLineItemMaster != null;
                if (bCopyFromPreviousLine)
                {
                    if (oPreviousLineItemMaster.TouchQuote != null)
                    {
                        // The assessment data is cloned so later edits to the new line do not
                        // change the previous line's data.
                        oLIM.TouchQuote = oPreviousLineItemMaster.TouchQuote.Clone();
                    }
                    oLIM.UnitConfigurationNative = oPreviousLineItemMaster.UnitConfigurationNative;
                }

                // Guarantees TouchQuote exists before the product ID is written, whether or not a
                // previous line supplied one.
                if (oLIM.TouchQuote == null)
                {
                    oLIM.TouchQuote = new TouchQuoteLineItemMasterData();
                }
                oLIM.TouchQuote.ProductId = ctlGrid.CurrentProduct.ProductId;

                CallConfigurator oCallConfigurator = GetCallConfigurator(oFormHandle, m_oQuote);
                oCallConfigurator.AssessmentConfiguratorController = this;
                AssessmentModes assessmentMode = AssessmentModes.NewLineAllProducts;
                if (bCopyFromPreviousLine)
                {
                    assessmentMode = AssessmentModes.CopyLine;
                }

                CallConfiguratorNewParams oParams2 = new CallConfiguratorNewParams()
                {
                    AllowMultiSelect = false,
                    IsDealerQuoteLine = false,
                    LineItemMaster = oLIM,
                    QuickCode = string.Empty,
                    SpecialOrder = false,
                    UpdatePreferences = false,
                    PreferenceConfiguration = null,
                    ConfiguratorCalledFromPurchaseView = false,

                    InAssessmentMode = assessmentMode,
                    TQUsesStandardCatalog = AppObject.AppConfig.TouchQuoteUsesRealCatalogs,
                    AssessmentNomenclatureID = ctlGrid.CurrentProduct.NomenclatureID,
                    StartWithExistingConfiguration = bCopyFromPreviousLine,
                    ClearDimensionsAndLocation = bClearDimensionsAndLocation
                };
                if (oCallConfigurator.NewLineItemMasterSingle(oParams2))
                {
                    ConfiguratorReturnedLine = oParams2.LineItemMaster;
                    // Installation charges are cloned from the previous line's first item onto the
                    // new line's first item, and only when the new line has at least one item.
                    if (bCopyFromPreviousLine && ConfiguratorReturnedLine.LineItems.Count > 0)
                    {
                        ((clsLineItem)ConfiguratorReturnedLine.LineItems[0]).InstallationCharges = ((clsLineItem)oPreviousLineItemMaster.LineItems[0]).InstallationCharges.Clone();
                    }
                    if (bCopyFromPreviousLine && oPreviousLineItemMaster.TouchQuote.HasAssessmentStackedUnitConfiguration())
                    {
                        ConfiguratorReturnedLine.TouchQuote.AssessmentStackedUnitConfigurationNative = oPreviousLineItemMaster.TouchQuote.AssessmentStackedUnitConfigurationNative;
                    }
                }
            }
            catch (Exception ex)
            {
                this.ConfiguratorReturnedException = ex;
            }
        }

        /// <summary>
        /// Finish clears SaveRequested before the shared finish path, so only Save leaves it true.
        /// </summary>
        private async void btnFinish_Click(object sender, RoutedEventArgs e)
        {
            SaveRequested = false;
            await HandleFinishAsync(false);
        }

        /// <summary>
        /// Save does nothing in standalone mode; elsewhere it finishes like Finish but leaves
        /// SaveRequested true.
        /// </summary>
        private async void btnSave_Click(object sender, RoutedEventArgs e)
        {
            if (ApplicationContext != TouchQuoteAssessmentsContext.Standalone)
            {
                SaveRequested = true;
                await HandleFinishAsync(false);
            }
        }

        /// <summary>
        /// Decides whether finishing closes the window. In the grid view, a dirty quote has its
        /// totals recomputed and the window closes only outside standalone mode. Project
        /// information blocks finishing because a quote must be picked; project list, presentations
        /// and quote list close. Any other view throws.
        /// </summary>
        private async Task HandleFinishAsync(bool ForLogout)
        {

            bool bAllowClose = true;
            if (m_eCurrentFormView == CurrentFormView.AssessmentLineGrid)
            {
                bAllowClose = await HandleClosingLineGridAsync(true);
            }
            else if (m_eCurrentFormView == CurrentFormView.ProjectInformation) //User needs to pick a quote to edit
            {
                bAllowClose = false;
            }

            if (!bAllowClose) return;

            bool bClose = false;
            bool straightClose = false;
            if (m_eCurrentFormView == CurrentFormView.ProjectList || m_eCurrentFormView == CurrentFormView.Presentations)
            {
                bClose = true;
            }
            else if (m_eCurrentFormView == CurrentFormView.QuoteList)
            {
                straightClose = true;
                bClose = true;
            }
            else if (m_eCurrentFormView == CurrentFormView.ProjectInformation) //User needs to pick a quote to edit
            {
            }
            else if (m_eCurrentFormView == CurrentFormView.AssessmentLineGrid)
            {
                 if (ApplicationContext != TouchQuoteAssessmentsContext.Standalone)
                    bClose = true; //Close in TQAssessments mode
            }
            else
            {
                throw new InvalidOperationException();
            }

            if (bClose)
            {
                await DoCloseAsync(true, null);
            }
        }

        private async void btnCancel_Click(object sender, RoutedEventArgs e)
        {
            // Stops when the user declines to discard grid changes; short-circuiting means the
            // prompt is only evaluated in the grid view.
            bool handled = m_eCurrentFormView == CurrentFormView.AssessmentLineGrid &&  !(await HandleClosingLineGridAsync(false));
            if (handled) { return; }
                      
            if (m_eCurrentFormView != CurrentFormView.ProjectInformation)
            {
                // Standalone mode keeps the window open in the grid view; every other view except
                // project information closes with a false result.
                if (m_eCurrentFormView != CurrentFormView.AssessmentLineGrid || ApplicationContext != TouchQuoteAssessmentsContext.Standalone)
                {
                    await DoCloseAsync(false, null);
                }
            }
        }

        /// <summary>
        /// Returns true at once when the quote is clean or the grid is not showing. For a dirty
        /// quote, finishing recomputes totals and continues; cancelling asks the user, and anything
        /// but Yes returns false.
        /// </summary>
        private async Task<bool> HandleClosingLineGridAsync(bool finishing)
        {
            bool bContinueClosing = true;
            if (m_eCurrentFormView == CurrentFormView.AssessmentLineGrid && ctlGrid.QuoteIsDirty)
            {
                if (finishing)
                {
                    UpdatePricingTotals(m_oQuote, AppObject);
                }
                else
                {
                    System.Windows.Forms.DialogResult oUserResult = await ShowMessageBoxAsync(WeltaRia.PKTestHarness.Resources.Strings.PromptConfirmCancelChanges, System.Windows.Forms.MessageBoxButtons.YesNo);
                    if (oUserResult != System.Windows.Forms.DialogResult.Yes)
                    {
                        bContinueClosing = false;
                    }
                }
            }

            return bContinueClosing;
        }

        /// <summary>
        /// eResult stays NoUpload, so the window is always closed with the given acceptance value.
        /// </summary>
        private async Task DoCloseAsync(bool accepted, List<Guid> DirtyQuotesToUpload)
        {
            UploadResult eResult = UploadResult.NoUpload;

            RunPostUploadFinishLogic(accepted, eResult != UploadResult.UploadCanceled);
        }



        /// <summary>
        /// Cancels every sited configurator overlay, stops the sizing timer and, when asked, sets
        /// the dialog result and closes. DialogResult is set before Close so Form_Closing sees it
        /// non-null and lets the close through.
        /// </summary>
        private void RunPostUploadFinishLogic(bool accepted, bool CloseTheForm)
        {
            foreach (UserControl oControl in m_oCurrentlyDisplayingModalUserControls)
            {
                if (oControl is IAssessmentConfigurator)
                {
                    ((IAssessmentConfigurator)oControl).DoCancel();
                }
            }

            if (FormSizeTimer != null) FormSizeTimer.IsEnabled = false;
            if (CloseTheForm)
            {
                DialogResult = accepted;
                Close();
            }
        }

        /// <summary>
        /// Sizes a control to the largest box of the given height-to-width ratio that fits inside
        /// the space minus margins. With 1000 by 800 free and ratio 1.5, the space ratio 1.25 is
        /// smaller, so the height stays 1000 and the width becomes 666.7. With ratio 1.0 the width
        /// stays 800 and the height becomes 800. When no space is left the control is stretched
        /// instead.
        /// </summary>
        internal static void SiteByHeightToWidthRatio(double MyHeight, double MyWidth, Thickness Margin, UserControl UserControl, double HeightToWidthRatio)
        {
            double ActualHeight = MyHeight - Margin.Top - Margin.Bottom;
            double ActualWidth = MyWidth - Margin.Left - Margin.Right;

            if (ActualHeight > 0 && ActualWidth > 0)
            {
                double newWidth;
                double newHeight;
                double actualHeightVsWidthRatio = ActualHeight / ActualWidth;
                if (actualHeightVsWidthRatio < HeightToWidthRatio)
                {
                    newHeight = ActualHeight;
                    newWidth = ActualHeight / HeightToWidthRatio;
                }
                else
                {
                    newWidth = ActualWidth;
                    newHeight = ActualWidth * HeightToWidthRatio;
                }
                UserControl.Width = newWidth;
                UserControl.Height = newHeight;
            }
            else //window is shrinking or otherwise pretty small ... so blow up the control to fill the window
            {
                UserControl.HorizontalAlignment = HorizontalAlignment.Stretch;
                UserControl.VerticalAlignment = VerticalAlignment.Stretch;
            }
        }

        #region ITouchQuoteForWindowHost Members
        /// <summary>
        /// Replaces the overlay at index 0, normally the progress message, with the configurator
        /// control, so the worker's completion removes the configurator through the same index.
        /// </summary>
        public void Site(object ConfiguratorControl)
        {
            UnsiteModalUserControl(m_oCurrentlyDisplayingModalUserControls[0]);
            SiteModalUserControl((UserControl)ConfiguratorControl);
        }

        /// <summary>
        /// Lets configurator code run a dialog through this window's overlay stack.
        /// </summary>
        public async Task RunConfiguratorModalDialogControl(object ModalDialogControl)
        {
            await RunModalDialogControlAsync((UserControl)ModalDialogControl);
        }

        public void ShowThreadedMessage(string Message)
        {
            SiteBackgroundOperationMessage(Message);
        }

        /// <summary>
        /// Removes the topmost overlay, which is assumed to be the message sited by
        /// ShowThreadedMessage.
        /// </summary>
        public void HideThreadedMessage()
        {
            UnsiteModalUserControl(m_oCurrentlyDisplayingModalUserControls[m_oCurrentlyDisplayingModalUserControls.Count - 1]);
        }

        public string TitleBarColor { get { return m_sTitleBarColor; } }
        #endregion ITouchQuoteForWindowHost Members

        bool HasBeenShown;
        /// <summary>
        /// Activates the window the first time its content renders, and only that time.
        /// </summary>
        protected override void OnContentRendered(EventArgs e)
        {
            base.OnContentRendered(e);

            if (!HasBeenShown)
            {
                HasBeenShown = true;
                Activate();
            }
        }

        /// <summary>
        /// Runs once even if Loaded fires again. It closes the loading screen, fits the window to
        /// the working area now and every second after, disables user resizing, and outside
        /// standalone mode opens the quote, closing the window if that fails.
        /// </summary>
        private async void Form_Loaded(object sender, RoutedEventArgs e)
        {
            if (FormIsLoaded) return;

            ApplicationLoading.CloseForm();
            FormIsLoaded = true;
            // Make this visually appear above the center point opener
            WindowStartupLocation = System.Windows.WindowStartupLocation.Manual;

            // Called directly once so the window is sized before the first timer tick.
            PerformPeriodicSizingUIAdjustments(null, null);

            
            ResizeMode = ResizeMode.NoResize;

            FormSizeTimer = new DispatcherTimer();
            FormSizeTimer.Tick += PerformPeriodicSizingUIAdjustments;
            FormSizeTimer.Interval = new TimeSpan(0, 0, 1);
            FormSizeTimer.Start();


            if (ApplicationContext != TouchQuoteAssessmentsContext.Standalone)
            {
                if (!(await ShowAssessmentViewForQuoteAsync(m_oQuote)))
                {
                    Close();
                }
            }

        }

        /// <summary>
        /// Fits the window to the working area of the parent form's screen, or the primary screen,
        /// so the taskbar is not covered. If the top overlay asks to stay above the touch keyboard,
        /// it is placed in the space above the keyboard when one is found, and centered otherwise.
        /// </summary>
        private void PerformPeriodicSizingUIAdjustments(object sender, EventArgs args)
        {
            // Use the working area for setting stuff or in touch mode the entire form gets covered up by the touch keyboard
            Screen oScreen = null;
            if (MyParentForm != null)
            {
                oScreen = Screen.FromHandle(MyParentForm.Handle);
            }
            if (oScreen == null)
            {
                oScreen = Screen.PrimaryScreen;
            }

            // Match this form up to the working area.
            double newTop = oScreen.WorkingArea.Left;
            double newWidth = oScreen.WorkingArea.Width;
            double newLeft = oScreen.WorkingArea.Top;
            double newHeight = oScreen.WorkingArea.Height;

            // Bounds are written only when one differs, avoiding a layout pass on each tick when
            // nothing moved.
            if (newTop != this.Left || newWidth != Width || newLeft != this.Top || newHeight != Height)
            {
                Left = newTop;
                Width = newWidth;
                Top = newLeft;
                Height = newHeight;
            }

            if (m_oCurrentlyDisplayingModalUserControls.Count > 0)
            {
                UserControl oControl = m_oCurrentlyDisplayingModalUserControls[m_oCurrentlyDisplayingModalUserControls.Count - 1];
                // IsLoaded is required because ActualHeight is only meaningful after the control
                // has been laid out.
                if (oControl is IModalUserControl && oControl.IsLoaded)
                {
                    if (GetModalUserControlProperties(oControl).KeepAboveTouchKeyboard)
                    {
                        var location = TormeVex.UIHelper.FindTouchKeyboardLocation();
                        if (location != null)
                        {
                            UIHelper.RECT touchKeyboardRect = location.Value;
                            var controlHeight = oControl.ActualHeight;
                            oControl.VerticalAlignment = VerticalAlignment.Top;
                            // The top margin centers the control in the gap above the keyboard,
                            // clamped at zero. With the keyboard top at 700, window top 0 and a
                            // 300-high control, the margin is 200.
                            oControl.Margin = new Thickness(0, Math.Max((touchKeyboardRect.Top - Top - controlHeight) / 2, 0), 0, 0);
                        }
                        else
                        {
                            oControl.VerticalAlignment = VerticalAlignment.Center;
                            oControl.Margin = new Thickness(0);
                        }
                    }
                }
            }
        }

        /// <summary>
        /// Reads placement settings from the control type's attribute and falls back to a default
        /// attribute, so callers never get null.
        /// </summary>
        private TouchQuoteModalUserControlAttribute GetModalUserControlProperties(UserControl UserControl)
        {
            var oDefinition = (TouchQuoteModalUserControlAttribute)Attribute.GetCustomAttribute(UserControl.GetType(), typeof(TouchQuoteModalUserControlAttribute));
            if (oDefinition == null)
            {
                oDefinition = new TouchQuoteModalUserControlAttribute();
            }

            return oDefinition;
        }

        /// <summary>
        /// Builds the shared style dictionary if it does not exist yet. The base stylesheet is
        /// decrypted from the assembly's folder and processed for graphics mode and title bar
        /// color; one optional custom overlay from the debug path or assembly folder is inserted;
        /// names are rewritten; styles for control types this library cannot reference are removed;
        /// and the text is parsed into a ResourceDictionary published under the lock.
        /// </summary>
        public static void EnsureStyleDictionaryBuilt(string debugPath, string TitleBarColor)
        {
            ResourceDictionary dictToUse;
            // The lock covers only the read and the final write, so building happens outside it.
            lock (m_oStyleLocker)
            {
                dictToUse = FormStyles;
            }

            if (dictToUse == null)
            {
                // The upper 16 bits of RenderCapability.Tier are the rendering tier; tier 0
                // (software rendering) selects the low-graphics style sheet path here.
                bool IsInLowGraphicsMode = (RenderCapability.Tier >> 16) == 0;
                string strCurrentDirBasedOnApp = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
                string CurrentDir;
                // The debug path only changes where custom overlays are looked up; the base
                // stylesheet always comes from the assembly's folder.
                if (string.IsNullOrEmpty(debugPath))
                {
                    CurrentDir = strCurrentDirBasedOnApp;
                }
                else
                {
                    CurrentDir = debugPath;
                }

                Encryption oCrypto = new Encryption();
                string xamlDictionary = oCrypto.Decrypt(Path.Combine(strCurrentDirBasedOnApp, "WPFAssessmentLineItemControlStyleDictionary.enc")) + Environment.NewLine;

                xamlDictionary = TouchQuoteWPFShared.ProcessTouchQuoteStandardStyleSheet(xamlDictionary, IsInLowGraphicsMode, TitleBarColor);

                string CustomStyleDictionaryPath = Path.Combine(CurrentDir, "CustomWPFAssessmentLineItemControlStyleDictionary.enc");
                string CustomStyleDictionaryPathSoftwareMode = Path.Combine(CurrentDir, "CustomWPFAssessmentLineItemControlStyleDictionarySoftwareMode.enc");
                string CustomStyleDictionaryPathSoftwareModeForHardware = Path.Combine(CurrentDir, "CustomWPFAssessmentLineItemControlStyleDictionarySoftwareModeForHardware.enc");

                // The first existing file wins: the software-mode-for-hardware overlay only in
                // low-graphics mode, then the software-mode overlay, then the plain custom
                // overlay. At most one overlay is applied.
                string keyPath = null;
                if (IsInLowGraphicsMode && File.Exists(CustomStyleDictionaryPathSoftwareModeForHardware))
                {
                    keyPath = CustomStyleDictionaryPathSoftwareModeForHardware;
                }
                else if (File.Exists(CustomStyleDictionaryPathSoftwareMode))
                {
                    keyPath = CustomStyleDictionaryPathSoftwareMode;
                }
                else if (File.Exists(CustomStyleDictionaryPath))
                {
                    keyPath = CustomStyleDictionaryPath;
                }
                if (!string.IsNullOrEmpty(keyPath))
                {
                    string xamlChange = oCrypto.Decrypt(keyPath);
                    // The base stylesheet must contain a closing ResourceDictionary tag; the
                    // overlay goes just before the last one so its entries become children of the
                    // root dictionary.
                    int index = xamlDictionary.LastIndexOf("</ResourceDictionary>");
                    xamlDictionary = xamlDictionary.Insert(index, xamlChange);
                }

                xamlDictionary = xamlDictionary.Replace("BraberenForm", "PKTestHarness");

                // Strip out all styles targeting controls that are defined in assemblies this library can't reference;
                // loading them would fail because the Xaml can't resolve the target class.

                XmlDocument oDoc = new XmlDocument();
                oDoc.LoadXml(xamlDictionary);

                // Matches are collected first and removed afterwards, because removing children
                // while enumerating ChildNodes would disturb the enumeration.
                List<XmlNode> StylesToRemove = new List<XmlNode>();

                foreach (XmlNode oNode in oDoc.DocumentElement.ChildNodes)
                {
                    if (oNode.NodeType != XmlNodeType.Element)
                    {
                        continue;
                    }
                    if (oNode.Name != "Style")
                    {
                        continue;
                    }
                    // Styles without TargetType, and non-Style elements, are kept whatever their
                    // content.
                    XmlNode oTargetTypeNode = oNode.Attributes.GetNamedItem("TargetType");
                    if (oTargetTypeNode == null)
                    {
                        continue;
                    }
                    string TargetType = oTargetTypeNode.Value;
                    if (TargetType.Contains("AssessmentTextBox") || TargetType.Contains("ProjectInformationDateFieldButton") || TargetType.Contains("ucTouchQuoteAssessmentPresentations") ||
                        TargetType.Contains("ucTouchQuoteAssessmentQuotes") || TargetType.Contains("TouchQuoteQuoteTileButton") || TargetType.Contains("QuoteTileContextMenu") || TargetType.Contains("ucTouchQuoteAssessmentProjects") ||
                        TargetType.Contains("ucDateTimeSelector") || TargetType.Contains("PresentationButton"))
                    {
                        StylesToRemove.Add(oNode);
                    }
                }

                foreach (XmlNode oNode in StylesToRemove)
                {
                    oDoc.DocumentElement.RemoveChild(oNode);
                }

                xamlDictionary = oDoc.DocumentElement.OuterXml;

                // Parsing the filtered XAML creates the dictionary; a malformed overlay makes
                // LoadXml or XamlReader throw to the caller.
                ResourceDictionary oDictionary = (ResourceDictionary)System.Windows.Markup.XamlReader.Load(System.Xml.XmlReader.Create(new System.IO.StringReader(xamlDictionary)));

                lock (m_oStyleLocker)
                {
                    FormStyles = oDictionary;
                    // The number prompt control gets the same dictionary so its styles match this
                    // window's.
                    ucPromptNumber.PreloadedStyles = oDictionary;
                }
            }
        }

        private void MenuTileButton_Click(object sender, RoutedEventArgs e)
        {
        }
        private void btnMainMenu_Click(object sender, RoutedEventArgs e)
        {
        }
        /// <summary>
        /// Clicks on the mask are forwarded to the topmost overlay, and only while the slide-out is
        /// closed and that overlay implements IModalUserControl.
        /// </summary>
        private void btnViewMask_Click(object sender, RoutedEventArgs e)
        {
            if (!SlideOutMenuIsOpen() && m_oCurrentlyDisplayingModalUserControls.Count > 0)
            {
                var control = m_oCurrentlyDisplayingModalUserControls[m_oCurrentlyDisplayingModalUserControls.Count - 1];
                if (control is IModalUserControl)
                {
                    ((IModalUserControl)control).HandleClickOutsideBounds();
                }
            }
        }


        /// <summary>
        /// Builds configured lines from lines that have assessments only, without using the latest
        /// PK, and passes each returned line through AfterConfigureLine. An exception is shown and
        /// nothing is applied.
        /// </summary>
        private void DoBuild(LineItemMasterList linesToBuild)
        {
            CallConfigurator oCallConfigurator = GetCallConfigurator(GetWindowHandle().Handle, m_oQuote);

            bool bUseCustomerListPriceCodes = AppObject.UseCustomerListPriceCodes(m_oQuote.ClientID);
            oCallConfigurator.UseLatestPK = false;
            oCallConfigurator.UpdateAssessmentBasedOnConfiguration = ApplicationContext == TouchQuoteAssessmentsContext.Standalone;
            bool boolResult = false;
            LineItemMasterList oLIMs = null;
            try
            {
                boolResult = oCallConfigurator.BuildLineItemMastersFromAssessment(linesToBuild, out oLIMs, false, false);
            }
            catch (Exception ex)
            {
                ErrorHandler eh = new ErrorHandler(ex);
                eh.ShowDialog();
            }

            // Buttons are refreshed once after all returned lines are applied, not per line.
            if (boolResult && oLIMs != null)
            {
                for (int n = 0; n < oLIMs.Count; n++)
                {
                    AfterConfigureLine(oLIMs[n]);
                }
                UpdateFloatingButtons();
            }
        }

        //Additional Button
        private void btnAdditional_Click(object sender, RoutedEventArgs e)
        {
        }

        /// <summary>
        /// Recomputes the quote's totals with the pricing parameters the application object
        /// supplies for it.
        /// </summary>
        static private void UpdatePricingTotals(clsQuotation oQuote, clsApplicationObject AppObject)
        {
            Pricing.ProcessQuoteTotals(oQuote, AppObject.GetQuotePricingParams(oQuote));
        }

        private void Form_Closed(object sender, EventArgs e)
        {
        }

        /// <summary>
        /// A set DialogResult means a deliberate close, so it proceeds. Open overlays block
        /// closing. In the grid view the dirty check runs; in every other case the close proceeds
        /// after configurators are cancelled and the timer stopped without closing again.
        /// </summary>
        private async void Form_Closing(object sender, CancelEventArgs e)
        {
            bool RunAsynchronousClose = false;
            List<Guid> oDirtyQuotesToUpload = null;
            bool DoRunPostUploadFinishLogic = false;

            bool cancelClose;

            if (DialogResult != null)
            {
                cancelClose = false;
            }
            else if (m_oCurrentlyDisplayingModalUserControls.Count > 0)
            {
                cancelClose = true;
            }
            else
            {
                // Only the grid view can hold unsaved work, so only it prompts before closing.
                bool bKeepOpen = m_eCurrentFormView == CurrentFormView.AssessmentLineGrid;
                if (bKeepOpen)
                {
                    // When the prompt is shown, the close is cancelled now and redone once the
                    // user confirms.
                    Task<bool> oClosingTask = HandleClosingLineGridAsync(false);
                    // A clean quote completes synchronously, because HandleClosingLineGridAsync
                    // returns without awaiting; only a shown prompt leaves the task pending. After
                    // Yes, RunPostUploadFinishLogic sets DialogResult and closes again, and that
                    // second pass takes the first branch.
                    if (!oClosingTask.IsCompleted)
                    {
                        e.Cancel = true;
                        if (await oClosingTask)
                        {
                            RunPostUploadFinishLogic(false, true);
                        }
                        return;
                    }
                    bKeepOpen = !await oClosingTask;
                }
                if (bKeepOpen)
                {
                    cancelClose = true;
                }
                else if (ApplicationContext != TouchQuoteAssessmentsContext.Standalone)
                {
                    DoRunPostUploadFinishLogic = true;
                    cancelClose = false;
                }
                else //close
                {
                    cancelClose = false;
                    DoRunPostUploadFinishLogic = true;
                }
            }

            if (DoRunPostUploadFinishLogic)
            {
                RunPostUploadFinishLogic(false, false);
            }

            if (cancelClose) e.Cancel = true;

            if (RunAsynchronousClose)
            {
                await DoCloseAsync(false, oDirtyQuotesToUpload);
            }
        }

        #region IThreadedDialogControlHost members

        /// <summary>
        /// Sites the control and waits on its reset event on a thread-pool thread so the UI thread
        /// stays responsive; the continuation runs back on the UI thread to unsite it. The control
        /// must implement IModalUserControl or the cast throws.
        /// </summary>
        public async Task RunModalDialogControlAsync(UserControl ThreadedDialogControl)
        {
            SiteModalUserControl(ThreadedDialogControl);

            await Task.Run(() =>
                ((IModalUserControl)ThreadedDialogControl).ResetEvent.WaitOne()
            );
            UnsiteModalUserControl(ThreadedDialogControl);
        }
        #endregion

        #region IMessageBoxHost Members

        public async Task<System.Windows.Forms.DialogResult> ShowMessageBoxAsync(string Message, System.Windows.Forms.MessageBoxButtons Buttons)
        {
            return await ShowMessageBoxAsync(Message, Buttons, null);
        }

        /// <summary>
        /// Shows a message box overlay and returns the button the user chose. With a countdown, OK
        /// is the result used when it closes by itself.
        /// </summary>
        public async Task<System.Windows.Forms.DialogResult> ShowMessageBoxAsync(string Message, System.Windows.Forms.MessageBoxButtons Buttons, int? AutoCloseCountdown)
        {
            System.Windows.Forms.DialogResult? oAutoCloseResult = null;
            if (AutoCloseCountdown != null)
            {
                oAutoCloseResult = System.Windows.Forms.DialogResult.OK;
            }

            ucTouchQuoteMessageBox oMessageBox = new ucTouchQuoteMessageBox(Message, Buttons, FormStyles, AutoCloseCountdown, oAutoCloseResult);
            await RunModalDialogControlAsync(oMessageBox);
            return oMessageBox.Result;
        }

        #endregion

        /// <summary>
        /// Keeps the content column as wide as the window. The percentage applies only when no
        /// absolute width is set; with a 1200-wide window and 0.25, the slide-out is 300 wide.
        /// </summary>
        private void Form_LayoutUpdated(object sender, EventArgs e)
        {
            this.colContent.Width = new GridLength(this.ActualWidth);

            if (SlideOutWidthPercentage > 0 && SlideOutWidthAbsolute <= 0)
            {
                this.grdSlideOut.Width = this.ActualWidth * SlideOutWidthPercentage;
            }
        }

        /// <summary>
        /// Marking the feedback handled stops the window from being dragged when a touch pan
        /// reaches the end of scrollable content.
        /// </summary>
        private void grdMain_ManipulationBoundaryFeedback(object sender, ManipulationBoundaryFeedbackEventArgs e)
        {
            e.Handled = true;
        }

        /// <summary>
        /// The grid handles mouse-down before any child control sees it.
        /// </summary>
        private void Form_PreviewMouseDown(object sender, MouseButtonEventArgs e)
        {
            ctlGrid.ProcessPreviewMouseDown(sender, e);
        }
    }
}
