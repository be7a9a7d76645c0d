using System;
using System.Xml;

namespace ZALDETIA.EDMLCore
{
    /// <summary>
    /// All EDML Element Types.
    /// </summary>
    public enum EDMLElementTypes
    {
        /// <summary>
        /// NotSpecified comes first, so it is the default value (0) of this enum.
        /// </summary>
        NotSpecified,
        Property,
        Value,
        Mutator,
        Component,
        Point,
        Model,
        FormulaVariable,
        Scene,
        ConnectionPoint
    }
    
    /// <summary>
    /// The interface defining base EDML Element functionality.
    /// </summary>
    public interface IEDMLElement
    {
        /// <summary>
        /// This method is used to load object from EDML.
        /// </summary>
        /// <param name="SourceNode">EDML source node.</param>
        void LoadFromEDML(XmlElement SourceNode);

        /// <summary>
        /// This method is used to generate EDML.
        /// </summary>
        /// <param name="ParentDocument">Parent document.</param>
        /// <param name="ParentNode">Parent node.</param>
        /// <returns>The generated EDML element.</returns>
        XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode);

        /// <summary>
        /// This method is used to determine that whether current element is valid.
        /// </summary>
        /// <param name="ValidationErrorMessage">Validation error message if any.</param>
        /// <returns>true if current element is valid otherwise false.</returns>
        bool IsElementValid(ref string ValidationErrorMessage);

        /// <summary>
        /// This property holds Unique ID, and is read-only.
        /// </summary>
        Guid UniqueID { get; }

        /// <summary>
        /// This property holds EDMLElementType, and is read-only.
        /// </summary>
        EDMLElementTypes EDMLElementType { get; }
    }
}
