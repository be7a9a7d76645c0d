/*
 * Assembly-to-workcenter tag that serializes only the shared ViewTag fields.
 */
namespace ZALDETIA.View
{
  public class AssemblyToWorkcenterViewTag : ViewTag
  {
    public AssemblyToWorkcenterViewTag()
    {
    }

    public override string getType()
    {
      return this.GetType().ToString();
    }
  }
}
