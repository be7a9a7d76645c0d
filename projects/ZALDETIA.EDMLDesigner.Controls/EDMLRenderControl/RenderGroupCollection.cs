/*
 * A group records component IDs and point keys as string lists, and the collection answers
 * membership questions across all its groups. Each overload that takes a component or a key-value
 * pair reduces it to its ID or key and calls the string overload, so matching uses string equality
 * only. The collection is a BindingList, so adding or removing groups raises list-change
 * notifications, but editing a group's own lists does not.
 */
using System.Collections.Generic;
using System.Drawing;
using WeltaRia.PKLibrary;

namespace ZALDETIA.EDMLDesigner.Controls.EDMLRenderControl
{
    /// <summary>
    /// Describes the Ids of the components that belong in a group, 
    /// and the Key Values of the points that belong in the same group.
    /// </summary>
    public class RenderGroup
    {
        #region Properties

        /// <summary>
        /// This is exposed with no setter, and callers change the list in place. Nothing prevents
        /// the same ID from being added twice.
        /// </summary>
        private ICollection<string> oComponentIDs = new List<string>();
        public ICollection<string> ComponentIDs
        {
            get { return oComponentIDs; }
        }

        private ICollection<string> oPointKeys = new List<string>();
        public ICollection<string> PointKeys
        {
            get { return oPointKeys; }
        }
        #endregion

        #region Constructor

        public RenderGroup(){}
        #endregion

        #region Methods

        public bool ContainsComponent(string ComponentID)
        {
            return ComponentIDs.Contains(ComponentID);
        }
        /// <summary>
        /// SourceComponent is dereferenced without a check, so a null argument throws
        /// NullReferenceException.
        /// </summary>
        public bool ContainsComponent(IComponent SourceComponent)
        {
            return ContainsComponent(SourceComponent.ID);
        }

        public bool ContainsPoint(string PointKey)
        {
            return PointKeys.Contains(PointKey);
        }
        public bool ContainsPoint(System.
            Collections.Generic.KeyValuePair<string, PointF> 
            SourcePoint
       )
        {
            return ContainsPoint(SourcePoint.Key);
        }
        #endregion
    }

    public class RenderGroupCollection : System.ComponentModel.BindingList<RenderGroup>
    {
        #region Constructor

        public RenderGroupCollection()
        { }
        #endregion


        #region Methods
        /// <summary>
        /// Search for a component in the render group and return true if found.
        /// </summary>
        public bool ContainsComponent(string ComponentID)
        {
            // The collection is scanned group by group, with a linear list search inside each, and
            // the loop stops at the first match. An empty collection returns false.
            foreach (RenderGroup oGroup in this)
            {
                if (oGroup.ContainsComponent(ComponentID)) return true;
            }
            return false;
        }
        public bool ContainsComponent(IComponent SourceComponent)
        {
            return ContainsComponent(SourceComponent.ID);
        }

        public bool ContainsPoint(string PointKey)
        {
            foreach (RenderGroup oGroup in this)
            {
                if (oGroup.ContainsPoint(PointKey)) return true;
            }
            return false;
        }
        /// <summary>
        /// Only the pair's Key is compared and the PointF value is ignored. A point whose key
        /// matches but whose position differs still counts as contained.
        /// </summary>
        public bool ContainsPoint(System.
            Collections.Generic.KeyValuePair<string, PointF>
            SourcePoint
       )
        {
            return ContainsPoint(SourcePoint.Key);
        }
        #endregion
    }
}
