/*
 * A plain list of PK test templates that adds no members of its own.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class PKTestTemplateList : List<PKTestTemplate>
    {
    }
}
