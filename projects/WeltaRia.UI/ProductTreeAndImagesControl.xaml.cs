using TormeVex;
using TormeVex.PerformanceData;
using ZALDETIA.CommonUI;
using ZALDETIA.ConfiguratorBusinessLogic;
using WeltaRia.BusinessLogic;
using WeltaRia.Data;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Drawing.Imaging;
using System.IO;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Documents;
using System.Windows.Input;
using System.Windows.Media;
using System.Windows.Media.Imaging;

namespace WeltaRia.UI {
    using Point = System.Windows.Point; // the model's WeltaRia.Point would be found first
    /// <summary>
    /// Interaction logic for ProductTreeAndImagesControl.xaml
    /// </summary>
    public partial class ProductTreeAndImagesControl : UserControl {
        /// <summary>
        /// Event raised when a windowset is selected in the images area.
        /// </summary>
        /// <param name="ChosenImage">Product tree image object that was chosen.</param>
        /// <param name="AlreadyRetrievedWindowset">When available, the windowset that was previously loaded for
        /// number wide display on the original form. Simply pass this along to SelectionFormWrapper.GetFormToContinueWith.</param>
        /// <param name="NumberWideAnswer">If not null, this windowset is being directly answered by this selected answer.</param>
        public delegate void WindowsetChosenHandler(WindowSetImages ChosenImage, AWindowset AlreadyRetrievedWindowset, Answer NumberWideAnswer);
        public event WindowsetChosenHandler WindowsetChosen;
        /// <summary>
        /// Event raised when a tree node is selected in the images area.
        /// </summary>
        /// <param name="ChosenTreeNode">Product tree image object that was chosen.</param>
        public delegate void TreeNodeChosenHandler(TreeNodeInTree ChosenTreeNode);
        public event TreeNodeChosenHandler TreeNodeChosen;
        /// <summary>
        /// Event raised when a quick code is selected in the images area.
        /// </summary>
        /// <param name="ChosenQuickCode">Product tree image object that was chosen.</param>
        public delegate void QuickCodeChosenHandler(QuickCodeInTree ChosenQuickCode);
        public event QuickCodeChosenHandler QuickCodeChosen;
        /// <summary>
        /// Event raised when the "Parts" menu option is selected from an image context menu.
        /// </summary>
        /// <param name="ChosenImage">Product tree image object that was chosen.</param>
        public delegate void ImagePartsClickHandler(IProductTreeImage ChosenImage);
        public event ImagePartsClickHandler ImagePartsClick;
        /// <summary>
        /// Event raised when a product tree image is dragged
        /// </summary>
        /// <param name="DragID">Windowset ID of the dragged image.</param>
        public delegate void ProductTreeImageDragging(int DragID);
        public event ProductTreeImageDragging Dragging;
        /// <summary>
        /// Event raised when a navigation hyperlink is selected from the images area header.
        /// </summary>
        /// <param name="CurrentNode">Tree node to navigate to.</param>
        public delegate void NavigateToNode(TreeViewItem CurrentNode);
        public event NavigateToNode NavigateToSpecifiedNode;
        /// <summary>
        /// Event raised when a number wide button is chosen, but the parent form has not computed
        /// which number wide windowset should be chosen instead, say, when pressing the "Previous" button
        /// that chose a windowset to begin layout creation.
        /// </summary>
        /// <param name="SelectedWindowSetImage">Product tree image object that was chosen.</param>
        public delegate AWindowset GetWindowset(WindowSetImages SelectedWindowSetImage);
        public event GetWindowset GetWindowsetForImageNumberWideDisplay;

        private bool m_HideNumbers;//new property 5/9/17
        private bool m_EnableDrag;
        private bool m_HitEnterLabelUsed;
        private bool m_bPartsVisible;
        private bool m_bSelectVisible;
        private ProductTreeImage m_oMouseDownImage; //currently depressed image
        private ProductTreeImage m_oCurrentlyFocusedImage; //currently focused image
        private Point m_oMousePosition;
        private TreeViewItem m_oCurrentTreeNode;
        private BackgroundWorker m_oImageLoadingBackgroundWorker;
        private List<BackgroundWorker> m_oWindowSetLoadingBackgroundWorkers; //many can run
        private bool m_bCanDisplayNumberWideButtons;//per box

