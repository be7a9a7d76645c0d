/*
 * Releases the selected lines of one or more quotes as child service orders, then places an order
 * for each child. The constructor checks the incoming collection and disables OK. Once the window
 * has rendered, it hides the system menu and starts a background STA thread that runs
 * CreateServiceOrders. For each quote with selected lines, that worker loads the quote and calls
 * CreateChildServiceOrders, which builds, saves and orders the child. Progress is shared through
 * m_sPreviousMessages and m_sCurrentMessage, which UpdateStatusTextBox shows through the
 * dispatcher. The window closes only through OK, which sets m_bCanExit and returns m_bReturnResult
 * as the DialogResult.
 */
using ZALDETIA.ApplicationObject;
using TormeVex;
using TormeVex.Quotation;
using WeltaRia;
using ZALDETIA.UpdatePK;
using PrineDex;
using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Data;
using System.Globalization;
using System.Linq;
using System.Runtime.InteropServices;
using System.Windows;
using System.Windows.Input;
using System.Windows.Interop;
using System.Windows.Threading;
using System.Xml;

namespace BrataTec
{
    /// <summary>
    /// Interaction logic for CreateServiceOrderForm.xaml
    /// </summary>
    public partial class CreateServiceOrderForm : Window
    {
        #region Constants

        /// <summary>
        /// Win32 values for GetWindowLong/SetWindowLong: GWL_STYLE selects the window style word,
        /// and WS_SYSMENU is the bit that shows the title-bar system menu and close button.
        /// </summary>
        private const int GWL_STYLE = -16;
        private const int WS_SYSMENU = 0x80000;

        private const string FIELD_INSTALL_REASON_CODE = "Field Install";
        private const string ENHANCED_LOCKOUT_REASON_CODE = "Enhanced Lockout";

        #endregion

        #region Members

        /// <summary>
        /// m_sPreviousMessages gains one line per quote finished or failed, and m_sCurrentMessage
        /// holds the line in progress. The worker thread writes both, and UpdateStatusTextBox joins
        /// them on the UI thread.
        /// </summary>
        private string m_sPreviousMessages = string.Empty;
        private string m_sCurrentMessage = string.Empty;

        private CommonParameters m_oCommonParameters;
        private clsApplicationObject m_oAppObject;
        private SimpleQuoteOperations m_oSimpleQuoteOperations;
        private PrineDex.QuoteReleaseInformationCollection m_oQuoteCollection;
        /// <summary>
        /// When this is ServiceOrderReleasedWithDeferredScreens, CreateChildServiceOrders also sets
        /// the parent flag bit, copies the PO number, marks lines "DS" and builds the alternate
        /// screen lines.
        /// </summary>
        private SetupChargeTypeCode m_eReleaseMode;

        private WeltaRia.ProgrammingPoints.AProgrammingPoints m_oProgrammingPoints;

        /// <summary>
        /// Created on first use by IDsOfQuotesCreated. It is filled from the worker thread only
        /// after each child quote is saved.
        /// </summary>
        private List<Guid> m_lIDsOfQuotesCreated;

        /// <summary>
        /// Set by the constructor when there is nothing to release. Window_ContentRendered then
        /// skips the worker, OK stays enabled, and m_bReturnResult stays false.
        /// </summary>
        private bool m_bErrorDuringInitialization = false;

        /// <summary>
        /// m_bReturnResult is set to true in the worker's finally block and becomes the
        /// DialogResult on OK. m_bCanExit is false until OK is clicked, so OnClosing cancels every
        /// other close attempt.
        /// </summary>
        private bool m_bReturnResult;
        private bool m_bCanExit;

        /// <summary>
        /// Maps a reason code string to its ID. PopulateReasonCodeDictionary fills it once.
        /// </summary>
        private Dictionary<string, int> m_dctReasonCodes = new Dictionary<string, int>();
        private EditItemShared m_oEditItemShared;

        #endregion

        #region External Functions

        /// <summary>
        /// P/Invoke into user32 to read and rewrite the window style bits of this WPF window's
        /// handle.
        /// </summary>
        [DllImport("user32.dll", SetLastError = true)]
        private static extern int GetWindowLong(IntPtr hWnd, int nIndex);

        [DllImport("user32.dll")]
        private static extern int SetWindowLong(IntPtr hWnd, int nIndex, int dwNewLong);

        #endregion

        #region Construction

