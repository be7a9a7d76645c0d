/*
 * Builds the bid sheet's output: it expands the selected windowsets, sizes and selected
 * global-change answers into candidate rows, prices each candidate through the configurator on a
 * BackgroundWorker, and writes the rows it accepts to a CSV file. LoadStep fills m_oGlobalChanges
 * with per-brand combinations of selected answers. The row builders, the worker handlers and the
 * CSV header all read that dictionary, so it must be filled before CreateBidSheet runs.
 * CreateBidSheet picks one of three row builders and the matching worker handler from the bid
 * sheet's dimension option, asks the user to confirm the row count, and starts the worker. Each
 * handler configures rows one at a time, drops any row the configurator rejects or that carries a
 * limitation level of "1", applies the chosen customer price modifier, and writes the CSV unless
 * the run was cancelled. The completion handler reports the outcome and clears
 * IsGeneratingBidSheet, which the command guards read.
 */
using System;
using System.Collections.Generic;
using System.Linq;
using System.ComponentModel;
using System.Windows;
using System.Windows.Input;
using System.Data;
using System.IO;
using System.Xml.Linq;
using System.Threading;
using System.Xml.XPath;
using ZALDETIA.ProgrammingPoints;
using ZALDETIA.CallOldParadigm;
using ZALDETIA.BraberenUI;
using ZALDETIA.Configurator;
using ZALDETIA.Configurator.Workstep;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.Errorhandler;
using WPD = TormeVex;
using ValmeVoTypes;

namespace ValmeVo.ViewModels
{
    /// <summary>
    /// A bid sheet step whose inherited fields m_bidSheet, m_oAppObject, m_gClientId and
    /// m_oVersionInfo are all copied from the BidSheet given to the constructor; every row builder
    /// and configuration call reads its selections from m_bidSheet.
    /// </summary>
    public class BidSheetOutputStepViewModel : ABidSheetStepViewModelBase
    {
        #region Members

        /// <summary>
        /// Backs FileLocation, the path WriteBidSheetCsv opens; CanCreateBidSheet refuses to run
        /// while it is null or empty.
        /// </summary>
        private string m_fileLocation;
        /// <summary>
        /// Holds the two choices built by LoadPriceOptions: a discount from list price and a markup
        /// from dealer price.
        /// </summary>
        private List<CustomerPriceOption> m_customerPriceOptions;
        private CustomerPriceOption m_selectedCustomerPriceOption;
        private bool m_includeCustomerPrice;
        /// <summary>
        /// True from the moment a worker starts until bidSheetWorker_RunWorkerCompleted runs;
        /// CanBrowse, CanCreateBidSheet and CanCancelBidSheetGeneration all test it.
        /// </summary>
        private bool m_isGeneratingBidSheet;
        /// <summary>
        /// Static, so every instance shares it; the first constructor creates it, and it guards
        /// each add to a worker's result list.
        /// </summary>
        private static object m_locker;
        /// <summary>
        /// Row counters for the progress display: Possible is the candidate count, Processed counts
        /// rows finished without cancellation, and Successful counts rows the configurator
        /// accepted. Successful also decides whether a CSV is written and supplies the number in
        /// the completion message.
        /// </summary>
        private int m_iPossibleConfigurations;
        private int m_iProcessedConfigurations;
        private int m_iSuccessfulConfigurations;
        /// <summary>
        /// A new worker is created for each run; CancelBidSheetGeneration acts on the latest one.
        /// </summary>
        private BackgroundWorker m_oBidSheetWorker;
        /// <summary>
        /// Maps a brand id to its answer combinations. Each combination holds one selected answer
        /// per question that has selections. Brands with no selected answers have no key, so their
        /// rows carry a null GlobalChangeList.
        /// </summary>
        private Dictionary<int, List<GlobalChangeList>> m_oGlobalChanges;
        private int m_iMaxNumberOfCombinations;
        private List<string> m_currentCustomerMarkupOptions;
        #endregion

        #region Overriden Properties

        public override string DisplayName
        {
            get
            {
                return "Output";
            }
        }

        #endregion 

        #region Overriden Methods

        /// <summary>
        /// Returns false unconditionally, so advancing past this step is never allowed.
        /// </summary>
        public override bool IsValidToAdvance()
        {
            return false;
        }

       /// <summary>
       /// Rebuilds the answer combinations each time the step is loaded, so changes made in earlier
       /// steps reach the rows and the CSV columns.
       /// </summary>
       public override void LoadStep()
        {
            GenerateGlobalChangeCombinations();
        }

        #endregion

        #region Constructors

        /// <summary>
        /// Copies the shared bid sheet state before LoadPriceOptions runs, so the default customer
        /// price option is set before the commands are wired. Dealer price starts included and the
        /// other price columns start excluded.
        /// </summary>
        public BidSheetOutputStepViewModel( BidSheet bidSheet)
        {
            m_bidSheet = bidSheet;
            m_oAppObject = bidSheet.AppObject;
            m_gClientId = bidSheet.ClientID;
            m_oVersionInfo = bidSheet.VersionInfo;
            LoadPriceOptions();
            
            m_oGlobalChanges = new Dictionary<int, List<GlobalChangeList>>();
            IncludeDealerPrice = true;

            JumpToStepCommand = new RelayCommand(JumpToStep, CanJumpToStep);
            BrowseCommand = new RelayCommand(BrowseForFile, CanBrowse);
            CreateBidSheetCommand = new RelayCommand(CreateBidSheet, CanCreateBidSheet);
            CancelBidSheetGenerationCommand = new RelayCommand(CancelBidSheetGeneration, CanCancelBidSheetGeneration);
            
            // The locker is static, so only the first instance creates it; later instances reuse
            // the same object.
            if (m_locker == null)
                m_locker = new object();

            m_iMaxNumberOfCombinations = m_bidSheet.MaximumConfigurationsAllowed;
        }

        #endregion

        #region Properties       

