using System;
using System.Collections.Generic;
using TormeVex;
using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    public partial class AddFormBusinessLogic
    {
        /// <summary>
        /// The new window set stacks beside the unit of the first mulling site: that unit is the one
        /// it aligns to. A mull is made for each site (the first the new mull), and the brand's
        /// window set set-up may change them and the new set's mull choices before the stacking
        /// rules are shown.
        /// </summary>
        public void PerformSideBySideInitialLogic(SideBySideStackingParams parameters)
        {
            var rules = parameters.BeforeStackingRulesDisplayed;
            rules.LowerWindowset = parameters.MullingSites.Count > 0 ? parameters.MullingSites[0].Windowset : null;
            foreach (MullingSite site in parameters.MullingSites)
            {
                rules.NewMulls.Add(CreateMullForStacking(rules.WindowGroup, parameters.NewWindowset));
            }
            rules.NewMull = rules.NewMulls.Count > 0 ? rules.NewMulls[0] : null;
            BusinessLogicStacking.RunWindowsetInitialSetup(rules.WindowGroup, "BeforeStackingRulesDisplayed2", rules);
        }

        /// <summary>The new window set joins the group next to the unit it stacks beside (after it for a site on its right), with its top.</summary>
        public void PerformBeforeSideBySideStackStart(SideBySideStackingParams parameters)
        {
            var windowGroup = parameters.BeforeStackingRulesDisplayed.WindowGroup;
            var newWindowset = parameters.NewWindowset;
            newWindowset.ParentWindowGroup = windowGroup;
            if (windowGroup.WindowSets.Contains(newWindowset))
            {
                return;
            }

            var site = parameters.MullingSites.Count > 0 ? parameters.MullingSites[0] : null;
            var index = site == null ? -1 : windowGroup.WindowSets.IndexOf(site.Windowset);
            if (index < 0)
            {
                windowGroup.WindowSets.Add(newWindowset);
                return;
            }

            newWindowset.StartY = site.Windowset.StartY;
            windowGroup.WindowSets.Insert(site.OnRight ? index + 1 : index, newWindowset);
        }

        /// <summary>A vertical mull of the new window set, for joining it to a unit of the group.</summary>
        public Mull CreateMullForStacking(AWindowGroup windowGroup, AWindowset newWindowset)
        {
            return new Mull(MullOrientations.Vertical) { MullID = Guid.NewGuid(), WSID = newWindowset.WSID };
        }

        /// <summary>
        /// Joins the new window set to the unit of each mulling site with its mull, the new
        /// set placed on that side past the mull (unless the user aligned it on stacking points,
        /// which placed its mulls already). Unless the user's centre stacking is kept, it is not centre stacked.
        /// </summary>
        public void PerformBeforeSideBySideStackFinish(SideBySideStackingParams parameters, bool preserveUserChangesToCenterStacked)
        {
            var windowGroup = parameters.BeforeStackingRulesDisplayed.WindowGroup;
            var newWindowset = parameters.NewWindowset;
            if (!preserveUserChangesToCenterStacked)
            {
                newWindowset.CenterStacked = false;
            }

            if (parameters.DidCustomAlignment)
            {
                return;
            }

            for (var i = 0; i < parameters.MullingSites.Count; i++)
            {
                var site = parameters.MullingSites[i];
                var mull = parameters.BeforeStackingRulesDisplayed.NewMulls[i];
                var left = site.OnRight ? site.Windowset : newWindowset;
                var right = site.OnRight ? newWindowset : site.Windowset;
                mull.LeftWindowSets.Add(left);
                mull.RightWindowSets.Add(right);
                mull.LeftWindows.AddRange(left.Windows);
                mull.RightWindows.AddRange(right.Windows);
                left.RightMulls.Add(mull);
                right.LeftMulls.Add(mull);
                windowGroup.mulls.Add(mull);

                newWindowset.StartX = site.OnRight ? site.Windowset.EndX + mull.Value : site.Windowset.StartX - mull.Value - newWindowset.Width;
                newWindowset.StartY = site.Windowset.StartY;
                mull.StartX = left.EndX;
                mull.StartY = site.Windowset.StartY;
                mull.Height = site.Windowset.Height;
            }
        }

        /// <summary>
        /// The images offered under a product tree node: the window sets its brand's data access
        /// lists there (those the chosen mulling sites allow, when the tree is for stacking), then
        /// the quick codes placed on that node.
        /// </summary>
        public IEnumerable<IProductTreeImage> GetProductTreeImagesForTreeNode(TreeNodeData node, ProductTreeInfo productTreeInfo, List<QuickCode> quickCodes)
        {
            IAppDataAccess dataAccess;
            if (AllDataAccess.All.TryGetValue(node.BrandID, out dataAccess))
            {
                var images = productTreeInfo.SelectedMullingSites != null
                    ? dataAccess.GetWindowSetImages(node.ID, productTreeInfo.SelectedMullingSites.GetInclusionFilters())
                    : dataAccess.GetWindowSetImages(node.ID);
                foreach (var image in images)
                {
                    yield return image;
                }
            }

            foreach (var quickCode in quickCodes)
            {
                if (quickCode.TreeID == node.ID && quickCode.BrandID == node.BrandID)
                {
                    yield return new QuickCodeInTree(quickCode);
                }
            }
        }
    }
}
