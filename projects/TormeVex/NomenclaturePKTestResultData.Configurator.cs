namespace TormeVex
{
    public partial class NomenclaturePKTestResultData
    {
        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }
    }
}
