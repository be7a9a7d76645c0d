
/*
 * Internal requisition tag that adds nothing to the shared ViewTag fields or serialization.
 */
namespace ZALDETIA.View
{
  public class InternalRequisitionViewTag : ViewTag
  {

    public InternalRequisitionViewTag()
    {
    }
 


    public override string getType()
    {
      return this.GetType().ToString();
    }
  }
}
