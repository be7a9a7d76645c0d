using System.Collections.Generic;
using System;
namespace TormeVex
{
    public partial class CreditCardInformation
    {


    }
}
