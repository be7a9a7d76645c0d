/*
 * Assembly-to-schedule tag holding a quote ID, schedule ID, backorder flag and a list of assembly
 * instructions. Of these, only the instruction list is added to the base ViewTag XML, so the other
 * three exist only in memory.
 */
using System.Xml;
using TormeVex.Scheduling;

namespace ZALDETIA.View
{
  public class AssemblyToScheduleViewTag : ViewTag
  {
    private string	m_sQuoteID = "";

    private AssemblyInstructionList m_AssemblyInstructions;
    private int m_iScheduleID;
    private bool m_bBackordered;

    public AssemblyToScheduleViewTag()
    {
      m_AssemblyInstructions = new AssemblyInstructionList();
    }

    public string QuoteID
    {
      get { return m_sQuoteID; }
      set { m_sQuoteID = value; }
    }

    public int ScheduleID
    {
      get { return m_iScheduleID; }
      set { m_iScheduleID = value; }
    }

    public AssemblyInstructionList AssemblyInstructions
    {
      get { return m_AssemblyInstructions; }
      set { m_AssemblyInstructions = value; }
    }
    
    public bool Backordered
    {
      get { return m_bBackordered; }
      set { m_bBackordered = value; }
    }

    public override void GetChildSerialization(XmlWriter writer)
    {
      // The list's XML is written raw, directly inside the tag element, with no wrapper of its
      // own.
      if (m_AssemblyInstructions != null)
      {
        writer.WriteRaw(m_AssemblyInstructions.GetSerialization());
      }
    }

    public override void LoadChildSerialization(XmlNode Node)
    {
      try
      {
        // A fresh list replaces the old one first, so a tag with no AssemblyInstructionList
        // element ends up with an empty list; the whole tag node is passed to the list's loader.
        m_AssemblyInstructions = new AssemblyInstructionList();
        if (Node.SelectSingleNode("AssemblyInstructionList") != null)
        {
          m_AssemblyInstructions.LoadSerialization(Node);
        }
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