        /// <summary>
        /// Code-behind class for the images area of the selection forms for Cavity and Kanban.
        /// Also used for quick selection forms like attributes, hinges, and miscellaneous entries.
        /// </summary>
        public ProductTreeAndImagesControl() {
            InitializeComponent();
            MyProductTreeView.HandleSelectedItem += MyProductTreeView_HandleSelectedItem;
            MyProductTreeView.EnterSelectedItem += MyProductTreeView_EnterSelectedItem;
            m_HideNumbers = false;//default to display 5/9/17
            m_EnableDrag = false;
            m_HitEnterLabelUsed = false;
            m_bPartsVisible = false;
            m_bSelectVisible = false;
            m_oMousePosition = new Point(0, 0);
            Background = SystemColors.ControlBrush;
            m_oWindowSetLoadingBackgroundWorkers = new List<BackgroundWorker>();
        }
        /// <summary>
        /// Must call, since I don't allow the ParadigmPlusAppConfig to be a dependency property.
        /// </summary>
        public void Initialize(ParadigmPlusAppConfig AppConfig, bool CanDisplayNumberWideButtons) {
            m_bCanDisplayNumberWideButtons = CanDisplayNumberWideButtons;
            m_HideNumbers = AppConfig.HideWindowsetNumberOnSelectionForm;
        }
        public bool PartsMenuOptionVisible {
            set { m_bPartsVisible = value; }
        }
        public bool SelectMenuOptionVisible {
            set { m_bSelectVisible = value; }
        }
        /// <summary>
        /// Images will be enabled to drag, which will trigger an event. This is triggered off mouse movement.
        /// </summary>
        public bool EnableDrag {
            get { return m_EnableDrag; }
            set { m_EnableDrag = value; }
        }
        /// <summary>
        /// Do not setup a HitEnter label until HitEnter key press is verified by parent form.
        /// </summary>
        public bool UseHitEnterLabel {
            get { return m_HitEnterLabelUsed; }
            set { m_HitEnterLabelUsed = value; }
        }
        public bool EnterSelectsSingleImageEntry {
            get;
            set;
        }
        public ConfiguratorAppObject ConfigAppObject {
            get;
            set;
        }
        /// <summary>
        /// Clear previous state, perhaps before loading a whole new product tree.
        /// </summary>
        public void Clear() {//5/9/17
            UnwireEvents();
            m_oCurrentlyFocusedImage = null;
            m_oMouseDownImage = null;
            wrapPanelItems.Children.Clear();
        }
        /// <summary>
        /// Clear and rebuild the images based off the passed entries (which might be from a product tree or a collection of stock products).
        /// </summary>
        /// <param name="Entries">The image objects in the tree.</param>
        /// <param name="CurrentTreeNode">The product tree node radiating this collection of images.</param>
        public void ShowImages(IEnumerable<IProductTreeImage> Entries, TreeViewItem CurrentTreeNode) {

            //try to stop any previsouly running image load workers
            if (m_oImageLoadingBackgroundWorker != null && m_oImageLoadingBackgroundWorker.IsBusy) {
                // CancelAsync only raises a flag. The old worker keeps running until its next
                // CancellationPending check, so it may still paint one more image after this
                // point.
                m_oImageLoadingBackgroundWorker.CancelAsync();
            }

            //in case delayed note of rendering, let's flinch all this in (makes a huuuge difference on picture selections where there are many more images loading than WindowSetImages)
            Visibility oOriginalVisibility = Visibility;
            // The control stays hidden while children are added and the header is rebuilt, so WPF
            // does not lay out and render after every Add. Visibility is restored before the
            // background load starts.
            Visibility = Visibility.Hidden;

            // Clear unwires the handlers from the old images and resets the focused and pressed
            // images. That has to happen before the new children are added, or stale references
            // would point into the old set.
            Clear();//5/9/17
            scrollWrapPanel.ScrollToTop();
            //record background loading if products with pictures
            List<InformationForDisplayEntryBackgroundLoad> oInformationForBackgroundLoadList = new List<InformationForDisplayEntryBackgroundLoad>();
            bool bDoBackgroundImageLoad = false;
            foreach (IProductTreeImage oIProductTreeImage in Entries) {
                bDoBackgroundImageLoad = true;
                ProductTreeImageType oType = oIProductTreeImage.Type;
                string sWindowsetValue = null;
                bool bPartsValue = false;

                switch (oType) {
                    case ProductTreeImageType.WindowSet:
                        WindowSetImages oWindowset = (WindowSetImages)oIProductTreeImage;
                        // When numbers are shown, the label takes the form "Name [ID]". For
                        // example, Name "Casement" with WindowSetID 42 becomes "Casement [42]".
                        sWindowsetValue = m_HideNumbers ? oWindowset.Name : oWindowset.Name + " [" + oWindowset.WindowSetID.ToString() + "]";
                        bPartsValue = m_bPartsVisible;
                        break;
                    case ProductTreeImageType.Tree:
                        bPartsValue = m_bPartsVisible;
                        break;
                }

                // The ProductTreeImage keeps the data object in its Tag. ChooseItem, drag and the
                // parts handler all cast Tag back to IProductTreeImage or WindowSetImages.
                ProductTreeImage oProductTreeImage = new ProductTreeImage(oIProductTreeImage, sWindowsetValue, bPartsValue, m_bSelectVisible);
                oProductTreeImage.MouseLeave += oProductTreeImage_ImageMouseLeave;
                oProductTreeImage.NumberWideSelected += oProductTreeImage_NumberWideSelected;
                oProductTreeImage.ImageSelected += oProductTreeImage_ImageSelected;
                oProductTreeImage.PartsSelected += oProductTreeImage_PartsSelected;
                wrapPanelItems.Children.Add(oProductTreeImage);
                oInformationForBackgroundLoadList.Add(new InformationForDisplayEntryBackgroundLoad(oProductTreeImage, oIProductTreeImage));
            }
            SetHeaderFromTreeNode(CurrentTreeNode);

            //restore render behavior (see above)
            Visibility = oOriginalVisibility;
            // An empty Entries collection leaves the flag false, so no worker is started and the
            // panel stays empty.
            if (bDoBackgroundImageLoad) {
                bool bNeedNewBackgroundWorker = false;
                if (m_oImageLoadingBackgroundWorker == null) {
                    bNeedNewBackgroundWorker = true;
                } else if (m_oImageLoadingBackgroundWorker.IsBusy) {
                    //unwire existing since it's still going
                    m_oImageLoadingBackgroundWorker.DoWork -= m_oBackgroundWorker_DoWork;
                    bNeedNewBackgroundWorker = true;
                }
                if (bNeedNewBackgroundWorker) {
                    m_oImageLoadingBackgroundWorker = new BackgroundWorker();
                    m_oImageLoadingBackgroundWorker.WorkerSupportsCancellation = true;
                    m_oImageLoadingBackgroundWorker.DoWork += m_oBackgroundWorker_DoWork;
                }
                // The list is built on the UI thread and only read by the worker. A new list is
                // made on every call, so workers never share one.
                m_oImageLoadingBackgroundWorker.RunWorkerAsync(oInformationForBackgroundLoadList);
            }
        }

