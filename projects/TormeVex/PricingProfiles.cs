using System.Collections.Generic;
using System;
namespace TormeVex
{
    public class PricingProfiles : List<PricingProfile>
    {


    }
}
