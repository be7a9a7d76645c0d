namespace WeltaRia
{
    /// <summary>
    /// What an update of a line item master to the latest PK takes to the configurator and brings
    /// back: the master, the changes and the test results, each as its serialization.
    /// </summary>
    public class UpdateProductKnowledgeParams
    {
        public string SerializedLineItemMaster { get; set; }
        public string ChangesXML { get; set; }
        public bool IgnoreChangedPKData { get; set; }
        public bool RunNomenclaturePKTest { get; set; }
        public bool ForCopy { get; set; }
        public bool CalculateQASnapshot { get; set; }
        public string InputQASnapshotSerialized { get; set; }
        public bool AnswerUnansweredQuestions { get; set; }
        public string SerializedNomenclaturePKTestData { get; set; }
        public string OutputQASnapshotSerialized { get; set; }
        public System.Collections.Generic.HashSet<TormeVex.PKTestingQAError> OutputQADifferences { get; set; }

        /// <summary>The differences as text, so that they come back with the rest from a configurator in its own AppDomain (the PK test harness reads them).</summary>
        public string OutputQADifferencesSerialized
        {
            get { return OutputQADifferences == null ? null : TormeVex.ModelData.ToXml(new System.Collections.Generic.List<TormeVex.PKTestingQAError>(OutputQADifferences)); }
            set
            {
                var differences = new System.Collections.Generic.List<TormeVex.PKTestingQAError>();
                TormeVex.ModelData.FromXml(differences, value);
                OutputQADifferences = string.IsNullOrEmpty(value) ? null : new System.Collections.Generic.HashSet<TormeVex.PKTestingQAError>(differences);
            }
        }
        public string SerializedConformanceRuleResults { get; set; }

        public UpdateProductKnowledgeParams()
        {
        }

        public UpdateProductKnowledgeParams(TormeVex.Quotation.clsLineItemMaster lineItemMaster, string changesXML,
            bool ignoreChangedPKData, bool runNomenclaturePKTest = false, bool forCopy = false, bool calculateQASnapshot = false,
            string inputQASnapshotSerialized = null, bool answerUnansweredQuestions = false)
        {
            SerializedLineItemMaster = lineItemMaster.GetSerialization();
            ChangesXML = changesXML;
            IgnoreChangedPKData = ignoreChangedPKData;
            RunNomenclaturePKTest = runNomenclaturePKTest;
            ForCopy = forCopy;
            CalculateQASnapshot = calculateQASnapshot;
            InputQASnapshotSerialized = inputQASnapshotSerialized;
            AnswerUnansweredQuestions = answerUnansweredQuestions;
        }

        public string GetSerialization()
        {
            return TormeVex.ConfiguratorParameterSerialization.ToXml(this);
        }

        public void LoadSerialization(string serialization)
        {
            TormeVex.ConfiguratorParameterSerialization.FromXml(this, serialization);
        }
    }
}
