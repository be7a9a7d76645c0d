using System;
using System.Collections.Generic;
using System.Linq;
using System.Resources;
using TormeVex;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Pairs an enum value with display text so a ComboBox can bind through DisplayMember and
    /// ValueMember.
    /// </summary>
    public class EnumComboBox<TEnum>
    {
        public class EnumComboBoxDisplayNameComparer : IComparer<EnumComboBox<TEnum>>
        {
            /// <summary>
            /// Compares by display text with culture-aware string comparison, not by enum value.
            /// </summary>
            public int Compare(EnumComboBox<TEnum> EnumComboBox1, EnumComboBox<TEnum> EnumComboBox2)
            {
                if ((EnumComboBox1 != null) && (EnumComboBox2 != null))
                {
                    return EnumComboBox1.DisplayName.CompareTo(EnumComboBox2.DisplayName);
                }
                else
                {
                    // If either side is null the result is 1, whichever side it is.
                    return 1;
                }
            }
        }   // public class EnumComboBoxDisplayNameComparer

        #region Fields

        ///<summary>
        /// The name of the property to use in setting the DisplayField of a combobox.
        ///</summary>
        public const string DisplayMember = "DisplayName";

        ///<summary>
        /// The name of the property to use in setting the ValueField of a combobox.
        ///</summary>
        public const string ValueMember = "EnumValue";

        private readonly string m_sDisplayName;

        private readonly TEnum m_oEnumValue;

        #endregion

        #region Properties

        public string DisplayName
        {
            get { return m_sDisplayName; }
        }

        public TEnum EnumValue
        {
            get { return m_oEnumValue; }
        }
        #endregion

        #region Constructors

        public EnumComboBox(string sDisplayName, TEnum oEnumValue)
        {
            m_oEnumValue = oEnumValue;
            m_sDisplayName = sDisplayName;
        }

        /// <summary>
        /// CreateDataSourceFor passes its resourceManager here, so a null one throws as soon as any
        /// enum value is kept.
        /// </summary>
        public EnumComboBox(TEnum enumValue, ResourceManager resourceManager)
        {
            if (resourceManager == null)
            {
                throw new ArgumentNullException("resourceManager");
            }

            m_oEnumValue = enumValue;
            m_sDisplayName = EnumUIStaticLibrary.GetLocalizedName(enumValue, resourceManager);
        }
        #endregion

        /// <summary>
        /// Creates a document set to bind to ComboBox
        /// (which don't currently support binding to fields)
        /// Exceptionlist describes the enum vlaues to skip
        /// Sort indicates if elements should be sorted
        /// AddBlankValue initializes a blank EnumComboBox if one is not alredy
        /// located in the enum typing.
        /// </summary>
        /// <param name="exceptionList">List of Enum Items to skip</param>
        /// <param name="sort">True if Sort is required.</param>
        /// <param name="addBlankValue">True if display needs a blank enum.</param>
        /// <param name="resourceManager">Resource manager for localized enums, can be null.</param>
        /// <returns></returns>
        public static List<EnumComboBox<TEnum>> CreateDataSourceFor(List<TEnum> exceptionList, bool sort,
            bool addBlankValue, ResourceManager resourceManager)
        {
            // TEnum has no constraint, so the enum requirement is checked at run time.
            if (!typeof(TEnum).IsEnum)
            {
                throw new System.ApplicationException("The type passed in is not an enumeration type. You are only allowed to use enumeration types.");
            }

            if (exceptionList == null)
            {
                // A null exception list means that no values are skipped.
                exceptionList = new List<TEnum>();
            }

            List<EnumComboBox<TEnum>> viewOptions = new List<EnumComboBox<TEnum>>();
            // One entry a value: an enum's aliases share their value and would list it again.
            foreach (TEnum loopMode in Enum.GetValues(typeof(TEnum)).Cast<TEnum>().Distinct())
            {
                if (!exceptionList.Contains(loopMode))
                {
                    viewOptions.Add(new EnumComboBox<TEnum>(loopMode, resourceManager));
                }
            }

            if (addBlankValue)
            {
                // The blank entry uses underlying value -1 whether or not the enum defines it. Its
                // empty text makes it sort first when sort is true.
                viewOptions.Add(new EnumComboBox<TEnum>("", (TEnum)Enum.ToObject(typeof(TEnum), -1)));
            }

            if (sort)
            {
                // Sorting uses the localized text, so the order can differ between cultures.
                viewOptions.Sort(new EnumComboBoxDisplayNameComparer());
            }

            return viewOptions;
        }   // public static List<EnumComboBox<TEnum>> CreateDataSourceFor(List<TEnum> exceptionList, bool sort, bool addBlankValue, ResourceManager resourceManager)

        /// <summary>
        /// Display Name
        /// </summary>
        /// <returns></returns>
        public override String ToString()
        {
            return this.m_sDisplayName;
        }
    }
}
