/*
 * A WPF modal control for viewing, capturing, drawing on and deleting the photo or drawing
 * attachments of one line item in a quotation. The constructor gathers the quote's matching
 * attachments and shows each as a thumbnail button in a side panel. Selecting a thumbnail shows
 * the full image under an ink canvas. Strokes are rendered back into zipped attachment data
 * whenever the user leaves that image. In photo mode, a capture player shows a vertically flipped
 * live preview of the chosen camera and media type, and taking a photo adds the current frame as a
 * new JPEG attachment. Closing drops entries without data, records whether anything changed,
 * disposes the camera and sets the reset event the caller waits on.
 */
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.Errorhandler;
using ZALDETIA.GeneralUI;
using WeltaRia.BraberenResources;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Diagnostics.CodeAnalysis;
using System.Globalization;
using System.IO;
using System.Linq;
using System.Reflection;
using System.Threading;
using System.Threading.Tasks;
using System.Windows;
using System.Windows.Controls;
using System.Windows.Media;
using System.Windows.Media.Imaging;
using System.Windows.Shapes;
using WpfCap;

namespace WeltaRia.TouchQuote
{
    /// <summary>
    /// Interaction logic for ucAssessmentLineImages.xaml
    /// </summary>
    [SuppressMessage("ReSharper", "RedundantDefaultMemberInitializer")]
    internal partial class ucAssessmentLineImages : IModalUserControl
    {
        /// <summary>
        /// Attachments that existed and loaded when the control opened. Changes to these (drawn on
        /// or deleted) set MadeChanges directly; new attachments only count as changes at close, if
        /// they hold data.
        /// </summary>
        private readonly List<TormeVex.Quotation.QuoteAttachmentBase> _originalAttachments;
        private readonly clsLineItemMaster _lim;
        private readonly clsQuotation _quote;
        /// <summary>
        /// Created unset. btnClose_Click sets it once the control is finished, which lets whoever
        /// waits on ResetEvent continue.
        /// </summary>
        private ManualResetEvent _manualResetEvent;
        /// <summary>
        /// Keeps close processing to a single run, even if close is triggered again while the
        /// camera shutdown is still being awaited.
        /// </summary>
        private bool _formIsFinished;
        private readonly clsApplicationObject _appObject;
        /// <summary>
        /// Becomes true when a pre-existing attachment is drawn on or deleted, or when a new
        /// attachment with data survives close.
        /// </summary>
        public bool MadeChanges = false;
        /// <summary>
        /// Flips to true on the first LayoutUpdated. That pass does the one-time selection, and
        /// until then HandleClickOutsideBounds ignores clicks.
        /// </summary>
        private bool _loaded = false;
        private readonly Window _parentWindow;
        private readonly ITouchQuoteForWindowHost _hostForm;
        /// <summary>
        /// The live preview player. It is replaced each time a media type is selected and is
        /// stopped and disposed on close.
        /// </summary>
        private CapPlayer _capPlayerImage;
        /// <summary>
        /// The attachment shown in the single-image view. It is null while in capture mode.
        /// </summary>
        private ImageAttachmentInfo _currentImageAttachment;
        /// <summary>
        /// Holds one radio button per detected camera, filled only in editable photo mode. Its
        /// Count decides whether capture controls and the "no devices" panel are shown.
        /// </summary>
        private readonly List<RadioButton> _videoDeviceControls = new List<RadioButton>();
        /// <summary>
        /// Set while cboMediaType's items are rebuilt, so that SelectionChanged does not start a
        /// player for the intermediate selections.
        /// </summary>
        private bool _programmaticallyChangingUi = false;
        /// <summary>
        /// The thumbnail button with the red border, matching _currentImageAttachment.
        /// </summary>
        private Button _currentImageButton;
        private readonly QuoteAttachmentType _currentEditType;
        /// <summary>
        /// True when a DisplayDebugCameraInformation.txt file sits beside the executing assembly.
        /// It makes the camera list show even for one camera, and makes the media type combo box
        /// visible.
        /// </summary>
        private readonly bool _displayDebugInformation;
        /// <summary>
        /// Device-independent size of a blank new drawing. It is scaled by the window's DPI
        /// multipliers to get the pixel size.
        /// </summary>
        private Size _newDrawingSize = new Size(960, 540);
        /// <summary>
        /// The camera of the last checked radio button. cboMediaType_SelectionChanged passes it to
        /// the player together with the chosen media type.
        /// </summary>
        private FilterInfo _selectedDevice = null;
        private readonly bool _isReadOnly;

        /// <summary>
        /// Returns 540/1060, about 0.509, for photos and null for drawings.
        /// </summary>
        public double? ExpandToHeightWidthRatio
        {
            get
            {
                if (_currentEditType == QuoteAttachmentType.Photos)
                {
                    return ((double)540) / 1060;
                }
                return null;
            }
        }

