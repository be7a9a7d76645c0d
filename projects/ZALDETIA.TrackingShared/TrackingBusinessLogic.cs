using System.Windows.Forms;

namespace ZALDETIA.TrackingShared
{
    /// <summary>Written from its caller (ZALDETIA.TrackingShared's ScheduleAssemblyControl): the tracking views' questions to the user.</summary>
    public static class TrackingBusinessLogic
    {
        /// <summary>Whether the user goes on with marking the work order a rush (or taking the rush off).</summary>
        public static bool PromptForMarkAsRushOrRemoveRush(bool MarkAsRush)
        {
            string question = MarkAsRush ? TrackingSharedResources.Strings.DoYouWantToMarkThisWorkOrderAndAllOfItsAssembliesAsRush
                : TrackingSharedResources.Strings.DoYouWantToMarkThisWorkOrderAndAllOfItsAssembliesAsNonRush;
            string title = MarkAsRush ? TrackingSharedResources.Strings.RushWorkOrder : TrackingSharedResources.Strings.RemoveRushWorkOrder;
            return MessageBox.Show(question, title, MessageBoxButtons.YesNo, MessageBoxIcon.Question) == DialogResult.Yes;
        }
    }
}
