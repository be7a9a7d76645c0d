namespace ZALDETIA.Contacts
{
    /// <summary>The contact data the contact tabs share.</summary>
    public class clsContacts
    {
        /// <summary>The General tab's fields (ClientsStruct's Gen* members).</summary>
        public enum GeneralFieldName
        {
            Name,
            Phone,
            Address,
            City,
            State,
            Zip
        }
    }

    /// <summary>The contact fields a quote requires, as the General tab reports them.</summary>
    public enum RequiredDataFieldName
    {
        Name,
        Phone
    }
}

namespace ZALDETIA.CustomContactSearch
{
    /// <summary>What the contacts control asks a configured search plug-in for.</summary>
    public enum RequestType
    {
        InstallAt,
        InstallAtAdd,
        InstallAtEdit
    }

    /// <summary>The request to a search plug-in and its answer (CustomerInfo, OptionalSuccessFlag).</summary>
    public class CustomContactSearchParameters
    {
        public ZALDETIA.ApplicationObject.clsApplicationObject AppObject { get; set; }
        public TormeVex.Quotation.clsQuotation Quote { get; set; }
        public TormeVex.ClientsStruct CustomerInfo { get; set; }
        public bool InstallAtExists { get; set; }
        public RequestType Request { get; set; }
        public bool OptionalSuccessFlag { get; set; }
    }

    /// <summary>A contact search plug-in, loaded by the configured assembly and class names (CustomerSearchAssembly, CustomerSearchClass).</summary>
    public interface ICustomContactSearch
    {
        bool RequestServicesAvailable(CustomContactSearchParameters Parameters);
        void DoRequest(CustomContactSearchParameters Parameters);
    }
}
