/*
 * A named List of deferred conversion records with no added members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class DeferredConversionDataList : List<DeferredConversionData> { }
}
