/*
 * Shared enumerations for work order value requests, schema tables and filter operands, plus the
 * interface a sortable view column implements, including its XML save and load.
 */
using System;
using System.Xml;
using System.Collections;
using System.Collections.Generic;
using System.Windows.Forms;
using TormeVex.Scheduling;
using TormeVex;

namespace ZALDETIA.View
{
#region Start Delegates and Enumerations

	/// <summary>

	/// Work order values that can be requested

	/// </summary>

  public enum GetWorkOrderValueType
  {
    /// <summary>
    /// Numbering starts at 1, so the later members follow as 2 through 10, and no member has the
    /// value 0.
    /// </summary>
    LoadDate = 1,
    ShippingMethodID,
    DateCompleted,
    ShippingName,
    Location,
    ActualDateCompleted,
    RushOrder,
    SubLocation,
    CompletionBy,
    LoadBy
  }

  public enum BrabeRenTableAlteredV2Schema
  {
    Quotes,
    LineItems,
    LineItemMaster
  }

  /// <summary>
  /// Defines Filter Operands
  /// </summary>
  public enum FilterOperands
  {
    /// <summary>
    /// And is 0 and Or is 1.
    /// </summary>
    And,
    Or
  }

  #endregion //End Delegates and Enumerations


  #region Public Interfaces

	/// <summary>

	/// Sort column interface

	/// </summary>

  public interface ISortByViewColumn
  {
    int SortField{ get; }
    Type ColumnType{ get; }
    SortOrder SortOrder { get; }
    IComparer Comparer{ get; }

    string GetSerialization();
    string LoadSerialization(string sXML);
    string LoadSerialization(XmlNode Node);
  }
  #endregion //End Public Interfaces
}
