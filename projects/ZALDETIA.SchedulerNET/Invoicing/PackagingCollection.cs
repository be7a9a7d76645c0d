using System.Collections.Generic;
using TormeVex;

namespace ZALDETIA.SchedulerNET.Invoicing
{
    /// <summary>A packaging an invoice may charge for: its name, unit of measure and unit price.</summary>
    public class PackagingForInvoicing
    {
        public string Name { get; set; } = string.Empty;
        public string UOM { get; set; } = string.Empty;
        public double Price { get; set; }

        public override string ToString()
        {
            return Name;
        }
    }

    /// <summary>The packagings of PackagingList.xml, beside the scheduler's assembly.</summary>
    public class PackagingCollection : List<PackagingForInvoicing>
    {
        public void LoadSerialization(string xml)
        {
            ModelData.FromXml(this, xml);
        }
    }

    /// <summary>A choice of a search filter and the status values it stands for.</summary>
    public class StatusSearch
    {
        public StatusSearch(string name)
        {
            Name = name;
        }

        public string Name { get; }
        public List<int> Status { get; } = new List<int>();

        public override string ToString()
        {
            return Name;
        }
    }
}
