using System;
using System.Collections.Generic;
using TormeVex;

namespace WeltaRia
{
    public abstract partial class AWindowGroup
    {
        /// <summary>The number of the line the group is configured for.</summary>
        public int BaseNumber { get; set; }
        /// <summary>Set while the group's unit is being replaced by another product.</summary>
        public bool ChangingUnit { get; set; }
        /// <summary>Set while a unit of the group is being deleted.</summary>
        public bool DeletingUnit { get; set; }
        /// <summary>Set while a window set is being stacked beside the group's units.</summary>
        public bool StackingInProgress { get; set; }
        /// <summary>Whether the line's special order was approved once (it stays so while the line is edited).</summary>
        public bool OnceSpecialOrderApproved { get; set; }

        /// <summary>The group's mulled groups (the same list as mullWindowGroups).</summary>
        public List<AMullWindowGroup> aMullWindowGroups
        {
            get { return mullWindowGroups; }
        }

        /// <summary>The group's text with its brand's PK version, without regrouping its mulls.</summary>
        public WindowGroupCloneSnapshot GetSnapshotForClone()
        {
            return new WindowGroupCloneSnapshot(GetSerialization(false, false, DataAccess.PKVersion, new WebServicesCommon.PKSerializationParams()),
                DataAccess.CurrentBrandID);
        }

        /// <summary>
        /// The group's drawing as the session shows it. The session passes false, and nothing tells
        /// what the flag changes: the drawing is GetPrimeContainers' either way.
        /// </summary>
        public System.Collections.ArrayList GetPrimeContainers(bool flag)
        {
            return GetPrimeContainers();
        }

        public int WindowCount()
        {
            return GetAllWindows().Count;
        }

        /// <summary>How the group's units are mulled together.</summary>
        public MullingWorkflows MullingWorkflow { get; set; }
        public float RotationAngle { get; set; }

        /// <summary>Whether finishing the line sets or clears the quote's special order approval.</summary>
        public QuoteSpecialOrderApprovalChanges ForceQuoteSpecialOrderApproval { get; set; }

        /// <summary>The group's grille engine: the generic one until a PK library hands in its own.</summary>
        public WeltaRia.Grille.AGrilleEngine GrilleEngine { get; set; } = new WeltaRia.Grille.clsGrilleEngine();

        /// <summary>Whether DrawMe works the start Ys out itself.</summary>
        public bool DrawMeUpdatesStartYs { get; set; }

        /// <summary>
        /// Stacks the window sets: each starts below the one before it, past the horizontal mull
        /// between them. Nothing moves while the calculation is off.
        /// </summary>
        public virtual void CalculateStartYs()
        {
            if (CalculateStartYsVersion == CalculateStartYsVersions.OFF)
                return;
            List<Mull> horizontalMulls = mulls.FindAll(m => m.Orientation == MullOrientations.Horizontal);
            for (int i = 1; i < WindowSets.Count; i++)
            {
                float gap = i - 1 < horizontalMulls.Count ? horizontalMulls[i - 1].Width : 0f;
                WindowSets[i].StartY = WindowSets[i - 1].EndY + gap;
            }
        }

        /// <summary>Lays out every window set's windows and draws the windows, then each mulled group's common.</summary>
        public virtual void DrawMe()
        {
            if (DrawMeUpdatesStartYs)
                CalculateStartYs();
            foreach (AWindowset windowset in WindowSets)
            {
                windowset.FillWindowsWrap();
                foreach (AWindow window in windowset.Windows)
                    window.DrawMe();
            }
            foreach (AMullWindowGroup group in mullWindowGroups)
            {
                if (group.CommonDLL != null)
                    group.CommonDLL.DrawMe();
            }
        }

        /// <summary>Clears the bars truncated on every window's grille pattern when asked to reset them.</summary>
        public virtual void LoadGrillesTruncations(bool resetTruncations)
        {
            if (!resetTruncations)
                return;
            foreach (AWindow window in GetAllWindows())
            {
                if (window.Grillepattern != null)
                    window.Grillepattern.TruncationHistory.Clear();
            }
        }

        /// <summary>The limitations of every window and of every mulled group's common (the model keeps the rules' findings together).</summary>
        public virtual LimitationList CalcAllLimitations(bool pkRules, bool decRules, bool forEdit = false)
        {
            LimitationList limitations = new LimitationList();
            foreach (AWindow window in GetAllWindows())
                limitations.AddRange(window.LimitationErrors);
            foreach (AMullWindowGroup group in mullWindowGroups)
            {
                if (group.CommonDLL != null)
                    limitations.AddRange(group.CommonDLL.LimitationErrors);
            }
            return limitations;
        }

        /// <summary>
        /// Gives the group and its window sets, windows and mulls new IDs; the maps given are
        /// filled with each window set's and window's old and new ID.
        /// </summary>
        public virtual void ResetIDs(Dictionary<Guid, Guid> windowsetIDs, Dictionary<Guid, Guid> windowIDs)
        {
            ID = Guid.NewGuid();
            foreach (AWindowset windowset in WindowSets)
            {
                Guid newID = Guid.NewGuid();
                if (windowsetIDs != null)
                    windowsetIDs[windowset.ID] = newID;
                windowset.ID = newID;
                foreach (AWindow window in windowset.Windows)
                {
                    Guid newWindowID = Guid.NewGuid();
                    if (windowIDs != null)
                        windowIDs[window.ID] = newWindowID;
                    window.ID = newWindowID;
                }
                foreach (Mull mull in windowset.mulls)
                    mull.MullID = Guid.NewGuid();
            }
            foreach (Mull mull in mulls)
                mull.MullID = Guid.NewGuid();
        }

        /// <summary>Whether any mull of the group or of its window sets was made by the user.</summary>
        public bool HasCustomMullUnits()
        {
            if (mulls.Exists(m => m.IsCustom))
                return true;
            foreach (AWindowset windowset in WindowSets)
            {
                if (windowset.mulls.Exists(m => m.IsCustom))
                    return true;
            }
            return false;
        }

        /// <summary>Keeps the line's own information when the product is changed to another brand's group.</summary>
        public void CopyLineItemInfoOnBrandChange(AWindowGroup original)
        {
            BaseNumber = original.BaseNumber;
            Quantity = original.Quantity;
            CommentRoomField = original.CommentRoomField;
            MarkupDate = original.MarkupDate;
            Quote = original.Quote;
            OnceSpecialOrderApproved = original.OnceSpecialOrderApproved;
        }
    }
}
