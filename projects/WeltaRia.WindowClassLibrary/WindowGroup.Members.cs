/*
 * Maps the prefixed names the group's other pieces use onto the model's public properties, so
 * reads and writes pass straight through. Only two flags and the tip-to-tip list keep state of
 * their own. It also derives values on each read: horizontal mulls, sub-units across all sets,
 * whether tip-to-tip is offered, and the extent the windows cover.
 */
using System;
using System.Collections.Generic;
using TormeVex;

namespace WeltaRia
{
    /// <summary>
    /// The window group's main part as the class's other pieces name it: its fields stand for the
    /// model's members under the names they read, and the values no model member holds.
    /// </summary>
    public partial class WindowGroup
    {
        /// <summary>
        /// These two are plain fields with their own state, unlike the pass-through properties
        /// below.
        /// </summary>
        private bool m_bUpdatePKRunning;
        private bool m_bGenerateBOM;
        /// <summary>
        /// Each of these reads and writes the named public member, and no separate copy is kept.
        /// </summary>
        private bool m_bGrowSize { get { return GrowSize; } set { GrowSize = value; } }
        private CalculateStartYsVersions m_eCalculateStartYsVersion { get { return CalculateStartYsVersion; } set { CalculateStartYsVersion = value; } }
        private MullingWorkflows m_eMullingWorkflow { get { return MullingWorkflow; } set { MullingWorkflow = value; } }
        private ParadigmPlusAppConfig m_oParadigmPlusAppConfig { get { return ParadigmPlusAppConfig; } }
        /// <summary>
        /// Rebuilt by ToArrayList from Dimensions on every read.
        /// </summary>
        private ZALDETIAArrayList3 m_oDimensions { get { return Windowset.ToArrayList(Dimensions); } }
        /// <summary>
        /// A real field, not a pass-through. LoadSerialization assigns it a new list built from the
        /// saved tip-to-tip dimensions.
        /// </summary>
        private ZALDETIAArrayList3 m_oTipToTipDimensions = new ZALDETIAArrayList3();
        private WindowsetList windowSets { get { return WindowSets; } }
        private List<AMullWindowGroup> mullwindowgroup { get { return mullWindowGroups; } }
        private TipToTipTypes eTipToTipType { get { return TipToTipType; } set { TipToTipType = value; } }

        /// <summary>The group's horizontal mulls, between its stacked window sets.</summary>
        private MullList hmulls
        {
            get
            {
                // A new list is built on each read, holding only mulls whose Orientation is
                // Horizontal, in mulls order. Adding to it does not add to mulls.
                MullList list = new MullList();
                list.AddRange(mulls.FindAll(m => m.Orientation == MullOrientations.Horizontal));
                return list;
            }
        }

        public string ConfiguratorPostProcessData { get; set; }
        public bool StartYCalculationsMullGenerationPKManaged { get; set; }
        /// <summary>
        /// Defaults to true, as does a load with no element for it.
        /// </summary>
        public bool ShowWindowSetDimensionsFirstOnUXConfigurator { get; set; } = true;

        /// <summary>Whether any tip-to-tip measurement is offered.</summary>
        public bool TipToTipVisible { get { return eTipToTipType != TipToTipTypes.NotSet; } }

        /// <summary>
        /// The tip-to-tip flags use the same pass-through pattern.
        /// </summary>
        private bool bTipToTipMasonryVisible { get { return TipToTipMasonryVisible; } set { TipToTipMasonryVisible = value; } }
        private bool bTipToTipBrickMouldVisible { get { return TipToTipBrickMouldVisible; } set { TipToTipBrickMouldVisible = value; } }
        private bool bTipToTipSashOpeningVisible { get { return TipToTipSashOpeningVisible; } set { TipToTipSashOpeningVisible = value; } }
        private bool bTipToTipGlassVisible { get { return TipToTipGlassVisible; } set { TipToTipGlassVisible = value; } }
        private bool bTipToTipInsideJambVisible { get { return TipToTipInsideJambVisible; } set { TipToTipInsideJambVisible = value; } }
        private bool bTipToTipROVisible { get { return TipToTipROVisible; } set { TipToTipROVisible = value; } }
        private bool bTipToTipScreenVisible { get { return TipToTipScreenVisible; } set { TipToTipScreenVisible = value; } }
        private bool bTipToTipGrilleVisible { get { return TipToTipGrilleVisible; } set { TipToTipGrilleVisible = value; } }
        private bool bTipToTipUpperSashOnlyVisible { get { return TipToTipUpperSashOnlyVisible; } set { TipToTipUpperSashOnlyVisible = value; } }
        private bool bTipToTipLowerSashOnlyVisible { get { return TipToTipLowerSashOnlyVisible; } set { TipToTipLowerSashOnlyVisible = value; } }

        /// <summary>The sub-units of all the group's windows.</summary>
        public WindowList SubUnits
        {
            get
            {
                // Collected fresh on each read, set by set in WindowSets order. A group with no
                // sets gives an empty list.
                WindowList list = new WindowList();
                foreach (AWindowset windowset in WindowSets)
                    list.AddRange(windowset.SubUnits);
                return list;
            }
        }

        /// <summary>The width and height the group's windows cover together.</summary>
        private void GetOverallDimensions(bool IncludeMulls, bool IncludeSubUnits, out float Width, out float Height)
        {
            // Both sizes stay 0 when the group has no windows.
            Width = 0f;
            Height = 0f;
            WindowList windows = GetAllWindows();
            if (windows.Count == 0)
                return;
            // The sentinels let the first window set all four bounds. For example, windows
            // spanning X 0 to 36 and 36 to 72, and Y 0 to 48, give Width 72 and Height 48. Any
            // gaps between windows are counted in.
            float minX = float.MaxValue, minY = float.MaxValue, maxX = float.MinValue, maxY = float.MinValue;
            foreach (AWindow window in windows)
            {
                minX = Math.Min(minX, window.StartX);
                minY = Math.Min(minY, window.StartY);
                maxX = Math.Max(maxX, window.EndX);
                maxY = Math.Max(maxY, window.EndY);
            }
            Width = maxX - minX;
            Height = maxY - minY;
        }
    }
}
