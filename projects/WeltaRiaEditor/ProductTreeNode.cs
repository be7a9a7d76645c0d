/*
 * Defines the editor's product-tree items and the lists that hold them. The three item kinds are
 * folder-like nodes, window sets and quick codes, and each implements ITreeObject. Every item
 * keeps change-tracking flags that its property setters update when a value really changes. The
 * save flow reads NeedsSave, and after a successful save it calls SaveSucceeded to reset those
 * flags. The lists look items up by ID, re-parent items, renumber TreeOrder by passing the values
 * through FullAnswerList.UpdateOrderFields, and sort by parent then order. ProductTreeNodeList can
 * also rebuild a nested node hierarchy from a flat list that uses ParentTreeID links.
 */
using System;
using System.Linq;
using System.Collections.Generic;

namespace WeltaRiaEditor
    {
    /// <summary>
    /// A node in the product tree that can hold child nodes through TreeChildren. Its save state is
    /// carried by the public RecordExists, IsDirty and DeleteRecord flags, which NeedsSave and
    /// SaveSucceeded read and update.
    /// </summary>
    public class ProductTreeNode : ITreeObject
    {
        /// <summary>
        /// New nodes start as unsaved records (RecordExists false), so NeedsSave reports them as
        /// needing an insert even while IsDirty stays false.
        /// </summary>
        public ProductTreeNode()
        {
            m_iID = 0;
            m_iParentID = 0;
            m_sName = string.Empty;
            // Int32.MaxValue puts a node whose order was never set after every explicitly ordered
            // sibling when lists are sorted ascending by TreeOrder.
            m_iTreeOrder = Int32.MaxValue;
            m_iTokenNodeID = 0;
            m_sLongInfo = string.Empty;
            m_sShortInfo = string.Empty;
            m_sImageLocation = string.Empty;
            m_sQuestionName = string.Empty;

            // TagXML is the one text field left null rather than empty.
            // ProductTreeNodeList.GetAnyTagXML treats null and empty the same way.
            m_sTagXML = null;

            RecordExists = false;
            IsDirty = false;
            DeleteRecord = false;

            // Null means the children have not been built. BuildTreeFromFlatList creates the child
            // list only when it finds the first child.
            TreeChildren = null;

            m_sQuestionInfoLinkURL = string.Empty;
            m_sQuestionInfoLinkIconURL = string.Empty;
            m_sQuestionMarketingText = string.Empty;
            m_sAnswerInfoLinkURL = string.Empty;
            m_sAnswerInfoLinkIconURL = string.Empty;
            m_sAnswerInfoLinkToolTipMessage = string.Empty;
        }


        /// <summary>
        /// Every setter here follows one rule: nothing happens when the value is unchanged, and
        /// IsDirty is raised only for a record that already exists. Edits to an unsaved record
        /// leave IsDirty false, because NeedsSave already returns true through !RecordExists.
        /// </summary>
        public string TagXML
        {
            get { return m_sTagXML; }
            set {
                if (m_sTagXML != value)
                {
                    m_sTagXML = value;
                    if (RecordExists) IsDirty = true;
                } }
        }

        public string LongInfo
        {
            get { return m_sLongInfo; }
            set
            {
                if (m_sLongInfo != value)
                {
                    m_sLongInfo = value;
                    if (RecordExists) IsDirty = true;
                }
            }
        }

        public string ShortInfo
        {
            get { return m_sShortInfo; }
            set
            {
                if (m_sShortInfo != value)
                {
                    m_sShortInfo = value;
                    if (RecordExists) IsDirty = true;
                }
            }
        }

        public int TokenNodeID
        {
            get { return m_iTokenNodeID; }
            set {
                if (m_iTokenNodeID != value)
                {
                    m_iTokenNodeID = value;
                    if (RecordExists) IsDirty = true;
                } }
        }

        public int TreeOrder
        {
            get { return m_iTreeOrder; }
            set {
                if (m_iTreeOrder != value)
                {
                    m_iTreeOrder = value;
                    if (RecordExists) IsDirty = true;
                } }
        }

        public int ParentTreeID
        {
            get { return m_iParentID; }
            set {
                if (m_iParentID != value)
                {
                    m_iParentID = value;
                    if (RecordExists) IsDirty = true;
                } }
        }

        public string Name
        {
            get { return m_sName; }
            set {
                if (m_sName != value)
                {
                    m_sName = value;
                    if (RecordExists) IsDirty = true;
                } }
        }

        /// <summary>
        /// Changing the ID of an existing record also marks it dirty, just like any other field.
        /// </summary>
        public int ID
        {
            get { return m_iID; }
            set {
                if (m_iID != value)
                {
                    m_iID = value;
                    if (RecordExists) IsDirty = true;
                } }
        }

        public string ImageLocation
        {
            get { return m_sImageLocation; }
            set {
                if (m_sImageLocation != value)
                {
                    m_sImageLocation = value;
                    if (RecordExists) IsDirty = true;
                } }
        }

        public string QuestionName
        {
            get { return m_sQuestionName; }
            set {
                if (m_sQuestionName != value)
                {
                    m_sQuestionName = value;
                    if (RecordExists) IsDirty = true;
                } }
        }

        public string QuestionInfoLinkURL
        {
            get { return m_sQuestionInfoLinkURL; }
            set
            {
                if (m_sQuestionInfoLinkURL != value)
                {
                    m_sQuestionInfoLinkURL = value;
                    if (RecordExists) IsDirty = true;
                }
            }
        }

        public string QuestionInfoLinkIconURL
        {
            get { return m_sQuestionInfoLinkIconURL; }
            set
            {
                if (m_sQuestionInfoLinkIconURL != value)
                {
                    m_sQuestionInfoLinkIconURL = value;
                    if (RecordExists) IsDirty = true;
                }
            }
        }

        public string QuestionMarketingText
        {
            get { return m_sQuestionMarketingText; }
            set
            {
                if (m_sQuestionMarketingText != value)
                {
                    m_sQuestionMarketingText = value;
                    if (RecordExists) IsDirty = true;
                }
            }
        }

        public string AnswerInfoLinkURL
        {
            get { return m_sAnswerInfoLinkURL; }
            set
            {
                if (m_sAnswerInfoLinkURL != value)
                {
                    m_sAnswerInfoLinkURL = value;
                    if (RecordExists) IsDirty = true;
                }
            }
        }

        public string AnswerInfoLinkIconURL
        {
            get { return m_sAnswerInfoLinkIconURL; }
            set
            {
                if (m_sAnswerInfoLinkIconURL != value)
                {
                    m_sAnswerInfoLinkIconURL = value;
                    if (RecordExists) IsDirty = true;
                }
            }
        }

        public string AnswerInfoLinkToolTipMessage
        {
            get { return m_sAnswerInfoLinkToolTipMessage; }
            set
            {
                if (m_sAnswerInfoLinkToolTipMessage != value)
                {
                    m_sAnswerInfoLinkToolTipMessage = value;
                    if (RecordExists) IsDirty = true;
                }
            }
        }



        /// <summary>
        /// Returns Name so that list and tree controls show the node's name.
        /// </summary>
        public override string ToString()
        {
                return Name;
        }


        /// <summary>
        /// Sets our flags appropriately (RecordExists, IsDirty) to reflect the saving succeeded
        /// </summary>
        public void SaveSucceeded()
        {
            // If the record was saved as a delete, it no longer exists afterwards. NeedsSave then
            // returns false, because DeleteRecord is still set and RecordExists is false.
            IsDirty = false;
            RecordExists = !DeleteRecord;
        }

        public bool NeedsSave
        {
            get
            {
                // it doesn't exist, and we want to delete it - just pretend it saved.
                if (DeleteRecord && !RecordExists) return false;

                // Worked cases: a new node (RecordExists false) gives true; an existing, unchanged
                // node gives false; an existing node with DeleteRecord set gives true. After
                // SaveSucceeded, the first and last cases both give false.
                return ((IsDirty) || (DeleteRecord) || (!RecordExists));
            }
        }

        public InTreeTypes Type
        {
            get
            {
                return InTreeTypes.TreeNode;
            }
        }

        private int m_iID;
        private string m_sName;
        private int m_iParentID;
        private int m_iTreeOrder;
        private int m_iTokenNodeID;
        private string m_sShortInfo;
        private string m_sLongInfo;
        private string m_sTagXML;

        private string m_sQuestionInfoLinkURL;
        private string m_sQuestionInfoLinkIconURL;
        private string m_sQuestionMarketingText;
        private string m_sAnswerInfoLinkURL;
        private string m_sAnswerInfoLinkIconURL;
        private string m_sAnswerInfoLinkToolTipMessage;


        private string m_sImageLocation;
        private string m_sQuestionName;
        /// <summary>
        /// These flags are public fields, so code that assigns them directly bypasses the setters'
        /// change checks.
        /// </summary>
        public bool RecordExists;
        public bool IsDirty;
        public bool DeleteRecord;

        /// <summary>
        /// Null until a tree is built; holds the direct children once it is.
        /// </summary>
        public ProductTreeNodeList TreeChildren;
    }



    /// <summary>
    /// A list of product tree nodes, used both as a flat list read with ParentTreeID links and as
    /// one level of a built tree.
    /// </summary>
    public class ProductTreeNodeList : System.Collections.Generic.List<ProductTreeNode>
    {
        public ProductTreeNodeList()
            : base()
        {
        }

        public ProductTreeNodeList(int capacity)
            : base(capacity)
        {
        }

        public ProductTreeNodeList(System.Collections.Generic.IEnumerable<ProductTreeNode> collection)
            : base(collection)
        {
        }
        /// <summary>
        /// Find a TreeNode by ID, Possibly recursively searching the children of TreeNodes in the list passed in.
        /// </summary>
        /// <param name="ID"></param>
        /// <param name="Recursive"></param>
        /// <returns></returns>
        public ProductTreeNode FindByID(int ID, bool Recursive)
        {
            // Try this level first.
            foreach (ProductTreeNode oCur in this)
            {
                // Checks every node at this level before descending, so a match here wins over a
                // deeper node with the same ID.
                if (oCur.ID == ID) return oCur;
            }

            // Could be in the child list.
            if (Recursive == true)
            {
                // Searches the subtrees in list order, depth-first, and returns the first match
                // found. If nothing matches, null is returned.
                foreach (ProductTreeNode oCur in this)
                {
                    if (oCur.TreeChildren != null)
                    {
                        ProductTreeNode oSubFind = oCur.TreeChildren.FindByID(ID, true);
                        if (oSubFind != null) return oSubFind;
                    }
                }
            }

            return null;
        }



        /// <summary>
        /// Returns the first non-empty TagXML in list order, looking only at this level and not at
        /// children, or null when no node has one.
        /// </summary>
        public string GetAnyTagXML()
        {
            foreach (ProductTreeNode oCur in this)
            {
                if (!string.IsNullOrEmpty(oCur.TagXML))
                {
                    return oCur.TagXML;
                }
            }
            return null;
        }

        /// <summary>
        /// Goes through the ParentTreeID setter, so nodes that already exist and get a different
        /// parent are marked dirty.
        /// </summary>
        public void SetParentID(int ParentID)
        {
            foreach (ProductTreeNode oCur in this)
            {
                oCur.ParentTreeID = ParentID;
            }

        }


        /// <summary>
        /// Does nothing on an empty list. Otherwise it copies the TreeOrder values in list order
        /// into an array for FullAnswerList.UpdateOrderFields to process.
        /// </summary>
        public void UpdateOrder()
        {
            if (this.Count < 1) return;

            int[] iSorter = new int[this.Count];
            for (int i = 0; i < this.Count; i++)
            {
                iSorter[i] = this[i].TreeOrder;
            }

            // The returned array is written back by index, so it must be at least as long as the
            // list. Each existing node whose order changes is marked dirty by the setter.
            iSorter = FullAnswerList.UpdateOrderFields(iSorter);

            for (int i = 0; i < this.Count; i++)
            {
                this[i].TreeOrder = iSorter[i];
            }

        }

        /// <summary>
        /// Applies the per-node flag reset to this level only; child lists need their own call.
        /// </summary>
        public void SaveSucceeded()
        {
            foreach (ProductTreeNode oNode in this)
            {
                oNode.SaveSucceeded();
            }
        }


        /// <summary>
        /// Resets every node's child list to null, so that a rebuild does not append to children
        /// left over from an earlier build.
        /// </summary>
        public void ClearTreeChildren()
        {
            foreach (ProductTreeNode oNode in this)
            {
                oNode.TreeChildren = null;
            }
        }

        /// <summary>
        /// Takes the "Flat List" and makes a "real" tree from it, where the parents contain children that are lists.
        /// for example a flat list that contained:
        ///
        /// Root - Parent = 0
        /// 1A -1B  parent = root
        /// 2A - 2B  with parent = 1A
        /// 2C - parent = 1B
        /// </summary>
        /// <param name="FlatList">list to convert</param>
        /// <returns></returns>
        public static ProductTreeNodeList BuildTreeFromFlatList(ProductTreeNodeList FlatList)
        {
            // Returns an empty list rather than null when the input is empty.
            if (FlatList.Count == 0) return new ProductTreeNodeList();

            // Counts only the leading nodes whose parent is 0. The count is just the starting
            // capacity of the top-level list, so roots found later or orphans still get added.
            int iStartCount = 0;
            while ((iStartCount < FlatList.Count) && (FlatList[iStartCount].ParentTreeID == 0)) iStartCount++;

            ProductTreeNodeList oList = new ProductTreeNodeList(iStartCount);

            // Without this reset, a second build over the same flat list would add each child
            // again to the child lists from the first build.
            FlatList.ClearTreeChildren();

            ProductTreeNode oParent = null;

            for (int i = 0; i < FlatList.Count; i++)
            {
                ProductTreeNode oCur = FlatList[i];

                // A node with no parent (0), or one that names itself as parent, is placed at the
                // top level.
                if ((oCur.ParentTreeID == 0) ||
                    (oCur.ParentTreeID == oCur.ID))
                {
                    oList.Add(oCur);
                    continue;
                }

                // Caches the last parent found, so runs of consecutive siblings skip the linear
                // search. The cached parent always has a child list, because it was created the
                // first time that parent was found.
                if ((oParent != null) && (oParent.ID == oCur.ParentTreeID))
                {
                    oParent.TreeChildren.Add(oCur);
                }
                else
                {
                    // The search is non-recursive but runs over the whole flat list, so a parent
                    // can appear before or after its children.
                    oParent = FlatList.FindByID(oCur.ParentTreeID, false);
                    if (oParent == null)
                    {
                        // An orphan whose parent ID is not in the list goes to the top level, and
                        // the cache is left null.
                        oList.Add(oCur);
                    }
                    else
                    {
                        // Sizes the new child list by counting how many of the next nodes share
                        // this parent. For example, with children at positions 3, 4 and 5 and a
                        // different parent at 6, the count at i = 3 gives j = 6 and a capacity of
                        // 3.
                        if (oParent.TreeChildren == null)
                        {
                            // all items that have this as a parent should be in the list
                            int j = i + 1;
                            while ((j < FlatList.Count) && (FlatList[j].ParentTreeID == oParent.ID)) j++;

                            oParent.TreeChildren = new ProductTreeNodeList(j - i);
                        }

                        oParent.TreeChildren.Add(oCur);
                    }
                }

                // a node that would end up below itself goes back to the top level
                if ((oParent != null) && (oCur.TreeChildren != null) && (oCur.TreeChildren.FindByID(oCur.ID, true) != null))
                {
                    // Trace: A (ID 1, parent 2) then B (ID 2, parent 1). At A, B gets children
                    // [A]. At B, A gets children [B], and searching B's subtree finds B under A. B
                    // is then removed from A's child list and added to the top level, which leaves
                    // B at the top with child A.
                    oParent.TreeChildren.RemoveAt(oParent.TreeChildren.Count - 1);
                    oList.Add(oCur);
                }
            }

            return oList;
        }


    }

    /// <summary>
    /// A mixed list of any tree item kind, handled through the ITreeObject interface, so every
    /// operation here works only with ParentTreeID and TreeOrder.
    /// </summary>
    public class InTreeList : System.Collections.Generic.List<ITreeObject>, ITreeObjectList
    {
        /// <summary>
        /// Adds each item one by one. A null collection throws here, while the ProductTreeNode
        /// overload ignores null.
        /// </summary>
        public void AddRange(System.Collections.Generic.IEnumerable<QuickCodeInTree> collection)
        {
            foreach (QuickCodeInTree q in collection) this.Add(q);
        }

        public void AddRange(System.Collections.Generic.IEnumerable<WindowSetInTree> collection)
        {
            foreach (WindowSetInTree w in collection) this.Add(w);
        }

        /// <summary>
        /// Accepts null, so an unbuilt TreeChildren list can be passed straight in.
        /// </summary>
        public void AddRange(System.Collections.Generic.IEnumerable<ProductTreeNode> collection)
        {
            if (collection != null)
            {
                foreach (ProductTreeNode p in collection) this.Add(p);
            }
        }


        /// <summary>
        /// The result holds the same item objects, not copies, so changing an item through the
        /// subset also changes it in this list.
        /// </summary>
        public InTreeList SubsetByParentTreeID(int TreeID)
        {
            InTreeList oReturn = new InTreeList();
            foreach (ITreeObject Cur in this)
            {
                if (Cur.ParentTreeID.Equals(TreeID))
                {
                    oReturn.Add(Cur);
                }
            }

            return oReturn;
        }

        /// <summary>
        /// Re-parents every item through its setter, which marks existing records dirty when their
        /// parent changes.
        /// </summary>
        public void SetParentTreeID(int TreeID)
        {
            foreach (ITreeObject Cur in this)
            {
                Cur.ParentTreeID = TreeID;

            }

        }

        /// <summary>
        /// Moves only the items whose parent equals OldTreeID, leaving all others as they are, for
        /// example when a parent node's ID changes.
        /// </summary>
        public void ReplaceParentTreeID(int OldTreeID, int NewTreeID)
        {
            foreach (ITreeObject Cur in this)
            {
                if (Cur.ParentTreeID == OldTreeID)
                {
                    Cur.ParentTreeID = NewTreeID;
                }

            }

        }


        /// <summary>
        /// Same renumbering as ProductTreeNodeList.UpdateOrder, applied to mixed item kinds in
        /// their current list order.
        /// </summary>
        public void UpdateOrder()
        {
            if (this.Count < 1) return;

            int[] iSorter = new int[this.Count];
            for (int i = 0; i < this.Count; i++)
            {
                iSorter[i] = this[i].TreeOrder;
            }

            iSorter = FullAnswerList.UpdateOrderFields(iSorter);

            for (int i = 0; i < this.Count; i++)
            {
                this[i].TreeOrder = iSorter[i];
            }
        }

        /// <summary>
        /// Sort this list by ParentTreeID and then by Treeorder value.
        /// </summary>
        public void SortByTreeData()
        {
            // make a copy
            InTreeList oCopy = new InTreeList();
            // The copy is needed because OrderBy is evaluated lazily: enumerating it over this
            // list after Clear would yield nothing. LINQ's ordering is stable, so items with equal
            // parent and order keep their relative positions.
            oCopy.AddRange(this);

            // sort by parent tree then order.
            System.Linq.IOrderedEnumerable<ITreeObject> oQuery = oCopy.OrderBy(item => item.ParentTreeID).ThenBy(item => item.TreeOrder);

            // clear us
            this.Clear();

            // add back
            foreach (ITreeObject oCur in oQuery)
                this.Add(oCur);
        }


    }


    /// <summary>
    /// A window set placed in the product tree. It carries four assignment lists that follow its ID
    /// and its save state.
    /// </summary>
    public class WindowSetInTree : ITreeObject
    {

        public WindowSetInTree()
        {
            // init all
            m_iID = 0;
            m_iTreeID = 0;
            m_sTreeName = string.Empty;
            m_sFullName = string.Empty;
            m_iTreeOrder = Int32.MaxValue;
            m_iSeries = 0;
            m_iShape = 0;
            m_iProductConfig = 0;
            m_iProductType = 0;
            m_iBaseProductType = 0;

            // The four assignment lists start empty rather than null, although later code still
            // checks them for null before using them.
            NumberWideAssignments = new QuestionAnswerAssignmentList();
            LooksAssignments = new QuestionAnswerAssignmentList();
            CategoryAssigment = new QuestionAnswerAssignmentList();
            ProductFilterAssignments = new QuestionAnswerAssignmentList();

            RecordExists = false;
            IsDirty = false;
            DeleteRecord = false;
        }

        /// <summary>
        /// Copies the backing fields directly, without the setters, so the source's flags are taken
        /// as they are and no change detection runs.
        /// </summary>
        public void CopyFrom(WindowSetInTree ToCopy)
        {
            m_iID = ToCopy.m_iID;
            m_iTreeID = ToCopy.m_iTreeID;
            m_sTreeName = ToCopy.m_sTreeName;
            m_sFullName = ToCopy.m_sFullName;
            m_iTreeOrder = ToCopy.m_iTreeOrder;
            m_iSeries = ToCopy.m_iSeries;
            m_iShape = ToCopy.m_iShape;
            m_iProductConfig = ToCopy.m_iProductConfig;
            m_iProductType = ToCopy.m_iProductType;
            m_iBaseProductType = ToCopy.m_iBaseProductType;

            RecordExists = ToCopy.RecordExists;
            IsDirty = ToCopy.IsDirty;
            DeleteRecord = ToCopy.DeleteRecord;

            // The copy gets new list objects built from the source's lists, rather than sharing
            // the same list instances.
            NumberWideAssignments = new QuestionAnswerAssignmentList(ToCopy.NumberWideAssignments);
            LooksAssignments = new QuestionAnswerAssignmentList(ToCopy.LooksAssignments);
            CategoryAssigment = new QuestionAnswerAssignmentList(ToCopy.CategoryAssigment);
            ProductFilterAssignments = new QuestionAnswerAssignmentList(ToCopy.ProductFilterAssignments);
        }

        public int ShapeID
        {
            get { return m_iShape; }
            set { if (m_iShape != value) { m_iShape = value; if (RecordExists) IsDirty = true; } }
        }

        public int ProductConfigurationID
        {
            get { return m_iProductConfig; }
            set { if (m_iProductConfig != value) { m_iProductConfig = value; if (RecordExists) IsDirty = true; } }
        }

        public int ProductTypeID
        {
            get { return m_iProductType; }
            set { if (m_iProductType != value) { m_iProductType = value; if (RecordExists) IsDirty = true; } }
        }


        public int BaseProductTypeID
        {
            get { return m_iBaseProductType; }
            set { if (m_iBaseProductType != value) { m_iBaseProductType = value; if (RecordExists) IsDirty = true; } }
        }


        public int SeriesID
        {
            get { return m_iSeries; }
            set { if (m_iSeries != value) { m_iSeries = value; if (RecordExists) IsDirty = true; } }
        }


        public int TreeOrder
        {
            get { return m_iTreeOrder; }
            set { if (m_iTreeOrder != value) { m_iTreeOrder = value; if (RecordExists) IsDirty = true; } }
        }

        public int ParentTreeID
        {
            get { return m_iTreeID; }
            set { if (m_iTreeID != value) { m_iTreeID = value; if (RecordExists) IsDirty = true; } }
        }

        public string TreeName
        {
            get { return m_sTreeName; }
            set { if (m_sTreeName != value) { m_sTreeName = value; if (RecordExists) IsDirty = true; } }
        }

        public string FullName
        {
            get { return m_sFullName; }
            set { if (m_sFullName != value) { m_sFullName = value; if (RecordExists) IsDirty = true; } }
        }

        /// <summary>
        /// When the ID really changes, the new value is passed to each non-null assignment list
        /// through SetMappedID, so that the lists carry the window set's current ID.
        /// </summary>
        public int ID
        {
            get { return m_iID; }
            set
            {
                if (m_iID != value)
                {
                    m_iID = value;
                    if (RecordExists) IsDirty = true;
                    if (NumberWideAssignments != null) NumberWideAssignments.SetMappedID(value);
                    if (LooksAssignments != null) LooksAssignments.SetMappedID(value);
                    if (CategoryAssigment != null) CategoryAssigment.SetMappedID(value);
                    if (ProductFilterAssignments != null) ProductFilterAssignments.SetMappedID(value);
                }
            }
        }

        public InTreeTypes Type
        {
            get
            {
                return InTreeTypes.WindowSet;
            }
        }

        public override string ToString()
        {
            return FullName;
        }

        /// <summary>
        /// Sets our flags appropriately (RecordExists, IsDirty) to reflect the saving succeeded
        /// </summary>
        public void SaveSucceeded()
        {
            // Resets this window set's own flags with the same rules as ProductTreeNode, then
            // passes the reset on to each non-null assignment list.
            IsDirty = false;
            RecordExists = !DeleteRecord;

            if (NumberWideAssignments != null) NumberWideAssignments.SaveSucceeded();
            if (LooksAssignments != null) LooksAssignments.SaveSucceeded();
            if (CategoryAssigment != null) CategoryAssigment.SaveSucceeded();
            if (ProductFilterAssignments != null) ProductFilterAssignments.SaveSucceeded();
        }

        /// <summary>
        /// Looks only at this window set's own flags; the assignment lists are not checked here.
        /// </summary>
        public bool NeedsSave
        {
            get
            {
                // it doesn't exist, and we want to delete it - just pretend it saved.
                if (DeleteRecord && !RecordExists) return false;

                return ((IsDirty) || (DeleteRecord) || (!RecordExists));
            }
        }

        private int m_iID;
        private string m_sTreeName;
        private string m_sFullName;
        private int m_iTreeID;
        private int m_iTreeOrder;
        private int m_iSeries;
        private int m_iProductType;
        private int m_iBaseProductType;

        private int m_iProductConfig;
        private int m_iShape;


        public QuestionAnswerAssignmentList LooksAssignments;
        public QuestionAnswerAssignmentList NumberWideAssignments;
        public QuestionAnswerAssignmentList CategoryAssigment;
        public QuestionAnswerAssignmentList ProductFilterAssignments;

        public bool RecordExists;
        public bool IsDirty;
        public bool DeleteRecord;

        
    }

    /// <summary>
    /// A list of window sets with lookup, re-parenting and renumbering that match the other tree
    /// lists.
    /// </summary>
    public class WindowSetInTreeList : System.Collections.Generic.List<WindowSetInTree>, ITreeObjectList
    {
        public WindowSetInTreeList()
            : base()
        {
        }

        public WindowSetInTreeList(int capacity)
            : base(capacity)
        {
        }

        public WindowSetInTreeList(System.Collections.Generic.IEnumerable<WindowSetInTree> collection)
            : base(collection)
        {
        }

        /// <summary>
        /// A linear search that returns the first window set with the given ID, or null if there is
        /// none; child structures are not searched.
        /// </summary>
        public WindowSetInTree FindByID(int ID)
        {
            foreach (WindowSetInTree Cur in this)
            {
                if (Cur.ID == ID)
                {
                    return Cur;
                }
            }
            return null;
        }


        /// <summary>
        /// Keeps only the direct members whose parent matches, as shared references rather than
        /// copies.
        /// </summary>
        public WindowSetInTreeList SubsetByParentTreeID(int TreeID)
        {
            WindowSetInTreeList oReturn = new WindowSetInTreeList();
            foreach (WindowSetInTree Cur in this)
            {
                if (Cur.ParentTreeID == TreeID)
                {
                    oReturn.Add(Cur);
                }
            }

            return oReturn;
        }

        public void SetParentTreeID(int TreeID)
        {
            foreach (WindowSetInTree Cur in this)
            {
                Cur.ParentTreeID = TreeID;

            }

        }

        public void ReplaceParentTreeID(int OldTreeID, int NewTreeID)
        {
            foreach (WindowSetInTree Cur in this)
            {
                if (Cur.ParentTreeID == OldTreeID)
                {
                    Cur.ParentTreeID = NewTreeID;
                }

            }

        }


        /// <summary>
        /// Renumbers TreeOrder in list order through FullAnswerList.UpdateOrderFields, exactly as
        /// the other lists do.
        /// </summary>
        public void UpdateOrder()
        {
            if (this.Count < 1) return;

            int[] iSorter = new int[this.Count];
            for (int i = 0; i < this.Count; i++)
            {
                iSorter[i] = this[i].TreeOrder;
            }

            iSorter = FullAnswerList.UpdateOrderFields(iSorter);

            for (int i = 0; i < this.Count; i++)
            {
                this[i].TreeOrder = iSorter[i];
            }
        }

        public void SaveSucceeded()
        {
            foreach (WindowSetInTree wst in this)
            {
                wst.SaveSucceeded();
            }
        }
    }

    /// <summary>
    /// A quick code placed in the tree. DataExists plays the part that RecordExists plays in the
    /// other types, and setters mark the item dirty only when DataExists is true.
    /// </summary>
    public class QuickCodeInTree : ITreeObject
    {
        /// <summary>
        /// Guid equality compares values, so setting the same Guid again does not mark the item
        /// dirty.
        /// </summary>
        public System.Guid QuickCodeID
        {
            get { return m_gID; }
            set
            {
                if (!m_gID.Equals(value))
                {
                    m_gID = value;
                    if (DataExists) IsDirty = true;
                }
            }
        }

        public bool IsFullyConfigured
        {
            get { return m_bFullyConfigured; }
            set
            {
                if (!m_bFullyConfigured.Equals(value))
                {
                    m_bFullyConfigured = value;
                    if (DataExists) IsDirty = true;
                }
            }
        }

        public string QuickCode
        {
            get { return m_sCode; }
            set
            {
                if (!m_sCode.Equals(value))
                {
                    m_sCode = value;
                    if (DataExists) IsDirty = true;
                }
            }
        }

        public string ProductTreeDisplayName
        {
            get { return m_sPTDisplayName; }
            set
            {
                if (!m_sPTDisplayName.Equals(value))
                {
                    m_sPTDisplayName = value;
                    if (DataExists) IsDirty = true;
                }
            }
        }

        public int ParentTreeID
        {
            get { return m_iTreeID; }
            set
            {
                if (!m_iTreeID.Equals(value))
                {
                    m_iTreeID = value;
                    if (DataExists) IsDirty = true;
                }
            }
        }

        public int TreeOrder
        {
            get { return m_iTreeOrder; }
            set
            {
                if (!m_iTreeOrder.Equals(value))
                {
                    m_iTreeOrder = value;
                    if (DataExists) IsDirty = true;
                }
            }
        }

        public string ProductTreeImageLocation
        {
            get { return m_sImage; }
            set
            {
                if (!m_sImage.Equals(value))
                {
                    m_sImage = value;
                    if (DataExists) IsDirty = true;
                }
            }
        }

        /// <summary>
        /// Set from the tree position in the constructor, but not recomputed when ParentTreeID or
        /// TreeOrder changes later.
        /// </summary>
        public bool DataExists { get; set; }

        private System.Guid m_gID;
        private bool m_bFullyConfigured;
        private string m_sCode;

        private string m_sPTDisplayName;
        private int m_iTreeID;
        private int m_iTreeOrder;
        private string m_sImage;


        public bool IsDirty { get; set; }

        public InTreeTypes Type
        {
            get
            {
                return InTreeTypes.QuickCode;
            }
        }

        /// <summary>
        /// Uses -1 as the parent and order, so a default-constructed quick code starts with
        /// DataExists false.
        /// </summary>
        public QuickCodeInTree()
            : this(System.Guid.Empty, string.Empty, false, string.Empty, -1, -1, string.Empty)
        { }

        public QuickCodeInTree(System.Guid gID, string sCode, bool bFullyConfigured, string sPTDisplayName, int iTreeID, int iTreeOrder, string sPTImageLoc)
        {
            m_gID = gID;
            m_sCode = sCode;
            m_bFullyConfigured = bFullyConfigured;
            m_sPTDisplayName = sPTDisplayName;
            m_iTreeID = iTreeID;
            m_iTreeOrder = iTreeOrder;
            m_sImage = sPTImageLoc;

            // An item counts as existing in the tree only when both its parent and its order are 0
            // or greater. For example, (5, 2) gives true, while (5, -1) gives false.
            DataExists = ParentTreeID > -1 && TreeOrder > -1;
            IsDirty = false;
        }

        /// <summary>
        /// Copies DataExists and IsDirty first, then sets each field through its setter. Those
        /// setters compare against the default values and can raise IsDirty when DataExists is
        /// true.
        /// </summary>
        public QuickCodeInTree Clone()
        {
            QuickCodeInTree oClone = new QuickCodeInTree();
            oClone.DataExists = this.DataExists;
            oClone.IsDirty = this.IsDirty;
            oClone.IsFullyConfigured = this.IsFullyConfigured;
            oClone.ProductTreeDisplayName = this.ProductTreeDisplayName;
            oClone.ProductTreeImageLocation = this.ProductTreeImageLocation;
            oClone.QuickCode = this.QuickCode;
            oClone.QuickCodeID = this.QuickCodeID;
            oClone.ParentTreeID = this.ParentTreeID;
            oClone.TreeOrder = this.TreeOrder;

            return oClone;
        }


        /// <summary>
        /// Does nothing for a null quick code. Otherwise it takes the name and ID, and it sets
        /// IsFullyConfigured to true only when the type equals FullyConfigured.
        /// </summary>
        public void SetFromQuickCode(clsQuickCode oQC)
        {
            if (oQC != null)
            {
                this.IsFullyConfigured = oQC.QuickCodeType == QuickCodeTypes.FullyConfigured;
                this.QuickCode = oQC.Name;
                this.QuickCodeID = oQC.ID;
            }
        }

        /// <summary>
        /// Takes the item out of the tree by setting its position to -1, but DataExists keeps its
        /// old value. For an item at parent 5, order 2, the setters therefore mark it dirty.
        /// </summary>
        public void ResetTreeData()
        {
            this.ProductTreeDisplayName = string.Empty ;
            this.ParentTreeID = -1;
            this.TreeOrder = -1;
        }
    }

    public class QuickCodeInTreeList : System.Collections.Generic.List<QuickCodeInTree>, ITreeObjectList
    {
        /// <summary>
        /// A deep copy: each item is cloned, so changes to the clone's items leave this list's
        /// items unchanged.
        /// </summary>
        public QuickCodeInTreeList Clone()
        {
            QuickCodeInTreeList oClone = new QuickCodeInTreeList();
            foreach (QuickCodeInTree qc in this)
            {
                oClone.Add(qc.Clone());
            }

            return oClone;
        }

        /// <summary>
        /// Matches on QuickCodeID and returns the first item found, or null if none matches.
        /// </summary>
        public QuickCodeInTree FindByID(System.Guid g)
        {
            foreach (QuickCodeInTree qc in this)
            {
                if (qc.QuickCodeID.Equals(g))
                {
                    return qc;
                }
            }
            return null;
        }

        public void ReplaceParentTreeID(int OldTreeID, int NewTreeID)
        {
            foreach (QuickCodeInTree Cur in this)
            {
                if (Cur.ParentTreeID.Equals(OldTreeID))
                {
                    Cur.ParentTreeID = NewTreeID;
                }

            }


        }

        public void SetParentTreeID(int TreeID)
        {
            foreach (QuickCodeInTree Cur in this)
            {
                Cur.ParentTreeID = TreeID;

            }
        }

        public QuickCodeInTreeList SubsetByParentTreeID(int TreeID)
        {
            QuickCodeInTreeList oReturn = new QuickCodeInTreeList();
            foreach (QuickCodeInTree Cur in this)
            {
                if (Cur.ParentTreeID.Equals(TreeID))
                {
                    oReturn.Add(Cur);
                }
            }

            return oReturn;
        }

        /// <summary>
        /// Renumbers TreeOrder in list order through FullAnswerList.UpdateOrderFields, with the
        /// same write-back by index as the other lists.
        /// </summary>
        public void UpdateOrder()
        {
            if (this.Count < 1) return;

            int[] iSorter = new int[this.Count];
            for (int i = 0; i < this.Count; i++)
            {
                iSorter[i] = this[i].TreeOrder;
            }

            iSorter = FullAnswerList.UpdateOrderFields(iSorter);

            for (int i = 0; i < this.Count; i++)
            {
                this[i].TreeOrder = iSorter[i];
            }
        }

    }
}
