namespace TormeVex
{
    public partial class MultilevelBom
    {
        /// <summary>The multi-level bills of a line item's BOM XML (the scheduler's reports break work orders into them): each line's common bills, then its windows' bills.</summary>
        public static MultilevelBomList GetMultilevelBillOfMaterials(string xml)
        {
            MultilevelBomList boms = new MultilevelBomList();
            foreach (MultilevelBomWrapper line in GetMultilevelBillOfMaterialsForLine(xml))
            {
                boms.AddRange(line.CommonAssemblies);
                foreach (MultilevelBomList window in line.WindowAssemblies)
                    boms.AddRange(window);
            }
            return boms;
        }
    }
}