        /// <summary>
        /// Returns the number of items in the display area.
        /// </summary>
        public int ItemCount {
            get {
                return wrapPanelItems.Children.Count;
            }
        }
        /// <summary>
        /// Choose the first item only when the parent form wants to (say EnterSelectsSingleImageEntry is true).
        /// </summary>
        public void ChooseFirstItem() {
            if (ItemCount > 0) {
                ProductTreeImage ProductTreeImage = (ProductTreeImage)wrapPanelItems.Children[0];
                ChooseItem(ProductTreeImage, ProductTreeImage.NumberWideAnswerIfOnlyOnePresent, false);
            }
        }
        /// <summary>
        /// Focus first item when requested by parent form.
        /// </summary>
        public void FocusFirstItem() {
            if (ItemCount > 0) {
                ((ProductTreeImage)wrapPanelItems.Children[0]).SetFocus();
            }
        }
        /// <summary>
        /// Focus last item when requested by parent form.
        /// </summary>
        public void FocusLastItem() {
            if (ItemCount > 0) {
                ((ProductTreeImage)wrapPanelItems.Children[wrapPanelItems.Children.Count - 1]).SetFocus();
            }
        }
        /// <summary>
        /// Newly added so we could hide this when window too short (say, for cabinet id selection form).
        /// </summary>
        public bool DisplayHeader {
            set {
                brdHeader.Visibility = value ? Visibility.Visible : Visibility.Collapsed;
            }
        }
        /// <summary>
        /// Unwire the event handlers to make sure nothing leaks.
        /// </summary>
        public void UnwireEvents() {
            foreach (ProductTreeImage oProductTreeImage in wrapPanelItems.Children) {
                oProductTreeImage.MouseLeave -= oProductTreeImage_ImageMouseLeave;
                oProductTreeImage.NumberWideSelected -= oProductTreeImage_NumberWideSelected;
                oProductTreeImage.ImageSelected -= oProductTreeImage_ImageSelected;
                oProductTreeImage.PartsSelected -= oProductTreeImage_PartsSelected;
            }
        }
        /// <summary>
        /// Set the information in the image area header based on the new tree node.
        /// </summary>
        /// <param name="NewTreeNode">New tree node (maybe null to just display "Select an option").</param>
        public void SetHeaderFromTreeNode(TreeViewItem NewTreeNode) {
            textHeader.Inlines.Clear();

            if (NewTreeNode == null) {
                textHeader.Text = "Click an option";
                btnPrevious.Visibility = Visibility.Hidden;
            } else {
                //create stack from bottom most which is just before the root node, to the root node
                Stack<TreeViewItem> nodeStack = new Stack<TreeViewItem>();
                // The stack is filled from the selected node up to the top-level item, so popping
                // yields the path root-first. For a three-level path A > B > C, the pops give A,
                // B, then C.
                nodeStack.Push(NewTreeNode);
                TreeViewItem oParentNode = NewTreeNode.Parent as TreeViewItem;
                while (oParentNode != null) {
                    nodeStack.Push(oParentNode);
                    oParentNode = oParentNode.Parent as TreeViewItem;
                }

                int iSizeTotal = nodeStack.Count;

                //first tree node is special so display separately
                Hyperlink oHyperlink = new Hyperlink();
                oHyperlink.Focusable = false;
                oHyperlink.Inlines.Add("Root");
                oHyperlink.Click += oHyperlink_Click;
                // The Tag is the number of Parent steps to take back from the current node. The
                // "Root" link uses the full depth, which walks past the top-level item to null,
                // and NavigateToSpecifiedNode then receives null.
                oHyperlink.Tag = iSizeTotal;
                textHeader.Inlines.Add(oHyperlink);

                for (int i = 0; i < iSizeTotal; i++) {
                    TreeViewItem oTreeNode = nodeStack.Pop();
                    textHeader.Inlines.Add(" > ");
                    if (i == iSizeTotal - 1) {
                        //last node gets just plain text
                        textHeader.Inlines.Add(oTreeNode.Header.ToString());
                    } else {
                        //it's got a hyperlink
                        oHyperlink = new Hyperlink();
                        oHyperlink.Focusable = false;
                        oHyperlink.Inlines.Add(oTreeNode.Header.ToString());
                        oHyperlink.Click += oHyperlink_Click;
                        // For depth 3, i = 0 (A) gets Tag 2 and i = 1 (B) gets Tag 1. C is the
                        // last node and becomes plain text.
                        oHyperlink.Tag = iSizeTotal - i - 1;
                        textHeader.Inlines.Add(oHyperlink);
                    }
                }
                btnPrevious.Visibility = Visibility.Visible;
            }
            m_oCurrentTreeNode = NewTreeNode;
        }
        /// <summary>
        /// Parent form needs to manipulate the tree for recording previous... magic.
        /// </summary>
        public ProductTreeViewControl ProductTreeViewControl {
            get { return MyProductTreeView; }
        }

        /// <summary>
        /// Get actual width of tree. Used by parent forms for user preference when user resizes selection form.
        /// </summary>
        public int GetTreeWidth() {
            // ActualWidth is fractional, so Convert.ToInt32 rounds it to the nearest whole pixel,
            // with banker's rounding at .5.
            return Convert.ToInt32(TreeCol.ActualWidth);
        }
        /// <summary>
        /// Set tree width (dragged in by user). Used by parent forms both to reset to user preference or
        /// when there are no items to display.
        /// </summary>
        public void SetTreeWidth(int NewWidth) {
            try {
                TreeCol.Width = new GridLength(NewWidth, GridUnitType.Pixel);
            } catch {
                //don't care... some wacked out thing was happening
            }
        }
        /// <summary>
        /// When the user restores the sizing from their preferences, just set them both as relative (even though they were
        /// not saved as such).
        /// </summary>
        public void SetTreeAndImagesWidthsAsRelative() {
            double dlTreeActualWidth = TreeCol.ActualWidth;
            double dlImagesActualWidth = ImagesCol.ActualWidth;
            // The current pixel widths are used as star weights. For example, 200 and 600 become
            // 200* and 600*, which keeps the 1:3 split as the window resizes.
            TreeCol.Width = new GridLength(dlTreeActualWidth, GridUnitType.Star);
            ImagesCol.Width = new GridLength(dlImagesActualWidth, GridUnitType.Star);
        }
        /// <summary>
        /// When collapsing or showing the image area, toggle grdMain visibility.
        /// </summary>
        public void SetImagesVisible(bool ImagesVisible) {
            grdMain.Visibility = ImagesVisible ? Visibility.Visible : Visibility.Hidden;
        }
        /// <summary>
        /// Select first node in product tree and focus it.
        /// </summary>
        public void SelectFirstNodeAndFocus() {
            MyProductTreeView.SelectFirstNodeAndFocus();
        }

        //product tree
        #region Rebroadcast Selected Item: ProductTreeViewControl

        /// <summary>
        /// Guess I need to rebroadcast the selected item.
        /// </summary>
        public event ProductTreeViewControl.OnSelectedItemHandler HandleSelectedItem;

        private void MyProductTreeView_EnterSelectedItem(object sender, KeyEventArgs e) {
            if (EnterSelectsSingleImageEntry) {
                // Enter picks the entry directly only when exactly one image is shown. Otherwise
                // the key is left unhandled for the tree.
                if (ItemCount == 1) {
                    ChooseFirstItem();
                    e.Handled = true;
                }
            }
        }

