/*
 * Holds saved master schedule views and converts them to and from XML. MasterScheduleViewList
 * writes a masterscheduleviewlist root with a Version attribute and its own properties, then a
 * masterscheduleviews wrapper holding one masterscheduleview element per entry. Loading selects
 * those elements and hands each one's XML to a new MasterScheduleView. Each view writes its
 * properties through the BaseSerialization reflection helpers and then appends its IView's XML as
 * the final child, which its loader uses to pick the concrete view type. HaveParentMasterSchedule
 * searches the parent schedule IDs of every entry.
 */
using System;
using System.Xml;
using System.Collections.Generic;
using System.Reflection;
using System.Text;
using TormeVex;
using ZALDETIA.SchedulerNET;

namespace ZALDETIA.View
{
  public class MasterScheduleView : BaseSerialization
  {
    #region Fields
    private int m_gScheduleID;
    private List<int> m_ParentMasterScheduleID;
    private int m_gDefaultViewID;
    private int m_ItemCount;
    private IView m_IView;
    #endregion Fields

    #region Serialization

    /// <summary>

    /// This method is called when deserialization of the xml is done to handle custom property deserialization

    /// </summary>

    protected override void OnEventLoadSerialization( object Object, System.Type ClassName, string PropertyType, string PropertyName, SerializationType eSerializationType, string Value )
    {
      // Only legacy-format values get handling here: a property whose type is ScheduleTypes is
      // stored as integer text and set through reflection, so Value 2 becomes (ScheduleTypes)2.
      // Nothing is done here for any other case.
      if( eSerializationType == SerializationType.Legacy )
      {
        if (PropertyType == "ZALDETIA.SchedulerNET.ScheduleTypes")
        {
          ClassName.GetProperty(PropertyName).SetValue(Object, (ScheduleTypes)Convert.ToInt32(Value), null);
        }
      }
    }    

    /// <summary>
    /// Loads the properties through the base reflection loader first, and rebuilds the view from
    /// the masterscheduleview elements only if that reports success.
    /// </summary>
    public void LoadSerialization(string sXml)
    {
      PropertyInfo[] PropertyList = GetType().GetProperties();

      if (LoadSerialization(sXml, GetType(), this, PropertyList))
      {
        XmlDocument doc = new XmlDocument();
        XmlNode viewNode = null;
        XmlNodeList nodeList;
        doc.LoadXml(sXml);
        // The // path matches masterscheduleview elements at any depth, including the root element
        // this list passes in. Each match replaces IView, so the last one processed wins.
        nodeList = doc.SelectNodes("//masterscheduleview");

        for (int i = 0; i < nodeList.Count; i++)
        {
          viewNode = nodeList[i];

          try
          {
            // The view element is taken to be the last child because GetSerialization writes IView
            // after all properties; the suffix of its name selects the type.
            string nodeName = viewNode.LastChild.Name;
            IView newIView = null;

            // Suffix tests run in order. SpecialOrderPartView also ends with PartView, so the
            // PartView branch excludes it explicitly and lets it reach its own later branch; any
            // reordering must keep that separation.
            if (nodeName.EndsWith("AssemblyView"))
            {
              newIView = new AssemblyView();
            }
            else if(nodeName.EndsWith("PartView") && !nodeName.EndsWith("SpecialOrderPartView"))
            {
              newIView = new PartView();
            }
            else if (nodeName.EndsWith("WorkOrderView"))
            {
              newIView = new WorkOrderView();
            }
            else if (nodeName.EndsWith("SpecialOrderPartView"))
            {
              newIView = new SpecialOrderPartView();
            }
            else if (nodeName.EndsWith("ContainerView"))
            {
              newIView = new ContainerView();
            }
            else if (nodeName.EndsWith("PurchaseItemView"))
            {
              newIView = new PurchaseItemView();
            }
            else if (nodeName.EndsWith("LineItemView"))
            {
              newIView = new LineItemView();
            }
            else
            {
              // Names that match no suffix fall back to BaseView.
              newIView = new BaseView();
            }

            if (newIView != null)
            {
              // The new view parses the last child's outer XML, which is its own element.
              newIView.LoadSerialization(viewNode.LastChild.OuterXml);
            }

            // IView is assigned only after a successful load. If any step above throws, the
            // exception is swallowed and IView keeps its earlier value.
            this.IView = newIView;
          }
          catch
          {
          }
        }

        nodeList = null;
      }
    }

    /// <summary>
    /// Writes this view as a masterscheduleview element into a writer the caller owns, so this
    /// method neither flushes nor closes it.
    /// </summary>
    public void GetSerialization(XmlWriter oXmlTextWriter)
    {
      oXmlTextWriter.WriteStartElement("masterscheduleview");

      PropertyInfo[] PropertyList = GetType().GetProperties();

      // Serialize all objects that have an interface IBaseSerialization
      GetSerialization(oXmlTextWriter, GetType(), this, PropertyList);

      // IView must stay the last thing written, since LoadSerialization identifies the view type
      // from the last child element. When IView is null nothing is added, and the loader would
      // pick a type from whichever element came last.
      if (IView != null)
        oXmlTextWriter.WriteRaw(IView.GetSerialization());

      oXmlTextWriter.WriteEndElement();
    }
    #endregion Serialization