        /// <summary>
        /// Auto-properties raise no change notification, unlike IncludeCustomerPrice below;
        /// CanCreateBidSheet reads them to require at least one price column when customer price is
        /// off.
        /// </summary>
        public bool IncludeDealerPrice { get; set; }
        public bool IncludeListPrice { get; set; }
        /// <summary>
        /// When true, CanCreateBidSheet also needs a selected option, a selected modifier and a
        /// positive CustomerModifierValue, and each worker handler overwrites the row's
        /// CustomerPrice.
        /// </summary>
        public bool IncludeCustomerPrice
        {
            get
            {
                return m_includeCustomerPrice;
            }
            set
            {
                if (value != m_includeCustomerPrice)
                {
                    m_includeCustomerPrice = value;
                    OnPropertyChanged("IncludeCustomerPrice");
                }
            }
        }
        public List<CustomerPriceOption> CustomerPriceOptions
        {
            get
            {
                return m_customerPriceOptions;
            }
            set
            {
                m_customerPriceOptions = value;
            }
        }
        /// <summary>
        /// The setter ignores null, so once an option is chosen the selection can be changed but
        /// never cleared through binding.
        /// </summary>
        public CustomerPriceOption SelectedCustomerPriceOption
        {
            get
            {
                return m_selectedCustomerPriceOption;
            }
            set
            {
                // LoadPriceOptions assigns through this setter, so the default selection also
                // raises the change notification.
                if (value != m_selectedCustomerPriceOption && value != null)
                {
                    m_selectedCustomerPriceOption = value;
                    OnPropertyChanged("SelectedCustomerPriceOption");
                }
            }
        }

        public List<string> CurrentCustomerMarkupOptions
        {
            get
            {
                return m_currentCustomerMarkupOptions;
            }
            set
            {
                if (value != m_currentCustomerMarkupOptions)
                {
                    m_currentCustomerMarkupOptions = value;
                    OnPropertyChanged("CurrentCustomerMarkupOptions");
                }
            }
        }

        /// <summary>
        /// The number handed to CalcPrice together with the base price; it must be above zero
        /// before creation is allowed while customer price is included.
        /// </summary>
        public double CustomerModifierValue { get; set; }
        /// <summary>
        /// Adds a Notes column to the CSV; only the frame-size configuration path fills Notes, from
        /// the questions the configurator answered by default.
        /// </summary>
        public bool IncludeDefaultsInOutput { get; set; }
       

        #region Bidsheet Generation Properties

        public string FileLocation
        {
            get
            {
                return m_fileLocation;
            }
            set
            {
                if (value != m_fileLocation)
                {
                    m_fileLocation = value;
                    OnPropertyChanged("FileLocation");
                }
            }
        }

        /// <summary>
        /// Besides the property notification, it calls OnStatusChanged with the opposite of the
        /// flag: false when a run starts and true when it ends.
        /// </summary>
        public bool IsGeneratingBidSheet
        {
            get
            {
                return m_isGeneratingBidSheet;
            }
            set
            {
                if (value != m_isGeneratingBidSheet)
                {
                    m_isGeneratingBidSheet = value;
                    OnPropertyChanged("IsGeneratingBidSheet");
                    if (m_isGeneratingBidSheet)
                    {
                        OnStatusChanged(false);
                    }
                    else
                    {
                        OnStatusChanged(true);
                    }
                }
            }
        }

        /// <summary>
        /// Set from the candidate row count inside CreateBidSheet's confirmation prompt; the worker
        /// never changes it.
        /// </summary>
        public int PossibleConfigurations
        {
            get
            {
                return m_iPossibleConfigurations;
            }
            set
            {
                if (value != m_iPossibleConfigurations)
                {
                    m_iPossibleConfigurations = value;
                    OnPropertyChanged("PossibleConfigurations");
                }
            }
        }

        /// <summary>
        /// The worker handlers reset this through the setter but then increment the backing field
        /// with Interlocked and raise the notification themselves, bypassing the equality check
        /// here.
        /// </summary>
        public int ProcessedConfigurations
        {
            get
            {
                return m_iProcessedConfigurations;
            }
            set
            {
                if (value != m_iProcessedConfigurations)
                {
                    m_iProcessedConfigurations = value;
                    OnPropertyChanged("ProcessedConfigurations");
                }
            }
        }

       

        #endregion
        #endregion

        #region Commands

        public ICommand CreateBidSheetCommand { get; set; }
        /// <summary>
        /// Enabled only when idle and a file is chosen. With customer price on, it needs a modifier
        /// and a positive value, for example Discount Amount with value 0 gives false. With
        /// customer price off, it needs dealer or list price, so turning both off gives false.
        /// </summary>
        private bool CanCreateBidSheet()
        {
            if (!IsGeneratingBidSheet && !string.IsNullOrEmpty(FileLocation))
            {
                if (IncludeCustomerPrice)
                {
                    if (SelectedCustomerPriceOption == null || SelectedCustomerPriceOption.SelectedModOption == null || CustomerModifierValue <= 0)
                    {
                        return false;
                    }
                    else
                    {
                        return true;
                    }
                }
                else
                {
                    if(IncludeDealerPrice || IncludeListPrice)
                        return true;
                }
            }
        
            return false;
        }

        /// <summary>
        /// Resets the counters, builds every candidate row on the UI thread, and hands them to a
        /// worker only after the count passes the limit check and the user confirms.
        /// </summary>
        private void CreateBidSheet()
        {
            PossibleConfigurations = 0;
            ProcessedConfigurations = 0;
            m_iSuccessfulConfigurations = 0;
            List<BidSheetRow> possibleRows = new List<BidSheetRow>();
           
            DoWorkEventHandler processHandler = null;

            // The dimension option chooses both the row builder and the matching worker handler;
            // any other value returns with the counters already reset and no worker started.
            switch (m_bidSheet.SelectedDimensionOption)
            {
                case (DimensionOptionTypes.CallSize):
                    {

                        possibleRows = GetBidSheetPossibleRowsForCallSize();
                        processHandler = new DoWorkEventHandler(CreateBidSheetFromCallSizes);
                        break;
                    }

                case (DimensionOptionTypes.FrameSize):
                    {
                        possibleRows = GetBidSheetPossibleRowsForFrameSize();
                        processHandler = new DoWorkEventHandler(CreateBidSheetFromFrameSizes);
                        break;
                    }

                case (DimensionOptionTypes.BlockSize):
                    {
                        possibleRows = GetBidSheetPossibleRowsForBlockSize();
                        processHandler = new DoWorkEventHandler(CreateBidSheetFromBlockSizes);
                        break;
                    }
                default:
                    {
                        return;
                    }
            }

            // The call-size builder stops once it passes the limit, so in that mode the count in
            // the "too many" message is just above the limit rather than the full total. The
            // frame-size and block-size builders always return their full count.
            if (possibleRows.Count <= m_bidSheet.MaximumConfigurationsAllowed)
            {
                // PossibleConfigurations is assigned inside the format arguments, so the progress
                // total is set only when the prompt is shown and stays set even if the user
                // answers No.
                var result = MessageBox.Show(
                              string.Format("There are {0} possible rows to generate. Would you like to continue?",
                                            PossibleConfigurations = possibleRows.Count), "Continue?",
                              MessageBoxButton.YesNo);
                if (result == MessageBoxResult.Yes)
                {
                    // The candidate list travels to the handler as e.Argument; the handler keeps
                    // the list it receives and builds a separate list for the results.
                    m_oBidSheetWorker = new BackgroundWorker();
                    m_oBidSheetWorker.DoWork += processHandler;
                    m_oBidSheetWorker.RunWorkerCompleted += bidSheetWorker_RunWorkerCompleted;
                    m_oBidSheetWorker.RunWorkerAsync(possibleRows);
                    m_oBidSheetWorker.WorkerSupportsCancellation = true;
                    // Setting the flag here disables Browse and Create and enables Cancel until
                    // the completion handler clears it.
                    IsGeneratingBidSheet = true;
                }
            }
            else
            {
                MessageBox.Show(
                              string.Format("You have selected too many options and more than {0} configurations would be generated. Please limit your selections to produce fewer possible rows.",
                                            possibleRows.Count), "Too many configurations",
                              MessageBoxButton.OK);
            }
            
          
        }

