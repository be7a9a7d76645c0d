namespace TormeVex.ProductGroups
{
    public partial class clsProductGroup
    {
        /// <summary>
        /// Whether the group applies to the segment, as WeltaRiaEditor.ProductGroups's product group screen checks its
        /// segment list: a group naming no segment applies to all, else the segment's code is listed.
        /// </summary>
        public bool AppliesToBusinessSegment(BusinessSegment segment)
        {
            return AppliesToAllBusinessSegments() || BusinessSegmentsThisAppliesTo.Contains(segment.Code);
        }
    }
}
