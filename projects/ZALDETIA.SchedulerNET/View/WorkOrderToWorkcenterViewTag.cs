/*
 * Work-order-to-workcenter tag that serializes only the shared ViewTag fields.
 */
namespace ZALDETIA.View
{
  public class WorkOrderToWorkcenterViewTag : ViewTag
  {
    public WorkOrderToWorkcenterViewTag()
    {
    }

    public override string getType()
    {
      return this.GetType().ToString();
    }
  }
}
