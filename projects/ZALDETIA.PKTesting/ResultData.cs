namespace ZALDETIA.PKTesting
{
    /// <summary>
    /// One PK test result's bills of materials, each the zipped BOM XML: the one saved with the test
    /// and the ones the first and second PK versions produced.
    /// </summary>
    public class ResultData
    {
        public byte[] BomSavedResult { get; set; }

        public byte[] BomPKResult1 { get; set; }

        public byte[] BomPKResult2 { get; set; }
    }
}
