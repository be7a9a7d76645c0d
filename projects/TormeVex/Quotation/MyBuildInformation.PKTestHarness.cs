namespace TormeVex.Quotation
{
    /// <summary>The my-build member WeltaRia.PKTestHarness's FormMyBuild reads.</summary>
    public partial class MyBuildInformation
    {
        /// <summary>The my-build line data in its text form; MyBuildDataNative holds it zipped, as the suite keeps its other stored texts (ExtraDataNative, UnitConfigurationNative); null when there is none.</summary>
        public string MyBuildData
        {
            get { return MyBuildDataNative == null ? null : Zip.UnZipData(MyBuildDataNative); }
            set { MyBuildDataNative = string.IsNullOrEmpty(value) ? null : Zip.ZipData(value); }
        }
    }
}
