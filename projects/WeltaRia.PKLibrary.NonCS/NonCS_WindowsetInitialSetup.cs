/*
 * Decides which sub-unit types to create beneath a window, a windowset or a window group, and
 * returns them as a new list of SubUnitTypes. For a window, two template checks come first and can
 * end the call early. Otherwise the product type decides the path: either
 * StileRailGetSubUnitTypesToCreate maps the window's own SubUnitType to its child types, or a
 * fallback usually yields a single Stile. For a windowset, only the Prelude2Lever stile and
 * composite product types yield anything, namely one InsulatingGlass entry, and the window group
 * overload always returns an empty list. The public overloads are virtual, so a derived class can
 * replace these rules.
 */
using System.Collections.Generic;

namespace WeltaRia.PKLibrary
{
    public partial class NonCS_WindowsetInitialSetup : VSAPKLibrary
    {
        /// <summary>
        /// Returns the sub-unit types to create under the given window, and an empty list means
        /// none. The window is only read here and never reassigned, even though it is passed by
        /// ref. For example, a Prelude2LeverStileS window with SubUnitType Panel and no matching
        /// template takes the stile path and gets TopRail, BottomRail, Panel, Mullion and Stile. A
        /// VgrhStile window with SubUnitType Leaf takes the fallback and gets only Stile.
        /// </summary>
        public virtual List<SubUnitTypes> GetSubUnitTypesToCreate(ref AWindow window)
        {
            // These defaults apply to any product type the switch below does not list: the stile
            // path is off and the leaf flag is on.
            bool createSubUnitStile = false;
            bool createSubUnitRail = false;
            bool createSubUnitLeaf = true;
            List<SubUnitTypes> subUnitTypes = new List<SubUnitTypes>(7);
            // Both template checks run before any product-type logic and return at once. A door
            // template yields Leaf only for a Custom window and nothing otherwise, while a transom
            // template always yields an empty list.
            if (this.UseEdsAdpAsDoor(window.CurrentTemplates))
            {
                if (window.SubUnitType == SubUnitTypes.Custom)
                {
                    subUnitTypes.Add(SubUnitTypes.Leaf);
                }
                return subUnitTypes;
            }
            else if (this.UseEdsAdpAsTransom(window.CurrentTemplates))
            {
                return subUnitTypes;
            }

            // Only the Prelude2Lever stile and composite types turn on createSubUnitStile. The
            // Vgrh, curtainwall, vision and Prelude6 slider groups set the rail flag and clear the
            // leaf flag. The SPortal types clear all three flags.
            switch (window.ProductType)
            {
                case ProductTypes.Prelude2LeverStile:
                case ProductTypes.Prelude2LeverStileLT65:
                case ProductTypes.Prelude2LeverStileS:
                case ProductTypes.Prelude2LeverStileS35TC:
                    createSubUnitStile = true;
                    createSubUnitRail = true;
                    createSubUnitLeaf = false;
                    break;
                case ProductTypes.Prelude2LeverComposite:
                    createSubUnitStile = true;
                    createSubUnitRail = true;
                    createSubUnitLeaf = false;
                    break;

                case ProductTypes.VgrhStile:
                case ProductTypes.VgrhV:
                case ProductTypes.VgrhH:
                case ProductTypes.VgrhTransom:
                case ProductTypes.VgrhTransomRSF:
                case ProductTypes.VgrhSill:
                case ProductTypes.Vgrh50Stile:
                case ProductTypes.Vgrh50H:
                case ProductTypes.Vgrh50V:
                case ProductTypes.Vgrh50Transom:
                case ProductTypes.Vgrh50TransomRSF:
                case ProductTypes.Vgrh50Sill:
                case ProductTypes.Vgrh50TransomRSFHead:
                case ProductTypes.Vgrh50TransomHead:
                case ProductTypes.Vgrh50TransomSill:
                case ProductTypes.Vgrh50SillFull:
                case ProductTypes.Vgrh70MF:
                case ProductTypes.Vgrh70Stile:
                case ProductTypes.Vgrh70Trans:
                case ProductTypes.Curtainwall:
                case ProductTypes.CurtainwallHead:
                case ProductTypes.CurtainwallSill:
                case ProductTypes.Curtainwall50:
                case ProductTypes.Curtainwall50Head:
                case ProductTypes.Curtainwall50Sill:
                case ProductTypes.Curtainwall65:
                case ProductTypes.CurtainwallTransparent:
                case ProductTypes.CurtainwallMetallic:
                case ProductTypes.CurtainwallMetallic50:
                case ProductTypes.Curtainwall50Transparent:
                case ProductTypes.CurtainwallFalseMullion:
                case ProductTypes.CurtainwallFalseMullion50:
                case ProductTypes.Vision20:
                case ProductTypes.Vision50S:
                case ProductTypes.Vision50H:
                case ProductTypes.Vision50V:
                case ProductTypes.Vision50:
                case ProductTypes.Vision60:
                case ProductTypes.Vision60H:
                case ProductTypes.Vision60V:
                case ProductTypes.Vision60MF:
                case ProductTypes.Vision50MF:
                case ProductTypes.Vision60S:
                case ProductTypes.Vision60VS:
                case ProductTypes.Vision60SVSill:
                case ProductTypes.Vision70S:
                case ProductTypes.VisionAutoTransom:
                case ProductTypes.Prelude6SliderStile:
                case ProductTypes.Prelude6SliderRail:
                case ProductTypes.Prelude6SliderStileB:
                case ProductTypes.Prelude6SliderRailB:
                    createSubUnitRail = true;
                    createSubUnitLeaf = false;
                    break;

                case ProductTypes.VgrhStileD:
                case ProductTypes.VgrhHD:
                case ProductTypes.VgrhVD:
                case ProductTypes.Vgrh50StileD:
                case ProductTypes.Vgrh50HD:
                case ProductTypes.Vgrh50VD:
                case ProductTypes.CurtainwallHeadD:
                case ProductTypes.CurtainwallSillD:
                case ProductTypes.Curtainwall50HeadD:
                case ProductTypes.Curtainwall50SillD:
                case ProductTypes.CurtainwallTransparentD:
                    createSubUnitRail = true;
                    createSubUnitLeaf = false;
                    break;

                case ProductTypes.Prelude2LeverSPortalLT130:
                case ProductTypes.Prelude2LeverSPortal:
                case ProductTypes.Prelude2LeverSPortalS35TC:
                case ProductTypes.Prelude4MultipointSPortal:
                    createSubUnitStile = false;
                    createSubUnitRail = false;
                    createSubUnitLeaf = false;
                    break;
            }

            // When the stile flag is set, the working list is replaced by the list from the
            // stile/rail mapping, so the window's SubUnitType is mapped there and the fallback
            // below is skipped.
            if ((createSubUnitStile))
            {
                subUnitTypes = StileRailGetSubUnitTypesToCreate(window);
            }
            else
            {
                bool createStile = (false && createSubUnitLeaf);
                bool createRail = (false && createSubUnitRail);

                switch (window.ProductType)
                {
                    // Slider pocket windows skip the fallback and return an empty list, because
                    // this type never turns on the stile flag.
                    case ProductTypes.Prelude6SliderPocket:
                        break;

                    default:
                        if (createRail && window.SubUnitType == SubUnitTypes.Custom)
                        {
                            subUnitTypes.Add(SubUnitTypes.Leaf);
                        }
                        if (createStile && window.SubUnitType == SubUnitTypes.Custom)
                        {
                            subUnitTypes.Add(SubUnitTypes.Rail);
                        }
                        // A Rail or Leaf window gets one Stile entry. A Custom window gets Stile
                        // only when neither createStile nor createRail is set, and any other
                        // SubUnitType adds nothing here.
                        switch (window.SubUnitType)
                        {
                            case SubUnitTypes.Rail:
                            case SubUnitTypes.Leaf:
                                subUnitTypes.Add(SubUnitTypes.Stile);
                                break;
                            case SubUnitTypes.Custom:
                                if (!createStile && !createRail)
                                {
                                    subUnitTypes.Add(SubUnitTypes.Stile);
                                }
                                break;
                        }
                        break;
                }            
            }
            // The result can be empty. For example, an SPortal window with SubUnitType Panel falls
            // through to the fallback, which has no case for Panel.
            return subUnitTypes;
        }

