/*
 * Holds one value of a Limitation together with the five Template criteria (series, product type,
 * shape, base product type, product configuration) that say where it applies, plus a list type
 * that filters, searches and copies such values. Each criterion setter and the Value setter raise
 * NeedsToBeUpdated only when the new value differs from the current one, so the flag marks edited
 * records. Copying goes through Limitation.Clone, which passes itself to the internal Clone
 * overload so that each copied value points at the copied limitation.
 */
using System;
using System.ComponentModel;
using WeltaRia;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Value for a Paradigm Limitation, where and when a Limitation applies is controlled via 
    /// LimitationValue contents
    /// </summary>
    public class LimitationValue
    {
        /// <summary>
        /// Default Contructor
        /// </summary>
        public LimitationValue()
        {
            m_iID = 0;
            // Each criterion starts as a new Template whose Type matches its slot, so on a new
            // object the criterion getters do not return null.
            m_oBasePType = new Template();
            m_oBasePType.Type = TemplateTypes.BaseProductType;
            m_oLimitation = new Limitation();
            m_oPConfig = new Template();
            m_oPConfig.Type = TemplateTypes.ProductConfiguration;
            m_oPType = new Template();
            m_oPType.Type = TemplateTypes.ProductType;
            m_oSeries = new Template();
            m_oSeries.Type = TemplateTypes.Series;
            m_oShape = new Template();
            m_oShape.Type = TemplateTypes.Shape;
            m_sValue = string.Empty;

            m_bUpdate = false;
        }

        private int m_iID;
        private Template m_oSeries;
        private Template m_oPType;
        private Template m_oShape;
        private Template m_oBasePType;
        private Template m_oPConfig;
        private Limitation m_oLimitation;
        private string m_sValue;
        private bool m_bUpdate;

        /// <summary>
        /// Primary Key for the Database
        /// </summary>
        public int ID
        {
            get { return this.m_iID; }
            set { this.m_iID = value; }
        }

        /// <summary>
        /// Series for which this Limitation value is Valid
        /// </summary>
        public Template Series
        {
            get { return this.m_oSeries; }
            set 
            {
                // The change test uses Template.Equals; when it reports equal, both the stored
                // instance and the update flag stay as they were. The other four criteria and
                // Value follow the same pattern.
                if (!this.m_oSeries.Equals(value))
                {
                    this.m_bUpdate = true;
                    this.m_oSeries = value;
                }
            }
        }

        /// <summary>
        /// Product Type for which this Limitation Value is Valid
        /// </summary>
        public Template ProductType
        {
            get { return this.m_oPType; }
            set 
            {
                if (!this.m_oPType.Equals(value))
                {
                    this.m_bUpdate = true;
                    this.m_oPType = value;
                }
            }
        }

        /// <summary>
        /// Shape for which this Limitation Value is Valid
        /// </summary>
        public Template Shape
        {
            get { return this.m_oShape; }
            set 
            {
                if (!this.m_oShape.Equals(value))
                {
                    this.m_bUpdate = true;
                    this.m_oShape = value;
                }
            }
        }

        /// <summary>
        /// BasePType for which this Limitation Value is Valid
        /// </summary>
        public Template BaseProductType
        {
            get { return this.m_oBasePType; }
            set 
            {
                if (!this.m_oBasePType.Equals(value))
                {
                    this.m_bUpdate = true;
                    this.m_oBasePType = value;
                }
            }
        }

        /// <summary>
        /// Product Configuration for which this Limitation Value is Valid
        /// </summary>
        public Template ProductConfiguration
        {
            get { return this.m_oPConfig; }
            set 
            {
                if (!this.m_oPConfig.Equals(value))
                {
                    this.m_bUpdate = true;
                    this.m_oPConfig = value;
                }
            }
        }

        /// <summary>
        /// Limitation for which the Values belong
        /// </summary>
        public Limitation Limitation
        {
            // Unlike the criteria, assigning the Limitation or the ID never sets the update flag.
            get { return this.m_oLimitation; }
            set { this.m_oLimitation = value; }
        }

        /// <summary>
        /// Value of the limitation
        /// </summary>
        public string Value
        {
            get { return this.m_sValue; }
            set 
            {
                if (!this.m_sValue.Equals(value))
                {
                    this.m_bUpdate = true;
                    this.m_sValue = value;
                }
            }
        }

        /// <summary>
        /// Set to true by any effective change through the criteria or Value setters; within this
        /// class it goes back to false only when false is assigned here.
        /// </summary>
        public bool NeedsToBeUpdated
        {
            get { return this.m_bUpdate; }
            set { this.m_bUpdate = value; }
        }

        public LimitationValue Clone()
        {
            // The limitation is cloned first, and Limitation.Clone fills that copy's Values with
            // its own clones; the object returned here is a separate copy, not one of those
            // entries.
            return this.Clone(this.Limitation.Clone());
        }

        /// <summary>
        /// Clones the templates; the copy belongs to the given limitation, which is how
        /// Limitation.Clone copies its values.
        /// </summary>
        internal LimitationValue Clone(Limitation oLimitation)
        {
            // Object-initializer assignments run in the order written, so the criteria and Value
            // setters may set the update flag during copying; NeedsToBeUpdated is assigned last so
            // it overwrites that with the source's own flag.
            return new LimitationValue
            {
                BaseProductType = this.BaseProductType.Clone(),
                ID = this.ID,
                Limitation = oLimitation,
                ProductConfiguration = this.ProductConfiguration.Clone(),
                ProductType = this.ProductType.Clone(),
                Series = this.Series.Clone(),
                Shape = this.Shape.Clone(),
                Value = this.Value,
                NeedsToBeUpdated = this.NeedsToBeUpdated
            };
        }
    }

    public class LimitationValueList : BindingList<LimitationValue>
    {
        /// <summary>
        /// Each SubSet returns a new list holding the same LimitationValue instances, not copies,
        /// so edits made through a subset change the originals.
        /// </summary>
        public LimitationValueList SubSet(int LimitationID)
        {
            LimitationValueList lst = new LimitationValueList();
            foreach (LimitationValue val in this)
            {
                if (val.Limitation.ID == LimitationID)
                    lst.Add(val);
            }
            return lst;
        }

        public LimitationValueList SubSet(string LimitationName)
        {
            LimitationValueList lst = new LimitationValueList();
            foreach (LimitationValue val in this)
            {
                // The name comparison is ordinal and ignores case, so "Width" matches "WIDTH".
                if (val.Limitation.BackendName.Equals(LimitationName, StringComparison.OrdinalIgnoreCase))
                    lst.Add(val);
            }
            return lst;
        }

        public LimitationValueList SubSet(LimitationTypes Type)
        {
            LimitationValueList lst = new LimitationValueList();
            foreach (LimitationValue val in this)
            {
                if (val.Limitation.LimitationType == Type)
                    lst.Add(val);
            }
            return lst;
        }

        /// <summary>
        /// Returns the first value whose five criteria all equal the arguments under
        /// Template.Equals, or null. The limitation itself is not compared, so values from
        /// different limitations can match.
        /// </summary>
        public LimitationValue FirstMatchExact(Template Series,
                                               Template PType,
                                               Template Shape,
                                               Template BasePType,
                                               Template PConf)
        {
            foreach (LimitationValue val in this)
            {
                if (val.Series.Equals(Series) &&
                    val.ProductType.Equals(PType) &&
                    val.Shape.Equals(Shape) &&
                    val.ProductConfiguration.Equals(PConf) &&
                    val.BaseProductType.Equals(BasePType))
                {
                    return val;
                }
            }
            return null;
        }

        /// <summary>
        /// Returns the first value that belongs to the limitation with this ID, or null when none
        /// does.
        /// </summary>
        public LimitationValue FirstMatchLimitationID(int ID)
        {
            foreach (LimitationValue val in this)
            {
                if (val.Limitation.ID == ID)
                {
                    return val;
                }
            }
            return null;
        }

        public LimitationValueList Clone()
        {
            LimitationValueList lst = new LimitationValueList();
            foreach (LimitationValue val in this)
            {
                // Each value clones its own Limitation, so two values that share one limitation
                // end up with two separate limitation copies in the new list.
                lst.Add(val.Clone());
            }
            return lst;
        }
    }
}