        /// <summary>
        /// Initializes a new instance of the <see cref="CreateServiceOrderForm" /> class.
        /// </summary>
        /// <param name="commonParameters">The common parameters.</param>
        /// <param name="quoteInformation">The quotes and lines to release.</param>
        /// <param name="releaseMode">The release mode.</param>
        public CreateServiceOrderForm(CommonParameters commonParameters, 
                                      PrineDex.QuoteReleaseInformationCollection quoteInformation, 
                                      SetupChargeTypeCode releaseMode)
        {
            // Must run first, because tbStatus and btnOK are used just below.
            InitializeComponent();

            // Initialize whatever parameters that you want to use here
            m_oCommonParameters = commonParameters;
            // With null parameters, the app object, quote operations and programming points stay
            // null and are passed on as null to EditItemShared.
            if (commonParameters != null)
            {
                m_oAppObject = commonParameters.AppObject;
                m_oSimpleQuoteOperations = commonParameters.SimpleQuoteOperations;
                m_oProgrammingPoints = commonParameters.ProgrammingPoints;
            }
            m_oQuoteCollection = quoteInformation;
            m_eReleaseMode = releaseMode;

            // A null or empty collection shows a message and enables OK so the user can dismiss
            // the window. Setting the flag keeps the worker from starting.
            if (m_oQuoteCollection == null || m_oQuoteCollection.Count == 0)
            {
                tbStatus.Text = BrataTec.Resources.Strings.NoQuotesProvidedMessage;
                btnOK.IsEnabled = true;
                m_bErrorDuringInitialization = true;
            }
            else if(m_oQuoteCollection.HasSelectedLines == false)
            {
                tbStatus.Text = BrataTec.Resources.Strings.NoLinesProvidedMessage;
                btnOK.IsEnabled = true;
                m_bErrorDuringInitialization = true;
            }
            else
            {
                // Disable the OK button until the child quotes are created
                btnOK.IsEnabled = false;
            }

            // The third EditItemShared argument is passed as null. It is built even when
            // initialization failed.
            m_oEditItemShared = new EditItemShared(m_oAppObject, m_oProgrammingPoints, null);

            // Set the title
            Title = BrataTec.Resources.Strings.DelayedReleaseFormHeader;
        }

        #endregion

        /// <summary>
        /// Gets the Ids of the quotes created.
        /// </summary>
        /// <value>
        /// The Ids of the quotes created.
        /// </value>
        public List<Guid> IDsOfQuotesCreated
        {
            // Lazily creates the list, so callers never get null. The list stays empty if nothing
            // was saved.
            get
            {
                if (m_lIDsOfQuotesCreated == null)
                {
                    m_lIDsOfQuotesCreated = new List<Guid>();
                }

                return m_lIDsOfQuotesCreated;
            }
        }
        private void Window_ContentRendered(object sender, EventArgs e)
        {
            // If we couldn't create the quote or something then do nothing
            if (m_bErrorDuringInitialization == false)
            {
                // The window handle only exists once the window has been shown, which is why this
                // runs in ContentRendered and not in the constructor.
                IntPtr hwnd = new WindowInteropHelper(this).Handle;
                // Clears only the WS_SYSMENU bit (0x80000) and keeps every other style bit, so the
                // close button disappears while the release runs.
                SetWindowLong(hwnd, GWL_STYLE, GetWindowLong(hwnd, GWL_STYLE) & ~WS_SYSMENU);

                // Set the form cursor
                Cursor = Cursors.Wait;

                // Create service orders on a separate thread - otherwise the form won't show anything.
                System.Threading.Thread oThread = new System.Threading.Thread(CreateServiceOrders);
                // STA is needed because the worker creates a WinForms Form for UpdatePK. Running
                // the work here keeps the UI thread free to draw status updates.
                oThread.SetApartmentState(System.Threading.ApartmentState.STA);
                oThread.Start();
            }
        }

        /// <summary>
        /// Called when a specified window is closing.
        /// </summary>
        /// <param name="e">Controls whether the close operation proceeds and reports the event.</param>
        protected override void OnClosing(CancelEventArgs e)
        {
            // Blocks every close, including Alt+F4 and closes started from code, until btnOK_Click
            // has set m_bCanExit.
            e.Cancel = m_bCanExit == false;

            if (m_bCanExit)
            {
                this.Cursor = Cursors.Arrow;
            }

            base.OnClosing(e);
        }

        private void btnOK_Click(object sender, RoutedEventArgs e)
        {
            // OK is enabled only after the worker finishes or after an initialization error, so
            // this is the only way to dismiss the window.
            m_bCanExit = true;
            DialogResult = m_bReturnResult;
            Close();
        }

