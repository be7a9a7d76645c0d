/*
 * Makes a new ship date exclusion message with only its exclusion type set, leaving every other
 * member at its default.
 */
using System.Collections.Generic;
using System;
namespace TormeVex
{
    public class ShipDateExclusionsStatic
    {
        public static AShipDateExclusionMessage CreateShipDateExclusionMessage(ShipDateExclusionTypes type)
        {
            return new AShipDateExclusionMessage { ExclusionType = type };
        }

    }
}
