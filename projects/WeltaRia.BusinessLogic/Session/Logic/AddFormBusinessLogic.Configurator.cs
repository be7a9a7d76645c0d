using WeltaRia.Data;

namespace WeltaRia.BusinessLogic
{
    public partial class AddFormBusinessLogic
    {
        /// <summary>
        /// A group of another brand than the one asked for is replaced by a new group of that
        /// brand's data access (over the original group), and the update is then needed.
        /// </summary>
        public void VerifyWindowGroup(int brandID, ref AWindowGroup windowGroup, ref bool needToUpdateTheWorld, AWindowGroup originalWindowGroup)
        {
            IAppDataAccess dataAccess;
            if (windowGroup.DataAccess != null && windowGroup.DataAccess.CurrentBrandID != brandID && AllDataAccess.All.TryGetValue(brandID, out dataAccess))
            {
                windowGroup = GetNewWindowGroupFromExistingGroup(dataAccess, originalWindowGroup ?? windowGroup);
                needToUpdateTheWorld = true;
            }
        }
    }
}
