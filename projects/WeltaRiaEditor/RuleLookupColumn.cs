namespace WeltaRiaEditor
{
    #region RuleLookupColumn

    /// <summary>
    /// Described the subset of information on a RuleLookup question required by RuleLookup to do it's job
    /// Objects of these types are transient objects that don't exist persistantly as their own entity
    /// </summary>
    public class RuleLookupColumn
    {
        #region Property Accessors

        /// <summary>
        /// ID of object
        /// </summary>
        public int ID { get; set; }

        /// <summary>
        /// ID of the SimpleRuleQuestion stored in this column
        /// Valid only if the column data type is SimpleRuleQuestion
        /// </summary>
        public int SimpleRuleQuestionID { get; set; }

        /// <summary>
        /// Object of the SimpleRuleQuestion stored in this column
        /// Valid only if the column data type is SimpleRuleQuestion
        /// </summary>
        public SimpleRuleQuestion SRQ { get; set; }

        /// <summary>
        /// Data type of this column
        /// Describes how to deal with this column
        /// </summary>
        public RuleLookupColumnTypes ColumnType { get; set; }

        /// <summary>
        /// Type of template stored in this column
        /// Valid if the column data type is Template, GrilleApp, or GrillePattern
        /// </summary>
        public TemplateTypes TemplateType { get; set; }

        /// <summary>
        /// ID of the LookupTable stored in this column
        /// Valid only if the column data type is RuleLookup and this column is not Range type
        /// </summary>
        public int LookupTableID { get; set; }

        /// <summary>
        /// RuleLookup Object stored in this column
        /// Valid only if the column data type is RuleLookup and ID of this object = LookupTableID
        /// Valid only if the column data type is RuleLookup and this column is Range type and ID of this object = RangeLookupID
        /// </summary>
        public RuleLookup RangeLookup { get; set; }

        /// <summary>
        /// ID of the RangeLookup stored in this column
        /// Valid only if the column data type is RuleLookup and this column is Range type
        /// </summary>
        public int RangeLookupID { get; set; }

        /// <summary>
        /// Order of this column in the RuleLookup
        /// </summary>
        public int ColumnOrder { get; set; }

        /// <summary>
        /// Parameter ID associated to this column, for parameter-interface Drawing Symbols
        /// </summary>
        public int ParametricParameterID { get; set; }

        /// <summary>
        /// Parameter Name associated to this column, for parameter-interface Drawing Symbols
        /// </summary>
        public string ParametricParameterName { get; set; }

        /// <summary>
        /// Parameter Value Type associated to this column, for parameter-interface Drawing Symbols
        /// </summary>
        public ParametricParameterValueTypes ParametricParameterType { get; set; }

        #endregion

        #region Constructors
        /// <summary>
        /// Default constructor that just sets up a basic RuleLookupColumn with unset values
        /// </summary>
        public RuleLookupColumn()
        {
            // Every property gets its default here, so a new column has type NotSet, template type
            // NotSpecified, zero IDs and an empty parameter name.
            SetDefaults();
        }

        /// <summary>
        /// Constructor that sets the RuleColumn
        /// </summary>
        /// <param name="iColumnID">ID of the Column</param>
        /// <param name="eColumnType">Column DataType</param>
        /// <param name="eTemplateType">Column Template Type</param>
        public RuleLookupColumn(int iColumnID, RuleLookupColumnTypes eColumnType, TemplateTypes eTemplateType)
        {
            // SetDefaults runs first so that the assignments after it take precedence over the
            // defaults.
            SetDefaults();
            ID = iColumnID;
            ColumnType = eColumnType;
            TemplateType = eTemplateType;
        }

        /// <summary>
        /// Constructor that sets the RuleColumn
        /// </summary>
        /// <param name="iColumnID">ID of the Column</param>
        /// <param name="eColumnType">Column DataType</param>
        /// <param name="eTemplateType">Column Template Type</param>
        /// <param name="oSRQ">SimpleRuleQuestion object on that column</param>
        public RuleLookupColumn(int iColumnID, RuleLookupColumnTypes eColumnType, TemplateTypes eTemplateType, SimpleRuleQuestion oSRQ)
        {
            // SRQ is set after SetDefaults and so replaces the empty question created there.
            // Passing null leaves SRQ null. SimpleRuleQuestionID is not set from oSRQ and stays 0.
            SetDefaults();
            ID = iColumnID;
            ColumnType = eColumnType;
            TemplateType = eTemplateType;
            SRQ = oSRQ;
        }

        /// <summary>
        /// Copy constructor. Every scalar field is copied as it is, but SRQ gets a fresh
        /// SimpleRuleQuestion filled through DeepCopy, so editing the copy's question does not
        /// change the original's. RangeLookup is assigned by reference, so both columns share one
        /// RuleLookup object. SetDefaults is not called here, so any property added later must be
        /// copied explicitly or it will keep the language default rather than the SetDefaults
        /// value.
        /// </summary>
        public RuleLookupColumn(RuleLookupColumn original)
        {
            ColumnOrder = original.ColumnOrder;
            ColumnType = original.ColumnType;
            ID = original.ID;
            LookupTableID = original.LookupTableID;
            ParametricParameterID = original.ParametricParameterID;
            ParametricParameterName = original.ParametricParameterName;
            ParametricParameterType = original.ParametricParameterType;
            RangeLookup = original.RangeLookup;
            RangeLookupID = original.RangeLookupID;
            SimpleRuleQuestionID = original.SimpleRuleQuestionID;
            TemplateType = original.TemplateType;

            // A null SRQ on the source stays null on the copy instead of becoming a new empty
            // question. Calling DeepCopy on a null source is avoided this way.
            if (original.SRQ == null)
                SRQ = null;
            else
            {
                // DeepCopy fills an existing instance, so the target has to be constructed before
                // the call.
                SRQ = new SimpleRuleQuestion();
                SRQ.DeepCopy(original.SRQ);
            }
        }



        #endregion

        #region public class-related methods

        /// <summary>
        /// Convert a RuleLookupColumnTypes value to a DrawingParameterLookupColumnTypes value
        /// </summary>
        /// <param name="inputType">An input type to convert</param>
        /// <returns></returns>
        public static DrawingParameterLookupColumnTypes ConvertToDrawingType(RuleLookupColumnTypes inputType)
        {
            // Only six column kinds have a drawing equivalent. Any other RuleLookupColumnTypes
            // value, such as MullValue, RuleLookup or the BOM-only kinds, throws
            // ArgumentException. DrawingParameter maps to Output, and ConvertFromDrawingType maps
            // it back, so the two methods are inverses over these six values. A case added here
            // needs the matching case added there.
            switch (inputType)
            {
                case RuleLookupColumnTypes.NotSet:
                    return DrawingParameterLookupColumnTypes.NotSet;
                case RuleLookupColumnTypes.SimpleRuleQuestion:
                    return DrawingParameterLookupColumnTypes.SimpleRuleQuestion;
                case RuleLookupColumnTypes.Template:
                    return DrawingParameterLookupColumnTypes.Template;
                case RuleLookupColumnTypes.GrilleApp:
                    return DrawingParameterLookupColumnTypes.GrilleApp;
                case RuleLookupColumnTypes.GrillePattern:
                    return DrawingParameterLookupColumnTypes.GrillePattern;
                case RuleLookupColumnTypes.DrawingParameter:
                    return DrawingParameterLookupColumnTypes.Output;
                default:
                    // inputType.ToString() gives the enum name, or the number for a value with no
                    // name, so the message identifies the value that was rejected.
                    throw new System.ArgumentException(string.Format("Unsupported type {0}", inputType.ToString()));
            }
        }

        /// <summary>
        /// Inverse of ConvertToDrawingType. Output becomes DrawingParameter, and every drawing kind
        /// not listed throws ArgumentException.
        /// </summary>
        public static RuleLookupColumnTypes ConvertFromDrawingType(DrawingParameterLookupColumnTypes inputType)
        {
            switch (inputType)
            {
                case DrawingParameterLookupColumnTypes.NotSet:
                    return RuleLookupColumnTypes.NotSet;
                case DrawingParameterLookupColumnTypes.SimpleRuleQuestion:
                    return RuleLookupColumnTypes.SimpleRuleQuestion;
                case DrawingParameterLookupColumnTypes.Template:
                    return RuleLookupColumnTypes.Template;
                case DrawingParameterLookupColumnTypes.GrilleApp:
                    return RuleLookupColumnTypes.GrilleApp;
                case DrawingParameterLookupColumnTypes.GrillePattern:
                    return RuleLookupColumnTypes.GrillePattern;
                case DrawingParameterLookupColumnTypes.Output:
                    return RuleLookupColumnTypes.DrawingParameter;
                default:
                    throw new System.ArgumentException(string.Format("Unsupported type {0}", inputType.ToString()));
            }
        }

        /// <summary>
        /// Convert a RuleLookupColumnTypes value to a PricingLookupQuestionTypes value
        /// </summary>
        /// <param name="inputType">An input type to convert</param>
        /// <returns></returns>
        public static PricingLookupQuestionTypes ConvertToPricingType(RuleLookupColumnTypes inputType)
        {
            // Seven kinds map to pricing. RuleLookup becomes PricingLookup, and the other six keep
            // the same name. DrawingParameter and the BOM-only kinds throw ArgumentException.
            // ConvertFromPricingType is the exact inverse, so both must be edited together.
            switch (inputType)
            {
                case RuleLookupColumnTypes.NotSet:
                    return PricingLookupQuestionTypes.NotSet;
                case RuleLookupColumnTypes.SimpleRuleQuestion:
                    return PricingLookupQuestionTypes.SimpleRuleQuestion;
                case RuleLookupColumnTypes.Template:
                    return PricingLookupQuestionTypes.Template;
                case RuleLookupColumnTypes.GrilleApp:
                    return PricingLookupQuestionTypes.GrilleApp;
                case RuleLookupColumnTypes.GrillePattern:
                    return PricingLookupQuestionTypes.GrillePattern;
                case RuleLookupColumnTypes.MullValue:
                    return PricingLookupQuestionTypes.MullValue;
                case RuleLookupColumnTypes.RuleLookup:
                    return PricingLookupQuestionTypes.PricingLookup;
                default:
                    throw new System.ArgumentException(string.Format("Unsupported type {0}", inputType.ToString()));
            }
        }

        /// <summary>
        /// Inverse of ConvertToPricingType. PricingLookup comes back as RuleLookup, and unlisted
        /// values throw ArgumentException.
        /// </summary>
        public static RuleLookupColumnTypes ConvertFromPricingType(PricingLookupQuestionTypes inputType)
        {
            switch (inputType)
            {
                case PricingLookupQuestionTypes.NotSet:
                    return RuleLookupColumnTypes.NotSet;
                case PricingLookupQuestionTypes.SimpleRuleQuestion:
                    return RuleLookupColumnTypes.SimpleRuleQuestion;
                case PricingLookupQuestionTypes.Template:
                    return RuleLookupColumnTypes.Template;
                case PricingLookupQuestionTypes.GrilleApp:
                    return RuleLookupColumnTypes.GrilleApp;
                case PricingLookupQuestionTypes.GrillePattern:
                    return RuleLookupColumnTypes.GrillePattern;
                case PricingLookupQuestionTypes.MullValue:
                    return RuleLookupColumnTypes.MullValue;
                case PricingLookupQuestionTypes.PricingLookup:
                    return RuleLookupColumnTypes.RuleLookup;
                default:
                    throw new System.ArgumentException(string.Format("Unsupported type {0}", inputType.ToString()));
            }
        }

        /// <summary>
        /// The BOM mapping covers the widest set of kinds. RuleLookup becomes TableLookup, and all
        /// the others keep their names. MullValue and DrawingParameter are not handled and throw
        /// ArgumentException, so a column that passes ConvertToPricingType can still fail here.
        /// ConvertFromBOMType mirrors these nineteen cases.
        /// </summary>
        public static BOMLookupColumnTypes ConvertToBOMType(RuleLookupColumnTypes inputType)
        {
            switch (inputType)
            {
                case RuleLookupColumnTypes.NotSet:
                    return BOMLookupColumnTypes.NotSet;
                case RuleLookupColumnTypes.CustomCalculation:
                    return BOMLookupColumnTypes.CustomCalculation;
                case RuleLookupColumnTypes.Dimension:
                    return BOMLookupColumnTypes.Dimension;
                case RuleLookupColumnTypes.GrilleApp:
                    return BOMLookupColumnTypes.GrilleApp;
                case RuleLookupColumnTypes.GrillePattern:
                    return BOMLookupColumnTypes.GrillePattern;
                case RuleLookupColumnTypes.MullLength:
                    return BOMLookupColumnTypes.MullLength;
                case RuleLookupColumnTypes.MullOption:
                    return BOMLookupColumnTypes.MullOption;
                case RuleLookupColumnTypes.MullOrientation:
                    return BOMLookupColumnTypes.MullOrientation;
                case RuleLookupColumnTypes.MullThickness:
                    return BOMLookupColumnTypes.MullThickness;
                case RuleLookupColumnTypes.MullType:
                    return BOMLookupColumnTypes.MullType;
                case RuleLookupColumnTypes.SimpleRuleQuestion:
                    return BOMLookupColumnTypes.SimpleRuleQuestion;
                case RuleLookupColumnTypes.SecondaryTarget:
                    return BOMLookupColumnTypes.SecondaryTarget;
                case RuleLookupColumnTypes.Template:
                    return BOMLookupColumnTypes.Template;
                case RuleLookupColumnTypes.WindowGroupHeight:
                    return BOMLookupColumnTypes.WindowGroupHeight;
                case RuleLookupColumnTypes.WindowGroupWidth:
                    return BOMLookupColumnTypes.WindowGroupWidth;
                case RuleLookupColumnTypes.WindowSetTemplate:
                    return BOMLookupColumnTypes.WindowSetTemplate;
                case RuleLookupColumnTypes.WrappingHeight:
                    return BOMLookupColumnTypes.WrappingHeight;
                case RuleLookupColumnTypes.WrappingWidth:
                    return BOMLookupColumnTypes.WrappingWidth;
                case RuleLookupColumnTypes.RuleLookup:
                    return BOMLookupColumnTypes.TableLookup;
                default:
                    throw new System.ArgumentException(string.Format("Unsupported type {0}", inputType.ToString()));
            }
        }

        /// <summary>
        /// Inverse of ConvertToBOMType. TableLookup returns RuleLookup, and unlisted BOM kinds
        /// throw ArgumentException.
        /// </summary>
        public static RuleLookupColumnTypes ConvertFromBOMType(BOMLookupColumnTypes inputType)
        {
            switch (inputType)
            {
                case BOMLookupColumnTypes.NotSet:
                    return RuleLookupColumnTypes.NotSet;
                case BOMLookupColumnTypes.CustomCalculation:
                    return RuleLookupColumnTypes.CustomCalculation;
                case BOMLookupColumnTypes.Dimension:
                    return RuleLookupColumnTypes.Dimension;
                case BOMLookupColumnTypes.GrilleApp:
                    return RuleLookupColumnTypes.GrilleApp;
                case BOMLookupColumnTypes.GrillePattern:
                    return RuleLookupColumnTypes.GrillePattern;
                case BOMLookupColumnTypes.MullLength:
                    return RuleLookupColumnTypes.MullLength;
                case BOMLookupColumnTypes.MullOption:
                    return RuleLookupColumnTypes.MullOption;
                case BOMLookupColumnTypes.MullOrientation:
                    return RuleLookupColumnTypes.MullOrientation;
                case BOMLookupColumnTypes.MullThickness:
                    return RuleLookupColumnTypes.MullThickness;
                case BOMLookupColumnTypes.MullType:
                    return RuleLookupColumnTypes.MullType;
                case BOMLookupColumnTypes.SimpleRuleQuestion:
                    return RuleLookupColumnTypes.SimpleRuleQuestion;
                case BOMLookupColumnTypes.SecondaryTarget:
                    return RuleLookupColumnTypes.SecondaryTarget;
                case BOMLookupColumnTypes.Template:
                    return RuleLookupColumnTypes.Template;
                case BOMLookupColumnTypes.WindowGroupHeight:
                    return RuleLookupColumnTypes.WindowGroupHeight;
                case BOMLookupColumnTypes.WindowGroupWidth:
                    return RuleLookupColumnTypes.WindowGroupWidth;
                case BOMLookupColumnTypes.WindowSetTemplate:
                    return RuleLookupColumnTypes.WindowSetTemplate;
                case BOMLookupColumnTypes.WrappingHeight:
                    return RuleLookupColumnTypes.WrappingHeight;
                case BOMLookupColumnTypes.WrappingWidth:
                    return RuleLookupColumnTypes.WrappingWidth;
                case BOMLookupColumnTypes.TableLookup:
                    return RuleLookupColumnTypes.RuleLookup;
                default:
                    throw new System.ArgumentException(string.Format("Unsupported type {0}", inputType.ToString()));
            }
        }

        #endregion

        #region private methods

        /// <summary>
        /// Sets up the default values on a RuleLookupColumn
        /// </summary>
        private void SetDefaults()
        {
            ID = 0;
            ColumnType = RuleLookupColumnTypes.NotSet;
            TemplateType = TemplateTypes.NotSpecified;
            SimpleRuleQuestionID = 0;
            // SRQ and RangeLookup start as new empty objects, not null. Code that reads them after
            // any of the first three constructors need not check for null, but an empty object
            // does not mean the column type uses that field. Only the copy constructor can leave
            // SRQ null.
            SRQ = new SimpleRuleQuestion();
            LookupTableID = 0;
            RangeLookupID = 0;
            RangeLookup = new RuleLookup();
            ColumnOrder = 0;
            ParametricParameterID = 0;
            ParametricParameterName = string.Empty;
            ParametricParameterType = ParametricParameterValueTypes.NotSpecified;
        }

        #endregion
    }
    #endregion

    #region RuleLookupColumnList

    /// <summary>
    /// A List of RuleLookupColumns
    /// </summary>
    public class RuleLookupColumnList : System.Collections.Generic.List<RuleLookupColumn>
    {

        #region Constructors

        /// <summary>
        /// The Default Constructor sets up the defaults of being an empty list
        /// </summary>
        public RuleLookupColumnList() : base() { }


        /// <summary>
        /// this constructor sets the capacity
        /// </summary>
        /// <param name="capacity"></param>
        public RuleLookupColumnList(int capacity) : base(capacity) { }
        /// <summary>
        /// this constructor copies the elements of the given list
        /// </summary>
        /// <param name="list"></param>
        public RuleLookupColumnList(System.Collections.Generic.IEnumerable<RuleLookupColumn> list) : base(list) { }

        #endregion

        /// <summary>
        /// Sorts the list based on ColumnOrder field
        /// </summary>
        public void SortByColumnOrder()
        {
            // Ties on ColumnOrder are broken by ID. Because List.Sort is not stable, without this
            // second key columns with equal order could come out in a different sequence from one
            // sort to the next. Two columns that share both ColumnOrder and ID still compare
            // equal, and their relative order is not fixed.
            this.Sort(delegate(RuleLookupColumn left, RuleLookupColumn right)
            {
                int compareResults = left.ColumnOrder.CompareTo(right.ColumnOrder);
                if (compareResults == 0)
                {
                    compareResults = left.ID.CompareTo(right.ID);
                }

                return compareResults;
            }
            );
        }
    }
    #endregion

    #region RuleLookupList

    /// <summary>
    /// A List of Rule Lookups
    /// </summary>
    public class RuleLookupList : System.Collections.Generic.List<RuleLookup>
    {
        #region Constructors

        /// <summary>
        /// The Default Constructor sets up the defaults of being an empty list
        /// </summary>
        public RuleLookupList() : base() { }

        #endregion

        #region Public Methods

        /// <summary>
        /// Finds and returns a RuleLookup by its ID field
        /// </summary>
        /// <param name="RuleLookupID">The ID of the RuleLookup to find</param>
        /// <returns>The Searched RuleLookup or null if its not found</returns>
        public RuleLookup FindByID(int RuleLookupID)
        {
            RuleLookup toReturn = null;

            // This is a linear search that returns the first lookup with a matching ID. If IDs are
            // duplicated, the later entries are never returned. An empty list, or an ID that is
            // not present, gives null.
            foreach (RuleLookup o in this)
            {
                if (o.ID == RuleLookupID)
                {
                    toReturn = o;
                    break;
                }
            }
            return toReturn;
        }
        #endregion
    }
    #endregion

    #region RuleLookupDimRecordList
    /// <summary>
    /// A binding list of records returned from a dimensional table query.
    /// </summary>
    public class RuleLookupDimRecordList : System.ComponentModel.BindingList<RuleLookupDimRecord>
    {
        #region Class Accessors

        // This is the RuleLookup to whom this DimRecordList belongs
        RuleLookup oParentRL;
        public RuleLookup ParentLookup
        {
            get { return oParentRL; }
            set { oParentRL = value; }
        }
        #endregion

        #region Constructors
        /// <summary>
        /// Constructor that initializes internal variables to proper
        /// defaults.
        /// </summary>
        public RuleLookupDimRecordList()
        {
            // The parent starts as an empty RuleLookup rather than null, so ToString works before
            // ParentLookup is assigned. ToString can still fail if ParentLookup is later set to
            // null.
            oParentRL = new RuleLookup();
        }

        #endregion

        #region Overrides
        /// <summary>
        /// Returns the name of the parent Rule Lookup
        /// </summary>
        /// <returns></returns>
        public override string ToString()
        {
            // The result depends on whatever Name the parent RuleLookup holds. For the default
            // parent created in the constructor, that is whatever an empty RuleLookup provides.
            return ParentLookup.Name;
        }

        #endregion

        /// <summary>
        /// Returns a List<double> composed of the unique heights in the RuleLookupDimRecordList
        /// </summary>
        /// <returns></returns>
        public System.Collections.Generic.List<double> GetUniqueHeights()
        {
            // Building this list costs O(n²) because Contains scans it for every record. Values
            // are compared exactly, so 36.0 and 36.0000001 count as two heights. For example,
            // heights 48, 24, 48 and 36 give [24, 36, 48]. An empty list of records gives an empty
            // result.
            System.Collections.Generic.List<double> toReturn = new System.Collections.Generic.List<double>();

            // Loop through each RuleLookupDimRecord
            foreach (RuleLookupDimRecord oRule in this)
            {
                // If we don't already have it in our return object, 
                // add the current unique value
                if (!toReturn.Contains(oRule.Height))
                {
                    toReturn.Add(oRule.Height);
                }
            }

            // Sort the results
            toReturn.Sort();

            // return back the results
            return toReturn;
        }

        /// <summary>
        /// Returns a List<double> composed of the unique widths in the RuleLookupDimRecordList
        /// </summary>
        /// <returns></returns>
        public System.Collections.Generic.List<double> GetUniqueWidths()
        {
            // This does the same as GetUniqueHeights but for Width, with the same exact-match and
            // ascending-sort behaviour. For example, widths 30, 30 and 18 give [18, 30].
            System.Collections.Generic.List<double> toReturn = new System.Collections.Generic.List<double>();

            // Loop through each RuleLookupDimRecord
            foreach (RuleLookupDimRecord oRule in this)
            {
                // If we don't already have it in our return object, 
                // add the current unique value
                if (!toReturn.Contains(oRule.Width))
                {
                    toReturn.Add(oRule.Width);
                }
            }

            // Sort the results
            toReturn.Sort();

            // return back the results
            return toReturn;
        }

        /// <summary>
        /// Uses the given width and height to find the specific attribute value.
        /// </summary>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <returns>The attribute value or an empty string if no match.</returns>
        public string GetDimValue(double Width, double Height)
        {
            // Width and Height must both match a record's values exactly, using double ==, so a
            // value that rounds differently will not match. The first matching record wins. No
            // match gives string.Empty, which looks the same as a record whose AttrValue is empty.
            // A null AttrValue on the matched record is returned as null.
            string toReturn = string.Empty;

            foreach (RuleLookupDimRecord oRule in this)
            {
                if (oRule.Width == Width &&
                    oRule.Height == Height)
                {
                    toReturn = oRule.AttrValue;
                    // If we're looking for something for a global, return
                    // it as soon as we find it.
                    break;
                }
            }
            return toReturn;
        }
        /// <summary>
        /// Uses the given width and height to find the specific RuleLookupDimRecord Description.
        /// </summary>
        /// <param name="Width"></param>
        /// <param name="Height"></param>
        /// <returns>RuleLookupDimRecord Description or an empty string if no match.</returns>
        public string GetDimDesc(double Width, double Height)
        {
            // This follows the same matching rules as GetDimValue but returns Description. It
            // returns the first exact match, or an empty string when nothing matches, so a missing
            // record and an empty description cannot be told apart.
            string toReturn = "";
            foreach (RuleLookupDimRecord oRule in this)
            {
                if (oRule.Width == Width &&
                    oRule.Height == Height)
                {
                    toReturn = oRule.Description;
                    // If we're looking for something for a global, return
                    // it as soon as we find it.
                    break;
                }
            }
            return toReturn;
        }


    }
    /// <summary>
    /// Object that holds the results of a query against the dimensional
    /// table.
    /// </summary>
    public class RuleLookupDimRecord
    {
        #region Instance Variables

        // RuleLookupDimRecord Code
        private string m_sPriceCode;
        // RuleLookupDimRecord Description
        private string m_sDesc;
        // Attribute Value
        private string m_fAttrValue;
        // Width constraint
        private double m_dWidth;
        // Height constraint
        private double m_dHeight;
        /// <summary>
        /// This backs TotalWidthAndHeight. It is only stored, never computed from Width and Height
        /// in this class, so whoever sets it must keep it consistent.
        /// </summary>
        private double m_dTotal;
        // Unique ID for this record
        private int m_iGroupID;
        /// <summary>
        /// Starts as new Guid(), which is Guid.Empty, so a record that was never assigned a GUID is
        /// not unique despite the property comment.
        /// </summary>
        private System.Guid m_oGuid;
        // The price book in which this rule lives
        private int m_piPriceBookID;
        #endregion
        #region Constructors
        /// <summary>
        /// Default Constructor
        /// </summary>
        public RuleLookupDimRecord()
        {
            // m_piPriceBookID is not set here and stays at the int default of 0.
            m_sPriceCode = string.Empty;
            m_sDesc = string.Empty;
            m_fAttrValue = string.Empty;
            m_dWidth = 0.0;
            m_dHeight = 0.0;
            m_dTotal = 0.0;
            m_iGroupID = 0;
            // new System.Guid() gives the all-zero value, not a freshly generated identifier. Use
            // Guid.NewGuid() where a distinct one is needed.
            m_oGuid = new System.Guid();
        }
        #endregion
        #region Property Accessors
        /// <summary>
        /// RuleLookupDimRecord Code
        /// </summary>
        public string PriceCode
        {
            get { return m_sPriceCode; }
            set { m_sPriceCode = value; }
        }
        /// <summary>
        /// RuleLookupDimRecord Description
        /// </summary>
        public string Description
        {
            get { return m_sDesc; }
            set { m_sDesc = value; }
        }
        /// <summary>
        /// Attribute Value
        /// </summary>
        public string AttrValue
        {
            get { return m_fAttrValue; }
            set { m_fAttrValue = value; }
        }
        /// <summary>
        /// Width constraint
        /// </summary>
        public double Width
        {
            get { return m_dWidth; }
            set { m_dWidth = value; }
        }
        /// <summary>
        /// Height constraint
        /// </summary>
        public double Height
        {
            get { return m_dHeight; }
            set { m_dHeight = value; }
        }
        /// <summary>
        /// The combined Width and Height
        /// </summary>
        public double TotalWidthAndHeight
        {
            get { return m_dTotal; }
            set { m_dTotal = value; }
        }
        /// <summary>
        /// Unique ID for this record.
        /// </summary>
        public int GroupID
        {
            get { return m_iGroupID; }
            set { m_iGroupID = value; }
        }
        /// <summary>
        /// Unique GUID identifier
        /// </summary>
        public System.Guid GUID
        {
            get { return m_oGuid; }
            set { m_oGuid = value; }
        }

        /// <summary>
        /// Unique price book ID identifier
        /// </summary>
        public int PriceBookID
        {
            get { return m_piPriceBookID; }
            set { m_piPriceBookID = value; }
        }
        #endregion

        #region public constants
        /// <summary>
        /// These constants are description values for limitation records. NonLimitation is the
        /// empty string, which is also what a new record's Description starts as, so a default
        /// record matches the non-limitation value.
        /// </summary>
        public const string LimitationDescription_LimitationText = "Limitation Text";
        public const string LimitationDescription_Limitation = "Limitation";
        public const string LimitationDescription_NonLimitation = "";


        /// <summary>
        /// Tokens written with the same brackets as they appear in limitation text, so that text
        /// can refer to the width and height.
        /// </summary>
        public const string LimitationWidthPlaceholder = "[Width]";
        public const string LimitationHeightPlaceholder = "[Height]";
        /// <summary>
        /// Format string with two slots, {0} and {1}. For example,
        /// string.Format(LimitationMessage_NoValidWidthForHeight, "Width", "Height") gives "No
        /// valid Width exists for the entered Height.".
        /// </summary>
        public const string LimitationMessage_NoValidWidthForHeight = "No valid {0} exists for the entered {1}.";

        #endregion
    }
}
#endregion
