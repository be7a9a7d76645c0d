/*
 * Base class for tags carried by view entries, holding work order, sequence, date, shift, hold and
 * status fields and converting them to and from XML. GetSerialization writes an element named
 * after the runtime type, one child element per serialized field in a fixed order, then the
 * optional Component, then whatever the subclass writes in GetChildSerialization.
 * LoadSerialization reads the same elements back and finally calls LoadChildSerialization, so
 * subclasses extend both sides as a pair. Several properties are held only in memory and are not
 * part of this XML.
 */
using TormeVex;
using System;
using System.Text;
using System.Xml;
using System.Globalization;

namespace ZALDETIA.View
{
  public class ViewTag : IViewTag
  {
    #region Public Methods

    /// <summary>
    /// Hook for subclasses to append their own elements inside the tag element. It runs after the
    /// base fields and Component are written and before the element is closed; the base version
    /// writes nothing.
    /// </summary>
    public virtual void GetChildSerialization(XmlWriter writer)
    {

    }

    /// <summary>
    /// Counterpart hook called at the end of LoadSerialization with the tag node itself, so
    /// subclasses select their children relative to it. It is skipped when any base field fails to
    /// load.
    /// </summary>
    public virtual void LoadChildSerialization(XmlNode rootNode)
    {

    }

    /// <summary>
    /// Returns the full name of the runtime type, which becomes the root element name; a
    /// WorkOrderViewTag instance, for example, yields ZALDETIA.View.WorkOrderViewTag.
    /// </summary>
    public virtual string getType()
    {
      return GetType().ToString();
    }

    #region Serialization