        private void MyProductTreeView_HandleSelectedItem(TreeNodeData oTreeNodeData, TreeViewItem TreeNode) {
            // This raises the event without a null check, so a parent must subscribe to
            // HandleSelectedItem before the tree can raise a selection.
            HandleSelectedItem(oTreeNodeData, TreeNode);
        }
        #endregion
        //region for images area
        #region MouseDown, Move, Up, Leave, GotFocus

        private void wrapPanelItems_MouseUp(object sender, MouseButtonEventArgs e) {
            if (e.ChangedButton == MouseButton.Left) {
                //the item must be the same as the item from which the mouse down came in order to activate
                //"pressed item" is "button" i.e., there is now a "selected item"
                if (e.Source == m_oMouseDownImage) {
                    ChooseItem(m_oMouseDownImage, m_oMouseDownImage.NumberWideAnswerIfOnlyOnePresent, true);
                }
                if (m_oMouseDownImage != null) {
                    m_oMouseDownImage.DisplayAsUnpressed();
                }
                m_oMouseDownImage = null;
            }
        }

        private void wrapPanelItems_MouseDown(object sender, MouseButtonEventArgs e) {
            if (e.ChangedButton == MouseButton.Left) {
                //mouse down is simular to pressing a button... when the item is un-pressed, it's considered
                //"selected"... button analogy: mouse down, then when the mouse is released, the button is then "Clicked"
                ProductTreeImage oProductTreeImage = (ProductTreeImage)e.Source;
                m_oMouseDownImage = oProductTreeImage;
                oProductTreeImage.DisplayAsPressed();
            }
        }

        /// <summary>
        /// When the mouse cursor moves over an image, make that the focused image, so it'll become highlighted.
        /// When the mouse, with button still pressed, moves over a window set image, and drag is enabled, then
        /// raise Dragging event so parent form can start dragging the image elsewhere in the program.
        /// </summary>
        private void wrapPanelItems_MouseMove(object sender, MouseEventArgs e) {
            ProductTreeImage oProductTreeImage = (ProductTreeImage)e.Source;

            Point ptPosition = Mouse.GetPosition(this);
            double dlXDiff = (ptPosition.X - m_oMousePosition.X);
            double dlYDiff = (ptPosition.Y - m_oMousePosition.Y);
            //have to be moving via the mouse
            if (Math.Abs(dlXDiff) > 1 || Math.Abs(dlYDiff) > 1) {
                m_oMousePosition = ptPosition;
                if (oProductTreeImage != m_oCurrentlyFocusedImage) {
                    oProductTreeImage.SetFocus();
                }
            }

            //mouse might still be over the window set image, but the user wants to drag the image elsewhere in the program
            if (e.LeftButton == MouseButtonState.Pressed && m_EnableDrag && Dragging != null) {
                object oTagObject = oProductTreeImage.Tag;
                if (oTagObject is WindowSetImages) {
                    int iWindowsetID = ((WindowSetImages)oTagObject).WindowSetID;
                    if (iWindowsetID != -1) {
                        Dragging(iWindowsetID);
                    }
                }
            }
        }

        /// <summary>
        /// Mouse is gone from the button, so if the button was pressed, that is "unpressed".
        /// Also, if this image previously had focus, since that is no longer desired (mouse
        /// has now already moved on), then make sure this doesn't keep focus. Unfortunately,
        /// in XAML, for every element you move to, relative to that element, you must say
        /// Focusable = false, IsTabStop = false, Background = null, and BorderStyle = null.
        /// </summary>
        private void oProductTreeImage_ImageMouseLeave(object sender, MouseEventArgs e) {
            if (m_oMouseDownImage == sender) {
                m_oMouseDownImage.DisplayAsUnpressed();
                m_oMouseDownImage = null;
            }
            if (m_oCurrentlyFocusedImage == sender) {
                // textNoItemFocused is a zero-size placeholder. It is made focusable just long
                // enough to take focus from the image, and its LostFocus handler turns that off
                // again.
                textNoItemFocused.Focusable = true;
                textNoItemFocused.Focus();
            }
        }

        /// <summary>
        /// Turn focus off.
        /// </summary>
        private void textNoItemFocused_LostFocus(object sender, RoutedEventArgs e) {
            textNoItemFocused.Focusable = false;
        }

        /// <summary>
        /// Unfocus current image.
        /// </summary>
        private void wrapPanelItems_LostFocus(object sender, RoutedEventArgs e) {
            if (e.Source == m_oCurrentlyFocusedImage) {
                UnfocusImage(m_oCurrentlyFocusedImage);
            }
        }

