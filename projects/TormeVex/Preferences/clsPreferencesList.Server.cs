using System;
using System.Collections.Generic;

namespace TormeVex.Preferences
{
    /// <summary>The members the server data access (RemoteDataAccessSQL) fills and reads.</summary>
    public partial class clsPreferencesList
    {
        public string GetSerialization()
        {
            return ModelData.ToXml(this);
        }

        public void LoadSerialization(string xml)
        {
            ModelData.FromXml(this, xml);
        }
    }
}
