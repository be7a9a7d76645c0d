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
