/*
 * Names a list of quote templates as its own type.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class clsTemplateList : List<clsTemplate>
    {
    }
}
