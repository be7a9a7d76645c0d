/*
 * Declares a plain list type for presets and the preset itself, which holds an ID, a name and a
 * percent. ClientDiscountEffectiveDate copies the ID and percent when its PresetDiscount is
 * assigned.
 */
using System;
using System.Collections.Generic;

namespace TormeVex
{
    public class PresetDiscountList : List<PresetDiscount>
    {
        public PresetDiscountList() : base()
        {
        }
    }

    public class PresetDiscount
    {
        private Guid m_gPresetDiscountID;
        private string m_sPresetDiscountName;
        private float m_fDiscountPercent;

        /// <summary>
        /// Starts with an empty ID, a null name and a percent of 0.
        /// </summary>
        public PresetDiscount() : this(Guid.Empty)
        {
        }

        public PresetDiscount(Guid presetDiscountID)
        {
            m_gPresetDiscountID = presetDiscountID;
        }

        public Guid PresetDiscountID
        {
            get { return m_gPresetDiscountID; }
            set { m_gPresetDiscountID = value; }
        }

        public string PresetDiscountName
        {
            get { return m_sPresetDiscountName; }
            set { m_sPresetDiscountName = value; }
        }

        public float DiscountPercent
        {
            get { return m_fDiscountPercent; }
            set { m_fDiscountPercent = value; }
        }

    }
}
