using System.Text;

namespace TormeVex
{
    public partial class ABTestCodeCollection
    {
        /// <summary>A new collection with copies of the codes.</summary>
        public ABTestCodeCollection Clone()
        {
            ABTestCodeCollection copy = new ABTestCodeCollection();
            foreach (ABTestCode code in this)
                copy.AddTestCode(code.Code, code.ActionCode, code.TestGroup, code.Reason);
            return copy;
        }

        /// <summary>Adds the codes this collection does not hold yet.</summary>
        public void Merge(ABTestCodeCollection codes)
        {
            if (codes == null)
                return;
            foreach (ABTestCode code in codes)
            {
                if (!HasTestCode(code.Code))
                    Add(code);
            }
        }

        /// <summary>Adds the codes of a collection in the form GetBinarySerialization writes.</summary>
        public void Merge(byte[] serializedCodes)
        {
            ABTestCodeCollection codes = new ABTestCodeCollection();
            codes.LoadBinarySerialization(serializedCodes);
            Merge(codes);
        }

        /// <summary>The codes as bytes, to cross an AppDomain.</summary>
        public byte[] GetBinarySerialization()
        {
            return Encoding.UTF8.GetBytes(ModelData.ToXml(this));
        }

        public void LoadBinarySerialization(byte[] serializedCodes)
        {
            if (serializedCodes != null && serializedCodes.Length > 0)
                ModelData.FromXml(this, Encoding.UTF8.GetString(serializedCodes));
        }
    }
}
