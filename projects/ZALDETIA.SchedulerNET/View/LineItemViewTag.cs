/*
 * Line item tag; the second constructor attaches the given component, which ViewTag then
 * serializes.
 */
namespace ZALDETIA.View
{
  public class LineItemViewTag : ViewTag
  {
    public LineItemViewTag()
    {
    }

    public LineItemViewTag( ZALDETIA.SchedulerNET.Component c )
    {
      this.Component = c;
    }

    public override string getType()
    {
      return this.GetType().ToString();
    }
  }
}
