using System.Globalization;
using TormeVex;

namespace WeltaRia.WebServicesCommon
{
    /// <summary>
    /// What a serialization of the model is for (saving, comparison hashing, stock-unit hashing),
    /// as WeltaRia.WindowClassLibrary's GetSerialization methods read it.
    /// </summary>
    public class PKSerializationParams
    {
        public bool ForHashCode { get; set; }
        public bool ForStockUnitHashing { get; set; }
        public ZensaVik StockUnitHashingMethod { get; set; } = ZensaVik.Full;
        public bool SkipMulls { get; set; }
        public bool ResolveADPStockUnitMatching { get; set; }

        /// <summary>A float as the serialization writes it: invariant culture, round-trip precision.</summary>
        public string FloatToString(float value)
        {
            return value.ToString("R", CultureInfo.InvariantCulture);
        }

        /// <summary>The questions to write: for a hash, those not excluded from it.</summary>
        public QuestionList GetQuestionsToSerialize(QuestionList questions)
        {
            QuestionList list = new QuestionList();
            list.AddRange(questions.FindAll(q => !ForHashCode || !q.ExcludeFromHash));
            return list;
        }

        public ZALDETIAArrayList3 GetQuestionsToSerialize(ZALDETIAArrayList3 questions)
        {
            ZALDETIAArrayList3 list = new ZALDETIAArrayList3();
            foreach (Question q in questions)
                if (!ForHashCode || !q.ExcludeFromHash)
                    list.Add(q);
            return list;
        }

        /// <summary>The dimensions to write: for a hash, those not excluded from it.</summary>
        public DimensionList GetDimensionsToSerialize(DimensionList dimensions)
        {
            DimensionList list = new DimensionList();
            list.AddRange(dimensions.FindAll(d => !ForHashCode || !d.ExcludeFromHash));
            return list;
        }

        public ZALDETIAArrayList3 GetDimensionsToSerialize(ZALDETIAArrayList3 dimensions)
        {
            return GetQuestionsToSerialize(dimensions);
        }
    }

    /// <summary>
    /// How stock units are matched by hash: by the full configuration (what a save writes: WeltaRia.Client's configurator saves
    /// with the default, and WeltaRia.LineItemOptions reads its windowgroupings), not at all, or by the shop's key.
    /// </summary>
    public enum ZensaVik
    {
        Full,
        Off,
        Shop
    }
}
