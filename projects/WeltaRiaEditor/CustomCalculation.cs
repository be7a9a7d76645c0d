using System;
using System.Collections.Generic;

namespace WeltaRiaEditor
{
    /// <summary>
    /// This class represents a custom calculation.
    /// </summary>
    public class CustomCalculation : IComparable
    {
        #region Constants
        /// <summary>
        /// Upper limits on name lengths; nothing in this class enforces them.
        /// </summary>
        public const int MaxNameLength = 50;
        public const int MaxBackendNameLength = 50;
        #endregion

        #region Private variables
        private int m_iID;
        private string m_sName;
        private CustomCalculationVariables m_eVariable;
        private CustomCalculationDimensions m_eDimension;
        private RoundingDirectionsApplication m_ePreRoundingDirection;
        private RoundingDirectionsApplication m_ePostRoundingDirection;
        private double m_dPrePrecision;
        private double m_dPostPrecision;
        private string m_sBackendName;
        #endregion

        #region Properties
        /// <summary>
        /// Stores a unique ID to identify the custom calculation
        /// while in memory.
        /// </summary>
        public int ID
        {
            get { return m_iID; }
            set { m_iID = value; }
        }

        /// <summary>
        /// Stores the name of the custom calculation.
        /// </summary>
        public string Name
        {
            get { return m_sName; }
            set { m_sName = value; }
        }

        /// <summary>
        /// Indicates the variable used by this
        /// custom calculation.
        /// </summary>
        public CustomCalculationVariables Variable
        {
            get { return m_eVariable; }
            set { m_eVariable = value; }
        }

        /// <summary>
        /// Indicates the dimension used by this
        /// custom calculation.
        /// </summary>
        public CustomCalculationDimensions Dimension
        {
            get { return m_eDimension; }
            set { m_eDimension = value; }
        }

        /// <summary>
        /// Indicates the rounding direction applied to the
        /// value before the calculation is performed.
        /// </summary>
        public RoundingDirectionsApplication PreRoundingDirection
        {
            get { return m_ePreRoundingDirection; }
            set { m_ePreRoundingDirection = value; }
        }

        /// <summary>
        /// Indicates the rounding direction applied to the
        /// final value of the calculation.
        /// </summary>
        public RoundingDirectionsApplication PostRoundingDirection
        {
            get { return m_ePostRoundingDirection; }
            set { m_ePostRoundingDirection = value; }
        }

        /// <summary>
        /// Indicates the precision applied to the value
        /// before the calculation is performed.
        /// </summary>
        public double PreRoundingPrecision
        {
            get { return m_dPrePrecision; }
            set { m_dPrePrecision = value; }
        }

        /// <summary>
        /// Indicates the precision applied to the final
        /// value of the calculation.
        /// </summary>
        public double PostRoundingPrecision
        {
            get { return m_dPostPrecision; }
            set { m_dPostPrecision = value; }
        }

        /// <summary>
        /// Indicates the precision applied to the value
        /// before the calculation is performed.
        /// </summary>
        /// <remarks>
        /// This property is meant to be a helper property
        /// for data binding in the user interface to a textbox.
        /// A textbox cannot bind directly to a fractional number.
        /// </remarks>
        public string PreRoundingPrecisionStringValue
        {
            get
            {
                // Zero shows as an empty box rather than "0", so unset and zero cannot be told
                // apart in the text.
                if (m_dPrePrecision == 0)
                    return string.Empty;
                else
                    return m_dPrePrecision.ToString("R");
            }
        }

        /// <summary>
        /// Indicates the precision applied to the final
        /// value of the calculation.
        /// </summary>
        /// <remarks>
        /// This property is meant to be a helper property
        /// for data binding in the user interface to a textbox.
        /// A textbox cannot bind directly to a fractional number.
        /// </remarks>
        public string PostRoundingPrecisionStringValue
        {
            get
            {
                // Same rule as the pre-rounding text: zero gives an empty string.
                if (m_dPostPrecision == 0)
                    return string.Empty;
                else
                    return m_dPostPrecision.ToString("R");
            }
        }

        /// <summary>
        /// Stores the name of the custom calculation for the backend
        /// </summary>
        public string BackendName
        {
            get { return m_sBackendName; }
            set { m_sBackendName = value; }
        }
        #endregion

        /// <summary>
        /// Constructor.
        /// </summary>
        public CustomCalculation()
        {
            // Defaults mean "not configured": zero precision, no rounding, NotSet variable and
            // dimension, empty names.
            m_dPostPrecision = 0;
            m_dPrePrecision = 0;
            m_eDimension = CustomCalculationDimensions.NotSet;
            m_ePostRoundingDirection = RoundingDirectionsApplication.None;
            m_ePreRoundingDirection = RoundingDirectionsApplication.None;
            m_eVariable = CustomCalculationVariables.NotSet;
            m_iID = 0;
            m_sName = string.Empty;
            m_sBackendName = string.Empty;
        }

        /// <summary>
        /// Comparer for custom calculations. This will compare
        /// the name of a custom calculation against the other,
        /// which will facilitate sorting.
        /// </summary>
        public int CompareTo(Object obj)
        {
            int retVal = 0;
            CustomCalculation cc = (CustomCalculation)obj;
            if (cc != null)
                retVal = this.Name.CompareTo(cc.Name);
            return retVal;
        } // End method CompareTo

    } // End class CustomCalculation


    /// <summary>
    /// This class represents a strong-typed collection of custom calculations.
    /// </summary>
    public class CustomCalculationList : List<CustomCalculation>
    {
        /// <summary>
        /// Constructor.
        /// </summary>
        public CustomCalculationList() : base()
        {
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        public CustomCalculationList(int capacity) : base(capacity)
        {
        }

        /// <summary>
        /// Constructor.
        /// </summary>
        public CustomCalculationList(IEnumerable<CustomCalculation> collection) : base(collection)
        {
        }

        /// <summary>
        /// Finds the first CustomCalculation object in this collection with
        /// a matching ID, or null if one doesn't exist.
        /// </summary>
        public CustomCalculation FindByID(int CustomCalculationID)
        {
            // Linear scan; with duplicate IDs only the first in list order is returned.
            foreach (CustomCalculation cc in this)
            {
                if (cc.ID == CustomCalculationID)
                {
                    return cc;
                }
            }

            return null;
        }

        /// <summary>
        /// Finds the first CustomCalculation object in this collection with
        /// a matching name, or null if one doesn't exist.
        /// </summary>
        public CustomCalculation FindByName(string Name)
        {
            foreach (CustomCalculation cc in this)
            {
                // Case-sensitive exact match; an entry whose Name is null throws here.
                if (cc.Name.Equals(Name))
                {
                    return cc;
                }
            }

            return null;
        }

    } // End class CustomCalculationList
}