        /// <summary>
        /// Runs on the background thread and touches controls only through their dispatchers. A
        /// failure in one quote is logged and the loop moves on. The outer catch shows the message
        /// of any exception raised outside a single quote. The finally block enables OK and sets
        /// the result to true even after errors.
        /// </summary>
        private void CreateServiceOrders()
        {
            m_sPreviousMessages = string.Empty;
            try
            {
                foreach (QuoteReleaseInformation quoteInfo in m_oQuoteCollection)
                {
                    if (quoteInfo.HasSelectedLines)
                    {
                        m_sCurrentMessage = string.Format(BrataTec.Resources.Strings.QuoteInProgressMessage, quoteInfo.QuoteNumber.ToString());
                        // BeginInvoke only queues UpdateStatusTextBox, which reads the message
                        // fields when it runs. The text shown can therefore already include later
                        // messages.
                        tbStatus.Dispatcher.BeginInvoke(DispatcherPriority.Normal, new Action(UpdateStatusTextBox));

                        try
                        {
                            clsQuotation oQuote = new clsQuotation();
                            // LoadQuote fills oQuote through the ref parameter, and the quote is
                            // brand-filtered before the child is built from it.
                            m_oSimpleQuoteOperations.LoadQuote(quoteInfo.QuoteID, ref oQuote, true, false, m_oAppObject.AppConfig.ApplicationName, true);

                            ZALDETIA.HelperClasses.QuoteServiceOrderHelper.ApplyBrandFiltering(m_oAppObject, oQuote);

                            CreateChildServiceOrders(oQuote, quoteInfo);

                            m_sCurrentMessage = string.Empty;
                            m_sPreviousMessages += string.Format(BrataTec.Resources.Strings.QuoteReleasedMessage, quoteInfo.QuoteNumber.ToString())
                                                   + Environment.NewLine;
                            tbStatus.Dispatcher.BeginInvoke(DispatcherPriority.Normal, new Action(UpdateStatusTextBox));
                        }
                        catch (Exception exc)
                        {
                            m_sCurrentMessage = string.Empty;
                            m_sPreviousMessages += string.Format(BrataTec.Resources.Strings.QuoteFailedMessage, quoteInfo.QuoteNumber.ToString())
                                                 + Environment.NewLine;
                            // The log goes in the folder of the executing assembly: everything
                            // before the last backslash of its location, so "C:\\Tools\\A.dll"
                            // gives "C:\\Tools".
                            string logFilePath = System.Reflection.Assembly.GetExecutingAssembly().Location;
                            logFilePath = logFilePath.Substring(0, logFilePath.LastIndexOf("\\"));

                            // Each failure writes the exception message, source and stack trace to
                            // DelayedReleaseError.log in that folder.
                            var logUtility = new WeltaRia.Log.LogUtility(logFilePath, "DelayedReleaseError.log", false);
                            logUtility.PostMessage(exc.Message, exc.Source, exc.StackTrace);
                            tbStatus.Dispatcher.BeginInvoke(DispatcherPriority.Normal, new Action(UpdateStatusTextBox));
                        }
                    }
                }

                // Replaces the in-progress line with the completion message, on a new line after
                // the per-quote results.
                m_sCurrentMessage = Environment.NewLine + BrataTec.Resources.Strings.ReleaseCompleteMessage;
                tbStatus.Dispatcher.BeginInvoke(DispatcherPriority.Normal, new Action(UpdateStatusTextBox));
            }
            catch (Exception exc)
            {
                // Raised, for example, if enumerating the collection fails. Quotes already handled
                // keep their lines in m_sPreviousMessages.
                m_sCurrentMessage = Environment.NewLine + exc.Message;
                tbStatus.Dispatcher.BeginInvoke(DispatcherPriority.Normal, new Action(UpdateStatusTextBox));
            }
            finally
            {
                btnOK.Dispatcher.BeginInvoke(DispatcherPriority.Normal, new Action(EnableOKButton));
                // Set after the OK enable is queued. OK is disabled during the run, so the user
                // cannot click it before the worker has finished.
                m_bReturnResult = true;
            }
        }

