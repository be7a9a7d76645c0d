using System;
using System.Collections.Generic;

namespace WeltaRia
{
    /// <summary>A grille question of a standard.</summary>
    public class StandardGrilleQuestion
    {

        public int ID { get; set; }

        public List<Guid> Questions { get; } = new List<Guid>();
    }
}
