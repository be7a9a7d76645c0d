namespace ZALDETIA.SchedulerNET
{
    public partial class FormSetupView
    {
        /// <summary>Moves the grouped fields to the top of the view, in the order of their sort indices.</summary>
        private void MoveGroupsToTop()
        {
            MoveFieldsToTop(m_oView, field => field.IsGroup, new ZALDETIA.View.ViewField.FieldComparerBySortIndex().Compare);
        }
    }
}
