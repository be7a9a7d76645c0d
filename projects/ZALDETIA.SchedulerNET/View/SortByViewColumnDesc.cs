using System;
using System.Windows.Forms;

namespace ZALDETIA.View
{
    /// <summary>A descending sort column of a view (the shipping schedule names its columns in the status bar).</summary>
    public class SortByViewColumnDesc : SortByViewColumn
    {
        public SortByViewColumnDesc(int sortField, Type columnType)
            : base(sortField, columnType, SortOrder.Descending)
        {
        }
    }
}
