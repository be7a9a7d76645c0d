/*
 * A list of FaxNumberForFaxForm entries that adds no members.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public class FaxNumberForFaxFormList : List<FaxNumberForFaxForm>
    {
    }
}
