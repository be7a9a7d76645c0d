using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using System.Linq;
using ZALDETIA.Controls.RenderControl.Primes;

namespace WeltaRia.BusinessLogic
{
    /// <summary>The rules of stacking a window set beside or on the units of a window group.</summary>
    public static class BusinessLogicStacking
    {
        /// <summary>
        /// The offered sites that were selected (by ID, in the order offered); a stack needs at
        /// least one, else it is a hard error with a message for the user.
        /// </summary>
        public static StackingValidation ValidateStacking(AWindowGroup windowGroup, MullingSiteList mullingSites, List<Guid> selectedMullingSiteIDs,
            out MullingSiteList selectedMullingSites, out string messageToHostUser)
        {
            selectedMullingSites = new MullingSiteList(mullingSites.FindAll(site => selectedMullingSiteIDs.Contains(site.ID)));
            messageToHostUser = null;
            if (selectedMullingSites.Count == 0)
            {
                messageToHostUser = Resources.Strings.InvalidSelectionNoUnitSelected;
                return StackingValidation.HardError;
            }

            return StackingValidation.OK;
        }

        /// <summary>How many units wide the new window set is: its windows side by side.</summary>
        public static int GetNewWindowsetNumberWide(BeforeStackingRulesDisplayedParameters parameters)
        {
            return parameters.NewWindowSet.Windows.Count;
        }

        /// <summary>A unit can be aligned on stacking points of its own only where there is a lower window set to align to.</summary>
        public static bool AllowCustomAlignment(BeforeStackingRulesDisplayedParameters parameters)
        {
            return parameters.LowerWindowset != null && parameters.NewWindowSet != null;
        }

        /// <summary>
        /// How the new window set stacks on the lower one: one wide, matching the lower unit when
        /// both are as many units wide, else custom.
        /// </summary>
        public static StackingTypes DetermineSideBySideStackingType(BeforeStackingRulesDisplayedParameters parameters, bool allowCustomAlignment)
        {
            var numberWide = GetNewWindowsetNumberWide(parameters);
            if (numberWide <= 1)
            {
                return StackingTypes.OneWide;
            }

            if (parameters.LowerWindowset != null && parameters.LowerWindowset.Windows.Count == numberWide)
            {
                return StackingTypes.MatchLowerUnit;
            }

            return allowCustomAlignment && AllowCustomAlignment(parameters) ? StackingTypes.CustomAlignment : StackingTypes.Custom;
        }

        /// <summary>
        /// The places a unit can be mulled at: beside each unit of the group, on its left and on its
        /// right, the right of the last unit current. A unit may go to several sites at once; a
        /// mull is not split (nothing built splits one). The drawing is the group's with one
        /// container a site (its ID the site's) marking the side it is on.
        /// </summary>
        public static void GenerateSites(AWindowGroup windowGroup, out MullingSiteList mullingSites, out MullingSite currentSite,
            out bool canSplitMull, out PrimeContainerList pcs, out bool allowMultiSelect)
        {
            mullingSites = new MullingSiteList();
            currentSite = null;
            pcs = new PrimeContainerList(windowGroup.GetPrimeContainers());
            foreach (AWindowset windowset in windowGroup.WindowSets)
            {
                foreach (var onRight in new[] { false, true })
                {
                    var site = new MullingSite { Windowset = windowset, OnRight = onRight };
                    mullingSites.Add(site);
                    var x = onRight ? windowset.StartX + windowset.Width : windowset.StartX;
                    pcs.Add(Marker(site.ID, new DrawLine(x, windowset.StartY, x, windowset.StartY + windowset.Height, 1f, Color.Blue)));
                    currentSite = site;
                }
            }

            canSplitMull = false;
            allowMultiSelect = mullingSites.Count > 1;
        }

