/*
 * Declares one row of a view: its IViewTag, its value collection, a clone method, and XML built
 * from a given list of fields.
 */
using System.Collections.Generic;
using System.Windows.Forms;

namespace ZALDETIA.View
{
    public interface IViewItem
    {
        /// <summary>
        /// My view tag object
        /// </summary>
        IViewTag Tag { get; set; }

        ViewValueCollection Fields { get; set; }


        IViewItem CloneMe();

        string GenerateXml(List<ViewField> fields, bool ViewTagUseColumnName);

        string GenerateXml(List<ViewField> fields);
    }
}