        public ICommand BrowseCommand { get; set; }
        /// <summary>
        /// Browsing is blocked during a run because the worker writes the CSV to FileLocation when
        /// it finishes.
        /// </summary>
        public bool CanBrowse()
        {
            return !m_isGeneratingBidSheet;
        }

        /// <summary>
        /// Shows a Windows Forms save dialog limited to .csv files and stores the chosen path.
        /// </summary>
        private void BrowseForFile()
        {
            System.Windows.Forms.SaveFileDialog saveFileDialog = new System.Windows.Forms.SaveFileDialog();
            saveFileDialog.Filter = "CSV File|*.csv";
            saveFileDialog.Title = "Save bid sheet to";

            // The dialog's return value is ignored; a fresh dialog that is cancelled leaves
            // FileName empty, so the existing FileLocation is kept.
            saveFileDialog.ShowDialog();
            if (!string.IsNullOrEmpty(saveFileDialog.FileName))
            {
                FileLocation = saveFileDialog.FileName;
            }
        }

        public ICommand CancelBidSheetGenerationCommand { get; set; }

        /// <summary>
        /// Only enabled while a run is active, which keeps m_oBidSheetWorker non-null when
        /// CancelBidSheetGeneration runs.
        /// </summary>
        public bool CanCancelBidSheetGeneration()
        {
            return m_isGeneratingBidSheet;
        }

        /// <summary>
        /// CancelAsync only raises CancellationPending. The handler finishes the row it is on,
        /// stops at its next check, and writes no CSV.
        /// </summary>
        public void CancelBidSheetGeneration()
        {
            if (m_oBidSheetWorker.WorkerSupportsCancellation)
            {
                m_oBidSheetWorker.CancelAsync();
            }
        }
        #endregion
        #region Private Methods

        /// <summary>
        /// Clears and refills m_oGlobalChanges for every selected brand, expanding that brand's
        /// selected answers into all combinations up to the configuration limit.
        /// </summary>
        private void GenerateGlobalChangeCombinations()
        {
            m_oGlobalChanges.Clear();
            int[] brands = m_bidSheet.GetSelectedBrands();
            foreach (int brandId in brands)
            {
                List<GlobalChangeList> globalChangesForBrand = GetGlobalChangesForBrand(brandId);
                // A brand enters the dictionary only when at least one of its questions has a
                // selected answer; the row builders use ContainsKey to choose between combined and
                // plain rows.
                if (globalChangesForBrand.Count > 0)
                {
                    m_oGlobalChanges.Add(brandId,new List<GlobalChangeList>());
                    GetCombinations(globalChangesForBrand, m_oGlobalChanges[brandId], new Stack<GlobalChange>());
                }
            }
        }

        /// <summary>
        /// Finds the brand's answer data by comparing its string ID with brandId.ToString(). Each
        /// question with one or more selected answers becomes one list of alternatives. For
        /// example, Color with Red and White selected gives a list of two changes, each named
        /// Color. Questions with nothing selected are skipped, and an unknown brand yields an empty
        /// list.
        /// </summary>
        private List<GlobalChangeList> GetGlobalChangesForBrand(int brandId)
        {
            List<GlobalChangeList> changeLists = new List<GlobalChangeList>();
            if (m_bidSheet.QuestionCombinations != null)
            {
                GlobalChangeDataForBrand globalChangeData = m_bidSheet.QuestionCombinations.Find(bgc => bgc.ID == brandId.ToString());
                if (globalChangeData != null)
                {
                    foreach (GlobalChangeDataQuestionGroup group in globalChangeData.QuestionGroups)
                    {
                        foreach (GlobalChangeDataQuestion ques in group.Questions)
                        {
                            List<GlobalChange> gcQuestionChanges = ques.Answers.Where(ans => ans.IsSelected).Select(ans => new GlobalChange() { Name = ques.Name, ReplacementValue = ans.Name }).ToList();
                            if (gcQuestionChanges.Count > 0)
                            {
                                GlobalChangeList changeList = new GlobalChangeList();
                                changeList.AddRange(gcQuestionChanges);
                                changeLists.Add(changeList);
                            }
                        }
                    }
                }
            }

            return changeLists;
        }