        /// <summary>
        /// Maps the window's own SubUnitType to the child types used on the stile/rail path, and
        /// any type other than the six listed returns an empty list. The initial capacity of 7
        /// covers the largest case, Panel, which adds five entries.
        /// </summary>
        protected List<SubUnitTypes> StileRailGetSubUnitTypesToCreate(AWindow window)
        {
            List<SubUnitTypes> subUnitTypes = new List<SubUnitTypes>(7);
            switch (window.SubUnitType)
            {
                case SubUnitTypes.Custom:
                    subUnitTypes.Add(SubUnitTypes.Leaf);
                    break;
                case SubUnitTypes.Leaf:
                    subUnitTypes.Add(SubUnitTypes.TopLock);
                    subUnitTypes.Add(SubUnitTypes.BottomLock);
                    subUnitTypes.Add(SubUnitTypes.Panel);
                    break;
                // A Panel window lists Panel again among its children, just as a Mullion window
                // lists Mullion. This means each of those levels produces another level of the
                // same type.
                case SubUnitTypes.Panel:
                    subUnitTypes.Add(SubUnitTypes.TopRail);
                    subUnitTypes.Add(SubUnitTypes.BottomRail);
                    subUnitTypes.Add(SubUnitTypes.Panel);
                    subUnitTypes.Add(SubUnitTypes.Mullion);
                    subUnitTypes.Add(SubUnitTypes.Stile);
                    break;
                case SubUnitTypes.Mullion:
                    subUnitTypes.Add(SubUnitTypes.Mullion);
                    subUnitTypes.Add(SubUnitTypes.Stile);
                    break;
                case SubUnitTypes.TopRail:
                    subUnitTypes.Add(SubUnitTypes.Mullion);
                    subUnitTypes.Add(SubUnitTypes.Stile);
                    break;
                // Insulating glass is the only case that produces a Transom, and it produces
                // nothing else.
                case SubUnitTypes.InsulatingGlass:
                    subUnitTypes.Add(SubUnitTypes.Transom);
                    break;
            }

            return subUnitTypes;
        }

