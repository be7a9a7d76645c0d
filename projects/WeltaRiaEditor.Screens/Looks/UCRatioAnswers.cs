using System;
using System.Collections.Generic;
using System.ComponentModel;
using System.Globalization;
using System.Linq;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Looks Setup's ratio answers page (the editor's frmLooksSetup): the ratios of a configuration, each with its
    /// dimension answer and its values (typed as a list, "1, 2, 1"), added and saved through the data
    /// access (SaveRatios, UpdateRatios); a new one takes the next answer order. Written from the
    /// form's calls. A new ratio raises OnRatioCountChanged.
    /// </summary>
    public class UCRatioAnswers : UCLookSetupBase
    {
        public delegate void RatioCountChangedEventHandler();

        public event RatioCountChangedEventHandler OnRatioCountChanged;

        /// <summary>A ratio, its answer and its values as one row of the page.</summary>
        public class RatioAnswer
        {
            [TypeConverter(typeof(ExpandableObjectConverter))]
            public Ratios Ratio { get; set; }

            [TypeConverter(typeof(ExpandableObjectConverter))]
            public DimensionAnswers Answer { get; set; }

            public string Values { get; set; }

            public override string ToString() => Ratio.Name;
        }

        public UCRatioAnswers(EditorAppObject AO) : base(AO, "ratio answer", "", false) { }

        protected override IEnumerable<object> GetItems(RatioConfiguration configuration)
        {
            return m_AO.DataAccess.GetAllRatios(configuration).Select(r => new RatioAnswer
            {
                Ratio = r,
                Answer = m_AO.DataAccess.GetDimensionAnswersByRatioID(r.RatioID) ?? new DimensionAnswers(),
                Values = string.Join(", ", m_AO.DataAccess.GetRatioValuesByRatioID(r.RatioID).Select(v => v.Value.ToString(CultureInfo.InvariantCulture)))
            });
        }

        protected override object NewItem(RatioConfiguration configuration)
        {
            return new RatioAnswer
            {
                Ratio = new Ratios { Name = "New Ratio", RatioConfiguration = (int)configuration },
                Answer = new DimensionAnswers { AnswerID = Guid.NewGuid(), DisplayName = "New Ratio", Visible = 1, AnswerOrder = m_AO.DataAccess.GetMaxAnswerOrderUseOrder(configuration) },
                Values = ""
            };
        }

        protected override int IdOf(object item) => ((RatioAnswer)item).Ratio.RatioID;

        protected override void Save(object item, List<object> links)
        {
            var row = (RatioAnswer)item;
            var values = (row.Values ?? "").Split(new[] { ',' }, StringSplitOptions.RemoveEmptyEntries)
                .Select((v, i) => new RatioValues { Value = decimal.Parse(v.Trim(), CultureInfo.InvariantCulture), Order = i + 1 }).ToList();
            if (row.Ratio.RatioID == 0)
                m_AO.DataAccess.SaveRatios(row.Ratio, values, row.Answer);
            else
                m_AO.DataAccess.UpdateRatios(row.Ratio, values, row.Answer);
        }

        protected override void CountChanged() => OnRatioCountChanged?.Invoke();
    }
}