        public ucAssessmentLineImages(ResourceDictionary styles, clsQuotation quote, clsLineItemMaster lim, clsApplicationObject appObject, Window parentWindow, QuoteAttachmentType editType, bool inTouchMode, bool isReadOnly)
        {
            // Builds the layout for the edit type and loads this line item's attachments as
            // thumbnails. It then styles the buttons, and for editable drawings selects the first
            // drawing or starts a blank one. Camera selection is left to the first layout pass.
            InitializeComponent();
            // A WPF element can have only one parent, so the thumbnail panel is detached from the
            // grid before the touch scroll viewer takes it as content.
            grdMain.Children.Remove(spSmallImages);
            svSmallImages.SetScrollViewerContent(spSmallImages);

            _lim = lim;
            _quote = quote;
            _appObject = appObject;
            _parentWindow = parentWindow;
            _hostForm = (ITouchQuoteForWindowHost)parentWindow;
            _currentEditType = editType;
            _manualResetEvent = new ManualResetEvent(false);
            _isReadOnly = isReadOnly;

            inkSingleImage.DefaultDrawingAttributes.Color = System.Windows.Media.Colors.Black;
            inkSingleImage.DefaultDrawingAttributes.Width = 5;
            inkSingleImage.DefaultDrawingAttributes.Height = 5;

            // In read-only mode the ink canvas accepts no input, so images can only be viewed.
            inkSingleImage.EditingMode = isReadOnly ? InkCanvasEditingMode.None : InkCanvasEditingMode.Ink;

            _displayDebugInformation = File.Exists(System.IO.Path.Combine(new FileInfo(Assembly.GetExecutingAssembly().Location).Directory.FullName, "DisplayDebugCameraInformation.txt"));            

            if (_currentEditType == QuoteAttachmentType.Photos)
            {
                if (!isReadOnly)
                {
                    // Camera buttons are created only when photos can be taken. Inserting at index
                    // i keeps them in device order, ahead of whatever the panel already contains.
                    var videoDevices = CapDevicePublic.GetVideoDevices();
                    for (int i = 0; i < videoDevices.Length; ++i)
                    {
                        var device = videoDevices[i];

                        var rb = new RadioButton
                        {
                            IsChecked = false,
                            Margin = new Thickness(10, 10, 0, 10)
                        };
                        rb.Checked += radCamera_Checked;
                        rb.Tag = device;
                        rb.Content = device.Name;
                        _videoDeviceControls.Add(rb);

                        dpCameraOptions.Children.Insert(i, rb);
                    }
                }

                grdNoDevices.Visibility = Visibility.Visible;

                // The camera bar is shown only when there is at least one camera and either
                // several cameras or debug mode. For example, one camera without the debug file
                // leaves it collapsed.
                dpCameraOptions.Visibility = (_videoDeviceControls.Count > 0 && (_displayDebugInformation || _videoDeviceControls.Count > 1))
                                                 ? Visibility.Visible
                                                 : Visibility.Collapsed;

                cboMediaType.Visibility = _displayDebugInformation && _videoDeviceControls.Count > 0 ? Visibility.Visible : Visibility.Collapsed;
                lblMediaType.Visibility = cboMediaType.Visibility;

                btnUndoDrawing.Visibility = System.Windows.Visibility.Collapsed;

                tbNoImagesArePresent.Text = "No photos";
            }
            else
            {
                grdNoDevices.Visibility = Visibility.Collapsed;
                dpCameraOptions.Visibility = Visibility.Collapsed;
                tbNoImagesArePresent.Text = "No drawings";
            }

            _originalAttachments = new List<TormeVex.Quotation.QuoteAttachmentBase>();

            foreach (TormeVex.Quotation.QuoteAttachmentBase oNextAttachment in _quote.QuoteAttachments)
            {
                // Only attachments of the edited type that are linked to this exact line item are
                // taken. The Guid.Empty check means unlinked attachments never match, even if the
                // line item's own ID is empty.
                if (oNextAttachment.AttachmentType == _currentEditType && oNextAttachment.LineItemMasterID != System.Guid.Empty && oNextAttachment.LineItemMasterID == lim.LineItemMasterID)
                {
                    bool suceeded = true;
                    // Data is loaded on demand. If the fill returns false or throws, the
                    // attachment is skipped: it is not shown and not in _originalAttachments, but
                    // it stays in the quote.
                    if (!oNextAttachment.DataLoaded)
                    {
                        try
                        {
                            suceeded = appObject.DataAccess.FillQuoteAttachmentData(oNextAttachment);
                        }
                        catch
                        {
                            suceeded = false;
                        }
                    }

                    if (suceeded)
                    {
                        _originalAttachments.Add(oNextAttachment);
                        // Loaded attachments are marked as having data so that close keeps them.
                        var attachmentInfo = new ImageAttachmentInfo(oNextAttachment, GenerateAttachmentBitmapImage(oNextAttachment))
                        {
                            HasData = true
                        };
                        spSmallImages.Children.Add(GetSmallImageButton(attachmentInfo));
                    }
                }
            }

            // Adds the "No photos"/"No drawings" text when no thumbnail was created.
            UpdateLeftHandSideForNoImagesCase();

            svSmallImages.Initialize(UIHelper.GetStyle(StyleTarget.ScrollViewer, "TouchScrollViewerInline", styles), inTouchMode);

            btnClose.Style = UIHelper.GetStyle(StyleTarget.SubDialogButton, "XClose", styles);

            btnUndoDrawing.Style = UIHelper.GetStyle(StyleTarget.SubDialogButton, "Camera", styles);
            btnUndoDrawing.Visibility = isReadOnly ? Visibility.Collapsed : Visibility.Visible;
            btnUndoDrawing.ImageSource = TouchQuoteWPFShared.ConstructSingleColorIconFromTransparentBackgroundIcon("pack://application:,,,/BraberenForm;Component/TouchQuoteForWindowsOS/resources/TouchQuoteUndo.png", Colors.White);

            btnNewDrawing.Style = UIHelper.GetStyle(StyleTarget.SubDialogButton, "Camera", styles);
            btnNewDrawing.ImageSource = TouchQuoteWPFShared.ConstructSingleColorIconFromTransparentBackgroundIcon("pack://application:,,,/BraberenForm;Component/TouchQuoteForWindowsOS/resources/TouchQuotePlus.png", Colors.White);
            btnNewDrawing.Visibility = _currentEditType == QuoteAttachmentType.Drawings && !isReadOnly ? Visibility.Visible : Visibility.Collapsed;

            btnCamera.Style = UIHelper.GetStyle(StyleTarget.SubDialogButton, "Camera", styles);
            btnCamera.ImageSource = TouchQuoteWPFShared.ConstructSingleColorIconFromTransparentBackgroundIcon("pack://application:,,,/BraberenForm;Component/TouchQuoteForWindowsOS/resources/TouchQuotePlus.png", Colors.White);
            btnCamera.Visibility = _isReadOnly ? Visibility.Collapsed : Visibility.Visible;

            btnTakePhoto.Style = UIHelper.GetStyle(StyleTarget.SubDialogButton, "Camera", styles);
            btnTakePhoto.ImageSource = TouchQuoteWPFShared.ConstructSingleColorIconFromTransparentBackgroundIcon("pack://application:,,,/BraberenForm;Component/TouchQuoteForWindowsOS/resources/TouchQuoteShutter.png", Colors.White);
            // IsInCaptureMode reads svSingleImage's visibility, so here it reflects the XAML's
            // initial state.
            btnTakePhoto.Visibility = IsInCaptureMode && _currentEditType == QuoteAttachmentType.Photos && !isReadOnly ? Visibility.Visible : Visibility.Collapsed;

            btnDelete.Style = UIHelper.GetStyle(StyleTarget.SubDialogButton, "Trash", styles);
            btnDelete.ImageSource = TouchQuoteWPFShared.ConstructSingleColorIconFromTransparentBackgroundIcon("pack://application:,,,/BraberenForm;Component/TouchQuoteForWindowsOS/resources/TouchQuoteTrash.png", Colors.White);
            btnDelete.Visibility = isReadOnly ? Visibility.Collapsed : Visibility.Visible;

            // Editable drawings open on an image straight away. Photos wait for the first layout
            // pass, which checks the first camera.
            if (_currentEditType == QuoteAttachmentType.Drawings && !_isReadOnly)
            {
                CreateNewOrSelectFirstDrawing();
            }
        }