        /// <summary>
        /// For a windowset, sub-units are created only for the Prelude2Lever stile types and the
        /// composite type, and each gets the single InsulatingGlass entry from the helper. Every
        /// other product type returns an empty list.
        /// </summary>
        public virtual List<SubUnitTypes> GetSubUnitTypesToCreate(ref AWindowset windowset)
        {
            bool createIGUnits = false;
            List<SubUnitTypes> subUnitTypes = new List<SubUnitTypes>(7);

            switch (windowset.ProductType)
            {
                case ProductTypes.Prelude2LeverStile:
                case ProductTypes.Prelude2LeverStileLT65:
                case ProductTypes.Prelude2LeverStileS:
                case ProductTypes.Prelude2LeverStileS35TC:
                case ProductTypes.Prelude2LeverComposite:
                    createIGUnits = true;
                    break;
            }

            if (createIGUnits)
            {
                // AddRange copies the helper's entries into the list built here, so the caller
                // receives this method's own list rather than the helper's.
                subUnitTypes.AddRange(StileRailGetSubUnitTypesToCreate(ref windowset));
            }
            return subUnitTypes;
        }

        /// <summary>
        /// Always returns a new one-element list holding InsulatingGlass, whatever windowset is
        /// passed. The ref parameter is never read.
        /// </summary>
        protected List<SubUnitTypes> StileRailGetSubUnitTypesToCreate(ref AWindowset windowset)
        {
            List<SubUnitTypes> subUnitTypes = new List<SubUnitTypes>();
            subUnitTypes.Add(SubUnitTypes.InsulatingGlass);
            return subUnitTypes;
        }

        /// <summary>
        /// Window groups never get sub-units from this class: the result is always a new empty
        /// list, and the parameter is not read.
        /// </summary>
        public virtual List<SubUnitTypes> GetSubUnitTypesToCreate(ref AWindowGroup SourceWindowGroup)
        {
            return new List<SubUnitTypes>();
        }
    }
}