        /// <summary>
        /// Do any work necessary for focusing an image, including the retrieval of a windowset in the background if
        /// number wide is going to be displayed.
        /// </summary>
        private void wrapPanelItems_GotFocus(object sender, RoutedEventArgs e) {
            //bring into view... wasn't working in xaml, so I switched it to a programmatic method which works
            ProductTreeImage oProductTreeImage = (ProductTreeImage)e.Source;
            oProductTreeImage.BringIntoView();

            // Re-focusing the same image only scrolls it into view, so no number-wide load is
            // repeated.
            if (m_oCurrentlyFocusedImage == oProductTreeImage) {
                //nothing to do
                return;
            }

            if (m_oCurrentlyFocusedImage != null) {
                UnfocusImage(m_oCurrentlyFocusedImage);
            }

            m_oCurrentlyFocusedImage = oProductTreeImage;
            m_oCurrentlyFocusedImage.DisplayAsFocused();

            //HitEnter
            brdHitEnter.Visibility = m_HitEnterLabelUsed ? Visibility.Visible : Visibility.Hidden;

            //number wide answers
            if (m_oCurrentlyFocusedImage.NumberWideButtonsComputed) {
                // Passing null asks the image to redisplay its already-computed buttons.
                m_oCurrentlyFocusedImage.DisplayNumberWideAnswers(null);
            } else {
                // While a load is in flight this returns without doing anything.
                // RunWorkerCompleted shows the buttons later if the image is still focused then.
                if (m_oCurrentlyFocusedImage.StartedLoadingWindowSet) {
                    if (m_oCurrentlyFocusedImage.FinishedLoadingWindowSet) {
                        DisplayNumberWideButtonsForCurrentImage();
                    }
                    return;
                }

                WindowSetImages oWindowsetImage = m_oCurrentlyFocusedImage.Tag as WindowSetImages;
                // When there is no windowset, no provider, no permission or no number-wide
                // support, all three flags are set so this image is never checked again.
                if (oWindowsetImage == null || GetWindowsetForImageNumberWideDisplay == null || !m_bCanDisplayNumberWideButtons || !oWindowsetImage.CanDisplayNumberWide) {
                    m_oCurrentlyFocusedImage.StartedLoadingWindowSet = true;
                    m_oCurrentlyFocusedImage.FinishedLoadingWindowSet = true;
                    m_oCurrentlyFocusedImage.NumberWideButtonsComputed = true;
                    return;
                }

                BackgroundWorker oChosenBackgroundWorker = null;
                // An idle worker is reused when one exists. Otherwise a new one is added, so the
                // pool grows to the largest number of loads that overlapped at once.
                foreach (BackgroundWorker oBackgroundWorker in m_oWindowSetLoadingBackgroundWorkers) {
                    if (!oBackgroundWorker.IsBusy) {
                        oChosenBackgroundWorker = oBackgroundWorker;
                        break;
                    }
                }
                if (oChosenBackgroundWorker == null) {
                    oChosenBackgroundWorker = new BackgroundWorker();
                    oChosenBackgroundWorker.DoWork += BackgroundWindowsetLoading_DoWork;
                    oChosenBackgroundWorker.RunWorkerCompleted += BackgroundWindowsetLoading_RunWorkerCompleted;
                    m_oWindowSetLoadingBackgroundWorkers.Add(oChosenBackgroundWorker);
                }
                // StartedLoadingWindowSet is set before RunWorkerAsync, so focusing the image
                // again during the load does not start a second load.
                m_oCurrentlyFocusedImage.StartedLoadingWindowSet = true;
                oChosenBackgroundWorker.RunWorkerAsync(new InformationForWindowSetBackgroundLoad(m_oCurrentlyFocusedImage, oWindowsetImage));
            }
        }
        #endregion MouseDown, Move, Up, Leave, GotFocus

        #region Window

        /// <summary>
        /// Retrieve a window set in the background.
        /// </summary>
        private void BackgroundWindowsetLoading_DoWork(object sender, DoWorkEventArgs e) {
            InformationForWindowSetBackgroundLoad oInformationForWindowSetBackgroundLoad = (InformationForWindowSetBackgroundLoad)e.Argument;
            // This calls the parent's handler on the worker thread. The handler must not touch UI
            // elements, and it is invoked without a null check because GotFocus only starts a load
            // when a subscriber exists.
            e.Result = oInformationForWindowSetBackgroundLoad;
            try {
                oInformationForWindowSetBackgroundLoad.LoadedWindowset = GetWindowsetForImageNumberWideDisplay((WindowSetImages)oInformationForWindowSetBackgroundLoad.ImageObject);
            } catch {
                //windowset could not be retrieved, so no number wide buttons are shown
            }
        }

        /// <summary>
        /// Mark image as finished loaded, and potentially display number wide answers.
        /// </summary>
        private void BackgroundWindowsetLoading_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e) {
            InformationForWindowSetBackgroundLoad oInformationForWindowSetBackgroundLoad = (InformationForWindowSetBackgroundLoad)e.Result;
            ProductTreeImage oImageControl = oInformationForWindowSetBackgroundLoad.ImageControl;
            oImageControl.WindowSetForNumberWideDisplay = oInformationForWindowSetBackgroundLoad.LoadedWindowset;
            oImageControl.FinishedLoadingWindowSet = true;
            // The windowset is stored even if focus has moved on. Later focus then goes through
            // the FinishedLoadingWindowSet branch in GotFocus.
            if (oImageControl == m_oCurrentlyFocusedImage) {
                DisplayNumberWideButtonsForCurrentImage();
            }
        }

        /// <summary>
        /// When number wide button is clicked, need to action it appropriately.
        /// </summary>
        private void oProductTreeImage_NumberWideSelected(ProductTreeImage Source, Answer Answer) {
            ChooseItem(Source, Answer, false);
        }

        /// <summary>
        /// Parts.
        /// </summary>
        private void oProductTreeImage_PartsSelected(object sender, RoutedEventArgs e) {
            if (ImagePartsClick != null) {
                ImagePartsClick((IProductTreeImage)((ProductTreeImage)sender).Tag);
            }
        }
        #endregion

        //region keyboard
        #region Images Area Focus Navigation

        private void oProductTreeImage_ImageSelected(object sender, RoutedEventArgs e) {
            ProductTreeImage Source = (ProductTreeImage)sender;
            ChooseItem(Source, Source.NumberWideAnswerIfOnlyOnePresent, true);
        }