        /// <summary>
        /// The placeholder text lives in the same panel as the thumbnail buttons. It is added when
        /// no Button child exists and removed when one does, and the panel is centred or aligned
        /// top-left to match. The Contains checks mean repeated calls do not add or remove it
        /// twice.
        /// </summary>
        private void UpdateLeftHandSideForNoImagesCase()
        {
            bool foundAnImage = false;
            foreach (object child in spSmallImages.Children)
            {
                if (child is Button)
                {
                    foundAnImage = true;
                    break;
                }
            }

            if (foundAnImage)
            {
                if (spSmallImages.Children.Contains(tbNoImagesArePresent))
                {
                    spSmallImages.Children.Remove(tbNoImagesArePresent);
                }

                spSmallImages.VerticalAlignment = VerticalAlignment.Top;
                spSmallImages.HorizontalAlignment = HorizontalAlignment.Left;
            }
            else
            {
                if (!spSmallImages.Children.Contains(tbNoImagesArePresent))
                {
                    spSmallImages.Children.Add(tbNoImagesArePresent);
                }

                spSmallImages.VerticalAlignment = VerticalAlignment.Center;
                spSmallImages.HorizontalAlignment = HorizontalAlignment.Center;
            }
        }

        /// <summary>
        /// Returns the first Button child, skipping the placeholder text, or null when there are no
        /// thumbnails.
        /// </summary>
        private Button FindFirstImageButton()
        {
            Button firstImageButton = null;
            foreach (object child in spSmallImages.Children)
            {
                Button nextButton = child as Button;
                if (nextButton != null)
                {
                    firstImageButton = nextButton;
                    break;
                }
            }
            return firstImageButton;
        }

        private void CreateNewOrSelectFirstDrawing()
        {
            Button firstImageButton = FindFirstImageButton();
            if (firstImageButton != null)
            {
                // Goes through the same save-and-switch path as a user tap. The null event args
                // are never read.
                ImageButton_Click(firstImageButton, null);
            }
            else
            {
                InitializeNewDrawing();
            }
        }

        private void InitializeNewDrawing()
        {
            // Creates a blank white image under the ink canvas and a new drawing attachment, and
            // makes it current. HasData stays false, so close discards the drawing unless strokes
            // are saved into it.
            inkSingleImage.Strokes.Clear();

            double dpiMultiplierWidth;
            double dpiMultiplierHeight;
            VisualService.GetDPIMultipliers(_parentWindow, out dpiMultiplierWidth, out dpiMultiplierHeight);

            // Example: with multipliers of 1.5, 960x540 becomes 1440x810 pixels. Indexed1 packs
            // eight pixels per byte, so a row is 1440/8 = 180 bytes. The all-zero buffer indexes
            // palette entry 0, which is white.
            int actualResolutionWidth = Convert.ToInt32(_newDrawingSize.Width * dpiMultiplierWidth);
            int actualResolutionHeight = Convert.ToInt32(_newDrawingSize.Height * dpiMultiplierHeight);
            int bytesPerRow = actualResolutionWidth / 8;

            var pf = PixelFormats.Indexed1;
            int numPixelsBytes = actualResolutionHeight * bytesPerRow;
            imgSingleImage.Source = BitmapSource.Create(actualResolutionWidth, actualResolutionHeight, 96d * dpiMultiplierWidth,
                                                 96d * dpiMultiplierHeight, pf, new BitmapPalette(new List<System.Windows.Media.Color> { System.Windows.Media.Colors.White }),
                                                 new byte[numPixelsBytes], bytesPerRow);
            // The off-screen canvas is never in the visual tree, so it is measured and arranged by
            // hand to give it a size before rendering. The rendered white rectangle becomes the
            // new attachment's initial image data.
            Canvas drawingCanvas = new Canvas();
            Rectangle drawingRect = new Rectangle
                               {
                                   Width = _newDrawingSize.Width,
                                   Height = _newDrawingSize.Height,
                                   Fill = Brushes.White
                               };

            drawingCanvas.Width = _newDrawingSize.Width;
            drawingCanvas.Height = _newDrawingSize.Height;
            drawingCanvas.Children.Add(drawingRect);
            drawingCanvas.Measure(_newDrawingSize);
            drawingCanvas.Arrange(new Rect(_newDrawingSize));
            byte[] drawingImageData = GetDrawingImageData(drawingCanvas, drawingCanvas.ActualWidth, drawingCanvas.ActualHeight);

            // One timestamp feeds the descriptor, the file name and the attachment. The file name
            // uses an invariant-culture pattern, so it does not vary with the user's locale.
            DateTime now = DateTime.Now;
            var descriptor = "Drawing - " + now;
            var fileName = "Drawing-" + now.ToString("yyyy-MM-dd-HHmmss", CultureInfo.InvariantCulture) + ".png";
            var drawingAttachment = FormTouchQuoteAssessments.ConstructAssessmentAttachment(_quote, _appObject, drawingImageData, descriptor, fileName, QuoteAttachmentType.Drawings, now);
            drawingAttachment.LineItemMasterID = _lim.LineItemMasterID;

            AddNewAttachment(drawingAttachment);

            // AddNewAttachment created the info without HasData. Leaving it false marks the
            // drawing as blank until SaveDrawingInfo stores strokes.
            _currentImageAttachment.HasData = false;

            btnUndoDrawing.Visibility = System.Windows.Visibility.Collapsed;
            btnDelete.Visibility = System.Windows.Visibility.Visible;
            btnCamera.Visibility = System.Windows.Visibility.Collapsed;
        }