        /// <summary>
        /// Creates a ServiceOrderWithOpenQuantities child of parentQuote and sets its dates, note
        /// and release quantities. It then prunes zero quantities and, unless configured to skip
        /// it, updates the lines. Next it rebuilds the masters as alternate screen lines, runs
        /// UpdatePK, zeros prices, saves the child and places the order. Any failure throws to
        /// CreateServiceOrders. If no line item master is left after pruning, nothing is saved or
        /// ordered and no ID is recorded.
        /// </summary>
        private void CreateChildServiceOrders(clsQuotation parentQuote, QuoteReleaseInformation quoteInfo)
        {
            // Collects the IDs of the alternate masters added to the child. It stops a master from
            // being added twice and tells RunUpdatePK which masters to process.
            List<Guid> oHashIDsToUpdate = new List<Guid>();
            // A deep clone is used only for the AllowPricingChangesAndDeepQuoteCloning setting,
            // and the same choice is passed to ResetLIMFieldsForCopy below.
            var deepClone = m_oAppObject.AppConfig.AllowVendorIndependentPricingChanges == AllowVendorIndependentPricingChanges.AllowPricingChangesAndDeepQuoteCloning;
            clsQuotation childQuote = parentQuote.CreateChildQuote(ChildQuoteTypes.ServiceOrderWithOpenQuantities, deepClone);
            childQuote.IsAlternateQuote = true;

            // quoteInfo.RequestedDate must hold a value. It becomes the effective, requested and
            // ship date of the child.
            childQuote.SetSpecialHeaderDataDate("EffectiveDate", quoteInfo.RequestedDate.Value);
            childQuote.DateRequested = quoteInfo.RequestedDate.Value;
            childQuote.ShipDate = quoteInfo.RequestedDate.Value;
            // We need to update the actual quote header xml to make sure that Delay Screen updates
            // the correct date when called from the Schedule board.
            InjectRequestedDateIntoQuoteHeaderXML(childQuote, quoteInfo.RequestedDate.Value);

            // Save note entered by user.
            NotesHelper.NoteData note = new NotesHelper.NoteData(quoteInfo.Note, DateTime.Now.ToShortTimeString(), 
                                               m_oAppObject.User.UserName, 
                                               TormeVex.NoteTypes.Query);
            // A single Query-type note is stored on the child, stamped with the current short time
            // and the user name.
            List<NotesHelper.NoteData> selectedNotes = new List<NotesHelper.NoteData>();
            selectedNotes.Add(note);
            NotesHelper.UpdateQuoteNotes(childQuote, m_oAppObject.AppConfig.NoteStructure, m_oAppObject.User.UserName, 
                                         selectedNotes);

            // Mark if all lines where selected and fully released.
            bool fullyReleased = true;
            // Lines with no available quantity are ignored. A line with 5 available counts as
            // fully released only if it is selected with a release quantity of 5. A release
            // quantity of 3, or not being selected, clears the flag.
            foreach (LineItemReleaseInformation lineInfo in quoteInfo.LineItems)
            {
                if (lineInfo.AvailableQuantity > 0 &&
                    (lineInfo.IsSelected == false || lineInfo.ReleaseQuantity < lineInfo.AvailableQuantity))
                {
                    fullyReleased = false;
                    break;
                }
            }


            if (fullyReleased)
            {
                // If all lines were released, update the quote exclude delayed screen line items flag on the parent 
                // to indicate that the screens were included on a full release child quote
                DelayedReleaseQuoteCompletedFlag flags = (DelayedReleaseQuoteCompletedFlag)(0);
                // An empty field leaves the flags at 0. Otherwise the text must parse as an
                // integer, or Convert.ToInt32 throws and this quote fails.
                if (!String.IsNullOrEmpty(parentQuote.ExtraFields[(int)clsQuotation.QuoteExtraFieldsIndexes.QuoteExcludesDelayedScreenLineItems].ToString()))
                {
                    flags = (DelayedReleaseQuoteCompletedFlag)Convert.ToInt32(parentQuote.ExtraFields[(int)clsQuotation.QuoteExtraFieldsIndexes.QuoteExcludesDelayedScreenLineItems].ToString());
                }

                // On a delayed installation releaes mode, the status message change affects parent and child quotes
                if (m_eReleaseMode == SetupChargeTypeCode.ServiceOrderReleasedWithDeferredScreens)
                {
                    // The bit is added to any bits already stored, so earlier flags on the parent
                    // are kept.
                    flags |= DelayedReleaseQuoteCompletedFlag.WasReleasedDuringDelayedInstallationRelease;
                }

                // Written back to the parent quote object in memory as the integer value of the
                // combined flags.
                parentQuote.ExtraFields[(int)clsQuotation.QuoteExtraFieldsIndexes.QuoteExcludesDelayedScreenLineItems] = ((int)flags).ToString();
            }

            // The child keeps the name it got from CreateChildQuote unless a new name was entered.
            if (!String.IsNullOrEmpty(quoteInfo.NewQuoteName))
            {
                childQuote.QuotationName = quoteInfo.NewQuoteName;
            }

            // The user may have edited quantities since the release form was created - so we need to use what the user entered
            // in the quantity fields instead of what is sent in
            // Also, some orders may have been selected without the corresponding employee line item.  In those cases the
            // line item master quantity will be 0.
            for (int n = childQuote.LineItemMasters.Count - 1; n >= 0; n--)
            {
                // The loop runs from the last master to the first. A child master takes the
                // release quantity of the first selected entry that matches its
                // SourceLineItemMaster. It gets 0 when no entry matches, or when the matching
                // entries are all unselected.
                clsLineItemMaster oLIM = childQuote.LineItemMasters[n];
                if (quoteInfo.LineItems.Where(x => x.LineItemMasterID.Equals(oLIM.SourceLineItemMaster)).Count() > 0)
                {
                    LineItemReleaseInformation lineInfo = quoteInfo.LineItems.Where(x => x.LineItemMasterID.Equals(oLIM.SourceLineItemMaster) && x.IsSelected == true).FirstOrDefault<LineItemReleaseInformation>();

                    // Release quantities at the line item master level
                    if (lineInfo != null)
                    {
                        // The quantity is pushed down to every line item and nested child line
                        // through SetLineItemMasterQuantity.
                        SetLineItemMasterQuantity(oLIM, lineInfo.ReleaseQuantity);

                    }
                    else // Make sure none of the other LIMs have quantity
                    {
                        SetLineItemMasterQuantity(oLIM, 0);
                    }
                }
                else
                {
                    SetLineItemMasterQuantity(oLIM, 0);
                }
            }

            // Do a clean up on everything
            childQuote.ResetLIMFieldsForCopy(false, true, deepClone, false);

            // Overwrites whatever flag value the child copied from the parent, so the child always
            // carries AddScreensWhenDelayedReleaseScheduled.
            childQuote.ExtraFields[(int)clsQuotation.QuoteExtraFieldsIndexes.QuoteExcludesDelayedScreenLineItems] = ((int)DelayedReleaseQuoteCompletedFlag.AddScreensWhenDelayedReleaseScheduled).ToString();

            childQuote.IsAlternateQuote = true;
            // Drops the masters that were set to quantity 0 by the loop above.
            childQuote.ClearZeroQuantityLineItemMasters();

            // This is a special case for appliances
            // Set the service lines PO number to be the same as the original order so the W/H labels can be printed on the child order
            // re HWA 77338
            if (m_eReleaseMode == SetupChargeTypeCode.ServiceOrderReleasedWithDeferredScreens)
            {
                childQuote.SetSpecialHeaderData("PONumber", parentQuote.PONumber);
                childQuote.PONumber = parentQuote.PONumber;

                // update the custom header data associated with the PONumber query (i know this is odd but this is an example of how the
                // header addresses PONumber in two different ways)
                AlvevioShared.UpdateQuoteHeaderFieldValue(childQuote, "ponumber", parentQuote.PONumber);

                // In deferred-screen mode, every line of every remaining master is marked "DS" in
                // its LineItemIsDeferred field. The matching below relies on this value.
                foreach (clsLineItemMaster lim in childQuote.LineItemMasters)
                {
                    foreach (clsLineItem li in lim.LineItems)
                    {
                        li.ExtraFields[(int)clsLineItem.LineExtraFieldsIndexes.LineItemIsDeferred] = "DS";
                    }
                }
                // The "Delay" header value set here is cleared again after the child is saved.
                childQuote.SetSpecialHeaderData("Delay", "Screen only");
            }

            // In every mode, jobsite delivery is turned off in both the special header data and
            // the custom header field.
            childQuote.SetSpecialHeaderData("Ship to jobsite", "No");
            AlvevioShared.UpdateCustomQuoteHeaderFieldValue(childQuote, "JobSiteDelivery", "No");


            // Now, for real - cleanup any left over line item masters with a quantity - this is necessary for the bug were we get left
            // over lims with no line items. (coming from GUI level)
            foreach (clsLineItemMaster lim in childQuote.LineItemMasters)
            {
                lim.RemoveZeroQuantityLineItems();
            }
            // The order matters: removing zero-quantity lines first can leave masters empty, and
            // the last call removes those empty masters.
            childQuote.RemoveZeroQuantityLineItemMasters();
            childQuote.RemoveLineItemMastersWithNoLineItems();

            // When nothing remains, the method returns without saving or ordering, and the caller
            // still reports the quote as released.
            if (childQuote.LineItemMasterCount() != 0)
            {
                childQuote.ResetLineItemMasterNumber();
                // oResultQuote refers to the same object as childQuote, so the unlocking and the
                // line updates below act on the child itself.
                clsQuotation oResultQuote = childQuote;

                foreach (clsLineItemMaster oLIM in oResultQuote)
                {
                    foreach (clsLineItem oLI in oLIM.LineItems)
                    {
                        // Every line is unlocked so that UpdateLineItemsLogic and UpdatePK can
                        // change it.
                        oLI.IsLocked = false;
                    }
                }
                // The programming-point check is skipped only when the child type is ServiceOrder
                // and either config switch is on. setRequiredFlags is used only when
                // ServiceOrdersSkipPKUpdate is false, and then it is always true.
                bool checkForProgramingPoint = !(childQuote.ChildType == ChildQuoteTypes.ServiceOrder &&
                                                    (m_oAppObject.AppConfig.EditServiceLinesWithOriginalPK ||
                                                    m_oAppObject.AppConfig.ServiceOrdersSkipPKUpdate));
                bool setRequiredFlags = (!checkForProgramingPoint) || (!m_oAppObject.AppConfig.ServiceOrdersSkipPKUpdate);

                if (m_oAppObject.AppConfig.ServiceOrdersSkipPKUpdate == false)
                {
                    // The final argument is the list of the parent's line item master IDs.
                    UpdateLineItemsLogic updateLineItemsLogic = new ZALDETIA.UpdatePK.UpdateLineItemsLogic(oResultQuote, m_oAppObject, m_oAppObject.DataAccess, m_oProgrammingPoints, false,
                                                                                                  false,
                                                                                                  false,
                                                                                                  checkForProgramingPoint,
                                                                                                  setRequiredFlags,
                                                                                                  false,
                                                                                                  (from clsLineItemMaster lim in parentQuote.LineItemMasters select lim.LineItemMasterID).ToList()
                                                                                                  );
                    // Processes the lines with the invariant culture's LCID.
                    updateLineItemsLogic.ProcessLineItems(true, false, false, CultureInfo.InvariantCulture.LCID);
                    // An unsuccessful update throws before anything is saved, so this quote is
                    // reported as failed.
                    if (updateLineItemsLogic.Success)
                    {
                        childQuote = oResultQuote;
                    }
                    else
                    {
                        throw new Exception(BrataTec.Resources.Strings.UpdatingLinesFailedErrorMessage);
                    }
                }

                // The masters are copied to a separate list because the loop below removes them
                // from childQuote.LineItemMasters and adds new ones to it.
                List<TormeVex.Quotation.clsLineItemMaster> limsToConsider = new List<clsLineItemMaster>();
                foreach(TormeVex.Quotation.clsLineItemMaster lim in childQuote.LineItemMasters)
                {
                    limsToConsider.Add(lim);
                }
                // A clone of the child that holds the alternate masters built below. Its header is
                // read by CreateAlternateLine for LockoutStatus, and its master list grows across
                // the iterations.
                clsQuotation deferredScreensChildQuote = childQuote.SmartClone(false, false);
                foreach (clsLineItemMaster oLIM in limsToConsider)
                {
                    // If there is at least one line item selected from this line item master...
                    Dictionary<Guid, int> originalLineReleaseQuanty = new Dictionary<Guid, int>();
                    bool removeOriginalLine = false;
                    // When selected line-item entries exist for this master's source, their
                    // LineItemID is mapped to their ReleaseQuantity. A duplicate LineItemID would
                    // make Add throw.
                    if (quoteInfo.LineItems.Where(x => x.LineItemMasterID.Equals(oLIM.SourceLineItemMaster) && x.IsLineItem && x.IsSelected == true).Count() > 0)
                    {
                        foreach (LineItemReleaseInformation lineInfo in quoteInfo.LineItems)
                        {
                            if (lineInfo.LineItemMasterID.Equals(oLIM.SourceLineItemMaster) && lineInfo.IsLineItem && lineInfo.IsSelected == true)
                            {
                                originalLineReleaseQuanty.Add(lineInfo.LineItemID, lineInfo.ReleaseQuantity);
                            }
                        }
                        removeOriginalLine = true;
                    }

                    foreach (clsLineItem oLI in oLIM.LineItems)
                    {
                        // Create alternate line for each delayed screen
                        if (m_eReleaseMode == SetupChargeTypeCode.ServiceOrderReleasedWithDeferredScreens && AlvevioShared.HasDeferredScreen(oLI))
                        {
                            // A deferred screen line is kept only if a sibling line that is not a
                            // screen has the same LineItemIsDeferred value and a SourceLineItem in
                            // the release map. Otherwise it is skipped.
                            if (removeOriginalLine)
                            {
                                bool originalLFound = false;
                                foreach (clsLineItem oli2 in oLIM.LineItems)
                                {
                                    if (oli2.ExtraFields[(int)clsLineItem.LineExtraFieldsIndexes.LineItemIsDeferred].Equals(oLI.ExtraFields[(int)clsLineItem.LineExtraFieldsIndexes.LineItemIsDeferred]) &&
                                        originalLineReleaseQuanty.ContainsKey(oli2.SourceLineItem) &&
                                        !AlvevioShared.HasDeferredScreen(oli2))
                                    {
                                        // Sets only the master's own quantity. CreateAlternateLine
                                        // later copies it down to every line of the cloned master.
                                        oLIM.Quantity = (float)originalLineReleaseQuanty[oli2.SourceLineItem];
                                        oLI.SourceLineItem = oli2.SourceLineItem;
                                        originalLFound = true;
                                        break;
                                    }
                                }
                                if (!originalLFound)
                                {
                                    continue;
                                }
                            }
                            // Only a screen line with LineItemOrder 1 produces an alternate
                            // master.
                            if (oLI.LineItemOrder == 1)
                            {
                                deferredScreensChildQuote.LineItemMasters.Add(CreateAlternateLine(deferredScreensChildQuote, oLIM, oLI));
                                // Mark screens in parent quote
                                foreach(clsLineItemMaster parentLIM in parentQuote)
                                {
                                    // Every line of the matching parent master is marked
                                    // "HasDSLine" in the parent quote object held in memory.
                                    if (parentLIM.LineItemMasterID == oLIM.SourceLineItemMaster)
                                    {
                                        foreach(clsLineItem parentLI in parentLIM.LineItems)
                                        {
                                            parentLI.ExtraFields[(int)clsLineItem.LineExtraFieldsIndexes.LineItemIsDeferred] = "HasDSLine";
                                        }
                                    }
                                }

                            }
                        }
                    }
                    // Remove the original line item master
                    childQuote.LineItemMasters.Remove(oLIM);

                    // Every original master has just been removed. The whole alternate list is
                    // scanned again, and oHashIDsToUpdate skips those already added: if A' was
                    // added before, a later pass adds only B'.
                    if (deferredScreensChildQuote.LineItemMasters.Count > 0)
                    {
                        foreach (TormeVex.Quotation.clsLineItemMaster lim in deferredScreensChildQuote.LineItemMasters)
                        {
                            if (oHashIDsToUpdate.Contains(lim.LineItemMasterID))
                            {
                                continue;
                            }
                            childQuote.AddLineItemMaster(lim);
                            oHashIDsToUpdate.Add(lim.LineItemMasterID);
                        }

                    }
                }
                // A hidden, centered, topmost WinForms Form is handed to RunUpdatePK and is
                // disposed of when the call returns.
                using (System.Windows.Forms.Form form = new System.Windows.Forms.Form() { StartPosition = System.Windows.Forms.FormStartPosition.CenterScreen, TopMost = true })
                {
                    // Only the masters listed in oHashIDsToUpdate, which are the alternate
                    // masters, are passed as masters to update.
                    UpdatePKStatic.RunUpdatePK(childQuote, oHashIDsToUpdate, m_oAppObject, m_oProgrammingPoints, false, false, true, false, form);
                }
                foreach(clsLineItemMaster lim in childQuote.LineItemMasters)
                {
                    foreach(clsLineItem li in lim.LineItems)
                    {
                        // After UpdatePK, all six price fields are zeroed on every line, so the
                        // child carries no pricing.
                        li.ListPrice = 0;
                        li.DealerPrice = 0;
                        li.DealerExtendedPrice = 0;
                        li.CustomerListPrice = 0;
                        li.CustomerExtendedPrice = 0;
                        li.CustomerPrice = 0;
                    }
                }

                // HWA-79382 - The source quote is parent.
                // UpdatePK might have changed number of line, if so then creation of childQuote's child will cause 
                // Shallow-clone to fail with "One or more matching Line Item ID not found while trying to copy logic for service order". 
                // It was because the "-1" line item was not getting copied over to "-1" child
                TormeVex.Quotation.clsQuotation parentQuoteTemp = new TormeVex.Quotation.clsQuotation();
                // The parent is reloaded and brand-filtered again, so SaveChildQuote works from
                // the stored state and not from the in-memory parent changed above.
                m_oSimpleQuoteOperations.LoadQuote(parentQuote.QuotationID, ref parentQuoteTemp, true, false, m_oAppObject.AppConfig.ApplicationName, true);
                ZALDETIA.HelperClasses.QuoteServiceOrderHelper.ApplyBrandFiltering(m_oAppObject, parentQuoteTemp);

                ZALDETIA.HelperClasses.QuoteHelper.SaveChildQuote(parentQuoteTemp, childQuote, m_oAppObject, m_oSimpleQuoteOperations, m_oProgrammingPoints);
                // Cleared on the child object after the save call.
                childQuote.SetSpecialHeaderData("Delay", "");
                // The ID is recorded only after SaveChildQuote returns. An ordering error below
                // still leaves it in the list.
                IDsOfQuotesCreated.Add(childQuote.QuotationID);
                // The child flag is updated on the in-memory parent, which holds the flag and
                // "HasDSLine" changes made above.
                m_oSimpleQuoteOperations.UpdateChildQuoteFlag(parentQuote);

                // Create the service order
                string error = string.Empty;
                TormeVex.LineItemMasterHashCodeList hashcodes = new TormeVex.LineItemMasterHashCodeList();
                try
                {
                    // An order is attempted only if the hash codes for the saved child's line item
                    // masters come back Satisfactory. Any other return code becomes an error.
                    if (m_oAppObject.RemoteDataAccess.DoGetHashCodesForLineItemMasters(ref hashcodes, m_oAppObject.User.MachineID,
                                                                                       m_oAppObject.User.UserID, childQuote.QuotationID) == WeltaRia.WebCommon.ReturnCodes.Satisfactory)
                    {
                        string orderData = string.Empty;
                        // DoOrder puts the response XML into orderData through the ref parameter.
                        // An empty response is not treated as an error.
                        m_oAppObject.RemoteDataAccess.DoOrder(childQuote, ref orderData, hashcodes, Guid.Empty, true);

                        if (!string.IsNullOrEmpty(orderData))
                        {
                            // Check the response message
                            XmlDocument resultsDoc = new XmlDocument();
                            resultsDoc.LoadXml(orderData);
                            // Reads the first attribute of the root element, whatever its name. A
                            // root with no attributes throws, and the catch below turns that into
                            // an error.
                            string returnCode = resultsDoc.DocumentElement.Attributes.Item(0).Value;
                            if (returnCode != "orderpending")
                            {
                                error = string.Format(BrataTec.Resources.Strings.UnexpectedResponseReturnedDuringChildQuoteOrderMessage, returnCode);
                            }
                        }
                    }
                    else
                    {
                        error = BrataTec.Resources.Strings.UnableToRetrieveLineHashCodesDuringChildQuoteOrderMessage;
                    }
                }
                catch(Exception exc)
                {
                    // Every exception in the ordering step becomes the error text, so it is
                    // reported as one message together with the child quote number.
                    error = exc.Message;
                }

                if (!string.IsNullOrEmpty(error))
                {
                    // Thrown after the child is saved, so the child quote exists even though this
                    // quote is logged as failed.
                    throw new Exception(string.Format(BrataTec.Resources.Strings.ChildQuoteMayNotHaveBeenOrderedMessage,
                                                      childQuote.QuoteNumber, Environment.NewLine,  error));
                }

            }
        }


