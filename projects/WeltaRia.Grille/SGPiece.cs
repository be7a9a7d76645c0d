/*
 * Describes one stained-glass piece as plain settable data: part identity, thickness, grain, bevel
 * ability, difficulty, look and image.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Drawing;
using TormeVex;
using TormeVex.ProductGroups;

namespace WeltaRia
{
    /// <summary>A stained-glass piece of the SG_Glass table.</summary>
    public class SGPiece
    {
        /// <summary>
        /// Starts empty rather than null, unlike the other strings here, which stay null until set.
        /// </summary>
        public string PartNumber { get; set; } = "";
        /// <summary>The grain's angle in degrees.</summary>
        public float GrainDirection { get; set; }

        public string Thickness { get; set; }

        public Bitmap Image { get; set; }

        public bool CanBevel { get; set; }

        public bool HasGrain { get; set; }

        public string Description { get; set; }

        public float Difficulty { get; set; }

        public string Color { get; set; }

        public string Texture { get; set; }

        public string PartName { get; set; }

        public int FriendlyID { get; set; }
    }
}