        private void AddNewAttachment(TormeVex.Quotation.QuoteAttachmentBase oAttachment)
        {
            // The info is made current before the button is selected, so the new thumbnail gets
            // the highlight. The attachment joins the quote immediately, which is why blank ones
            // must be removed at close or on delete.
            _currentImageAttachment = new ImageAttachmentInfo(oAttachment, GenerateAttachmentBitmapImage(oAttachment));
            _quote.QuoteAttachments.Add(oAttachment);
            Button newImageButton = GetSmallImageButton(_currentImageAttachment);
            spSmallImages.Children.Add(newImageButton);
            SetCurrentImageButton(newImageButton);
            UpdateLeftHandSideForNoImagesCase();
            newImageButton.BringIntoView();
        }

        private Button GetSmallImageButton(ImageAttachmentInfo attachmentInfo)
        {

            // Tag gives click handlers and close the info object. DataContext lets the template
            // bind SmallImage, which refreshes through PropertyChanged when the thumbnail is
            // redrawn.
            var newImageButton = new Button
                                 {
                                     DataContext = attachmentInfo,
                                     Tag = attachmentInfo,
                                     Template = (ControlTemplate) Resources["stySmallImageButton"]
                                 };
            newImageButton.Click += ImageButton_Click;
            newImageButton.BorderBrush = Brushes.White;
            return newImageButton;
        }

        private void SetCurrentImageButton(Button selectedButton)
        {
            // A white border means unselected and red means selected. Passing null clears the
            // highlight without selecting anything.
            if (_currentImageButton != null)
            {
                _currentImageButton.BorderBrush = Brushes.White;
            }

            _currentImageButton = selectedButton;
            if (_currentImageButton != null)
            {
                _currentImageButton.BorderBrush = Brushes.Red;
            }
        }

        private BitmapImage GenerateAttachmentBitmapImage(TormeVex.Quotation.QuoteAttachmentBase oNextAttachment)
        {
            // Attachment data is stored zipped. Failure to unzip shows an error dialog and returns
            // null. Null data yields an empty BitmapImage.
            Byte[] oData = null;

            if (oNextAttachment.AttachmentData != null)
            {
                try
                {
                    oData = TormeVex.Zip.UnZipDataByte(oNextAttachment.AttachmentData);
                }
                catch (Exception e)
                {
                    ErrorHandler eForm = new ErrorHandler(e);
                    eForm.ShowDialog();

                    return null;
                }
            }

            if (oData == null)
            {
                return new BitmapImage();
            }
 
            return GenerateBitmapImageFromBinaryData(oData);
        }

        private BitmapImage GenerateBitmapImageFromBinaryData(byte[] oData)
        {
            // The bytes are copied into a stream that becomes the image source. Freeze makes the
            // finished image immutable, so bindings can share it.
            var oImage = new BitmapImage();
            oImage.BeginInit();

            var oMemoryStream = new MemoryStream();
            oMemoryStream.Write(oData, 0, oData.Length);
            oMemoryStream.Position = 0;

            oImage.StreamSource = oMemoryStream;
            oImage.EndInit();
            oImage.Freeze();
            return oImage;
        }

        private async void btnClose_Click(object sender, RoutedEventArgs e)
        {
            // Flushes pending strokes, then walks the thumbnails from last to first so RemoveAt
            // does not shift entries not yet visited. Blank entries leave both panel and quote,
            // and new entries with data set MadeChanges. After that the camera is torn down and
            // the waiting caller is released.
            if (!_formIsFinished)
            {
                SaveDrawingInfo();

                for (int i = spSmallImages.Children.Count - 1; i >= 0; i--)
                {
                    var button = spSmallImages.Children[i] as Button;
                    if (button != null)
                    {
                        var imageAttachInfo = (ImageAttachmentInfo) button.Tag;
                        var oAttachment = imageAttachInfo.Attachment;
                        if (!imageAttachInfo.HasData)
                        {
                            //  Remove the empty entries
                            spSmallImages.Children.RemoveAt(i);
                            _quote.QuoteAttachments.Remove(oAttachment);
                        }
                        else if (!_originalAttachments.Contains(oAttachment))
                        {
                            MadeChanges = true;
                        }
                    }
                }

                // Set before the await, so a second close during camera shutdown skips all of
                // this.
                _formIsFinished = true;

                await CleanupCameraControlAwait();

                CleanupMediaTypes();

                _manualResetEvent.Set();
            }
        }

        /// <summary>
        /// Disposes every media type held by the combo box, including the default placeholder
        /// entry. This runs before the list is rebuilt and again at close.
        /// </summary>
        private void CleanupMediaTypes()
        {
            foreach (AMMediaTypePublic item in cboMediaType.Items)
            {
                item.Dispose();
            }
        }


