using System;
using System.Collections;
using System.Collections.Generic;
using System.IO;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>A grille question of a standard.</summary>
    public class StandardGrilleQuestion
    {

        public int ID { get; set; }

        public List<Guid> Questions { get; } = new List<Guid>();
    }
}
