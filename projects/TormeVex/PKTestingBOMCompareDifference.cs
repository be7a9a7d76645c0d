/*
 * Describes one difference a BOM compare found: its error type, where it lies (assembly, parent
 * assembly, part, instruction, property), the old and new values, and whether it is on common.
 */
using System;
using System.Collections.Generic;
namespace TormeVex
{
    public class PKTestingBOMCompareDifference
    {
        public string ErrorType { get; set; }
        public string AssemblyName { get; set; }
        public string PartName { get; set; }
        public string InstructionName { get; set; }
        public string PropertyName { get; set; }
        public string PreviousValue { get; set; }
        public string CurrentValue { get; set; }
        public string ParentAssemblyName { get; set; }
        public bool IsOnCommon { get; set; }

    }
}