        private async Task CleanupCameraControlAwait()
        {
            // Unsubscribes first so no resize callbacks arrive during shutdown. The device is
            // stopped before the player leaves the grid and is disposed.
            CapPlayer oPlayerControl = _capPlayerImage;
            if (oPlayerControl != null)
            {
                oPlayerControl.OnNewBitmapReady -= OnNewPhotoBitmapReady;
                await oPlayerControl.StopDeviceAwait();

                grdRightSide.Children.Remove(oPlayerControl);
                oPlayerControl.Dispose();
            }
        }

        private void radCamera_Checked(object sender, RoutedEventArgs e)
        {
            // Lists all sample-grabber-compatible media types and preselects the one that fits in
            // the free space with the least squared shortfall. Free height is the window height
            // minus margins and the visible camera bar. Free width also subtracts the 200-unit
            // thumbnail column and any scrollbar width. Types larger in either dimension are
            // listed but never preselected.
            CleanupMediaTypes();
            var rb = (RadioButton)sender;
            _selectedDevice = (FilterInfo)rb.Tag;

            AMMediaTypePublic idealResolution = null;
            double idealHeightDifference = -1;
            double idealWidthDifference = -1;
            double smallestSumOfSquaresOfHeightAndWidthDifferences = -1;

            var availableMediaTypes = new List<AMMediaTypePublic>();
            foreach (AMMediaTypePublic mediaType in CapDevicePublic.GetSampleGrabberCompatibleMediaTypes(_selectedDevice))
            {
                double desiredHeight = _parentWindow.ActualHeight - Margin.Top - Margin.Bottom;
                if (dpCameraOptions.Visibility == Visibility.Visible)
                {
                    desiredHeight -= dpCameraOptions.DesiredSize.Height;
                }

                double desiredWidth = _parentWindow.ActualWidth - Margin.Left - Margin.Right - 200 - svSmallImages.PotentialVerticalScrollBarWidth;
                double thisResolutionHeight = mediaType.ResolutionHeight;
                double thisResolutionWidth = mediaType.ResolutionWidth;

                double differenceInHeight = thisResolutionHeight - desiredHeight;
                double differenceInWidth = thisResolutionWidth - desiredWidth;

                // Example with 700x1000 free: 640x480 falls short by (220, 360), giving
                // 48400+129600 = 178000. 960x540 falls short by (160, 40), giving 25600+1600 =
                // 27200, so 960x540 wins.
                if (thisResolutionHeight <= desiredHeight && thisResolutionWidth <= desiredWidth)
                {
                    double sumOfSquaresOfDifferences = (differenceInHeight * differenceInHeight) + (differenceInWidth * differenceInWidth);
                    bool userThisResolution = false;

                    if (idealResolution == null)
                    {
                        userThisResolution = true;
                    }
                    else if (thisResolutionHeight > idealHeightDifference || thisResolutionWidth > idealWidthDifference)
                    {
                        userThisResolution = sumOfSquaresOfDifferences < smallestSumOfSquaresOfHeightAndWidthDifferences;
                    }
                    
                    if (userThisResolution)
                    {
                        idealResolution = mediaType;
                        idealHeightDifference = thisResolutionHeight;
                        idealWidthDifference = thisResolutionWidth;
                        smallestSumOfSquaresOfHeightAndWidthDifferences = sumOfSquaresOfDifferences;
                    }

                }

                availableMediaTypes.Add(mediaType);
            }

            // Suppresses SelectionChanged while the items are cleared and refilled.
            _programmaticallyChangingUi = true;
            cboMediaType.Items.Clear();
            // A default-constructed media type always sits first and is selected when no
            // resolution fits.
            cboMediaType.Items.Add(new AMMediaTypePublic());
            foreach (AMMediaTypePublic mediaType in availableMediaTypes)
            {
                cboMediaType.Items.Add(mediaType);
            }

            _programmaticallyChangingUi = false;

            if (idealResolution == null)
            {
                idealResolution = (AMMediaTypePublic)cboMediaType.Items[0];
            }

            // With the flag cleared, this selection raises cboMediaType_SelectionChanged, which
            // creates and starts the player.
            cboMediaType.SelectedItem = idealResolution;
        }

        private void UpdateControlSize()
        {
            // In capture mode, the whole control is sized to the camera frame plus the camera bar
            // and thumbnail column. Otherwise the size is reset so layout sizes it to its content.
            double height = 0;
            double width = 0;
            CapPlayer player = _capPlayerImage;

            if (IsInCaptureMode)
            {
                if (player != null)
                {
                    height = player.DeviceHeight;
                    width = player.DeviceWidth;
                }

                // Falls back to 960x540 when there is no player or it reports no size yet.
                if (height == 0 || width == 0)
                {
                    height = 540;
                    width = 960;
                }
            }
            else
            {
                // A BitmapSource reports Width and Height in device-independent units, not pixels.
                var bmp = (BitmapSource)imgSingleImage.Source;
                if (bmp != null)
                {
                    height = bmp.Height;
                    width = bmp.Width;
                }
            }

            double controlsHeight = 0;

            if (dpCameraOptions.Visibility != Visibility.Collapsed)
            {
                controlsHeight = dpCameraOptions.DesiredSize.Height;
            }

            double scrollViewerWidth = rowSmallImages.ActualWidth;
            double frameHeight = height + controlsHeight;
            double frameWidth = width + scrollViewerWidth;

            if (IsInCaptureMode)
            {
                // Example: a 960x540 frame with no bar and a 200-wide column gives 540/1160, about
                // 0.466. After the call, Width and Height are read back, and what remains after
                // the column and bar goes to the player or the "no devices" panel.
                double heightToWidthRatio = frameHeight/frameWidth;
                FormTouchQuoteAssessments.SiteByHeightToWidthRatio(_parentWindow.ActualHeight, _parentWindow.ActualWidth, Margin, this, heightToWidthRatio); 

                double contentWidth = Width - scrollViewerWidth;
                double contentHeight = Height - controlsHeight;
                if (player != null)
                {
                    player.Width = contentWidth;
                    player.Height = contentHeight;
                }
                else if (_videoDeviceControls.Count == 0)
                {
                    grdNoDevices.Width = contentWidth;
                    grdNoDevices.Height = contentHeight;
                }
            }
            else
            {
                // NaN clears any explicit size left over from capture mode.
                Height = double.NaN;
                Width = double.NaN;
            }
        }

