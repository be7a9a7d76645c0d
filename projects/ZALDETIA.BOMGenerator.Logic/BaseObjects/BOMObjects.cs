namespace ZALDETIA.BOMGenerator.Logic.BaseObjects
{
    /// <summary>The kinds of base unit (BOM_ShortDescriptionTypes) and of the selectors that show them.</summary>
    public enum BaseUnitTypes
    {
        NotSet,
        Window,
        Wrapping,
        Mull,
        SeriesTemplate,
        ProductTypeTemplate,
        ShapeTemplate,
        System,
        Unit,
        BaseWindowUnit = Window,
        BaseWrappingUnit = Wrapping,
        BaseMullUnit = Mull,
    }

    /// <summary>Whether an item is assigned to all the selected base units, to some, or to none.</summary>
    public enum AssignedStates
    {
        NotAssigned,
        PartialyAssigned,
        Assigned,
    }

    /// <summary>What the BOM objects share: the row's ID, name, order and assignment state.</summary>
    public abstract class BOMObject
    {
        public string ID { get; set; } = "";
        public string Name { get; set; } = "";
        public int Order { get; set; }
        public AssignedStates AssignedStatus { get; set; }
        /// <summary>Taken from a template the base unit inherits from rather than assigned to it.</summary>
        public bool Inherited { get; set; }

        public override string ToString()
        {
            return Name;
        }
    }

    /// <summary>An assembly of BOM_Assemblies, with its type and parent assembly.</summary>
    public class Assembly : BOMObject
    {
        public Other.AssemblyType AssemblyType { get; set; }
        public Assembly ParentAssembly { get; set; }
    }

    /// <summary>An instruction of BOM_Instructions: for assemblies, parts or both (its classification).</summary>
    public class Instruction : BOMObject
    {
        public string Clasification { get; set; } = "";
        public Other.InstructionType InstructionType { get; set; }
    }

    /// <summary>A part of BOM_Parts.</summary>
    public class Part : BOMObject
    {
        public string Description { get; set; } = "";
        public string UnitOfMeasure { get; set; } = "";
        public string LeadTime { get; set; } = "";
        public bool SpecialOrder { get; set; }
    }

    /// <summary>A routing code of BOM_RoutingCodes.</summary>
    public class RoutingCode : BOMObject
    {
        public string Code { get; set; } = "";

        public override string ToString()
        {
            return Code;
        }
    }
}
