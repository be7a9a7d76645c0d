namespace ZALDETIA.InventoryManager
{
    public interface IReportCreator
    {
        /// <summary>The report data of the groups (with their items) at the locations, written as XML to the file (ZALDETIA.InventoryManager's inventory reports).</summary>
        void GenerateInventoryReportXML(string XmlFile, System.Collections.Generic.List<InventoryItemGroup> Groups, System.Collections.Generic.List<Branch> Locations);
    }
}