        private void OnNewPhotoBitmapReady(object sender, EventArgs args)
        {
            // Each new frame from the player triggers a resize, so the control follows the size
            // the device reports.
            UpdateControlSize();
        }

        #region IModalUserControl Members

        public ManualResetEvent ResetEvent
        {
            // The host waits on this event, and btnClose_Click sets it when the control is done.
            get { return _manualResetEvent; }
            set { _manualResetEvent = value; }
        }

        #endregion // IModalUserControl Members

        private void btnTakePhoto_Click(object sender, RoutedEventArgs e)
        {
            // Only acts while the live preview is showing and a player exists.
            if (IsInCaptureMode)
            {
                CapPlayer oPlayer = _capPlayerImage;
                if (oPlayer != null)
                {
                    DateTime now = DateTime.Now;
                    string descriptor = "Photo - " + now;
                    string fileName = "Photo-" + now.ToString("yyyy-MM-dd-HHmmss", CultureInfo.InvariantCulture) + ".jpg";
                    BitmapSource toEncode = oPlayer.Source as BitmapSource;
                    var bitmapStream = new MemoryStream();
                    // The preview is displayed through a ScaleY of -1. FlipVertical applies the
                    // same flip to the saved JPEG.
                    var encoder = new JpegBitmapEncoder { FlipVertical = true };
                    encoder.Frames.Add(BitmapFrame.Create(toEncode));
                    encoder.Save(bitmapStream);
                    bitmapStream.Seek(0, SeekOrigin.Begin);
                    var photoData = bitmapStream.ToArray();

                    QuoteAttachmentBase photoAttachment = FormTouchQuoteAssessments.ConstructAssessmentAttachment(_quote, _appObject, photoData, descriptor, fileName, QuoteAttachmentType.Photos, now);
                    photoAttachment.LineItemMasterID = _lim.LineItemMasterID;
                    // The thumbnail is built from the JPEG bytes. A photo always has content, so
                    // HasData is true and close keeps it. The new photo is then shown in
                    // single-image mode.
                    photoAttachment.Thumbnail = QuoteAttachmentHelper.GenerateThumbnailImage(photoData);

                    AddNewAttachment(photoAttachment);
                    _currentImageAttachment.HasData = true;

                    SwitchToSingleImageMode();
                }
            }
        }

        private void btnCamera_Click(object sender, RoutedEventArgs e)
        {
            if (!IsInCaptureMode)
            {
                // Saves pending strokes before the image is left, because ReturnToCaptureMode
                // clears the ink.
                SaveDrawingInfo();
                ReturnToCaptureMode();
            }
        }

        private void ImageButton_Click(object sender, RoutedEventArgs e)
        {
            // Tapping the current thumbnail does nothing. Otherwise strokes are saved first, since
            // SaveDrawingInfo writes into whichever attachment is still current. Photos go through
            // SwitchToSingleImageMode, while drawings just swap the image under the ink canvas.
            var button = (Button)sender;
            var imageAttachInfo = (ImageAttachmentInfo)button.Tag;
            if (imageAttachInfo != _currentImageAttachment)
            {
                SaveDrawingInfo();
                _currentImageAttachment = imageAttachInfo;
                SetCurrentImageButton(button);
                if (_currentEditType == QuoteAttachmentType.Photos)
                {
                    SwitchToSingleImageMode();
                }
                else
                {
                    inkSingleImage.Strokes.Clear();
                    _currentImageAttachment = imageAttachInfo;
                    imgSingleImage.Source = GenerateAttachmentBitmapImage(imageAttachInfo.Attachment);

                    btnUndoDrawing.Visibility = Visibility.Collapsed;
                    btnDelete.Visibility = _isReadOnly ? Visibility.Collapsed : Visibility.Visible;
                    btnCamera.Visibility = Visibility.Collapsed;
                }
            }
        }

        /// <summary>
        /// Capture mode has no flag of its own; it is defined by the single-image viewer being
        /// collapsed.
        /// </summary>
        private bool IsInCaptureMode
        {
            get { return svSingleImage.Visibility == Visibility.Collapsed; }
        }

        private void ReturnToCaptureMode()
        {
            // Hides the single image, clears ink and selection, and shows either the preview or
            // the "no devices" panel. Any strokes not saved before this call are lost. In
            // read-only mode it also serves to show the message in tbNoDevices.
            imgSingleImage.Source = null;
            svSingleImage.Visibility = Visibility.Collapsed;
            inkSingleImage.Strokes.Clear();
            btnUndoDrawing.Visibility = Visibility.Collapsed;

            if (_capPlayerImage != null)
            {
                _capPlayerImage.Visibility = Visibility.Visible;
            }
            grdNoDevices.Visibility = _videoDeviceControls.Count == 0 ? Visibility.Visible : Visibility.Collapsed;

            btnTakePhoto.Visibility = _currentEditType != QuoteAttachmentType.Photos || _isReadOnly || _videoDeviceControls.Count == 0 ? Visibility.Collapsed : Visibility.Visible;
            // Debug mode shows the camera bar here even when no camera was detected.
            dpCameraOptions.Visibility = _displayDebugInformation || _videoDeviceControls.Count > 1 ? Visibility.Visible : Visibility.Collapsed;
            btnDelete.Visibility = Visibility.Collapsed;
            btnCamera.Visibility = Visibility.Collapsed;

            _currentImageAttachment = null;
            SetCurrentImageButton(null);

            UpdateControlSize();
        }

