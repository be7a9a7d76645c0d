/*
 * Links a component, service and problem by their IDs to a touch time's ID.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class TouchTimeRelationship
    {
        public int ComponentID { get; set; }
        public int ServiceID { get; set; }
        public int ProblemID { get; set; }
        public int TouchTimeID { get; set; }

    }
}
