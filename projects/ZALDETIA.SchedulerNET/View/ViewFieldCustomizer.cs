using System.Collections.Generic;

namespace ZALDETIA.View
{
    /// <summary>
    /// Adds a customer's own fields to the fields a view can show. The scheduler configuration's
    /// ViewFieldCustomizerAssembly and ViewFieldCustomizerClass name the customer's class; without
    /// one no field is added.
    /// </summary>
    public class ViewFieldCustomizer
    {
        public virtual List<ViewField> GetAdditionalViewFields(ViewTypes viewType)
        {
            return new List<ViewField>();
        }
    }
}