        private void SwitchToSingleImageMode()
        {
            // Hides capture controls and shows the current attachment full-size. Ink is cleared
            // before the image loads, so old strokes never land on another image.
            if (_capPlayerImage != null)
            {
                _capPlayerImage.Visibility = Visibility.Collapsed;
            }
            grdNoDevices.Visibility = Visibility.Collapsed;
            dpCameraOptions.Visibility = Visibility.Collapsed;

            inkSingleImage.Strokes.Clear();

            btnCamera.Visibility = _currentEditType != QuoteAttachmentType.Photos || _isReadOnly || _videoDeviceControls.Count == 0 ? Visibility.Collapsed : Visibility.Visible;
            btnTakePhoto.Visibility = Visibility.Collapsed;

            var bmp = GenerateAttachmentBitmapImage(_currentImageAttachment.Attachment);
            imgSingleImage.Source = bmp;
            svSingleImage.Visibility = Visibility.Visible;

            btnDelete.Visibility = _isReadOnly ? Visibility.Collapsed : Visibility.Visible;
            btnCamera.Visibility = _currentEditType != QuoteAttachmentType.Photos || _isReadOnly || _videoDeviceControls.Count == 0 ? Visibility.Collapsed : Visibility.Visible;

            UpdateControlSize();
        }

        private void SaveDrawingInfo()
        {
            // Only acts when the ink canvas has strokes. It renders the canvas, stores the zipped
            // bytes and a new thumbnail on the attachment, and refreshes the side image. Strokes
            // stay on the canvas; callers clear them afterwards.
            bool hasStrokes = inkSingleImage.Strokes.Count > 0;

            if (_currentImageAttachment != null && hasStrokes)
            {
                byte[] drawingImageData = GetDrawingImageData(inkSingleImage, inkSingleImage.ActualWidth, inkSingleImage.ActualHeight);
                _currentImageAttachment.Attachment.AttachmentData = TormeVex.Zip.ZipData(drawingImageData);
                _currentImageAttachment.Attachment.Thumbnail = QuoteAttachmentHelper.GenerateThumbnailImage(drawingImageData);
                _currentImageAttachment.SmallImage = GenerateAttachmentBitmapImage(_currentImageAttachment.Attachment);

                // Edits to pre-existing attachments are recorded here. New attachments are counted
                // at close through HasData.
                if (_originalAttachments.Contains(_currentImageAttachment.Attachment))
                {
                    MadeChanges = true;
                }

                _currentImageAttachment.HasData = true;
                _currentImageButton.BringIntoView();

                UpdateLeftHandSideForNoImagesCase();
            }
        }

        private byte[] GetDrawingImageData(Visual v, double actualWidth, double actualHeight)
        {
            // Renders at the window's pixel density while keeping the image's device-independent
            // size. Example: 960 units at a multiplier of 1.25 gives 1200 pixels at 120 dpi.
            double dpiMultiplierWidth;
            double dpiMultiplierHeight;
            VisualService.GetDPIMultipliers(_parentWindow, out dpiMultiplierWidth, out dpiMultiplierHeight);

            var rtb = new RenderTargetBitmap(Convert.ToInt32(actualWidth * dpiMultiplierWidth),
                                                            Convert.ToInt32(actualHeight * dpiMultiplierHeight), 96d * dpiMultiplierWidth, 96d * dpiMultiplierHeight,  System.Windows.Media.PixelFormats.Default);

            rtb.Render(v);

            // A drawing is stored under a .png name, so it is encoded as PNG; a photo drawn on
            // keeps its .jpg name and is encoded as JPEG.
            BitmapEncoder encoder = _currentEditType == QuoteAttachmentType.Drawings ? (BitmapEncoder)new PngBitmapEncoder() : new JpegBitmapEncoder();
            encoder.Frames.Add(BitmapFrame.Create(rtb));

            using (var stream = new MemoryStream())
            {
                encoder.Save(stream);
                stream.Position = 0;
                return stream.ToArray();
            }
        }

        private void btnUndoDrawing_Click(object sender, RoutedEventArgs e)
        {
            // The undo button can stay visible after the strokes are cleared, so the count is
            // checked before a stroke is removed.
            if (inkSingleImage.Strokes.Count > 0)
            {
                inkSingleImage.Strokes.RemoveAt(inkSingleImage.Strokes.Count - 1);
            }
            // Undo stays offered only while strokes remain, and the thumbnail is re-rendered to
            // match.
            btnUndoDrawing.Visibility = inkSingleImage.Strokes.Count > 0 ? Visibility.Visible : Visibility.Collapsed;
            RedrawCurrentSmallImage();
        }

        private void inkSinglePhoto_StrokeCollected(object sender, InkCanvasStrokeCollectedEventArgs e)
        {
            // Each finished stroke refreshes the thumbnail live. The attachment bytes are only
            // written by SaveDrawingInfo.
            btnUndoDrawing.Visibility = Visibility.Visible;
            RedrawCurrentSmallImage();
        }

        private void RedrawCurrentSmallImage()
        {
            // Updates only the bound SmallImage and leaves the attachment data unchanged.
            _currentImageAttachment.SmallImage = GenerateBitmapImageFromBinaryData(GetDrawingImageData(inkSingleImage, inkSingleImage.ActualWidth, inkSingleImage.ActualHeight));
        }

        private void btnNewDrawing_Click(object sender, RoutedEventArgs e)
        {
            // A new drawing is only started when the current one has strokes or saved data, so
            // blank drawings do not pile up.
            if (inkSingleImage.Strokes.Count > 0 || _currentImageAttachment.HasData)
            {
                SaveDrawingInfo();
                InitializeNewDrawing();
            }
        }

