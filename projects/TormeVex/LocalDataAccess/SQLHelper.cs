using System;
using TormeVex.Brands;

namespace ZALDETIA.LocalDataAccess
{
    public static class SQLHelper
    {
        /// <summary>A GUID literal for the provider's SQL: {guid {...}} in Access, quoted text elsewhere.</summary>
        public static string GetGuidSyntax(BrandDatabaseType dbType, Guid id)
        {
            if (dbType == BrandDatabaseType.Access)
            {
                return "{guid {" + id.ToString() + "}}";
            }
            return "'" + id.ToString() + "'";
        }
    }
}
