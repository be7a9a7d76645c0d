/*
 * Declares two internal enumerations for the script generator. ScriptComponentTypes names kinds of
 * script blocks, from subroutines to imports, and QuestionValueVariablePropertyType chooses
 * between a question and its answer.
 */
namespace WeltaRiaEditor.PKScriptGenerator
{
    using ZALDETIA.EDMLCore;
    using ZALDETIA.EDMLCore.Elements.Component;
    using ZALDETIA.EDMLCore.Elements.Component.RadiusComponent;
    using ZALDETIA.EDMLCore.Elements.ConnectionPoint;
    using ZALDETIA.EDMLCore.Elements.Mutator;
    using ZALDETIA.EDMLCore.Elements.Property;
    using ZALDETIA.EDMLCore.Elements.Scene;
    using ZALDETIA.EDMLCore.Elements.Value.FormulaVariable;
    using ZALDETIA.Interop64;
    using WeltaRiaEditor.PKScriptGenerator.WindowScriptGenerationStrategies;
    using EDMLLibraries.PK3.Enumerations.Conditions;
    using EDMLLibraries.PK3.Enumerations.Properties;
    using EDMLLibraries.PK3.FormulaVariable.Vector3D;
    using EDMLLibraries.PK3.Operators;
    using EDMLLibraries.PK3.Properties;
    using Helper;
    using ParaMaster.PKEngine;
    using System.Diagnostics.CodeAnalysis;
    using System.Drawing;
    using Microsoft.VisualBasic;

    internal enum ScriptComponentTypes
    {
        /// <summary>
        /// NotSet comes first, so it has value 0 and is what an unassigned ScriptComponentTypes
        /// field holds.
        /// </summary>
        NotSet,
        Subroutine,
        Function,
        Class,
        Region,
        Import
    }

    // Represents what portion of the question the value variable is accessing
    internal enum QuestionValueVariablePropertyType
    {
        Question,
        Answer
    }
}
