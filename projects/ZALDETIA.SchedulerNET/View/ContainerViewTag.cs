/*
 * Container tag whose integer ID hides ViewTag's string ID and is not serialized.
 */
namespace ZALDETIA.View
{
  public class ContainerViewTag : ViewTag
  {
    public ContainerViewTag()
    {
    }

    public int ID { get; set; }


    public override string getType()
    {
      return this.GetType().ToString();
    }
  }
}
