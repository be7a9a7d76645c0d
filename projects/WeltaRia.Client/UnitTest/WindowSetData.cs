namespace WeltaRia
{
    /// <summary>
    /// One configuration a unit-test run or the QA matrix makes: a window set (its ID, name and
    /// number wide) or a quick code (its code and unit XML).
    /// </summary>
    public class WindowSetData
    {
        public int WSID { get; set; }

        public string Name { get; set; }

        public int NumberWide { get; set; }

        public bool IsQuickCode { get; set; }

        public string QuickCodeID { get; set; }

        public string UnitXML { get; set; }
    }
}
