/*
 * Holds the results of global changes in Items, adds one result per call, and turns the whole list
 * into XML through ModelData.
 */
using System.Collections.Generic;

namespace TormeVex
{
    public partial class GlobalChangesResultInfoList
    {
        /// <summary>The results, one a change tried (or left untried) on the line.</summary>
        public List<GlobalChangesResultInfo> Items { get; set; } = new List<GlobalChangesResultInfo>();

        /// <summary>
        /// Counts Items, so it throws if Items has been set to null.
        /// </summary>
        public int Count
        {
            get { return Items.Count; }
        }

        public void AddGlobalChangeResult(string Name, string ReplacementValue, GlobalChangeResult Result, string Message, string ReplacementAnswerValue, bool TreatAsPreference)
        {
            // Copies each argument into a new result, with Result going to ResultCode.
            Items.Add(new GlobalChangesResultInfo
            {
                Name = Name,
                ReplacementValue = ReplacementValue,
                ResultCode = Result,
                Message = Message,
                ReplacementAnswerValue = ReplacementAnswerValue,
                TreatAsPreference = TreatAsPreference
            });
        }

        public string GetSerialization()
        {
            // LoadSerialization reads this XML back into a list.
            return ModelData.ToXml(this);
        }
    }
}
