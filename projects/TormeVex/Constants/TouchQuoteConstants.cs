/*
 * Holds one read-only Guid, built once when the class is first used.
 */
using System;

namespace TormeVex.Constants
{
    public static class TouchQuoteConstants
    {
        public readonly static Guid Product_Selection_Guid = new Guid("7792d2e0-70a6-4201-8437-698a140a82ec");
    }
}
