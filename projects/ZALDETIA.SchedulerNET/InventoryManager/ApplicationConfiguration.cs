/*
 * Loads the application's settings from an encrypted XML file beside the assembly and exposes them
 * as read-only properties. Initialize locates the file and hands it to
 * Encryption.DecryptAndUpdateIP. It loads the returned text as XML and walks every element through
 * ProcessTree and ProcessNode, which copy recognised attributes into the fields. Afterwards it
 * derives the database names from the "database=" items of the connection strings. Every property
 * holds its constructor default until Initialize has run, and Initialize throws if a required
 * database name cannot be found.
 */
using System;
using System.Xml;
using TormeVex.Security;

namespace ZALDETIA.InventoryManager
{


  public class ApplicationConfiguration
  {
    private string m_sSqlServerConnectionString;
    private string m_sSchedulerConnectionString;
    /// <summary>
    /// Not set by the constructor, so SchedulerDatabase returns null until Initialize fills it from
    /// the Scheduler connection string.
    /// </summary>
    private string m_sSchedulerDatabase;
    private string m_sFENMERODatabase;
    private string m_sFENMEROConnectionString;
    private string m_sReportAssembly;
    private string m_sReportClass;
    private string m_sBusinessLogicAssembly;
    private string m_sBusinessLogicClass;
    private bool m_bItemMasterOnly;
    private string m_sBraberenConnectionString;
    private string m_sBraberenDatabase;
    // Layout settings
    private int m_iResolutionWidth;
    private int m_iResolutionHeight;