        /// <summary>
        /// The lower window set's stacking connection points, each with a container marking it (its
        /// own ID), selected when its index was; the drawing is the window set's group with those
        /// markers. Nothing shows what the flag changes; it is not read.
        /// </summary>
        public static void GetAvailableStackingPointInfo(AWindowset lowerWindowset, List<int> selectedIndexes, bool flag,
            out PrimeContainerList pcs, out List<StackingPoint> availableStackingPoints)
        {
            pcs = new PrimeContainerList(lowerWindowset.ParentWindowGroup == null ? new ArrayList() : lowerWindowset.ParentWindowGroup.GetPrimeContainers());
            availableStackingPoints = new List<StackingPoint>();
            var points = lowerWindowset.StackingConnectionPoints;
            for (var i = 0; i < points.Count; i++)
            {
                var pc = Marker(Guid.NewGuid(), new DrawRectangle(points[i].X - StackingPointMarkerSize / 2f, points[i].Y - StackingPointMarkerSize / 2f,
                    StackingPointMarkerSize, StackingPointMarkerSize, 1f, Color.Blue));
                pcs.Add(pc);
                availableStackingPoints.Add(new StackingPoint
                {
                    PC = pc,
                    Status = selectedIndexes != null && selectedIndexes.Contains(i) ? StackingPointStatus.Selected : StackingPointStatus.Available,
                });
            }
        }

        /// <summary>
        /// Aligns the new window set's units to the chosen stacking points, left to right: the set
        /// spans the first to the last point, each unit the gap between two points, past the mull
        /// placed at an inner point, which joins the units on either side. Points that do not run
        /// left to right are refused with the session's message; null on success. Nothing shows
        /// what the flag changes; it and the add form's logic are not read.
        /// </summary>
        public static string TryMullUsingCustomStackingPoints(AWindowGroup windowGroup, BeforeStackingRulesDisplayedParameters parameters,
            PointList selectedPoints, PointMakerList pointMakers, AddFormBusinessLogic addFormBusinessLogic, bool flag)
        {
            var windowset = parameters.NewWindowSet;
            var windows = windowset.Windows.Cast<AWindow>().OrderBy(w => w.StartX).ToList();
            if (pointMakers.Count != windows.Count + 1)
            {
                return Resources.Strings.TheSelectedStackingPointsAreNotValidTryAgain;
            }
            for (var i = 1; i < pointMakers.Count; i++)
            {
                if (pointMakers[i].Point.X + MullWidth(pointMakers[i]) <= pointMakers[i - 1].Point.X + MullWidth(pointMakers[i - 1]))
                {
                    return Resources.Strings.TheSelectedStackingPointsAreNotValidTryAgain;
                }
            }

            windowset.StartX = pointMakers[0].Point.X;
            windowset.Width = pointMakers[pointMakers.Count - 1].Point.X - windowset.StartX;
            for (var i = 0; i < windows.Count; i++)
            {
                var left = pointMakers[i];
                windows[i].StartX = left.Point.X + MullWidth(left);
                windows[i].Width = pointMakers[i + 1].Point.X - windows[i].StartX;
                if (left.Mull != null)
                {
                    windowset.mulls.Add(left.Mull);
                    windows[i - 1].RightMulls.Add(left.Mull);
                    windows[i].LeftMulls.Add(left.Mull);
                }
            }
            return null;
        }

        /// <summary>The window sets to pick from drawn one container each (its ID the window set's), as their outlines.</summary>
        public static PrimeContainerList GenerateDrawingForSelectingWindowsets(List<AWindowset> windowsets)
        {
            var pcs = new PrimeContainerList();
            foreach (var windowset in windowsets)
            {
                pcs.Add(Marker(windowset.ID, new DrawRectangle(windowset.StartX, windowset.StartY, windowset.Width, windowset.Height, 1f, Color.Black)));
            }
            return pcs;
        }

        /// <summary>
        /// Runs a hook of the brand's window set set-up, WeltaRia.PKLibrary's WindowsetInitialSetup, as
        /// the window group runs its additional line items there; a group with no library loaded runs none.
        /// </summary>
        internal static void RunWindowsetInitialSetup(AWindowGroup windowGroup, string hook, object parameters)
        {
            if (windowGroup != null && windowGroup.LibraryObject != null)
            {
                windowGroup.LibraryObject.RunPKLibraryClassFunction(205, "WindowsetInitialSetup", hook, parameters);
            }
        }

        /// <summary>The size, in inches, of the square that marks a stacking point.</summary>
        private const float StackingPointMarkerSize = 2f;

        private static float MullWidth(PointMaker pointMaker)
        {
            return pointMaker.Mull == null ? 0f : pointMaker.Mull.Value;
        }

        private static PrimeContainer Marker(Guid id, IDrawItems prime)
        {
            var pc = new PrimeContainer { ID = id };
            pc.AddPrime(prime);
            return pc;
        }
    }
}