        /// <summary>
        /// Builds the cartesian product by recursion, taking one alternative from each list in
        /// turn. With Color {Red, White} and Grid {None, Colonial, Prairie}, it takes Color, pushes
        /// Red, recurses into Grid and pushes each grid answer. With no lists left, each push
        /// yields a finished combination. Red then White gives six combinations of two changes
        /// each.
        /// </summary>
        private void GetCombinations(List<GlobalChangeList> comboBase, List<GlobalChangeList> createdCombos, Stack<GlobalChange> currentChanges)
        {
            // The limit is checked only on entry, so a pass already inside a loop can add more
            // combinations past MaximumConfigurationsAllowed before deeper calls stop.
            if (comboBase.Count > 0 && createdCombos.Count < m_bidSheet.MaximumConfigurationsAllowed)
            {
                GlobalChangeList currentChangeList = comboBase[0];
                // The list is removed so deeper calls see only the lists that remain, and it is
                // reinserted at index 0 after its alternatives are used. This leaves comboBase as
                // it was for the caller's next iteration.
                comboBase.Remove(currentChangeList);
                foreach (GlobalChange change in currentChangeList)
                {
                    currentChanges.Push(change);
                    if (comboBase.Count > 0)
                    {
                        GetCombinations(comboBase, createdCombos, currentChanges);
                    }
                    else
                    {
                        GlobalChangeList finalCombo = new GlobalChangeList();
                        // Enumerating a Stack goes from top to bottom, so each combination lists
                        // the last question first; the CSV sorts columns by name, so this order
                        // does not affect the output.
                        foreach (GlobalChange gc in currentChanges.ToList())
                        {
                            finalCombo.Add(gc);
                        }
                        createdCombos.Add(finalCombo);
                    }
                    // Popping after each alternative restores the stack for the next alternative
                    // at this depth.
                    currentChanges.Pop();
                }

                comboBase.Insert(0, currentChangeList);
            }
        }

        #region Get Possible Bid Sheet Row Methods

        /// <summary>
        /// Produces one candidate per selected windowset and selected call-size cell, multiplied by
        /// the brand's combination count when the brand has any. For example, 2 windowsets, 3 cells
        /// and 6 combinations give 36 rows.
        /// </summary>
        private List<BidSheetRow> GetBidSheetPossibleRowsForCallSize()
        {
            List<BidSheetRow> possibleRows = new List<BidSheetRow>();

            List<CallSizeHeader> widthHeaders = m_bidSheet.WidthHeaders;
            List<CallSizeHeader> heightHeaders = m_bidSheet.HeightHeaders;
            List<CallSizeCell> callSizeCells = m_bidSheet.CallSizeCells.FindAll(c => c.IsSelected);

            foreach (BidSheetWindowset wset in m_bidSheet.SelectedWindowsets)
            {
                bool combinations = m_oGlobalChanges.ContainsKey(wset.BrandID);
                foreach (CallSizeCell cell in callSizeCells)
                {
                    // A cell's Column indexes the width headers and its Row indexes the height
                    // headers, so both header lists must cover every selected cell's indices.
                    string widthName = widthHeaders[cell.Column].Name;
                    string heightHame = heightHeaders[cell.Row].Name ;

                    if (combinations)
                    {
                        foreach (GlobalChangeList changeList in m_oGlobalChanges[wset.BrandID])
                        {
                            possibleRows.Add(new BidSheetRow()
                            {
                                BrandId = wset.BrandID,
                                Wsid = wset.WSID,
                                CallWidth = widthName,
                                CallHeight = heightHame,
                                UnitName=wset.Name,
                                GlobalChangeList = changeList
                            });

                        }
                    }
                    else
                    {
                        possibleRows.Add(new BidSheetRow()
                        {
                            BrandId = wset.BrandID,
                            Wsid = wset.WSID,
                            CallWidth = widthName,
                            CallHeight = heightHame,
                            UnitName = wset.Name
                           

                        });
                    }

                    // Returns early once the limit is passed so CreateBidSheet can reject the
                    // request without building every row; the check runs after each cell, so a
                    // cell with many combinations can overshoot by several rows.
                    if (possibleRows.Count > m_bidSheet.MaximumConfigurationsAllowed)
                    {
                        return possibleRows;
                    }
                }
            }

            return possibleRows;
        }

        /// <summary>
        /// Walks a width by height grid for each windowset between the frame size minimum and
        /// maximum, inclusive. Unlike the call-size builder it has no early stop at the limit.
        /// </summary>
        private List<BidSheetRow> GetBidSheetPossibleRowsForFrameSize()
        {
            List<BidSheetRow> possibleRows = new List<BidSheetRow>();

            foreach (BidSheetWindowset wset in m_bidSheet.SelectedWindowsets)
            {
                bool combinations = m_oGlobalChanges.ContainsKey(wset.BrandID);
                FrameSizeData widthData = m_bidSheet.FrameWidthInfo;
                FrameSizeData heightData = m_bidSheet.FrameHeightInfo;
                float minWidth = widthData.MinSize;
                float maxWidth = widthData.MaxSize;
                float incrementWidth = widthData.SizeIncrement;
                float minHeight = heightData.MinSize;
                float maxHeight = heightData.MaxSize;
                float incrementHeight = heightData.SizeIncrement;

                // The loop uses float accumulation and ends only if the increment is positive. For
                // example, min 24, max 36 and step 6 give widths 24, 30 and 36; with two heights
                // that is 6 sizes per windowset per combination.
                for (float width = minWidth; width <= maxWidth; width += incrementWidth)
                {
                    for (float height = minHeight; height <= maxHeight; height += incrementHeight)
                    {
                        if (combinations)
                        {
                            foreach (GlobalChangeList changeList in m_oGlobalChanges[wset.BrandID])
                            {
                                possibleRows.Add(new BidSheetRow()
                                {
                                    BrandId = wset.BrandID,
                                    Wsid = wset.WSID,
                                    FrameWidth = width,
                                    FrameHeight = height,
                                    UnitName = wset.Name,
                                    GlobalChangeList = changeList
                                   
                                });
                            }
                        }
                        else
                        {
                            possibleRows.Add(new BidSheetRow()
                            {
                                BrandId = wset.BrandID,
                                Wsid = wset.WSID,
                                FrameWidth = width,
                                FrameHeight = height,
                                UnitName = wset.Name
                            });
                        }
                    }
                }
            }
            return possibleRows;
        }

