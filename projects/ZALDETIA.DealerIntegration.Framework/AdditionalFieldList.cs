/*
 * A list type for AdditionalField entries that adds no members.
 */
using System.Collections.Generic;

namespace ZALDETIA.DealerIntegration.Framework
{
    public class AdditionalFieldList : List<AdditionalField>
    {
    }
}