        /// <summary>
        /// Writes the date into the Value attribute of the dateneeded node in the header XML,
        /// formatted with the invariant culture (MM/dd/yyyy HH:mm:ss). If the node is missing, the
        /// header is left unchanged. If the node has no Value attribute, the write throws.
        /// </summary>
        private void InjectRequestedDateIntoQuoteHeaderXML(clsQuotation quote, DateTime requestedDate)
        {
            string oldQuoteHeaderXml = quote.QuoteHeader.QuoteHeaderXML;
            XmlDocument quoteHeader = new XmlDocument();
            quoteHeader.LoadXml(oldQuoteHeaderXml);
            XmlNode reqDateNode = quoteHeader.SelectSingleNode("QuoteHeaderXML/QuoteHeaderData/QuoteHeader/dateneeded");
            if (reqDateNode != null)
            {
                reqDateNode.Attributes["Value"].Value = requestedDate.ToString(CultureInfo.InvariantCulture);
                quote.QuoteHeader.QuoteHeaderXML = quoteHeader.InnerXml;
            }
        }
        /// <summary>
        /// Clones the master with the same number and quantity, and takes its first line item as
        /// the line to change. If the clone has no lines, a new clsLineItem is used that is not
        /// attached to the master. It copies the source and original IDs and hash codes. Returns
        /// null when either argument is null.
        /// </summary>
        private clsLineItemMaster CreateAlternateLine(clsQuotation quote, clsLineItemMaster lineItemMaster, clsLineItem lineToCopyFrom)
        {
            if (quote != null && lineItemMaster != null)
            {
                clsLineItemMaster oLIM = lineItemMaster.SmartClone(lineItemMaster.Number);

                // The quantity is applied to every line of the clone, including the value set from
                // the release map before this call.
                SetLineItemMasterQuantity(oLIM, lineItemMaster.Quantity);

                clsLineItem oLI = new clsLineItem();

                if (oLIM.LineItems.Count > 0)
                {
                    oLI = (clsLineItem)oLIM.LineItems[0];
                }

                // The user context is important because the options may not be clone
                // for all options based on ToCodeToUseInNotCloneEvaluation.
                oLI.UserContext = m_oAppObject.User.UserContext;

                // Set the line item master to the correct source item
                oLIM.SourceLineItemMaster = lineItemMaster.SourceLineItemMaster;
                oLIM.OriginalHashCode = lineItemMaster.OriginalHashCode;
                oLIM.OriginalLineItemMasterID = lineItemMaster.OriginalLineItemMasterID;
                oLIM.OriginalUnitConfigurationHashCode = lineItemMaster.OriginalUnitConfigurationHashCode;

                if (m_eReleaseMode == SetupChargeTypeCode.ServiceOrderReleasedWithDeferredScreens)
                {
                    // We need to restore the lockout status to the line item description 
                    // because the normal is that the line item description of a delayed screen
                    // line item gets the lockout status cleared.
                    oLI.Description = AlvevioShared.GetCustomQuoteHeaderFieldValue(quote.QuoteHeader.QuoteHeaderXML, "LockoutStatus");
                }

                if (lineToCopyFrom != null)
                {
                    // Copies every extra field except the last. With 10 fields, indices 0 to 8 are
                    // copied and index 9 keeps the clone's value.
                    for (int n = 0; n < oLI.ExtraFields.Length - 1; n++)
                    {
                        oLI.ExtraFields[n] = lineToCopyFrom.ExtraFields[n];
                    }

                    oLI.SourceLineItem = lineToCopyFrom.SourceLineItem;
                    oLI.OriginalLineItemID = lineToCopyFrom.OriginalLineItemID;
                }
                return oLIM;
            }
            return null;
        }

