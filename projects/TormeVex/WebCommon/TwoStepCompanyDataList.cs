/*
 * A plain list of two-step companies, adding no members.
 */
using System.Collections.Generic;

namespace WeltaRia.WebCommon
{
    public class TwoStepCompanyDataList : List<TwoStepCompanyData>
    {
    }
}
