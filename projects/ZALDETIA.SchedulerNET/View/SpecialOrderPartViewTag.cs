/*
 * Special order part tag that adds an item ID, a quote line item ID and a purchase order status to
 * the base ViewTag XML.
 */
using System;
using System.Xml;
using TormeVex.Purchasing;

namespace ZALDETIA.View
{
  public class SpecialOrderPartViewTag : ViewTag
  {
     private Guid m_LineItemID;
    private string m_ItemId;

    public SpecialOrderPartViewTag()
    {
    }

    /// <summary>
    /// Special Order Part Number
    /// </summary>
    public string ItemId
    {
      get { return m_ItemId; }
      set { m_ItemId = value; }
    }

    /// <summary>
    /// LineItemID of the Quote
    /// </summary>
    public Guid LineItemID
    {
      get { return m_LineItemID; }
      set { m_LineItemID = value; }
    }

    private PurchaseOrderStatus e_Status;
    public PurchaseOrderStatus Status
    {
      get { return e_Status; }
      set { e_Status = value; }
    }

    /// <summary>
    /// A null ItemId is written as an empty element, so after a reload it comes back as an empty
    /// string rather than null. Status is stored as its integer value, so renumbering
    /// PurchaseOrderStatus changes what old XML means.
    /// </summary>
    public override void  GetChildSerialization(XmlWriter writer)
    {
      writer.WriteStartElement("ItemId");
      if (m_ItemId != null)
      {
        writer.WriteString(m_ItemId.ToString());
      }
      else
      {
        writer.WriteString(string.Empty);
      }
      writer.WriteEndElement();

      writer.WriteStartElement("LineItemID");
      writer.WriteString(m_LineItemID.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("Status");
      writer.WriteString(((int)e_Status).ToString());
      writer.WriteEndElement();
    }

    /// <summary>
    /// Reads the three elements in order. A missing element or unparsable text throws and is
    /// swallowed, leaving the fields read before it updated and the later ones unchanged. Status
    /// text 3 becomes (PurchaseOrderStatus)3.
    /// </summary>
    public override void LoadChildSerialization(XmlNode Node)
    {
      try
      {
        XmlNode value = Node.SelectSingleNode("ItemId");
        this.m_ItemId = value.InnerText;

        value = Node.SelectSingleNode("LineItemID");
        this.LineItemID = new Guid(value.InnerText);

        value = Node.SelectSingleNode("Status");
        this.Status = (PurchaseOrderStatus)Convert.ToInt16(value.InnerText);

      }
      catch
      {
      }
    }

    public override string getType()
    {
      return this.GetType().ToString();
    }
  }
}
