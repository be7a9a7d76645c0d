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
    public abstract class BOMObject : System.ICloneable
    {
        public string ID { get; set; } = "";
        public string Name { get; set; } = "";
        public int Order { get; set; }
        public AssignedStates AssignedStatus { get; set; }
        /// <summary>Taken from a template the base unit inherits from rather than assigned to it.</summary>
        public bool Inherited { get; set; }
        /// <summary>What a screen keeps with the item (the grid view: its rule comments by category).</summary>
        public object UserData { get; set; }

        /// <summary>A copy of the item's own values; its assigned items and user data are not copied, as BaseUnit's Clone.</summary>
        public virtual object Clone()
        {
            BOMObject copy = (BOMObject)MemberwiseClone();
            copy.UserData = null;
            return copy;
        }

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
        public InstructionList AssignedInstructions { get; set; } = new InstructionList();
        public PartList AssignedParts { get; set; } = new PartList();
        public RoutingCodeList AssignedRoutingCodes { get; set; } = new RoutingCodeList();

        public override object Clone()
        {
            Assembly copy = (Assembly)base.Clone();
            copy.AssignedInstructions = new InstructionList();
            copy.AssignedParts = new PartList();
            copy.AssignedRoutingCodes = new RoutingCodeList();
            return copy;
        }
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
        public InstructionList AssignedInstructions { get; set; } = new InstructionList();

        public override object Clone()
        {
            Part copy = (Part)base.Clone();
            copy.AssignedInstructions = new InstructionList();
            return copy;
        }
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
