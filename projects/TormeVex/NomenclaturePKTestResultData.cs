using System.Collections.Generic;
using System;
namespace TormeVex
{
    /// <summary>What a nomenclature PK test of a line produced.</summary>
    public partial class NomenclaturePKTestResultData
    {
        public List<string> Questions { get; set; } = new List<string>();
        public List<string> NomenclatureAnswers { get; set; } = new List<string>();
        public List<string> NomenclatureAnswerVersion { get; set; } = new List<string>();

    }
}
