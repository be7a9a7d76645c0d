using System;
using System.Xml;

namespace ZALDETIA.EDMLCore
{
  /// <summary>
  /// Identifies which kind of EDML element an object is.
  /// </summary>
  public enum EDMLElementTypes
  {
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

  /// <summary>Defines the shared properties and methods that any EDML object / element must implement.</summary>
  public interface IEDMLElement
  {
    #region Properties

    /// <summary>
    /// Gets the unique identifier for this Property.  Unique identifier is read only and
    /// set on object creation.
    /// </summary>
    Guid UniqueID { get; }

    /// <summary>
    /// Tells which kind of element this is without checking its concrete class.
    /// </summary>
    EDMLElementTypes EDMLElementType { get; }

    #endregion

    #region Methods

    /// <summary>Loads the XML attributes into the EDML object instance.</summary>
    void LoadFromEDML(XmlElement SourceNode);

    /// <summary>Generates the XML EDML elements based on the object values.</summary>
    XmlElement GenerateEDML(XmlDocument ParentDocument, XmlNode ParentNode);

    /// <summary>Validates the integrity of the object instance.</summary>
    bool IsElementValid(ref string ValidationErrorMessage);

    #endregion
  }
}
