using System;
using System.Collections.Generic;
using System.Linq;
using TormeVex;
using ZALDETIA.ApplicationObject;

namespace ValmeVoTypes
{
    /// <summary>
    /// What the bid sheet wizard's steps choose for one client: the windowsets, the kind of sizes
    /// and the sizes, and the global change answers; its rules count the rows these make.
    /// </summary>
    public class BidSheet
    {
        public BidSheet(clsApplicationObject appObject, Guid clientID, ConfiguratorStruct versionInfo)
        {
            AppObject = appObject;
            ClientID = clientID;
            VersionInfo = versionInfo;
            QuoteEffectiveDate = DateTime.Today;
            SelectedWindowsets = new List<BidSheetWindowset>();
            WidthHeaders = new List<CallSizeHeader>();
            HeightHeaders = new List<CallSizeHeader>();
            CallSizeCells = new List<CallSizeCell>();
            BlockSizes = new List<BlockSizeAnswer>();
        }

        public clsApplicationObject AppObject { get; private set; }
        public Guid ClientID { get; private set; }
        public ConfiguratorStruct VersionInfo { get; private set; }
        public DateTime QuoteEffectiveDate { get; set; }
        public int MaximumConfigurationsAllowed { get; set; }

        public List<BidSheetWindowset> SelectedWindowsets { get; set; }
        public DimensionOptionTypes SelectedDimensionOption { get; set; }
        public List<CallSizeHeader> WidthHeaders { get; set; }
        public List<CallSizeHeader> HeightHeaders { get; set; }
        public List<CallSizeCell> CallSizeCells { get; set; }
        public List<BlockSizeAnswer> BlockSizes { get; set; }
        public FrameSizeData FrameWidthInfo { get; set; }
        public FrameSizeData FrameHeightInfo { get; set; }
        public List<GlobalChangeDataForBrand> QuestionCombinations { get; set; }

        /// <summary>Raised when the sizes are cleared, so the dimension steps load them again.</summary>
        public event EventHandler ClearDimensions;

        /// <summary>The brands of the selected windowsets, each once.</summary>
        public int[] GetSelectedBrands()
        {
            return SelectedWindowsets.Select(ws => ws.BrandID).Distinct().ToArray();
        }

        /// <summary>
        /// The rows the sheet would make: for each selected windowset, the sizes of the chosen kind
        /// times the answer combinations of its brand.
        /// </summary>
        public int GetNumCombos()
        {
            int sizes = GetNumSizes();
            int combos = 0;
            foreach (BidSheetWindowset ws in SelectedWindowsets)
            {
                GlobalChangeDataForBrand brand = QuestionCombinations?.Find(b => b.ID == ws.BrandID.ToString());
                combos += sizes * (brand == null ? 1 : brand.GetNumCombos());
            }
            return combos;
        }

        private int GetNumSizes()
        {
            switch (SelectedDimensionOption)
            {
                case DimensionOptionTypes.CallSize:
                    return CallSizeCells.Count(c => c.IsSelected);
                case DimensionOptionTypes.FrameSize:
                    return FrameWidthInfo == null || FrameHeightInfo == null ? 0 : FrameWidthInfo.GetNumSizes() * FrameHeightInfo.GetNumSizes();
                case DimensionOptionTypes.BlockSize:
                    return BlockSizes.Count(b => b.IsSelected);
                default:
                    return 0;
            }
        }

        public bool HasDimensionsSelected()
        {
            return CallSizeCells.Any(c => c.IsSelected) || BlockSizes.Any(b => b.IsSelected)
                || FrameWidthInfo != null || FrameHeightInfo != null;
        }

        public bool HasQuestionsSelected()
        {
            return QuestionCombinations != null && QuestionCombinations.SelectMany(b => b.QuestionGroups)
                .SelectMany(g => g.Questions).Any(q => q.Answers.Any(a => a.IsSelected));
        }

        /// <summary>
        /// Empties the size lists in place (the dimension steps hold the same lists and reload when
        /// they find them empty), drops the frame ranges and tells the steps.
        /// </summary>
        public void ClearSelectedDimensions()
        {
            WidthHeaders.Clear();
            HeightHeaders.Clear();
            CallSizeCells.Clear();
            BlockSizes.Clear();
            FrameWidthInfo = null;
            FrameHeightInfo = null;
            ClearDimensions?.Invoke(this, EventArgs.Empty);
        }

        /// <summary>Empties the brands' questions in place, so the questions step builds them again.</summary>
        public void ClearSelectedQuestions()
        {
            QuestionCombinations?.Clear();
        }
    }
}
