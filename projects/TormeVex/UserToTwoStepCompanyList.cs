using System.Collections.Generic;
using System.Linq;

namespace TormeVex
{
    public class UserToTwoStepCompanyList : List<UserToTwoStepCompany>
    {
        /// <summary>The companies' IDs as a SQL IN list, each written as the provider writes a GUID.</summary>
        public string GetTwoStepCompanyIDsForSQL(DataProviderType providerType)
        {
            string format = providerType == DataProviderType.SqlServer ? "'{0}'" : "{{{0}}}";
            return string.Join(",", this.Select(company => string.Format(format, company.TwoStepCompanyID)));
        }
    }
}
