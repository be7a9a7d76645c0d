namespace WeltaRia.WebCommon
{
    public partial class SerializationWriter
    {
        /// <summary>The writer's bytes (the session's form of ReturnData).</summary>
        public byte[] ReturnData(bool CalledFromParent)
        {
            return ReturnData(this, CalledFromParent);
        }
    }
}
