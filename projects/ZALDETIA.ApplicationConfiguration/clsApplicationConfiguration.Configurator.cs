namespace ZALDETIA.ApplicationConfiguration
{
    /// <summary>The settings the window and door configurator (WeltaRia.Client) reads.</summary>
    public partial class clsApplicationConfiguration
    {
        /// <summary>The text a new line's comment/room field starts with, and the field's length.</summary>
        public string CommentDefaultValue { get; private set; } = "Not Assigned";
        public int CommentRoomFieldLength { get; private set; }
        /// <summary>The image drawn behind a unit's rendering.</summary>
        public string CustomRenderBackgroundImage { get; private set; } = string.Empty;
        /// <summary>The step between line numbers; the quote's numbering, which CallConfigurator and the session read, takes it.</summary>
        public int LineNumberSeed
        {
            get { return m_iLineNumberSeed; }
            private set { m_iLineNumberSeed = TormeVex.Quotation.clsQuotation.LineNumberSeed = value; }
        }
        private int m_iLineNumberSeed = TormeVex.Quotation.clsQuotation.LineNumberSeed;
        /// <summary>Whether a copied line's minor numbers stay unique on the quote.</summary>
        public bool UniqueMinorLineNumber { get; private set; }
        public bool TouchQuoteUsesRealCatalogs { get; private set; }
        /// <summary>Whether a vendor's PK is used for the vendor's own clients.</summary>
        public bool VendorPKUsesVendorClients { get; private set; }

        private void ProcessConfiguratorSetting(string Name, string sValue, bool bValue)
        {
            int iValue;
            switch (Name)
            {
                case "CommentDefaultValue": CommentDefaultValue = sValue; break;
                case "CommentRoomFieldLength": if (int.TryParse(sValue, out iValue)) CommentRoomFieldLength = iValue; break;
                case "CustomRenderBackgroundImage": CustomRenderBackgroundImage = sValue; break;
                case "LineNumberSeed": if (int.TryParse(sValue, out iValue)) LineNumberSeed = iValue; break;
                case "UniqueMinorLineNumber": UniqueMinorLineNumber = bValue; break;
                case "TouchQuoteUsesRealCatalogs": TouchQuoteUsesRealCatalogs = bValue; break;
                case "VendorPKUsesVendorClients": VendorPKUsesVendorClients = bValue; break;
                default: ProcessPKTestHarnessSetting(Name, sValue, bValue); break;
            }
        }

        /// <summary>Reads back the settings GetSerialization wrote (a configurator in another AppDomain).</summary>
        public void LoadSerialization(string serialization)
        {
            TormeVex.ConfiguratorParameterSerialization.FromXml(this, serialization);
        }
    }
}