        /// <summary>
        /// Mouse click acts like enter key in an image, so treat both the same.
        /// </summary>
        private void wrapPanelItems_KeyDown(object sender, KeyEventArgs e) {
            Key iKey = e.Key;
            switch (iKey) {
                case Key.Return:
                case Key.Space:
                    if (m_oCurrentlyFocusedImage != null) {
                        ChooseItem(m_oCurrentlyFocusedImage, m_oCurrentlyFocusedImage.NumberWideAnswerIfOnlyOnePresent, true);
                        e.Handled = true;
                    }
                    break;
                case Key.Left:
                case Key.Right:
                case Key.Up:
                case Key.Down:
                    if (m_oCurrentlyFocusedImage != null) {
                        // If the image is no longer in the panel, for example after a rebuild,
                        // IndexOf returns -1 and arrow keys do nothing.
                        int iIndexOfFocusedImage = wrapPanelItems.Children.IndexOf(m_oCurrentlyFocusedImage);
                        if (iIndexOfFocusedImage > -1) {
                            Point ptPoint = new Point(0, 0);
                            Point ptPointOfFocusedImage = m_oCurrentlyFocusedImage.TranslatePoint(ptPoint, wrapPanelItems);
                            ProductTreeImage oNewFocusedImage = null;
                            //match specific conditions up left or right
                            if (iKey == Key.Left) {
                                if (iIndexOfFocusedImage > 0) {
                                    oNewFocusedImage = (ProductTreeImage)wrapPanelItems.Children[iIndexOfFocusedImage - 1];
                                }
                            } else if (iKey == Key.Right) {
                                if (iIndexOfFocusedImage < wrapPanelItems.Children.Count - 1) {
                                    oNewFocusedImage = (ProductTreeImage)wrapPanelItems.Children[iIndexOfFocusedImage + 1];
                                }
                            } else if (iKey == Key.Up || iKey == Key.Down) {
                                //match y or closest y
                                int iSub = wrapPanelItems.Children.Count - 1;
                                int iAdd = iKey == Key.Up ? -1 : 1;
                                // The scan walks away from the current index in the key's
                                // direction. It takes the first image whose top-left X matches
                                // exactly. Failing that, it falls back to the first image on a
                                // different row. For example, in rows of four, Down from index 1
                                // lands on index 5, or on the last image when the next row is
                                // shorter.
                                for (int iNewFocusedImageIndex = iIndexOfFocusedImage + iAdd; iNewFocusedImageIndex >= 0 && iNewFocusedImageIndex <= iSub; iNewFocusedImageIndex += iAdd) {
                                    ProductTreeImage oNewFocusedImageCandidate = (ProductTreeImage)wrapPanelItems.Children[iNewFocusedImageIndex];
                                    Point ptPointCandidate = oNewFocusedImageCandidate.TranslatePoint(ptPoint, wrapPanelItems);
                                    //try to match the x
                                    if (ptPointCandidate.X == ptPointOfFocusedImage.X) {
                                        oNewFocusedImage = oNewFocusedImageCandidate;
                                        break;
                                    } else {
                                        //all else being the same... try to match the y
                                        if (oNewFocusedImage == null) {
                                            if (ptPointCandidate.Y != ptPointOfFocusedImage.Y) {
                                                oNewFocusedImage = oNewFocusedImageCandidate;
                                            }
                                        }
                                    }
                                }
                            }
                            if (oNewFocusedImage != null) {
                                oNewFocusedImage.SetFocus();
                            }
                        }
                    }
                    // Arrow keys are always marked handled, even at the panel's edge, so the
                    // ScrollViewer never scrolls on its own.
                    e.Handled = true;
                    break;
                case Key.D0:
                case Key.NumPad0:
                    // The 0 key maps to the button labelled "10", after 1 to 9. The O key passes
                    // null to SelectNumberWideFromKeyboard.
                    HandleNumberWideKey("10", e);
                    break;
                case Key.D1:
                case Key.NumPad1:
                    HandleNumberWideKey("1", e);
                    break;
                case Key.D2:
                case Key.NumPad2:
                    HandleNumberWideKey("2", e);
                    break;
                case Key.D3:
                case Key.NumPad3:
                    HandleNumberWideKey("3", e);
                    break;
                case Key.D4:
                case Key.NumPad4:
                    HandleNumberWideKey("4", e);
                    break;
                case Key.D5:
                case Key.NumPad5:
                    HandleNumberWideKey("5", e);
                    break;
                case Key.D6:
                case Key.NumPad6:
                    HandleNumberWideKey("6", e);
                    break;
                case Key.D7:
                case Key.NumPad7:
                    HandleNumberWideKey("7", e);
                    break;
                case Key.D8:
                case Key.NumPad8:
                    HandleNumberWideKey("8", e);
                    break;
                case Key.D9:
                case Key.NumPad9:
                    HandleNumberWideKey("9", e);
                    break;
                case Key.O:
                    HandleNumberWideKey(null, e);
                    break;
                //match prior, which in this case is "prior window set"
                case Key.Prior:
                    // Page Up (Key.Prior) behaves exactly like the Previous button.
                    btnPrevious_Click(null, null);
                    break;
            }
        }
        /// <summary>
        /// Select the number wide button with the specified label on the focused image.
        /// </summary>
        private void HandleNumberWideKey(string NumberWideButtonLabel, KeyEventArgs e) {
            if (m_oCurrentlyFocusedImage != null) {
                if (m_oCurrentlyFocusedImage.SelectNumberWideFromKeyboard(NumberWideButtonLabel)) {
                    e.Handled = true;
                }
            }
        }
        private void btnPrevious_Click(object sender, RoutedEventArgs e) {
            if (m_oCurrentTreeNode != null && NavigateToSpecifiedNode != null) {
                // The parent of a top-level node is not a TreeViewItem, so this passes null and
                // the parent form must accept it.
                NavigateToSpecifiedNode(m_oCurrentTreeNode.Parent as TreeViewItem);
                SetFocusToFirstEntryBeforeRendered();
            }
        }
        #endregion
        #region Hyperlink in Image Area

        /// <summary>
        /// Navigate to specified tree node (backwards though as far as we can go).
        /// </summary>
        private void oHyperlink_Click(object sender, RoutedEventArgs e) {
            if (NavigateToSpecifiedNode != null) {
                int iBackupCount = (int)((Hyperlink)sender).Tag;
                TreeViewItem oTreeViewItem = m_oCurrentTreeNode;
                // This walks up Tag parents from the current node. For example, a Tag of 1 from C
                // reaches B.
                for (int i = 0; i < iBackupCount; i++) {
                    oTreeViewItem = oTreeViewItem.Parent as TreeViewItem;
                }
                NavigateToSpecifiedNode(oTreeViewItem);
                SetFocusToFirstEntryBeforeRendered();
            }
        }

        /// <summary>
        /// When layout is updated, focus the first image. The layout updated gets invoked
        /// on the remainder of sub-elements, so rather than attach to the window, attach to
        /// the first image I render.
        /// </summary>
        private void oFirstEntry_OnLayoutUpdated(object sender, EventArgs e) {
            ((ProductTreeImage)sender).SetFocus();
        }
        #endregion

