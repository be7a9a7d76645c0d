/*
 * A plain list of installation categories with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class InstallationCategoryList : List<InstallationCategory>
    {
    }
}
