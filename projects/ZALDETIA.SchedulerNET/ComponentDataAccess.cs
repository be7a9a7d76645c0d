namespace ZALDETIA.SchedulerNET
{
    /// <summary>
    /// Written from its callers (ZALDETIA.SchedulerNET's ComponentsListViewControl and ComponentsSearchControl); in no
    /// part. The components screens' data access: it hands on the scheduler's data access, whose
    /// calls (views, the pick list's line items, a line item's quote) the controls make.
    /// </summary>
    public class ComponentDataAccess
    {
        public ComponentDataAccess(BaseDataAccess DataAccess)
        {
            BaseDataAccess = DataAccess;
        }

        public BaseDataAccess BaseDataAccess { get; private set; }
    }
}
