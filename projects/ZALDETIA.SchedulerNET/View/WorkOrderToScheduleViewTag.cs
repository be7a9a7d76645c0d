/*
 * Work-order-to-schedule tag that serializes only the shared ViewTag fields.
 */
namespace ZALDETIA.View
{
  public class WorkOrderToScheduleViewTag : ViewTag
  {
    public WorkOrderToScheduleViewTag()
    {
    }

    public override string getType()
    {
      return this.GetType().ToString();
    }
  }
}