    /// <summary>
    /// ParentMasterScheduleID starts as an empty list, and HaveParentMasterSchedule iterates it
    /// without a null check.
    /// </summary>
    public MasterScheduleView()
    {
      m_gScheduleID = 0;
      m_ParentMasterScheduleID = new List<int>();
      m_ItemCount = 0;
      m_gDefaultViewID = 0;
    }
    
    #region Public Properties

    private SchedulerNET.ScheduleTypes m_ScheduleType;
    public SchedulerNET.ScheduleTypes ScheduleType
    {
      get { return m_ScheduleType; }
      set { m_ScheduleType = value; }
    }

    public IView IView
    {
      get { return m_IView; }
      set { m_IView = value; }
    }

    public int ItemCount
    {
      get { return m_ItemCount; }
      set { m_ItemCount = value; }
    }

    public int ScheduleID
    {
      get { return m_gScheduleID; }
      set { m_gScheduleID = value; }
    }

    public List<int> ParentMasterScheduleID
    {
      get { return m_ParentMasterScheduleID; }
      set { m_ParentMasterScheduleID = value; }
    }

    public int DefaultViewID
    {
      get { return m_gDefaultViewID; }
      set { m_gDefaultViewID = value; }
    }
    #endregion Public Properties
  }

  /// <summary>
  /// List of master schedule views with its own XML envelope around the views' elements.
  /// </summary>
  public class MasterScheduleViewList : List<MasterScheduleView>
  {
    #region Fields
    /// <summary>
    /// The serialization helper is created at the start of each load or save and cleared at the
    /// end, so no instance outlives a call.
    /// </summary>
    private BaseSerialization m_BaseSerialization = null;
    #endregion Fields

    #region Serialization

    /// <summary>
    /// Appends the views found in the XML to this list without clearing it, so loading twice adds
    /// the entries again.
    /// </summary>
    public void LoadSerialization(string sXML)
    {
      if (m_BaseSerialization == null)
      {
        m_BaseSerialization = new BaseSerialization();
      }

      PropertyInfo[] PropertyList = GetType().GetProperties();

      // Views are read only when the base property load reports success.
      if (m_BaseSerialization.LoadSerialization(sXML, GetType(), this, PropertyList))
      {
        XmlDocument doc = new XmlDocument();

        doc.LoadXml(sXML);
        // This path matches the layout GetSerialization writes: the root, the masterscheduleviews
        // wrapper, then one element per view.
        XmlNodeList viewListNodeList = doc.SelectNodes("//masterscheduleviewlist/masterscheduleviews/masterscheduleview");

        for (int i = 0; i < viewListNodeList.Count; i++)
        {
          XmlNode viewNode = viewListNodeList[i];

          MasterScheduleView newMasterScheduleView = new MasterScheduleView();

          newMasterScheduleView.LoadSerialization(viewNode.OuterXml);

          this.Add(newMasterScheduleView);
        }

        viewListNodeList = null;
      }

      m_BaseSerialization = null;
    }

    public string GetSerialization()
    {
      if (m_BaseSerialization == null)
      {
        m_BaseSerialization = new BaseSerialization();
      }
      StringBuilder oStringBuilder = new StringBuilder();
      XmlWriter oXmlTextWriter = XmlWriter.Create(oStringBuilder, CommonLibrary.XmlSettingHelper.GetSettings());

      oXmlTextWriter.WriteStartElement("masterscheduleviewlist");

      // The Version attribute comes from the helper's Version property.
      oXmlTextWriter.WriteAttributeString("Version", m_BaseSerialization.Version.ToString());

      PropertyInfo[] PropertyList = GetType().GetProperties();

      m_BaseSerialization.GetSerialization(oXmlTextWriter, GetType(), this, PropertyList);

      oXmlTextWriter.WriteStartElement("masterscheduleviews", null);

      foreach (MasterScheduleView oMasterScheduleView in this)
      {
        oMasterScheduleView.GetSerialization(oXmlTextWriter);
      }
        
      oXmlTextWriter.WriteEndElement();

      oXmlTextWriter.WriteEndElement();
      // Flush and Close make sure the StringBuilder holds the complete document before it is
      // returned.
      oXmlTextWriter.Flush();
      oXmlTextWriter.Close();

      m_BaseSerialization = null;

      return (oStringBuilder.ToString());
    }
    #endregion Serialization

    /// <summary>
    /// Returns true as soon as any view lists Value among its parent schedule IDs. For example,
    /// views with parents [3, 7] and [] give true for 7 and false for 5, and an empty list gives
    /// false.
    /// </summary>
    public bool HaveParentMasterSchedule(int Value)
    {
      for (int i = 0; i < this.Count; i++)
      {
        MasterScheduleView oMasterScheduleView = base[i];
        for (int j = 0; j < oMasterScheduleView.ParentMasterScheduleID.Count; j++)
        {
          if (oMasterScheduleView.ParentMasterScheduleID[j] == Value)
          {
            return true;
          }
        }
      }
      return false;
    }
  }
}
