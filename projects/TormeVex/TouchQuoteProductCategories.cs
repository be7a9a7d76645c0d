/*
 * A List of Quotation.TouchQuoteProductCategory with no added members.
 */
using System.Collections.Generic;
using System;
namespace TormeVex
{
    public class TouchQuoteProductCategories : List<Quotation.TouchQuoteProductCategory>
    {


    }
}
