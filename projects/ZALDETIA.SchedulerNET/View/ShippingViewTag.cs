/*
 * Work order tag adding back-order and reorder flags, which its inherited serialization does not
 * write.
 */
namespace ZALDETIA.View
{
  public class ShippingViewTag : WorkOrderViewTag
  {
    #region Private Methods

    public ShippingViewTag()
    {
    }

    #endregion //Private Methods

    #region Public Properties
    
    public bool BackOrdered { get; set; }
    public bool Reorder { get; set; }
    #endregion //Public Properties
  }
}