    /// <summary>
    /// These defaults survive whenever the configuration file omits the matching attribute:
    /// ItemMasterOnly stays true and both resolution values stay 75.
    /// </summary>
    public ApplicationConfiguration()
    {
      m_sSqlServerConnectionString = "";
      m_sSchedulerConnectionString = "";
      m_sFENMEROConnectionString = "";
      m_sFENMERODatabase = "";
      m_sReportAssembly = "";
      m_sReportClass = "";
      m_sBusinessLogicAssembly = "";
      m_sBusinessLogicClass = "";
      m_bItemMasterOnly = true;
      m_sBraberenConnectionString = "";
      m_sBraberenDatabase = "";
      m_iResolutionWidth = 75;
      m_iResolutionHeight = 75;
    }
    // read-only properties
    public string SqlServerConnectionString
    {
      get
      {
        return m_sSqlServerConnectionString;
      }
    }
    public string SchedulerConnectionString
    {
      get
      {
        return m_sSchedulerConnectionString;
      }
    }
    public string FENMEROConnectionString
    {
      get
      {
        return m_sFENMEROConnectionString;
      }
    }
    public string FENMERODatabase
    {
      get
      {
        return m_sFENMERODatabase;
      }
    }
    public string SchedulerDatabase
    {
      get
      {
        return m_sSchedulerDatabase;
      }
    }
    public string ReportAssembly
    {
      get
      {
        return m_sReportAssembly;
      }
    }
    public string ReportClass
    {
      get
      {
        return m_sReportClass;
      }
    }
    public string BusinessLogicAssembly
    {
      get
      {
        return m_sBusinessLogicAssembly;
      }
    }
    public string BusinessLogicClass
    {
      get
      {
        return m_sBusinessLogicClass;
      }
    }
    public bool ItemMasterOnly
    {
      get
      {
        return m_bItemMasterOnly;
      }
    }
    public string BraberenConnectionString
    {
      get
      {
        return m_sBraberenConnectionString;
      }
    }
    public string BraberenDatabase
    {
      get
      {
        return m_sBraberenDatabase;
      }
    }
    public int ResolutionHeight
    {
      get
      {
        return m_iResolutionHeight;
      }
    }
    public int ResolutionWidth
    {
      get
      {
        return m_iResolutionWidth;
      }
    }
    /// <summary>
    /// Must be called before any property is read. It can throw from file reading, XML loading,
    /// attribute parsing or a missing database name, and fields set before the failure keep their
    /// values.
    /// </summary>
    public void Initialize()
    {
      string sFilename, sContents;
      Encryption oEnc = new Encryption();
      string sIPFilename;
      // find configuration file
      string sAssemblyPath = typeof(ApplicationConfiguration).Assembly.Location;
      // Cuts the file name off at the last backslash, leaving the assembly's directory, so both
      // configuration files are looked up next to the assembly regardless of the working
      // directory.
      sAssemblyPath = sAssemblyPath.Substring(0, sAssemblyPath.LastIndexOf("\\"));
      sFilename = sAssemblyPath + @"\InventoryManager.config.enc";
      sIPFilename = sAssemblyPath + @"\InventoryManagerIP.config";

      // read configuration
      sContents = oEnc.DecryptAndUpdateIP(sFilename, sIPFilename);
      // LoadXml throws XmlException if the text returned by the Encryption call is not well-formed
      // XML.
      XmlDocument oXmlDocument = new XmlDocument();
      oXmlDocument.LoadXml(sContents);

      ProcessTree(oXmlDocument.DocumentElement);
      // By now the Scheduler string carries the prefixes added in ProcessNode. For example,
      // "Server=s;Database=Sched" became "POOLING=FALSE;PACKET
      // SIZE=32767;Server=s;Database=Sched", whose third item yields "Sched".
      string sConnectionString = m_sSchedulerConnectionString;
      // Only a key written exactly as "database=" (any case, leading spaces ignored) is matched; "Initial
      // Catalog=" or "Database =" is not, and the load fails.
      string[] sItems = sConnectionString.Split(';');
      foreach (string sItem  in sItems)
      {
        if (sItem.Trim().ToLower().StartsWith("database="))
        {
          string[] sName = sItem.Split('=');
          // A value containing its own '=' splits into more than two parts and is skipped, so the
          // search moves on. The value is taken untrimmed and with its original case.
          if (sName.Length == 2)
          {
            m_sSchedulerDatabase = sName[1];
            break;
          }
        }
      }
      if (m_sSchedulerDatabase == null || m_sSchedulerDatabase.Length == 0)
      {
        throw new Exception("Could not parse Scheduler database out of connection string");
      }
      // The FENMERO connection is optional: an empty string skips parsing and leaves FENMERODatabase empty
      // without an error.
      if (m_sFENMEROConnectionString.Length > 0)
      {
        sConnectionString = m_sFENMEROConnectionString;
        sItems = sConnectionString.Split(';');
        string sItem = "";
        foreach (string Item in sItems)
        {
          sItem = Item;
          if (sItem.Trim().ToLower().StartsWith("database="))
          {
            string[] sName = sItem.Split('=');
            if (sName.Length == 2)
            {
              m_sFENMERODatabase = sName[1];
              break;
            }
          }
        }
        if (m_sFENMERODatabase == null || m_sFENMERODatabase.Length == 0)
        {
          throw new Exception("Could not parse FENMERO database out of connection string");
        }
      }
      // Unlike the FENMERO string, the Braberen string has no length guard, so a file without it
      // always fails below.
      sConnectionString = m_sBraberenConnectionString;
      sItems = sConnectionString.Split(';');
      foreach (string sItem in sItems)
      {
        if (sItem.Trim().ToLower().StartsWith("database="))
        {
          string[] sName = sItem.Split('=');
          if (sName.Length == 2)
          {
            m_sBraberenDatabase = sName[1];
            break;
          }
        }
      }
      if (m_sBraberenDatabase == null || m_sBraberenDatabase.Length == 0)
      {
        throw new Exception("Could not parse Braberen database out of connection string");
      }
    }
    /// <summary>
    /// Visits the node and then each child recursively in document order. Attributes are matched on
    /// any element at any depth, so a later element carrying the same attribute name overwrites an
    /// earlier one.
    /// </summary>
    private void ProcessTree(XmlNode node)
    {
      // process all nodes in given tree
      if (node != null)
      {
        ProcessNode(node);
      }
      if (node.HasChildNodes)
      {
        node = node.FirstChild;
        while (node != null)
        {
          ProcessTree(node);
          node = node.NextSibling;
        }
      }
    }
    /// <summary>
    /// Only element nodes carry attributes here, and attribute names are matched case-sensitively.
    /// Unknown attribute names are ignored without error.
    /// </summary>
    private void ProcessNode(XmlNode node)
    {
      // process this node
      if (XmlNodeType.Element == node.NodeType)
      {
        XmlNamedNodeMap oAttributes = node.Attributes;
        foreach (XmlNode oAttribute in oAttributes)
        {
          string connAdd;
          connAdd = string.Empty;
          switch (oAttribute.Name)
          {
            case "SqlServerConnectionString":
              // The prefix is added only where the upper-cased value lacks the exact text
              // "POOLING=" or "PACKET SIZE=". For "Server=s;Pooling=true" only "PACKET
              // SIZE=32767;" is prepended, so the stored string is "PACKET
              // SIZE=32767;Server=s;Pooling=true". The same rule is repeated for each
              // connection-string attribute below.
              if (oAttribute.Value.ToUpper().IndexOf("POOLING=") == -1)
              {
                connAdd += "POOLING=FALSE;";
              }
              if (oAttribute.Value.ToUpper().IndexOf("PACKET SIZE=") == -1)
              {
                connAdd += "PACKET SIZE=32767;";
              }
              m_sSqlServerConnectionString = connAdd + oAttribute.Value;
              break;
            case "SchedulerConnectionString":
              if (oAttribute.Value.ToUpper().IndexOf("POOLING=") == -1)
              {
                connAdd += "POOLING=FALSE;";
              }
              if (oAttribute.Value.ToUpper().IndexOf("PACKET SIZE=") == -1)
              {
                connAdd += "PACKET SIZE=32767;";
              }
              m_sSchedulerConnectionString = connAdd + oAttribute.Value;
              break;
            case "FENMEROConnectionString":
              if (oAttribute.Value.ToUpper().IndexOf("POOLING=") == -1)
              {
                connAdd += "POOLING=FALSE;";
              }
              if (oAttribute.Value.ToUpper().IndexOf("PACKET SIZE=") == -1)
              {
                connAdd += "PACKET SIZE=32767;";
              }
              m_sFENMEROConnectionString = connAdd + oAttribute.Value;
              break;
            case "ReportAssembly":
              m_sReportAssembly = oAttribute.Value;
              break;
            case "ReportClass":
              m_sReportClass = oAttribute.Value;
              break;
            case "BusinessLogicAssembly":
              m_sBusinessLogicAssembly = oAttribute.Value;
              break;
            case "BusinessLogicClass":
              m_sBusinessLogicClass = oAttribute.Value;
              break;
            case "ItemMasterOnly":
              // bool.Parse accepts only "true" or "false" (case-insensitive), and any other text
              // throws out of Initialize.
              m_bItemMasterOnly = bool.Parse(oAttribute.Value);
              break;
            case "BraberenConnectionString":
              if (oAttribute.Value.ToUpper().IndexOf("POOLING=") == -1)
              {
                connAdd += "POOLING=FALSE;";
              }
              if (oAttribute.Value.ToUpper().IndexOf("PACKET SIZE=") == -1)
              {
                connAdd += "PACKET SIZE=32767;";
              }
              m_sBraberenConnectionString = connAdd + oAttribute.Value;
              break;
            case "ResolutionWidth":
              {
                // If int.Parse rejects the text, the exception is swallowed, and the width keeps
                // its previous value, 75 unless an earlier element set it. The height case below
                // behaves the same way.
                try
                {
                  m_iResolutionWidth = int.Parse(oAttribute.Value);
                }
                catch
                {
                }
              }
              break;
            case "ResolutionHeight":
              {
                try
                {
                  m_iResolutionHeight = int.Parse(oAttribute.Value);
                }
                catch
                {
                }
              }
              break;

          }
        }
      }
    }
  }
}
