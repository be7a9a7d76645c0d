/*
 * Pairs a source's numeric ID with its display name.
 */
using System;
using System.Collections.Generic;
namespace ZALDETIA.IntegrationLog
{
    public class IntegrationLogSource
    {
        public int ID { get; set; }
        public string Name { get; set; }

    }
}
