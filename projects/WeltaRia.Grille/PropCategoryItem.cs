/*
 * An immutable record of one PropControl category: its ID, heading name and rows, built fresh by
 * the control's Categories getter on each read.
 */
using System;
using System.Collections.Generic;

namespace ZALDETIA.Controls.PropControl
{
    /// <summary>One category of a PropControl and its rows.</summary>
    public class PropCategoryItem
    {
        public PropCategoryItem(Guid id, string name, List<PropAttributeItem> attributePropItems)
        {
            ID = id;
            Name = name;
            // The list is kept as passed, so it is the control's own row list for that category.
            AttributePropItems = attributePropItems;
        }

        public Guid ID { get; }
        public string Name { get; }
        public List<PropAttributeItem> AttributePropItems { get; }
    }
}
