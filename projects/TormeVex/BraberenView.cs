/*
 * A view definition: its ID, name, description, default and grouping flags, view types and ordered
 * field list.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class BraberenView
    {
        public BraberenViewFields Fields { get; } = new BraberenViewFields();

        public BraberenViewTypes ViewType { get; set; }

        /// <summary>
        /// This sets only ViewType; BraberenViewType, Fields and the rest keep their defaults, so
        /// Fields starts empty.
        /// </summary>
        public static BraberenView CreateDefaultView(BraberenViewTypes viewType)
        {
            return new BraberenView { ViewType = viewType };
        }

        public int ViewID { get; set; }
        public string Name { get; set; }
        public string Description { get; set; }
        public bool IsDefault { get; set; }
        public bool GroupChildren { get; set; }
        public BraberenViewTypes BraberenViewType { get; set; }

    }
}