        /// <summary>
        /// Produces one candidate per windowset and selected block size, times the brand's
        /// combination count when present, with no early stop at the limit.
        /// </summary>
        private List<BidSheetRow> GetBidSheetPossibleRowsForBlockSize()
        {
            List<BidSheetRow> possibleRows = new List<BidSheetRow>();
            foreach (BidSheetWindowset wset in m_bidSheet.SelectedWindowsets)
            {
                bool combinations = m_oGlobalChanges.ContainsKey(wset.BrandID);
                // The selected block sizes are read again for each windowset, so every windowset
                // gets the same block size list.
                List<BlockSizeAnswer> selectedBlockSizes = m_bidSheet.BlockSizes.FindAll(b => b.IsSelected);
                foreach(BlockSizeAnswer blockSize in selectedBlockSizes)
                {     
                    if (combinations)
                    {
                        foreach (GlobalChangeList changeList in m_oGlobalChanges[wset.BrandID])
                        {
                            // The name "Block Size" is reused as the CSV header and as the
                            // dictionary key in GetConfigurationFromBlockSize, so these three
                            // spellings must match.
                            possibleRows.Add(new BidSheetRow()
                            {
                                BrandId = wset.BrandID,
                                Wsid = wset.WSID,
                                CustomDimensionName = "Block Size",
                                CustomDimensionAnswer = blockSize.Name,
                                UnitName = wset.Name,
                                GlobalChangeList = changeList
                            });
                        }
                    }
                    else
                    {
                        possibleRows.Add(new BidSheetRow()
                        {
                            BrandId = wset.BrandID,
                            Wsid = wset.WSID,
                            CustomDimensionName = "Block Size",
                            CustomDimensionAnswer = blockSize.Name,
                            UnitName = wset.Name
                        });
                    }
                }
            }
            return possibleRows;
        }

        #endregion
        #region Bidsheet Generation Methods

        /// <summary>
        /// Runs on the worker thread. It configures each candidate, keeps the ones that succeed,
        /// and writes the CSV at the end unless cancellation was requested.
        /// </summary>
        private void CreateBidSheetFromCallSizes(object sender, DoWorkEventArgs e)
        {
            BackgroundWorker bw = sender as BackgroundWorker;
            List<BidSheetRow> possibleRows = (List<BidSheetRow>)e.Argument;
            List<BidSheetRow> finalRows = new List<BidSheetRow>();
            // The reset goes through the setter, which raises a notification only when the value
            // changes.
            ProcessedConfigurations = 0;
            foreach (BidSheetRow possibleRow in possibleRows)
            {
                BidSheetRow configuredRow = GetConfigurationFromCallSize(possibleRow.BrandId, possibleRow.Wsid,
                                                                                   possibleRow.GlobalChangeList,
                                                                                   possibleRow.CallWidth,
                                                                                   possibleRow.CallHeight);
               
                // A null result means the configurator rejected the row or a level-1 limitation
                // was found; the row is dropped but still counts as processed.
                if (configuredRow != null)
                {
                    configuredRow.UnitName = possibleRow.UnitName;
                    // The base price comes from the row's list price for a list-price option and
                    // from its dealer price otherwise, then CalcPrice applies the modifier value.
                    // This replaces the summed customer price from the line items.
                    if (IncludeCustomerPrice)
                    {
                        double baseVal = 0;
                        if (SelectedCustomerPriceOption.OptionType == CustomerPriceOptionTypes.ListPrice)
                        {
                            baseVal = configuredRow.ListPrice;
                        }
                        else
                        {
                            baseVal = configuredRow.DealerPrice;
                        }
                        configuredRow.CustomerPrice = SelectedCustomerPriceOption.CalcPrice(baseVal, CustomerModifierValue);
                    }

                    // finalRows is created by this handler, and the same static locker guards this
                    // add in every handler.
                    lock (m_locker)
                    {
                        finalRows.Add(configuredRow);
                    }
                    Interlocked.Increment(ref m_iSuccessfulConfigurations);
                }

                // Checked after the current row is finished, so a cancelled run still completes
                // that row. Returning here skips the CSV, and e.Cancel tells the completion
                // handler to skip its message.
                if (bw.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }

                Interlocked.Increment(ref m_iProcessedConfigurations);
                OnPropertyChanged("ProcessedConfigurations");
            }

            // Writing only when something succeeded also keeps finalRows non-empty, which
            // WriteBidSheetCsv needs because it reads its headers from the first row.
            if (m_iSuccessfulConfigurations > 0)
                WriteBidSheetCsv(finalRows);


        }

        /// <summary>
        /// Asks the configurator for a standard-size line item master from the call-size display
        /// names. A false result or a level-1 limitation gives null; otherwise it returns a priced
        /// row.
        /// </summary>
        private BidSheetRow GetConfigurationFromCallSize(int brandID, int windowSetID, GlobalChangeList globalChangeList, string widthDisplayName, string heightDisplayName)
        {
            CallConfigurator configurator = GetCallConfigurator();
            clsLineItemMaster lineItemMaster = CreateLineItemMaster();
            lineItemMaster.BrandID = brandID;
          
            WPD.GlobalChangesResultInfoList globalChangesResults = null;
            string defaultCallSizeDisplayWidthName = widthDisplayName;
            string defaultCallSizeDisplayHeightName = heightDisplayName;
            string productCode = null;
            string productName = null;
            string sqlMsg;
            NomenclaturePKTestResultData nomenclaturePKTestResultData = new NomenclaturePKTestResultData();

            // The display names are passed by ref through local copies, so whatever the
            // configurator writes back does not reach the returned row, which keeps the names it
            // was given.
            bool newLineItemMaster = configurator.NewLineItemMasterFromStandardSize (windowSetID, globalChangeList,
                                                                          ref lineItemMaster,
                                                                          ref  defaultCallSizeDisplayWidthName,
                                                                          ref  defaultCallSizeDisplayHeightName,
                                                                          out productCode, out productName,
                                                                          out globalChangesResults,
                                                                          out sqlMsg,
                                                                          ref nomenclaturePKTestResultData, true);
           
            // GetAllLimitations returns XML. Any limitationlevel element whose text is exactly "1"
            // rejects the configuration, and an empty or null string skips the check.
            if (newLineItemMaster)
            {
                string lineItemMasterLimitations = lineItemMaster.GetAllLimitations();
                if (!string.IsNullOrEmpty(lineItemMasterLimitations))
                {
                    XDocument limitationDestructionDoc = XDocument.Parse(lineItemMasterLimitations);
                    IEnumerable<XElement> destructionStandard = limitationDestructionDoc.Descendants("limitationlevel").Where(limEl => limEl.Value == "1");
                    if (destructionStandard.ToList().Count > 0)
                    {
                        newLineItemMaster = false;
                    }
                }
            }

            if (newLineItemMaster)
            {
                // The first line item supplies the frame dimensions, so at least one line item
                // must exist. Prices are summed over all line items.
                clsLineItem lineItem = (clsLineItem)lineItemMaster.LineItems[0];
                double[] prices = GetLineItemMasterTotalPrices(lineItemMaster);

                // BrandId, Wsid and UnitName are not set here; the calling handler copies UnitName
                // from the candidate.
                return new BidSheetRow()
                           {
                               CallWidth = widthDisplayName,
                               CallHeight = heightDisplayName,
                               FrameWidth = lineItem.FrameWidth,
                               FrameHeight = lineItem.FrameHeight,
                               GlobalChangeList = globalChangeList,
                               DealerPrice = prices[0],
                               ListPrice = prices[1],
                               CustomerPrice = prices[2]
                           };
            }
            return null;
        }

