/*
 * Work order tag that adds the work order number and an optional embedded work order to the base
 * ViewTag XML.
 */
using System;
using System.Xml;

namespace ZALDETIA.View
{
  public class WorkOrderViewTag : ViewTag
  {
    #region Public Methods

    /// <summary>
    /// The work order's own XML is written raw inside a WorkOrder wrapper. The loader reads the
    /// wrapper's InnerXml, which is that same text.
    /// </summary>
    public override void  GetChildSerialization(XmlWriter writer)
    {
      writer.WriteStartElement("WorkOrderNumber");
      writer.WriteString(this.m_WorkOrderNumber.ToString());
      writer.WriteEndElement();

      if (this.m_oWorkOrder != null)
      {
        writer.WriteStartElement("WorkOrder");
        writer.WriteRaw(this.m_oWorkOrder.GetSerialization());
        writer.WriteEndElement();
      }
    }

    /// <summary>
    /// A missing WorkOrder element leaves the existing work order reference untouched rather than
    /// clearing it. A missing WorkOrderNumber throws, the exception is swallowed, and the work
    /// order is not read.
    /// </summary>
    public override void LoadChildSerialization(XmlNode Node)
    {
      try
      {
        XmlNode value = Node.SelectSingleNode("WorkOrderNumber");
        this.m_WorkOrderNumber = value.InnerText;

        value = Node.SelectSingleNode("WorkOrder");

        if (value != null)
        {
          m_oWorkOrder = new CommonLibrary.Scheduling.WorkOrder();
          m_oWorkOrder.LoadSerialization(value.InnerXml);
        }
      }
      catch
      {
      }
    }
    #endregion //Public Methods

    #region Fields
    string m_WorkOrderNumber = String.Empty;

    TormeVex.Scheduling.WorkOrder m_oWorkOrder;
    #endregion //Fields

    #region Private Methods

    public WorkOrderViewTag()
    {
      m_oWorkOrder = null;
    }

    #endregion //Private Methods

    #region Public Properties
    public string WorkOrderNumber
    {
      get { return m_WorkOrderNumber; }
      set { m_WorkOrderNumber = value; }
    }

    public TormeVex.Scheduling.WorkOrder WorkOrder
    {
      get { return m_oWorkOrder; }
      set { m_oWorkOrder = value; }
    }
    #endregion //Public Properties

    #region Private Methods

    public override string getType()
    {
      return this.GetType().ToString();
    }

    #endregion //Private Methods
  }
}
