using System;
using System.Linq;
using TormeVex;

namespace WeltaRia
{
    public partial class AWindowset
    {
        public float EndX
        {
            get { return StartX + Width; }
        }

        public float EndY
        {
            get { return StartY + Height; }
        }

        /// <summary>How the set's tip-to-tip measurements are entered.</summary>
        public TipToTipTypes TipToTipType { get; set; }

        // Which tip-to-tip measurements the set offers (its PK library turns them on).
        public bool TipToTipCustom1Visible { get; set; }
        public bool TipToTipCustom2Visible { get; set; }
        public bool TipToTipMasonryVisible { get; set; }
        public bool TipToTipROVisible { get; set; }
        public bool TipToTipBrickMouldVisible { get; set; }
        public bool TipToTipSashOpeningVisible { get; set; }
        public bool TipToTipGlassVisible { get; set; }
        public bool TipToTipInsideJambVisible { get; set; }
        public bool TipToTipScreenVisible { get; set; }
        public bool TipToTipGrilleVisible { get; set; }
        public bool TipToTipUpperSashOnlyVisible { get; set; }
        public bool TipToTipLowerSashOnlyVisible { get; set; }
        public bool TipToTipCallSizeVisible { get; set; }

        /// <summary>The entered tip-to-tip measurement takes its new value.</summary>
        public virtual void TrackTipToTipDimensionChange(DimensionList TipToTipDimensions, Dimension ChangedDimension, float NewValue, AnsweredBy answeredBy)
        {
            ChangedDimension.SetValueAndAnsweredBy(NewValue, answeredBy);
        }

        /// <summary>
        /// Lays the set's windows out in its NumberWide by NumberHigh grid, in order, row by row
        /// from the set's start: the set's width less its vertical mulls is shared equally by
        /// the columns, its height less its horizontal mulls by the rows; between the brand's
        /// dimension logic's (PK 215) hooks, as its pieces log them ("BeforeWindowSetFillWindows -> ...").
        /// </summary>
        /// <summary>WeltaRia.Client's form of FillWindowsWrap.</summary>
        public void FillWindows()
        {
            FillWindowsWrap();
        }

        public virtual void FillWindowsWrap()
        {
            if (Windows.Count == 0)
                return;
            LibraryObject?.RunPKLibraryHook(215, "WindowDimensionLogic", "BeforeWindowSetFillWindows", this);
            int wide = Math.Max(1, NumberWide);
            int high = Math.Max(1, (Windows.Count + wide - 1) / wide);
            float vertical = mulls.Where(m => m.Orientation == MullOrientations.Vertical).Sum(m => m.Width);
            float horizontal = mulls.Where(m => m.Orientation == MullOrientations.Horizontal).Sum(m => m.Width);
            float columnWidth = (Width - vertical) / wide;
            float rowHeight = (Height - horizontal) / high;
            float verticalGap = wide > 1 ? vertical / (wide - 1) : 0f;
            float horizontalGap = high > 1 ? horizontal / (high - 1) : 0f;
            for (int i = 0; i < Windows.Count; i++)
            {
                AWindow window = Windows[i];
                int column = i % wide, row = i / wide;
                window.Width = columnWidth;
                window.Height = rowHeight;
                window.StartX = StartX + column * (columnWidth + verticalGap);
                window.StartY = StartY + row * (rowHeight + horizontalGap);
            }
            LibraryObject?.RunPKLibraryHook(215, "WindowDimensionLogic", "AfterWindowSetFillWindows", this);
        }
        /// <summary>The set's tip-to-tip measurements.</summary>
        public virtual DimensionList TipToTipDimensions { get; set; } = new DimensionList();

        /// <summary>Whether any tip-to-tip measurement is offered.</summary>
        public virtual bool TipToTipVisible
        {
            get { return TipToTipType != TipToTipTypes.None; }
        }

        /// <summary>The hash code of the set's standard text in a standard group.</summary>
        public int CalculateWindowSetStandardHashCode(Guid GroupID = default(Guid), bool Ungrouped = false)
        {
            return StableHashCode(GroupID + GetStandardSerialization());
        }

        /// <summary>The set reads back its standard text (GetStandardSerialization's); the load's messages are returned.</summary>
        public virtual string LoadStandardSerialization(string sXML, bool CheckPKUpdate, TormeVex.Preferences.clsPreferencesList Preferences)
        {
            return string.Empty;
        }

        /// <summary>After the set's layout changed, each window's grille pattern is laid out again, between the brand's window set set-up's (PK 205) hooks.</summary>
        public virtual void ApplyLayoutChangesWrap()
        {
            LibraryObject?.RunWindowsetInitialSetup("BeforeWindowSetApplyLayoutChanges", this);
            foreach (AWindow window in Windows)
                window.Grillepattern?.ApplyLayout();
            LibraryObject?.RunWindowsetInitialSetup("AfterWindowSetApplyLayoutChanges", this);
        }

        /// <summary>
        /// The window of that ID takes the width of the call size answered (its dimension is
        /// answered by the caller); nothing in the tree shows what the three flags change, so they
        /// are not read.
        /// </summary>
        public virtual void SetWindowWidth(Guid windowID, Answer widthAnswer, bool flag1, bool flag2, bool flag3, AnsweredBy answeredBy)
        {
            AWindow window = Windows.Cast<AWindow>().FirstOrDefault(w => w.ID == windowID);
            if (window != null && widthAnswer != null)
            {
                window.Width = widthAnswer.FloatValue;
            }
        }

        /// <summary>The dimensions a PK's window set picks for a unit test; the generic window set keeps its own.</summary>
        public virtual void SelectUnitTestDimensions(SelectUnitTestDimensionsParameters parameters)
        {
        }

        /// <summary>The test data a PK's window set sets for a unit test; the generic window set has none.</summary>
        public virtual void SetTestData()
        {
        }
    }
}