        /// <summary>
        /// Follows the same per-row flow as the call-size handler but configures each candidate
        /// from its numeric frame width and height.
        /// </summary>
        private void CreateBidSheetFromFrameSizes(object sender, DoWorkEventArgs e)
        {

            BackgroundWorker bw = sender as BackgroundWorker;
            List<BidSheetRow> possibleRows = (List<BidSheetRow>)e.Argument;
            List<BidSheetRow> finalRows = new List<BidSheetRow>();
            ProcessedConfigurations = 0;

            foreach (BidSheetRow possibleRow in possibleRows)
            {
                BidSheetRow configuredRow = GetConfigurationFromFrameSize(possibleRow.BrandId, possibleRow.Wsid,
                                                                                    possibleRow.GlobalChangeList,
                                                                                    possibleRow.FrameWidth,
                                                                                    possibleRow.FrameHeight);
                if (configuredRow != null)
                {
                    configuredRow.UnitName = possibleRow.UnitName;
                    if (IncludeCustomerPrice)
                    {
                        double baseVal = 0;
                        if (SelectedCustomerPriceOption.OptionType == CustomerPriceOptionTypes.ListPrice)
                        {
                            baseVal = configuredRow.ListPrice;
                        }
                        else
                        {
                            baseVal = configuredRow.DealerPrice;
                        }
                        configuredRow.CustomerPrice = SelectedCustomerPriceOption.CalcPrice(baseVal, CustomerModifierValue);
                    }
                    lock (m_locker)
                    {
                        finalRows.Add(configuredRow);
                    }
                    Interlocked.Increment(ref m_iSuccessfulConfigurations);
                }

                if (bw.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }

                Interlocked.Increment(ref m_iProcessedConfigurations);
                OnPropertyChanged("ProcessedConfigurations");
            }

            if (m_iSuccessfulConfigurations > 0)
                WriteBidSheetCsv(finalRows);

        }

        /// <summary>
        /// The frame sizes are passed by ref, but the returned row takes its frame dimensions from
        /// the first line item rather than from those variables.
        /// </summary>
        private BidSheetRow GetConfigurationFromFrameSize(int brandID, int windowSetID, GlobalChangeList globalChangeList, float frameWidth, float frameHeight)
        {
            CallConfigurator configurator = GetCallConfigurator();

            clsLineItemMaster lineItemMaster = CreateLineItemMaster();
            
            lineItemMaster.BrandID = brandID;

            WPD.GlobalChangesResultInfoList globalChangeResults = null;
            string sqlMsg;
            NomenclaturePKTestResultData nomenclaturePKTestResultData = new NomenclaturePKTestResultData();
            bool newLineItemMaster = configurator.NewLineItemMasterFromFrameSize(windowSetID, globalChangeList,
                                                                                 ref lineItemMaster,
                                                                                 ref frameWidth, ref frameHeight,
                                                                                 out globalChangeResults,
                                                                                 out sqlMsg, ref nomenclaturePKTestResultData, false);
            if (newLineItemMaster)
            {
                string lineItemMasterLimitations = lineItemMaster.GetAllLimitations();
                if (!string.IsNullOrEmpty(lineItemMasterLimitations))
                {
                    XDocument limitationDestructionDoc = XDocument.Parse(lineItemMasterLimitations);
                    IEnumerable<XElement> destructionStandard = limitationDestructionDoc.Descendants("limitationlevel").Where(limEl => limEl.Value == "1");
                    if (destructionStandard.ToList().Count > 0)
                    {
                        newLineItemMaster = false;
                    }
                }
            }

            if (newLineItemMaster)
            {
                clsLineItem lineItem = (clsLineItem)lineItemMaster.LineItems[0];
                double[] prices = GetLineItemMasterTotalPrices(lineItemMaster);
                // Lists the display names of questions the configurator answered by default,
                // joined with "; ". This is the only path that fills Notes.
                string defaultedAnswers = string.Join("; ",GetDefaultedQuestions(lineItemMaster.UnitConfiguration ).ToArray());
                return new BidSheetRow()
                           {
                               BrandId = brandID,
                               Wsid = windowSetID,
                               GlobalChangeList = globalChangeList,
                               FrameWidth = lineItem.FrameWidth,
                               FrameHeight = lineItem.FrameHeight,
                               DealerPrice = prices[0],
                               ListPrice = prices[1],
                               CustomerPrice = prices[2],
                               Notes = defaultedAnswers

                           };
            }
            return null;
        }

