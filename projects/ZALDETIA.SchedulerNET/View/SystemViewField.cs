namespace ZALDETIA.View
{
    /// <summary>
    /// A column of the scheduler's system tables as the view processor joins it: its table, the
    /// name it has in the indexed (flattened) view and in its base table, and the processing
    /// contexts in which the indexed view holds it.
    /// </summary>
    public class SystemViewField
    {
        public SystemViewField(SystemViewColumn column, SystemViewTable viewTable, string viewColumnName, string standardColumnName, ViewProcessingContexts viewContexts)
        {
            Column = column;
            ViewTable = viewTable;
            ViewColumnName = viewColumnName;
            StandardColumnName = standardColumnName;
            ViewContexts = viewContexts;
        }

        public SystemViewColumn Column { get; private set; }

        public SystemViewTable ViewTable { get; private set; }

        /// <summary>The column's name in the indexed view; null when the view lacks it.</summary>
        public string ViewColumnName { get; private set; }

        public string StandardColumnName { get; private set; }

        public ViewProcessingContexts ViewContexts { get; private set; }
    }
}
