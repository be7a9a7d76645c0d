/*
 * Assembly tag that adds its BomAssemblyTypes value to the base ViewTag XML as an AssemblyType
 * element.
 */
using System;
using System.Xml;
using TormeVex;

namespace ZALDETIA.View
{
  public class AssemblyViewTag : ViewTag
  {
    public AssemblyViewTag()
    {

    }

    private BomAssemblyTypes m_eType;
    public BomAssemblyTypes AssemblyType
    {
      get { return m_eType; }
      set { m_eType = value; }
    }

    public override void GetChildSerialization(XmlWriter writer)
    {
      writer.WriteStartElement("AssemblyType");
      writer.WriteString(m_eType.ToString());
      writer.WriteEndElement();
    }

    public override void LoadChildSerialization(XmlNode Node)
    {
      try
      {
        XmlNode value = Node.SelectSingleNode("AssemblyType");
        // The enum is stored by member name and parsed case-sensitively, so renaming a member
        // breaks old XML. A missing or unknown value throws, the exception is swallowed, and the
        // type is left unchanged.
        this.m_eType = (BomAssemblyTypes)Enum.Parse(typeof(BomAssemblyTypes), value.InnerText);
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