        /// <summary>
        /// Follows the same per-row flow as the other handlers, passing each candidate's
        /// CustomDimensionAnswer as the block size.
        /// </summary>
        private void CreateBidSheetFromBlockSizes(object sender, DoWorkEventArgs e)
        {

            BackgroundWorker bw = sender as BackgroundWorker;
            List<BidSheetRow> possibleRows = (List<BidSheetRow>)e.Argument;
            List<BidSheetRow> finalRows = new List<BidSheetRow>();
            ProcessedConfigurations = 0;

            foreach (BidSheetRow possibleRow in possibleRows)
            {
                BidSheetRow configuredRow = GetConfigurationFromBlockSize(possibleRow.BrandId, possibleRow.Wsid,
                                                                                    possibleRow.GlobalChangeList,
                                                                                    possibleRow.CustomDimensionAnswer);

                if (configuredRow != null)
                {
                    configuredRow.UnitName = possibleRow.UnitName;
                    if (IncludeCustomerPrice)
                    {
                        double baseVal = 0;
                        if (SelectedCustomerPriceOption.OptionType == CustomerPriceOptionTypes.ListPrice)
                        {
                            baseVal = configuredRow.ListPrice;
                        }
                        else
                        {
                            baseVal = configuredRow.DealerPrice;
                        }
                        configuredRow.CustomerPrice = SelectedCustomerPriceOption.CalcPrice(baseVal, CustomerModifierValue);
                    }
                    lock (m_locker)
                    {
                        finalRows.Add(configuredRow);
                    }
                    Interlocked.Increment(ref m_iSuccessfulConfigurations);
                }

                if (bw.CancellationPending)
                {
                    e.Cancel = true;
                    return;
                }

                Interlocked.Increment(ref m_iProcessedConfigurations);
                OnPropertyChanged("ProcessedConfigurations");
            }

            if (m_iSuccessfulConfigurations > 0)
                WriteBidSheetCsv(finalRows);

        }
        /// <summary>
        /// Configures one row from a custom dimension dictionary holding the block size, using the
        /// same limitation check and price totals as the other configuration methods.
        /// </summary>
        private BidSheetRow GetConfigurationFromBlockSize(int brandID, int windowSetID, GlobalChangeList globalChangeList, string blockSizeAnswer)
        {
            CallConfigurator configurator = GetCallConfigurator();

            clsLineItemMaster lineItemMaster = CreateLineItemMaster();
            lineItemMaster.BrandID = brandID;

            WPD.GlobalChangesResultInfoList globalChangeResults = null;
            // The configurator receives a single entry keyed "Block Size" holding the block size
            // name from the candidate row.
            Dictionary<string, string> customDimData = new Dictionary<string, string>();
            customDimData.Add("Block Size", blockSizeAnswer);

            bool newLineItemMaster = configurator.NewLineItemMasterFromCustomDimension(windowSetID, globalChangeList,
                                                                                       ref lineItemMaster,
                                                                                       customDimData,
                                                                                       out globalChangeResults);
            if (newLineItemMaster)
            {
                string lineItemMasterLimitations = lineItemMaster.GetAllLimitations();
                if (!string.IsNullOrEmpty(lineItemMasterLimitations))
                {
                    XDocument limitationDestructionDoc = XDocument.Parse(lineItemMasterLimitations);
                    IEnumerable<XElement> destructionStandard = limitationDestructionDoc.Descendants("limitationlevel").Where(limEl => limEl.Value == "1");
                    if (destructionStandard.ToList().Count > 0)
                    {
                        newLineItemMaster = false;
                    }
                }
            }

            if (newLineItemMaster)
            {
                clsLineItem lineItem = (clsLineItem)lineItemMaster.LineItems[0];
                double[] prices = GetLineItemMasterTotalPrices(lineItemMaster);

                // The returned row repeats the custom dimension name and answer so the CSV writer
                // can emit the block size column.
                return new BidSheetRow()
                           {
                               CustomDimensionName = "Block Size",
                               CustomDimensionAnswer = blockSizeAnswer,
                               FrameWidth = lineItem.FrameWidth,
                               FrameHeight = lineItem.FrameHeight,
                               GlobalChangeList = globalChangeList,
                               DealerPrice = prices[0],
                               ListPrice = prices[1],
                               CustomerPrice = prices[2]
                           };
            }
            return null;
        }

        /// <summary>
        /// Runs after the worker finishes. A cancelled run shows nothing, a run that threw shows
        /// the exception through ErrorHandler, and any other run reports the success count.
        /// </summary>
        private void bidSheetWorker_RunWorkerCompleted(object sender, RunWorkerCompletedEventArgs e)
        {
           if (!e.Cancelled)
           {
               if (e.Error == null)
               {
                   MessageBox.Show(string.Format("{0} configurations created successfully", m_iSuccessfulConfigurations));

               }
               else
               {
                   ErrorHandler errorHandler = new ErrorHandler(e.Error);
                   errorHandler.Show();
               }
           }
           // Cleared in every case, including cancellation and error, so Browse and Create come
           // back and Cancel goes away.
           IsGeneratingBidSheet = false;
        }

        #endregion
        /// <summary>
        /// Returns the dealer, list and customer totals at indexes 0, 1 and 2, summed over every
        /// line item. A null master or null line item collection gives three zeros.
        /// </summary>
        private double[] GetLineItemMasterTotalPrices(clsLineItemMaster lim)
        {
            double[] prices = new double[3];
            
            if (lim != null && lim.LineItems != null)
            {
                foreach (clsLineItem lineItem in lim.LineItems)
                {
                    prices[0] += lineItem.DealerPrice;
                    prices[1] += lineItem.ListPrice;
                    prices[2] += lineItem.CustomerPrice;
                }
            }

            return prices;
        }

        /// <summary>
        /// Parses the unit configuration XML and collects the display name of each question whose
        /// answeredby Value is "0"; a null or empty string returns an empty list.
        /// </summary>
        private List<string> GetDefaultedQuestions(string unitConfigXML)
        {
            List<string> defaultedQuestions = new List<string>();
            if (!string.IsNullOrEmpty(unitConfigXML))
            {
                XDocument unitConfigDoc = XDocument.Parse(unitConfigXML);
                // A question with an answeredby element must carry a Value attribute, and each
                // matching question needs a displayname element with a Value attribute, or this
                // query throws a NullReferenceException.
                foreach (string answer in unitConfigDoc.Descendants("question").Where(question => question.Element("answeredby") != null && question.Element("answeredby").Attribute("Value").Value == "0").Select(question => question.Element("displayname").Attribute("Value").Value))
                {
                    defaultedQuestions.Add(answer);
                }
            }
            return defaultedQuestions;
        }