    /// <summary>
    /// Builds the tag's XML into a StringBuilder and returns it as text. The element order here
    /// must match the reads in LoadSerialization.
    /// </summary>
    public String GetSerialization()
    {
      StringBuilder sb = new StringBuilder();
      XmlWriter writer = XmlWriter.Create(sb, TormeVex.XmlSettingHelper.GetSettings());
      // Dates are written with the invariant culture, so the text does not depend on the machine's
      // regional settings. That default format has no fractional seconds, so milliseconds are lost
      // on a round trip.
      IFormatProvider culture = CultureInfo.InvariantCulture;

      // The loader does not check this element name, so renaming a subclass changes the XML but
      // not how the fields are read.
      writer.WriteStartElement(this.getType());

      writer.WriteStartElement("WorkOrderID");
      writer.WriteString(m_iWorkOrderID.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("ID");
      writer.WriteString(m_gID.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("SequenceID");
      writer.WriteString(m_iSequenceID.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("StartDate");
      writer.WriteString(m_dtStartDate.ToString(culture));
      writer.WriteEndElement();

      writer.WriteStartElement("LastUpdated");
      writer.WriteString(m_dtLastUpdated.ToString(culture));
      writer.WriteEndElement();

      writer.WriteStartElement("PaperworkDate");
      writer.WriteString(m_dtPaperworkDate.ToString(culture));
      writer.WriteEndElement();

      writer.WriteStartElement("MachineDate");
      writer.WriteString(m_dtMachineDate.ToString(culture));
      writer.WriteEndElement();

      writer.WriteStartElement("LabelDate");
      writer.WriteString(m_dtLabelDate.ToString(culture));
      writer.WriteEndElement();

      writer.WriteStartElement("ShiftID");
      writer.WriteString(m_iShiftID.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("SortOrder");
      writer.WriteString(m_nSortOrder.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("CreditHold");
      writer.WriteString(m_bCreditHold.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("Hold");
      writer.WriteString(m_bHold.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("CommentHold");
      writer.WriteString(m_sCommentHold.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("Rework");
      writer.WriteString(m_bRework.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("BehindSchedule");
      writer.WriteString(m_bBehindSchedule.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("SchedulingConflict");
      writer.WriteString(m_bSchedulingConflict.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("WillMissCompletionDate");
      writer.WriteString(m_bWillMissCompletionDate.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("PKUpdateRequired");
      writer.WriteString(m_bPKUpdateRequired.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("RushOrder");
      writer.WriteString(m_bRushOrder.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("Checked");
      writer.WriteString(m_bChecked.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("StartDateAutoOverRide");
      writer.WriteString(m_bStartDateAutoOverRide.ToString());
      writer.WriteEndElement();

      writer.WriteStartElement("QuoteHeaderXML");
      writer.WriteString(m_sQuoteHeaderXML);
      writer.WriteEndElement();

      // Component is written only when present, wrapped in its own element; LoadSerialization
      // builds a new Component only when that element exists.
      if (m_oComponent != null)
      {
        writer.WriteStartElement("Component");
        writer.WriteRaw(m_oComponent.GetSerialization());
        writer.WriteEndElement();
      }

      // Subclass elements go last, inside the same root element.
      this.GetChildSerialization(writer);

      writer.WriteEndElement();
      // Flush and Close push all buffered output into the StringBuilder before it is read.
      writer.Flush();
      writer.Close();

      return sb.ToString();
    }

    /// <summary>
    /// Fills this tag from a node in the layout GetSerialization writes. Returns an empty string on
    /// success, or the exception text on failure instead of throwing.
    /// </summary>
    public String LoadSerialization(XmlNode Node)
    {
      try
      {
        XmlNode value;
        IFormatProvider culture = CultureInfo.InvariantCulture;

        // A CultureInfo attribute, when present, names the culture used to parse dates. Otherwise
        // the invariant culture matches what GetSerialization writes, and that method adds no such
        // attribute.
        if (Node.Attributes != null)
        {
          value = Node.Attributes.GetNamedItem("CultureInfo");

          if (value != null)
          {
            culture = new CultureInfo(value.Value, true);
          }
        }

        // Every base element is required. A missing one makes SelectSingleNode return null and the
        // InnerText access throw; the catch then returns the message, with the fields read so far
        // already changed and the rest left as they were.
        value = Node.SelectSingleNode("WorkOrderID");
        this.WorkOrderID = Convert.ToInt32(value.InnerText);

        value = Node.SelectSingleNode("ID");
        this.ID = value.InnerText;

        value = Node.SelectSingleNode("SequenceID");
        this.SequenceID = Convert.ToInt32(value.InnerText);

        value = Node.SelectSingleNode("StartDate");
        this.StartDate = DateTime.Parse(value.InnerText, culture);

        value = Node.SelectSingleNode("LastUpdated");
        this.LastUpdated = DateTime.Parse(value.InnerText, culture);

        value = Node.SelectSingleNode("PaperworkDate");
        this.PaperworkDate = DateTime.Parse(value.InnerText, culture);

        value = Node.SelectSingleNode("MachineDate");
        this.MachineDate = DateTime.Parse(value.InnerText, culture);

        value = Node.SelectSingleNode("LabelDate");
        this.LabelDate = DateTime.Parse(value.InnerText, culture);

        value = Node.SelectSingleNode("ShiftID");
        this.ShiftID = Convert.ToInt32(value.InnerText);

        value = Node.SelectSingleNode("SortOrder");
        this.SortOrder = int.Parse(value.InnerText);

        value = Node.SelectSingleNode("CreditHold");
        // bool.Parse accepts the True and False text that bool.ToString writes, ignoring case.
        this.CreditHold = bool.Parse(value.InnerText);

        value = Node.SelectSingleNode("Hold");
        this.Hold = bool.Parse(value.InnerText);

        value = Node.SelectSingleNode("CommentHold");
        this.CommentHold = Convert.ToString(value.InnerText);

        value = Node.SelectSingleNode("Rework");
        this.Rework = bool.Parse(value.InnerText);

        value = Node.SelectSingleNode("BehindSchedule");
        this.BehindSchedule = bool.Parse(value.InnerText);

        value = Node.SelectSingleNode("SchedulingConflict");
        this.SchedulingConflict = bool.Parse(value.InnerText);

        value = Node.SelectSingleNode("WillMissCompletionDate");
        this.WillMissCompletionDate = bool.Parse(value.InnerText);

        value = Node.SelectSingleNode("PKUpdateRequired");
        this.PKUpdateRequired = bool.Parse(value.InnerText);

        value = Node.SelectSingleNode("RushOrder");
        this.RushOrder = bool.Parse(value.InnerText);

        value = Node.SelectSingleNode("Checked");
        this.Checked = bool.Parse(value.InnerText);

        value = Node.SelectSingleNode("StartDateAutoOverRide");
        this.StartDateAutoOverRide = bool.Parse(value.InnerText);

        value = Node.SelectSingleNode("QuoteHeaderXML");
        this.QuoteHeaderXML = value.InnerText;

        // Component is optional. When the element is missing, the existing Component reference is
        // left unchanged rather than cleared.
        value = Node.SelectSingleNode("Component");

        if (value != null)
        {
          this.Component = new SchedulerNET.Component();
          this.Component.LoadSerialization(value);
        }

        // Runs only after every base field has loaded.
        this.LoadChildSerialization(Node);
      }
      catch (Exception exc)
      {
        return exc.ToString();
      }
      return "";
    }

    #endregion //Serialization

    #endregion //Public Methods

    #region Public Properties
    /// <summary>
    /// CutLength, PartCode, PartSequenceID, BatchID, Number and the other properties that
    /// GetSerialization does not write exist only in memory and are lost on a save and load round
    /// trip.
    /// </summary>
    private string m_sCutLength = "";
    public string CutLength
    {
      get { return m_sCutLength; }
      set { m_sCutLength = value; }
    }
    private string m_sPartCode = "";
    public string PartCode
    {
      get { return m_sPartCode; }
      set { m_sPartCode = value; }
    }
    public string PartSequenceID { get; set; }
    #endregion //Public Properties

    #region Fields
    int m_iBatchID = 0;
    public int BatchID
    {
      get { return m_iBatchID; }
      set { m_iBatchID = value; }
    }
    int m_iWorkOrderID = 0;
    public int WorkOrderID
    {
      get { return m_iWorkOrderID; }
      set { m_iWorkOrderID = value; }
    }
    /// <summary>
    /// Sets the string fields to non-null defaults; ID starts as the text of Guid.Empty and
    /// Component as null. Date fields keep DateTime's default of MinValue.
    /// </summary>
    public ViewTag()
    {
      m_sNumber = String.Empty;
      m_gID = System.Guid.Empty.ToString();
      m_iSequenceID = 0;
      m_iWorkOrderID = 0;
      m_oComponent = null;
      m_sQuoteHeaderXML = "";
      m_bHold = false;
      m_sCommentHold = String.Empty;
    }
    private string m_sNumber;
    public string Number
    {
      get { return m_sNumber; }
      set { m_sNumber = value; }
    }
    private bool m_bHold;
    public bool Hold
    {
      get { return m_bHold; }
      set { m_bHold = value; }
    }
    private string m_sCommentHold;
    public string CommentHold
    {
      get { return m_sCommentHold; }
      set { m_sCommentHold = value; }
    }
    private bool  m_bStartDateAutoOverRide;
    public bool  StartDateAutoOverRide
    {
      get  { return m_bStartDateAutoOverRide; }
      set  { m_bStartDateAutoOverRide = value; }
    }

    private int m_iSequenceID = 0;
    public int SequenceID
    {
      get { return m_iSequenceID; }
      set { m_iSequenceID = value; }
    }
    /// <summary>
    /// ItemMasterID and PurchasedPartsGroupsID are not serialized either.
    /// </summary>
    public int ItemMasterID { get; set; }
    public int PurchasedPartsGroupsID { get; set;}

    private string m_gID;
    public string ID
    {
      get { return m_gID; }
      set { m_gID = value; }
    }

    private DateTime m_dtStartDate;
    public DateTime StartDate
    {
      get { return m_dtStartDate; }
      set { m_dtStartDate = value; }
    }

    private DateTime m_dtLastUpdated;
    public DateTime LastUpdated
    {
      get { return m_dtLastUpdated; }
      set { m_dtLastUpdated = value; }
    }

    private bool m_bCreditHold;
    public bool CreditHold
    {
      get { return m_bCreditHold; }
      set { m_bCreditHold = value; }
    }

    private bool m_bRework;
    public bool Rework
    {
      get { return m_bRework; }
      set { m_bRework = value; }
    }

    private bool m_bBehindSchedule;
    public bool BehindSchedule
    {
      get { return m_bBehindSchedule; }
      set { m_bBehindSchedule = value; }
    }

    private bool m_bSchedulingConflict;
    public bool SchedulingConflict
    {
      get { return m_bSchedulingConflict; }
      set { m_bSchedulingConflict = value; }
    }

    private bool m_bWillMissCompletionDate;
    public bool WillMissCompletionDate
    {
      get { return m_bWillMissCompletionDate; }
      set { m_bWillMissCompletionDate = value; }
    }

    private bool m_bPKUpdateRequired;
    public bool PKUpdateRequired
    {
      get { return m_bPKUpdateRequired; }
      set { m_bPKUpdateRequired = value; }
    }

    private bool m_bRushOrder;
    public bool RushOrder
    {
      get { return m_bRushOrder; }
      set { m_bRushOrder = value; }
    }

    private int m_iShiftID;
    public int ShiftID
    {
      get { return m_iShiftID; }
      set { m_iShiftID = value; }
    }

    private int m_nSortOrder;
    public int SortOrder
    {
      get { return m_nSortOrder; }
      set { m_nSortOrder = value; }
    }

    private  bool  m_bChecked;
    public  bool  Checked
    {
      get { return m_bChecked; }
      set { m_bChecked = value; }
    }

    private DateTime m_dtPaperworkDate;
    public DateTime PaperworkDate
    {
      get { return m_dtPaperworkDate; }
      set { m_dtPaperworkDate = value; }
    }

    private DateTime m_dtMachineDate;
    public DateTime MachineDate
    {
      get { return m_dtMachineDate; }
      set { m_dtMachineDate = value; }
    }

    private DateTime m_dtLabelDate;
    public DateTime LabelDate
    {
      get { return m_dtLabelDate; }
      set { m_dtLabelDate = value; }
    }

    /// <summary>
    /// Serialized inside its own Component element and reloaded into a new instance.
    /// </summary>
    SchedulerNET.Component m_oComponent = null;
    public SchedulerNET.Component Component
    {
      get { return m_oComponent; }
      set { m_oComponent = value; }
    }

    private string m_sQuoteHeaderXML;

    public string QuoteHeaderXML
    {
      get { return m_sQuoteHeaderXML; }
      set { m_sQuoteHeaderXML = value; }
    }

    private bool m_PreviouslyPurchased;
    public bool PreviouslyPurchased
    {
      get { return m_PreviouslyPurchased; }
      set { m_PreviouslyPurchased = value; }
    }
    #endregion //Fields

    #region ICloneable Members
    /// <summary>
    /// MemberwiseClone makes a shallow copy. Value fields and strings behave independently, but the
    /// clone shares the same Component object, so changes to that component show through both tags.
    /// </summary>
    public IViewTag CloneMe()
    {
      return (IViewTag)this.MemberwiseClone();
    }
		#endregion //Cloneable
    
    #region Fields
    /// <summary>
    /// ReworkComment and ReworkReasonCode are not part of the XML either.
    /// </summary>
    private string m_sReworkComment;
    public string ReworkComment
    {
      get { return m_sReworkComment; }
      set { m_sReworkComment = value; }
    }
    private string m_sReworkReasonCode;
    public string ReworkReasonCode
    {
      get { return m_sReworkReasonCode; }
      set { m_sReworkReasonCode = value; }
    }
    #endregion //Fields
  }
}
