/*
 * A plain list of pricing profiles that adds no members of its own.
 */
using System.Collections.Generic;
using System;
namespace TormeVex.Preferences
{
    public class PricingProfiles : List<PricingProfile>
    {


    }
}