        /// <summary>
        /// Builds the two customer price options and their modifiers, and selects the
        /// discount-from-list option with Discount Amount as its default.
        /// </summary>
        private void LoadPriceOptions()
        {
            m_customerPriceOptions = new List<CustomerPriceOption>();

            // On a base of 100: Multiplier with 1.2 gives 120, Discount Percent with 10 gives 90,
            // and Discount Amount with 15 gives 85.
            CustomerPriceModifierOption multiply = new CustomerPriceModifierOption()
            {
                Name = "Multiplier",
                ModfiyFunc = (price, val) => price * val,
                PrefixSymbol = string.Empty,
                SuffixSymbol = string.Empty
            };
            CustomerPriceModifierOption discPercent = new CustomerPriceModifierOption()
            {
                Name = "Discount Percent",
                ModfiyFunc = (price, val) => price - (price * (val / 100)),
                PrefixSymbol = string.Empty,
                SuffixSymbol = "%"
            };
            CustomerPriceModifierOption discAmount = new CustomerPriceModifierOption()
            {
                Name = "Discount Amount",
                ModfiyFunc = (price, val) => price - val,
                PrefixSymbol = "$",
                SuffixSymbol = string.Empty
            };

            CustomerPriceOption discFromList = new CustomerPriceOption()
            {
                Name = "Discount From List Price",
                OptionType = CustomerPriceOptionTypes.ListPrice,
                ModifierOptions = new List<CustomerPriceModifierOption> { discAmount, discPercent, multiply }
            };

            discFromList.SelectedModOption = discAmount;

            // On a dealer price of 100: Markup Percent with 25 gives 125, and Markup Amount with
            // 20 gives 120.
            CustomerPriceModifierOption markupPercent = new CustomerPriceModifierOption()
            {
                Name = "Markup Percent",
                ModfiyFunc = (price, val) => price * (1 + (val / 100)),
                PrefixSymbol = string.Empty,
                SuffixSymbol = "%"
            };
            CustomerPriceModifierOption markupAmount = new CustomerPriceModifierOption()
            {
                Name = "Markup Amount",
                ModfiyFunc = (price, val) => price + val,
                PrefixSymbol = "$",
                SuffixSymbol = string.Empty
            };
            // Divides by one minus the margin fraction, so a margin of 20 on 100 gives 100 / 0.8 =
            // 125; a margin of 100 divides by zero, giving infinity for a positive price.
            CustomerPriceModifierOption markupGM = new CustomerPriceModifierOption()
            {
                Name = "Gross Margin Percent",
                ModfiyFunc = (price, val) => price / -((val / 100) - 1),
                PrefixSymbol = string.Empty,
                SuffixSymbol = "%"
            };

            CustomerPriceOption markupFromDealer = new CustomerPriceOption()
            {
                Name = "Markup From Dealer Price",
                OptionType = CustomerPriceOptionTypes.DealerPrice,
                ModifierOptions = new List<CustomerPriceModifierOption>() { markupAmount, markupPercent, markupGM }
            };
            markupFromDealer.SelectedModOption = markupAmount;

            m_customerPriceOptions.Add(discFromList);
            m_customerPriceOptions.Add(markupFromDealer);

            // Assigned through the property so the change notification fires during construction.
            SelectedCustomerPriceOption = discFromList;
        }

        /// <summary>
        /// Writes a header line and then one comma-joined line per row, with no quoting of values.
        /// </summary>
        private void WriteBidSheetCsv(List<BidSheetRow> bidSheetRows)
        {
            
            // StreamWriter with only a path overwrites an existing file at FileLocation.
            using (StreamWriter writer = new StreamWriter(FileLocation))
            {
                #region Get Headers
                List<string> headerCells = new List<string>();
                   headerCells.Add("Unit");

                   // The dimension columns are chosen from the first row alone, which works
                   // because every row in a run comes from the same dimension mode.
                   if (bidSheetRows[0].CallWidth != null)
                   {
                       headerCells.Add("Call Width");
                       headerCells.Add("Call Height");
                   }
                   else if (bidSheetRows[0].CustomDimensionName != null)
                   {
                       headerCells.Add(bidSheetRows[0].CustomDimensionName);
                   }

                   headerCells.Add("Frame Width");
                   headerCells.Add("Frame Height");

                   // Collects the answer names for the column headers from every brand in
                   // m_oGlobalChanges.
                   List<string> globalChangeKeys = new List<string>();
                   foreach (int key in m_oGlobalChanges.Keys)
                   {
                       // Every combination holds one change per question, so a brand's first
                       // combination already names all of its questions. The union across brands
                       // is then sorted by name.
                       foreach (GlobalChange g in m_oGlobalChanges[key][0])
                       {
                           if (!globalChangeKeys.Contains(g.Name))
                               globalChangeKeys.Add(g.Name);
                       }
                   }

                   globalChangeKeys.Sort();
                   foreach (string key in globalChangeKeys)
                   {
                       headerCells.Add(key);
                   }

                   if (IncludeDealerPrice)
                       headerCells.Add("Dealer Price");

                   if (IncludeListPrice)
                       headerCells.Add("List Price");

                   if (IncludeCustomerPrice)
                       headerCells.Add("Customer Price");

                   if (IncludeDefaultsInOutput)
                       headerCells.Add("Notes");
                   

                   writer.WriteLine(string.Join(",", headerCells.ToArray()));

                #endregion

                #region Write Rows

                   // Reused for each row to map a change name to its replacement value before the
                   // columns are filled in header order.
                   Dictionary<string,string> existingRows = new Dictionary<string, string>();
                   foreach (BidSheetRow row in bidSheetRows)
                   {
                       headerCells.Clear();    
                       headerCells.Add(row.UnitName);
                       if (!string.IsNullOrEmpty(row.CallHeight))
                       {
                           headerCells.Add(row.CallWidth);
                           headerCells.Add(row.CallHeight);
                       }
                       else if (!string.IsNullOrEmpty(row.CustomDimensionAnswer))
                       {
                           headerCells.Add(row.CustomDimensionAnswer);
                       }

                       headerCells.Add(row.FrameWidth.ToString());
                       headerCells.Add(row.FrameHeight.ToString());

                       existingRows.Clear();
                       // Rows from brands without combinations have a null list, so every answer
                       // column gets "-".
                       foreach (GlobalChange g in row.GlobalChangeList ?? new GlobalChangeList())
                       {
                           // Change names must be unique within one row's list, because
                           // Dictionary.Add throws on a repeated key.
                           existingRows.Add(g.Name,g.ReplacementValue);
                       }

                       foreach (string gcKey in globalChangeKeys)
                       {
                           if (existingRows.ContainsKey(gcKey))
                           {
                               headerCells.Add(existingRows[gcKey]);
                           }
                           else
                           {
                               headerCells.Add("-");
                           }
                       }

                       // The custom format puts a literal dollar sign before at least one integer
                       // digit and two decimals, so 1234.5 becomes $1234.50 with no thousands
                       // separator.
                       if (IncludeDealerPrice)
                           headerCells.Add(string.Format("{0:$#0.00}", row.DealerPrice));

                       if (IncludeListPrice)
                           headerCells.Add(string.Format("{0:$#0.00}", row.ListPrice));

                       if (IncludeCustomerPrice)
                           headerCells.Add(string.Format("{0:$#0.00}", row.CustomerPrice));

                       if (IncludeDefaultsInOutput)
                           headerCells.Add(row.Notes);

                       writer.WriteLine(string.Join(",", headerCells.ToArray()));
                   }
                #endregion
            }
        }
        
        #endregion       
    }
}
