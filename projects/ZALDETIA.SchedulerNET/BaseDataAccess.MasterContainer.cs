using System.Data;
using TormeVex.Scheduling;
using ZALDETIA.View;

namespace ZALDETIA.SchedulerNET
{
    /// <summary>Written from its caller, ZALDETIA.SchedulerNET's container list (FormMasterContainer).</summary>
    public partial class BaseDataAccess
    {
        /// <summary>Deletes the container; false when no row was deleted.</summary>
        public virtual bool DeleteContainer(int ContainerID)
        {
            return Execute("DeleteContainer", "@ContainerID", ContainerID) != 0;
        }

        /// <summary>The containers the filters give (code, type, branch, active), one row each with its
        /// code, type name, parent code, location, description, active flag and creation date.</summary>
        public virtual DataTable GetContainerView(IView View, FilterList Filters)
        {
            object code = null, type = null, branch = null, active = null;
            foreach (Filter filter in Filters)
            {
                if (filter.Type == FilterType.ContainerCode) code = filter.Value;
                else if (filter.Type == FilterType.ContainerType) type = filter.Value;
                else if (filter.Type == FilterType.ContainerBranch) branch = filter.Value;
                else if (filter.Type == FilterType.ContainerIsActive) active = filter.Value;
            }
            return Query("GetContainerView", "@ContainerCode", code, "@ContainerTypeID", type, "@BranchID", branch, "@IsActive", active);
        }
    }
}