        private async void btnDelete_Click(object sender, RoutedEventArgs e)
        {
            // Asks through the host's message box and acts only on OK. The attachment leaves the
            // quote and the panel, and its click handler is detached. Deleting an attachment that
            // was new in this session is not recorded as a change.
            string message = _currentEditType == QuoteAttachmentType.Photos ? Strings.AreYouSureYouWantToDeleteThisImage : Strings.AreYouSureYouWantToDeleteThisDrawing;

            if (await _hostForm.ShowMessageBoxAsync(message, System.Windows.Forms.MessageBoxButtons.OKCancel) == System.Windows.Forms.DialogResult.OK)
            {
                QuoteAttachmentBase oAttachment = _currentImageAttachment.Attachment;
                _quote.QuoteAttachments.Remove(oAttachment);
                _currentImageButton.Click -= ImageButton_Click;
                spSmallImages.Children.Remove(_currentImageButton);
                _currentImageAttachment = null;
                SetCurrentImageButton(null);
                UpdateLeftHandSideForNoImagesCase();

                if (_originalAttachments.Contains(oAttachment))
                {
                    MadeChanges = true;
                }

                // Drawings move to the first remaining drawing or a new blank one, while photos
                // return to the live preview.
                if (_currentEditType == QuoteAttachmentType.Drawings)
                {
                    CreateNewOrSelectFirstDrawing();
                }
                else
                {
                    ReturnToCaptureMode();
                }
            }
        }

        private void UserControl_LayoutUpdated(object sender, EventArgs e)
        {
            // Runs on every layout pass and widens the thumbnail column from 200 by the scrollbar
            // width when its content overflows. The block below runs only once, on the first pass.
            double width = 200;
            ScrollViewer scrollViewer = svSmallImages.ScrollViewer;
            if (scrollViewer.ExtentHeight > scrollViewer.ViewportHeight)
            {
                width += svSmallImages.PotentialVerticalScrollBarWidth;

            }
            rowSmallImages.Width = new GridLength(width);

            if (!_loaded)
            {
                _loaded = true;
                bool areEditingImages = _currentEditType == QuoteAttachmentType.Photos;

                if (_isReadOnly)
                {
                    Button firstImageButton = FindFirstImageButton();
                    if (firstImageButton == null)
                    {
                        tbNoDevices.Text = areEditingImages ? Strings.AssessmentPhotosNewPhotosCannotBeAdded : Strings.AssessmentDrawingsNewDrawingsCannotBeAdded;
                        // In read-only mode no camera buttons exist, so capture mode shows the "no
                        // devices" panel with this message.
                        ReturnToCaptureMode();
                    }
                    else
                    {
                        this.ImageButton_Click(firstImageButton, null);
                    }
                }
                else if (areEditingImages)
                {
                    if (_videoDeviceControls.Count > 0)
                    {
                        tbNoDevices.Visibility = Visibility.Collapsed;
                        // Checking the first camera raises radCamera_Checked, which fills the
                        // media types and starts the player.
                        _videoDeviceControls[0].IsChecked = true;
                    }
                    else
                    {
                        tbNoDevices.Text = Strings.AssessmentPhotosNoCameraDevicesDetected;
                        ReturnToCaptureMode();
                    }
                }
            }
        }

        private async void cboMediaType_SelectionChanged(object sender, SelectionChangedEventArgs e)
        {
            if (!_programmaticallyChangingUi)
            {
                // Replaces the player: the old one is stopped and disposed first. The new one goes
                // into row 0 at the front of the right-side grid, flipped vertically about its
                // centre, and is initialized with the selected camera and media type.
                await CleanupCameraControlAwait();

                _capPlayerImage = new CapPlayer();
                _capPlayerImage.OnNewBitmapReady += OnNewPhotoBitmapReady;

                Grid.SetRow(_capPlayerImage, 0);
                _capPlayerImage.RenderTransformOrigin = new Point(.5, .5);
                var flip = new ScaleTransform {ScaleY = -1};
                _capPlayerImage.RenderTransform = flip;
                grdRightSide.Children.Insert(0, _capPlayerImage);
                ReturnToCaptureMode();
                var mediaType = (AMMediaTypePublic)cboMediaType.SelectedItem;
                _capPlayerImage.DoInitialization(_selectedDevice, mediaType);
            }
        }

        public void HandleClickOutsideBounds()
        {
            //  If loaded is false, then we were getting a click outside the bounds before the form was initialized properly.
            //  We always need to be able to close this form one way or the other while in editing mode, so we just call Close(), 
            //  which will save the data that was entered.  In read-only mode, it doesn't save anything, but it at least lets 
            //  you close the form when the size is messed up. 
            if (_loaded)
            {
                // btnClose_Click does not read its arguments, so passing nulls is enough here.
                btnClose_Click(null, null);
            }
        }

        /// <summary>
        /// Pairs an attachment with its thumbnail and a flag saying whether it holds content worth
        /// keeping. Only SmallImage raises PropertyChanged, which is what refreshes a bound
        /// thumbnail after redrawing.
        /// </summary>
        public class ImageAttachmentInfo : INotifyPropertyChanged
        {
            private BitmapImage _smallImage;

            public ImageAttachmentInfo(QuoteAttachmentBase attachment, BitmapImage smallImage)
            {
                Attachment = attachment;
                SmallImage = smallImage;
            }

            public QuoteAttachmentBase Attachment { get; set; }

            public bool HasData { get; set; }

            public BitmapImage SmallImage
            {
                get { return _smallImage; }
                set
                {
                    _smallImage = value;
                    var handler = PropertyChanged;
                    if (handler != null)
                    {
                        handler(this, new PropertyChangedEventArgs("SmallImage"));
                    }
                }
            }

            public event PropertyChangedEventHandler PropertyChanged;
        }
    }
}
