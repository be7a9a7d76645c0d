namespace TormeVex.Quotation
{
    /// <summary>The line item member WeltaRia.PKTestHarness's test harness reads and sets.</summary>
    public partial class clsLineItem
    {
        /// <summary>The extra data XML: ExtraDataNative holds it zipped, as ZALDETIA.RemoteDataAccessSQL's line load stores it; null when there is none.</summary>
        public string ExtraData
        {
            get { return ExtraDataNative == null ? null : Zip.UnZipData(ExtraDataNative); }
            set { ExtraDataNative = string.IsNullOrEmpty(value) ? null : Zip.ZipData(value); }
        }
    }
}
