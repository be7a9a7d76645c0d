using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class ArchiveLogSearch
    {
        public DateTime StartDate { get; set; }
        public DateTime StopDate { get; set; }

    }
}
