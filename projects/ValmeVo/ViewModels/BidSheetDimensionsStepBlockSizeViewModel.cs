using ZALDETIA.ApplicationObject;
using System.Collections.Generic;
using System.Linq;
using ValmeVoTypes;
using ZALDETIA.CallOldParadigm;

namespace ValmeVo.ViewModels
{
    /// <summary>
    /// The view model for the step
    /// </summary>
    class BidSheetDimensionsStepBlockSizeViewModel : ABidSheetDimensionsStepViewModelBase
    {
        private string m_name;
        private bool m_hasDimensionData = false;

        public List<BlockSizeAnswer> BlockSizes { get; set; }

        public BidSheetDimensionsStepBlockSizeViewModel(string name, BidSheet bidSheet)
        {
            this.m_name = name;
            this.m_bidSheet = bidSheet;
            this.m_oAppObject = bidSheet.AppObject;
            this.m_gClientId = bidSheet.ClientID;
            this.m_oVersionInfo = bidSheet.VersionInfo;

            this.BlockSizes = new List<BlockSizeAnswer>();
        }

        public override string DisplayName
        {
            get
            {
                return this.m_name;
            }
        }

        public override bool IsValidToAdvance()
        {
            // IsReady is updated as a side effect, so the binding reflects the last validity
            // check.
            this.IsReady = this.BlockSizes.Any(b => b.IsSelected);
            return this.IsReady;
        }

        public override void LoadStep()
        {
            // Block sizes load only once. A step that already has sizes keeps them and the user's
            // selections.
            if(this.BlockSizes.Count == 0 )
            {
                this.LoadBlockSizes();
            }
        }

        public override bool HasDimensionData
        {
            get { return this.m_hasDimensionData; }
            protected set
            {
                if (value != this.m_hasDimensionData)
                {
                    this.m_hasDimensionData = value;
                    this.OnPropertyChanged("HasDimensionData");
                }
            }
        }

        /// <summary>
        /// Loads the block sizes for each window set
        /// Two cases: 
        ///     1) this is the first window set getting information from selection screen
        ///     2) user has gone back and changed the windows, removing/adding a windowset
        /// Runs a custom function for each windowset to get that information
        /// </summary>
        private void LoadBlockSizes()
        {
            var callConfigurator = GetCallConfigurator();
            bool isFirstRun = true;
            //Generate the header rows for the window sets based on the block sizes
            foreach (var bidWS in m_bidSheet.SelectedWindowsets)
            {
                var wsBlockSizes = new List<BlockSizeAnswer>();
                //Establish a collection of block sizes so that we know which block sizes go where
                callConfigurator.RunCustomPKFunction(bidWS.BrandID, 215, "GetBidSheetBlockSizes", 
                    true, new object[] { bidWS.WSID, wsBlockSizes});
                // The first window set supplies the starting list. Each later set keeps only the
                // names it shares, so the result is the intersection, matched by Name.
                if (isFirstRun)
                {
                        BlockSizes = wsBlockSizes;
                    isFirstRun = false;
                }
                else
                {
                    //Keep only the block sizes that this window set has as well
                    BlockSizes = BlockSizes.Where(blockanswer => wsBlockSizes.Any(b => b.Name == blockanswer.Name)).ToList();
                }
            }

            // If we are still in good shape, then we have successfully identified the same block
            // sizes for each windowset.  Grab the headers
            m_bidSheet.BlockSizes = BlockSizes;
            // No shared block sizes, or no selected window sets, leaves HasDimensionData false.
            HasDimensionData = BlockSizes.Count > 0;
        }
    }
}
