// Stand-in for the quoting program's list of dimensions (not rebuilt).
using System.Collections.Generic;

namespace WeltaRia
{
    [System.Serializable]
    public partial class DimensionList : List<Dimension>
    {
        /// <summary>The dimension with this back-end name in any case (as QuestionList finds a question), or null.</summary>
        public Dimension this[string BackendName]
        {
            get { return Find(dimension => string.Equals(dimension.BackendName, BackendName, System.StringComparison.OrdinalIgnoreCase)); }
        }

        /// <summary>Adds the dimensions of other that this list does not hold (by ID).</summary>
        public void Merge(DimensionList other)
        {
            if (other == null)
            {
                return;
            }
            foreach (Dimension dimension in other)
            {
                if (!Exists(d => d.DimensionID == dimension.DimensionID))
                {
                    Add(dimension);
                }
            }
        }

        /// <summary>The first dimension of the kind; null when none is.</summary>
        public Dimension FindByType(MeasurementTypes type)
        {
            return Find(d => d.MeasurementKind == type);
        }

        public Dimension this[System.Guid id]
        {
            get { return Find(d => d.DimensionID == id); }
        }

        /// <summary>The value of the dimension of that name; 0 when there is none.</summary>
        public float GetDimensionValue(string BackendName)
        {
            Dimension dimension = this[BackendName];
            return dimension == null ? 0f : dimension.Value;
        }

        /// <summary>The value of the dimension of that name; DefaultValue when there is none.</summary>
        public float GetDimensionValue(string BackendName, double DefaultValue)
        {
            Dimension dimension = this[BackendName];
            return dimension == null ? (float)DefaultValue : dimension.Value;
        }

        /// <summary>Sets the value of the dimension of that name, when there is one.</summary>
        public void SetDimensionValue(string BackendName, float Value)
        {
            Dimension dimension = this[BackendName];
            if (dimension != null)
                dimension.Value = Value;
        }
    }
}