        private void PopulateReasonCodeDictionary()
        {
            // The remote list is fetched only while the dictionary is empty. An empty result means
            // the next call fetches it again.
            if (m_dctReasonCodes.Count > 0)
                return;
            else
            {
                List<ReasonCode> reasonsList = m_oAppObject.RemoteDataAccessSQL.GetReasonCodes(true, false, false, false, false, false);
                foreach(ReasonCode item in reasonsList)
                {
                    // When a code appears more than once, the ID of its first occurrence is kept.
                    if (!m_dctReasonCodes.ContainsKey(item.Code))
                    {
                        m_dctReasonCodes.Add(item.Code, item.ID);
                    }
                }
            }
        }

        /// <summary>
        /// Sets the line item master quantity.
        /// </summary>
        /// <param name="lineItemMaster">The line item master.</param>
        private void SetLineItemMasterQuantity(clsLineItemMaster lineItemMaster, float quantity)
        {
            // The same quantity is set on the master, each of its line items and, through
            // SetLineItemQuantity, every nested child line.
            lineItemMaster.Quantity = quantity;

            foreach (clsLineItem lineItem in lineItemMaster.LineItems)
            {
                SetLineItemQuantity(lineItem, quantity);
            }
        }

        private void SetLineItemQuantity(clsLineItem lineItem, float quantity)
        {
            // Recurses through lineItem.LineItems, so every level of nesting gets the same
            // quantity.
            lineItem.Quantity = quantity;

            foreach (clsLineItem child in lineItem.LineItems)
            {
                SetLineItemQuantity(child, quantity);
            }
        }

        private void UpdateStatusTextBox()
        {
            // Runs on the UI thread through the dispatcher and shows the finished lines followed
            // by the current message.
            tbStatus.Text = m_sPreviousMessages + m_sCurrentMessage;
        }

        private void EnableOKButton()
        {
            // Enable the OK button
            btnOK.IsEnabled = true;
            // Restores the normal cursor that was set to Wait when the worker started.
            this.Cursor = Cursors.Arrow;
        }


    }
}
