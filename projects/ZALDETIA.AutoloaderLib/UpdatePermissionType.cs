namespace ZALDETIA.AutoloaderLib
{
    /// <summary>
    /// Used to determine the type of support needed for client PC.
    /// </summary>
    public enum UpdatePermissionType:int {
        /// <summary>
        /// None is 0, the value an unset field holds.
        /// </summary>
        None = 0,
        DotNet = 1
    }
    
    public enum UnZipType : int {
        /// <summary>
        /// Invalid is 0, so an uninitialized value reads as Invalid rather than as one of the
        /// unpacking modes.
        /// </summary>
        Invalid = 0,
        UnZip = 1,
        UnZipUnBase64 = 2,
        UnZipUnBase64Chunk = 3,
        UnZipChunk = 4

    }
}