        //background loading
        #region Background Image Loading
        /// <summary>
        /// Retrieve images in the background.
        /// </summary>
        private void m_oBackgroundWorker_DoWork(object sender, DoWorkEventArgs e) {
            BackgroundWorker oWorker = (BackgroundWorker)sender;
            List<InformationForDisplayEntryBackgroundLoad> oInformationForBackgroundLoadList = (List<InformationForDisplayEntryBackgroundLoad>)e.Argument;
            foreach (InformationForDisplayEntryBackgroundLoad oInformationForBackgroundLoad in oInformationForBackgroundLoadList) {
                ProductTreeImage ImageControl = oInformationForBackgroundLoad.ImageControl;
                IProductTreeImage oIProductTreeImage = oInformationForBackgroundLoad.ImageObject;
                WeltaRia.BusinessLogic.HardcodedImageType eHardcodedImageType = HardcodedImageType.None;
                //>>we're going to first assume they pulled from image relative path
                string sImagePath = null;
                if (!string.IsNullOrEmpty(oIProductTreeImage.ImageRelativePath)) {
                    // ImageBasePath and ImageRelativePath are joined with a single backslash, so
                    // the relative path is expected to have no leading separator. A file path
                    // takes priority over ImageStream even when both are set.
                    sImagePath = oIProductTreeImage.ImageBasePath + "\\" + oIProductTreeImage.ImageRelativePath;
                }
                Stream oImageStream = oIProductTreeImage.ImageStream;
                if (!string.IsNullOrEmpty(sImagePath)) {
                    if (File.Exists(sImagePath)) {
                        //>>try to load resource stream image
                        try {
                            //must load the image on the UI thread
                            Uri oUri = new Uri(sImagePath);
                            BitmapImage oBitmapImage = new BitmapImage();
                            oBitmapImage.BeginInit();
                            oBitmapImage.UriSource = oUri;
                            oBitmapImage.EndInit();
                            // Freezing the bitmap lets an image decoded on the worker thread be
                            // handed to the UI thread. Without it, SetImage on the dispatcher
                            // would throw because the bitmap would belong to the worker thread.
                            oBitmapImage.Freeze();
                            // The cancellation check comes after decoding but before dispatching,
                            // so a cancelled load never paints onto controls that Clear has
                            // already removed from the panel.
                            if (oWorker.CancellationPending) {
                                return;
                            }
                            // Dispatcher.Invoke is synchronous, so the worker waits for each image
                            // to be applied before it decodes the next. Images therefore appear in
                            // panel order.
                            UpdateImageOnUIThread(ImageControl, oBitmapImage);
                        } catch {
                            //>>missing images are ok
                            eHardcodedImageType = HardcodedImageType.XPMissingImage;
                        }
                    } else {
                        eHardcodedImageType = HardcodedImageType.XPMissingImage;
                    }
                } else if (oImageStream != null) {
                    try {
                        //must load the image on the UI thread
                        BitmapImage oBitmapImage = new BitmapImage();
                        oBitmapImage.BeginInit();
                        // The stream is read from the ImageStream property a second time here
                        // rather than through oImageStream. Both normally refer to the same
                        // stream, because EndInit consumes it immediately by default.
                        oBitmapImage.StreamSource = oIProductTreeImage.ImageStream;
                        oBitmapImage.EndInit();
                        oBitmapImage.Freeze();
                        if (oWorker.CancellationPending) {
                            return;
                        }
                        UpdateImageOnUIThread(ImageControl, oBitmapImage);
                    } catch {
                        //assume an actual image stream, but couldn't load it, so use the missing image stream
                        eHardcodedImageType = HardcodedImageType.XPMissingImage;
                    }
                } else {
                    //>>not able to find the image, so let's look for the type and load the folder, the missing image or coming soon image
                    ProductTreeImageType oProductTreeImageType = oIProductTreeImage.Type;
                    // Tree and TreeNode entries with no picture get the folder icon. Windowsets
                    // and quick codes with no picture get the coming-soon image.
                    eHardcodedImageType = oProductTreeImageType == ProductTreeImageType.TreeNode || oProductTreeImageType == ProductTreeImageType.Tree ? HardcodedImageType.XPFolder : HardcodedImageType.ComingSoon;
                }

                // This check covers the case where cancellation arrives between the real image and
                // the fallback. Once cancelled, the loop stops for every remaining entry, not just
                // the current one.
                if (oWorker.CancellationPending) {
                    return;
                }

                if (eHardcodedImageType != HardcodedImageType.None) {
                    //>>final attempt is to convert the image from hardcoded value into stream image
                    try {
                        System.Drawing.Bitmap oBitmap;
                        if (eHardcodedImageType == HardcodedImageType.XPMissingImage) {
                            oBitmap = UI.Properties.Resources.XPMissingImage;
                        } else if (eHardcodedImageType == HardcodedImageType.ComingSoon) {
                            oBitmap = UI.Properties.Resources.ComingSoon;
                        } else {
                            //probably a folder
                            oBitmap = UI.Properties.Resources.XPFolder;
                        }
                        oImageStream = new MemoryStream();
                        // The System.Drawing resource bitmap is converted to PNG in memory, and
                        // the stream is rewound to position 0, so that WPF's BitmapImage can
                        // decode it. Without the rewind, EndInit would read from the end of the
                        // stream and fail.
                        using (oBitmap) {
                            oBitmap.Save(oImageStream, ImageFormat.Png);
                        }
                        oImageStream.Position = 0;
                        //must load the image on the UI thread
                        BitmapImage oBitmapImage = new BitmapImage();
                        oBitmapImage.BeginInit();
                        oBitmapImage.StreamSource = oImageStream;
                        oBitmapImage.EndInit();
                        oBitmapImage.Freeze();
                        // There is no cancellation check before this fallback update, but the
                        // check just below stops the loop afterward.
                        UpdateImageOnUIThread(ImageControl, oBitmapImage);
                    } catch {
                        //ignore errors on missing image
                    }
                }

                if (oWorker.CancellationPending) {
                    return;
                }
            }
        }

        /// <summary>
        /// We loaded the image stream for a ProductTreeImage element.
        /// </summary>
        private class InformationForDisplayEntryBackgroundLoad {
            public ProductTreeImage ImageControl;
            public IProductTreeImage ImageObject;

            /// <summary>
            /// Simple class for storing data to record which image needs to get an image applied to it
            /// as well as the stream of the supplied image.
            /// </summary>
            public InformationForDisplayEntryBackgroundLoad(ProductTreeImage ImageControl, IProductTreeImage ImageObject) {
                this.ImageControl = ImageControl;
                this.ImageObject = ImageObject;
            }
        }
        #endregion Background Image Loading

        #region Background WindowSet Loading

        /// <summary>
        /// We are going to start loading a windowset so we can present it in the number wide area.
        /// </summary>
        private class InformationForWindowSetBackgroundLoad : InformationForDisplayEntryBackgroundLoad {
            public InformationForWindowSetBackgroundLoad(ProductTreeImage ImageControl, IProductTreeImage ImageObject) : base(ImageControl, ImageObject) { }
            public AWindowset LoadedWindowset { get; set; }
        }

        /// <summary>
        /// Display the number wide buttons for the image that is currently focused, or clear number wide buttons if no window set is available.
        /// </summary>
        private void DisplayNumberWideButtonsForCurrentImage() {
            AWindowset oWindowsetForDisplay = m_oCurrentlyFocusedImage.WindowSetForNumberWideDisplay;
            bool bHasNumberWideButtons = false;
            if (oWindowsetForDisplay != null && oWindowsetForDisplay.ShowLayoutQuestions) {
                //look through layout questions
                Question oSelectionQuestion = null;
                //they GetLayoutQuestionsArrayList which includes all layout questions, even if window is hidden, so need to cross check for visibility
                foreach (Question oLocalQuestion in oWindowsetForDisplay.LayoutQuestions) {
                    if (oLocalQuestion.Visible) {
                        if (oLocalQuestion.LayoutQuestionType == LayoutQuestionTypes.Main) {
                            oSelectionQuestion = oLocalQuestion;
                            break;
                        }
                    }
                }
                if (oSelectionQuestion != null) {
                    QuestionTypes oQuestionType = oSelectionQuestion.QuestionType;
                    if (oQuestionType == QuestionTypes.SingleSelect || oQuestionType == QuestionTypes.Informational) {
                        // The limit of 11 buttons allows keys 1 to 9, 0 for "10" and O for the
                        // last. Extra visible answers are dropped, and unfilled slots stay null in
                        // the array.
                        int iMaximumButtonCount = 11;
                        Answer[] oAnswers = new Answer[iMaximumButtonCount];
                        int iPopulatedCount = 0;
                        foreach (Answer oLocalAnswer in oSelectionQuestion.Answers) {
                            if (oLocalAnswer.Visible && !oLocalAnswer.IsBlankAnswer()) {
                                oAnswers[iPopulatedCount] = oLocalAnswer;
                                iPopulatedCount++;
                                if (iPopulatedCount == iMaximumButtonCount) {
                                    break;
                                }
                            }
                        }
                        if (iPopulatedCount > 0) {
                            m_oCurrentlyFocusedImage.DisplayNumberWideAnswers(oAnswers);
                            bHasNumberWideButtons = true;
                        }
                    }
                }
            }
            // When no buttons are found, the image is marked computed so later focus skips the
            // check. When buttons are shown, it stays uncomputed here and the image records that
            // itself.
            if (!bHasNumberWideButtons) {
                m_oCurrentlyFocusedImage.NumberWideButtonsComputed = true;
            }
        }
        #endregion Background WindowSet Loading

        //focus
        #region ImageFocus
        /// <summary>
        /// Unfocus image.
        /// </summary>
        private void UnfocusImage(ProductTreeImage ProductTreeImage) {
            ProductTreeImage.DisplayAsUnfocused();
            m_oCurrentlyFocusedImage = null;
            brdHitEnter.Visibility = Visibility.Hidden;
        }
        #endregion

        /// <summary>
        /// Choose the specified option in the images area.
        /// </summary>
        /// <param name="NumberWideAnswer">Will be null except in a special case where the "choose item" event is also supplying the answer.</param>
        private void ChooseItem(ProductTreeImage SelectedItem, Answer NumberWideAnswer, bool AutoFocusFirstEntry) {
            //if the item displayed does not have any children, at this point we should directly get the item
            DateTime oStartTime = DateTime.Now;

            IProductTreeImage oIProductTreeImage = (IProductTreeImage)SelectedItem.Tag;
            ProductTreeImageType oType = oIProductTreeImage.Type;
            bool bAutoFocusFirstEntryForNextImageSearch = false;
            switch (oType) {
                case ProductTreeImageType.WindowSet:
                    if (WindowsetChosen != null) {
                        WindowsetChosen((WindowSetImages)oIProductTreeImage, SelectedItem.WindowSetForNumberWideDisplay, NumberWideAnswer);
                    }
                    break;
                case ProductTreeImageType.Quickcode:
                    if (QuickCodeChosen != null) {
                        QuickCodeChosen((QuickCodeInTree)oIProductTreeImage);
                    }
                    break;
                case ProductTreeImageType.Tree:
                case ProductTreeImageType.TreeNode:
                    if (TreeNodeChosen != null) {
                        TreeNodeChosen((TreeNodeInTree)oIProductTreeImage);
                        // Auto-focus of the next level is requested only when a handler navigated
                        // into the node. Windowsets and quick codes leave the panel as it is.
                        bAutoFocusFirstEntryForNextImageSearch = AutoFocusFirstEntry;
                    }
                    break;
            }
            if (bAutoFocusFirstEntryForNextImageSearch) {
                SetFocusToFirstEntryBeforeRendered();
            }

            // Timing is recorded for non-windowset choices only, from before the event until after
            // its handlers return.
            if (oType != ProductTreeImageType.WindowSet && ConfigAppObject != null) {
                if (ConfigAppObject.RecordPerformanceData) {
                    if (AddPerformanceDataStatic.AddPerformanceDataObject != null) {
                        AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(oStartTime, DateTime.Now, TimedInfoOperation.ProductSelectionFormEntrySelected, true, ConfiguratorTypes.Izon_IC, string.Empty, ConfigAppObject.ConfiguratorSessionID, false);
                    }
                }
            }
        }
        /// <summary>
        /// Focus the first image once it has been laid out.
        /// </summary>
        private void SetFocusToFirstEntryBeforeRendered() {
            if (wrapPanelItems.Children.Count > 0) {
                ((ProductTreeImage)wrapPanelItems.Children[0]).SubscribeToLayoutUpdated(oFirstEntry_OnLayoutUpdated);
            }
        }

        /// <summary>
        /// Update the loaded image mirage. Delegate processing does not work asynchronously in WPF.
        /// </summary>
        private void UpdateImageOnUIThread(ProductTreeImage ImageControl, BitmapImage BitmapImage) {
            System.Windows.Threading.Dispatcher oDispatcher = ImageControl.Dispatcher;
            // This must be Invoke on the image's own dispatcher because the worker thread cannot
            // set properties on UI elements.
            oDispatcher.Invoke(new SetImageDelegate(ImageControl.SetImage), BitmapImage);
        }

    }
}
