/*
 * Holds the editor's per-process state: the signed-in user, configuration, resolved application
 * and user-file folders, current brand, data-access objects and saved editor preferences.
 * EditorAppObject is a singleton created by the first Instance call that gets a user, icon and
 * config; the parameterless Instance only returns it. Its constructor loads EditorPreferences from
 * an XML file in the user-files folder, then builds the source code helper, remote data access and
 * change control, and SetBrandInformation rebuilds all three when the brand changes.
 * EditorPreferences tracks edits with a dirty flag, so Dispose writes the XML back only after a
 * setter or AddSourceCodePath changed something, storing paths relative to the user-files folder.
 */
using System;
using System.IO;
using System.Collections.Generic;
using System.Xml;
using System.Linq;

using System.Data.SqlClient;
using System.Reflection;
using System.Drawing;

using WeltaRiaEditor.Data;
using TormeVex;
using TormeVex.Brands;
using WeltaRia;
using WeltaRiaEditor.TemplatesLogicCore;

namespace WeltaRiaEditor
{
  public class EditorAppObject : IDisposable
  {
    #region member variables
    private PKToolsConfig m_Config = null;
    private EditorPreferences m_Prefs = null;
    private SourceCodeHelper m_oSourceCodeHelper = null;
    private Icon m_AppIcon;

    /// <summary>
    /// Set once in the constructor; the executable is not looked for again if it appears later.
    /// </summary>
    private Boolean m_BOMGeneratorExists;

    //Data Related Information
    private IEditorDataAccess m_oEditorDA;

    //Current User Information
    private Guid m_gUserID;
    private String m_sPassword;
    private String m_sUserName;
    /// <summary>
    /// m_lBrands and m_lHFBrands are the lists SetBrandInformation searches by BrandID; replacing
    /// them through Brands or HFBrands does not re-resolve m_oCurrentBrand.
    /// </summary>
    private BrandList m_lBrands = new BrandList();
    private BrandList m_lHFBrands = new BrandList();
    /// <summary>
    /// Null until SetBrandInformation finds a brand, so every member reading it must handle null.
    /// </summary>
    private Brand m_oCurrentBrand;
    #endregion

    //Singleton class that will be used to store the one of this editor. WARNING: do not call dispose after this item, will
    //cause issues for everyone.
    private static EditorAppObject _EditorAppObject = null;
    /// <summary>
    /// The order matters: the paths must be final before EditorPreferences is built because its
    /// file lives in UserFilesPath, and the user ID and name must be set before
    /// InitializeDataAccess hands them to PKChangeControl.
    /// </summary>
    public EditorAppObject(ZALDETIA.User.clsUser user, Icon icon, PKToolsConfig config)
    {
      m_AppIcon = icon;
      m_gUserID = user.UserID;
      m_sUserName = user.UserName;
      m_sPassword = user.Password;
      this.User = user;

      m_Config = config;

      // A non-empty DebugAppPath overrides the folder of the running assembly, and that choice
      // also becomes the default UserFilesPath.
      if (string.IsNullOrEmpty(m_Config.DebugAppPath))
      {
        ApplicationPath = Path.GetDirectoryName(Assembly.GetExecutingAssembly().Location);
      }
      else
      {
        ApplicationPath = m_Config.DebugAppPath;
      }

      UserFilesPath = ApplicationPath;
      // Both flags must be true; otherwise user files share the application folder.
      if (m_Config.UseSharedAppFolderForTerminalServices && m_Config.IsTerminalSession)
      {
        //If we are running as terminal service session, write configurable files to 
        //server location. This while allow all users access to common files.
        UserFilesPath = m_Config.TerminalServerDatabaseDirectory;

        if (!Directory.Exists(UserFilesPath))
        {
          // A failed create is ignored: Load then finds no file and keeps defaults, and a later
          // Save into the missing folder throws a DirectoryNotFoundException, which Dispose
          // absorbs as an IOException.
          try
          {
            Directory.CreateDirectory(UserFilesPath);
          }
          catch { }
        }
      }

      this.m_Prefs = new EditorPreferences(ApplicationPath, UserFilesPath);
      this.m_Prefs.Load();

      // At this point m_oCurrentBrand is still null, so the first helper and data access are built
      // without a brand until SetBrandInformation runs.
      InitializeDataAccess();

      //Get BOM Generator Information
      string bomGeneratorExePath = Path.Combine(ApplicationPath, "BOM Generator.exe");
      m_BOMGeneratorExists = File.Exists(bomGeneratorExePath);

      // Relies on User being assigned above, because ValidateUserSecurity reads this.User.
      this.IsTestOnlyMode = this.ValidateUserSecurity("PPEditorTestOnlyMode") == UserSecurityAction.Validated;
    }

    /// <summary>
    /// Only the first call builds the object; later calls ignore icon and config and just check
    /// that the same UserID is asked for, throwing if it differs.
    /// </summary>
    public static EditorAppObject Instance(ZALDETIA.User.clsUser user, Icon icon, PKToolsConfig config)
    {
      if (_EditorAppObject == null)
      {
        _EditorAppObject = new EditorAppObject(user, icon, config);
      }
      else if (user.UserID != _EditorAppObject.UserID)
      {
        throw new InvalidOperationException("Cannot switch users after the EditorAppObject instance has been created.");
      }

      return _EditorAppObject;
    }

    /// <summary>
    /// Throws until the three-argument overload has created the instance at least once, or again
    /// after Dispose has cleared it.
    /// </summary>
    public static EditorAppObject Instance()
    {
      if (_EditorAppObject == null)
        throw new Exception("EditorAppObject needs to be initialized by passing in parameters to the Instance for the first time.");
      return _EditorAppObject;
    }

    /// <summary>
    /// Clears the static field only when this object is the singleton, so the next Instance call
    /// with parameters builds a fresh one.
    /// </summary>
    public void Dispose()
    {
      if (this == EditorAppObject._EditorAppObject)
        EditorAppObject._EditorAppObject = null;

      // Only IOException is swallowed; any other exception from writing the preferences propagates
      // out of Dispose.
      try
      {
        m_Prefs.SaveIfDirty();  // Do not care if was not saved.
      }
      catch (IOException)
      { }
    }

    /// <summary>
    /// Turns the user's boolean security check for the named action into the UserSecurityAction
    /// enum.
    /// </summary>
    public UserSecurityAction ValidateUserSecurity(string action)
    {
      if (this.User.ValidateSecurity(action) == false)
      {
        return UserSecurityAction.Denied;
      }
      else
      {
        return UserSecurityAction.Validated;
      }

    }

    #region User Database Related Functions

    /// <summary>
    /// Does nothing when the passed brand is already current. Otherwise it resolves the brand,
    /// checks unsaved changes on the existing change control, updates m_Config and rebuilds the
    /// data-access objects.
    /// </summary>
    public void SetBrandInformation(Brand SelectedBrand)
    {
      if (m_oCurrentBrand != SelectedBrand)
      {
        // Cleared first so that a null SelectedBrand, or a BrandID found in neither list, leaves
        // no current brand.
        m_oCurrentBrand = null;

        if (SelectedBrand != null)
        {
          // The stored brand is the list's own object found by BrandID, not the passed instance;
          // m_lBrands is searched before m_lHFBrands.
          m_oCurrentBrand = m_lBrands.Find(SelectedBrand.BrandID);

          if (m_oCurrentBrand == null)
            m_oCurrentBrand = m_lHFBrands.Find(SelectedBrand.BrandID);
        }

        // Must run before InitializeDataAccess, which replaces ChangeControl and drops whatever
        // the old instance was tracking.
        ChangeControl.CheckUnsavedChanges();

        // m_Config receives the passed brand object and must be updated before
        // InitializeDataAccess, which builds everything from m_Config's connection strings.
        m_Config.SetBrandInformation(SelectedBrand);
        InitializeDataAccess();
      }
    }

    /// <summary>
    /// Rebuilds the source code helper, the remote data access that wraps it and the change control
    /// on each call; earlier instances are replaced, not reused.
    /// </summary>
    private void InitializeDataAccess()
    {
      //Initialize the source code helper
      m_oSourceCodeHelper = new SourceCodeHelper(m_Config.PPlusConnectionString, m_oCurrentBrand,
        m_Config.UsePKHistoryDatabase, ApplicationPath, UserFilesPath);

      m_oEditorDA = new EditorRemoteDataAccess(m_Config.PPlusConnectionString, m_Config.BraberenConnectionString,
        m_Config.PartsConnectionString, m_Config.PKHistoryConnectionString, m_oSourceCodeHelper);

      // The log level comes from the BOM Generator setting in that application and from the PK
      // editor setting otherwise; for the BOM Generator it is capped at 2, so a configured 4
      // becomes 2, while the editor level is passed through unchanged.
      Int32 clc = (m_Config.ApplicationType == WeltaRia.PKToolsConfig.PKTools.BomGenerator) ?
        m_Config.ChangeControlLogLevelBOMGenerator : m_Config.ChangeControlLogLevelPKEditor;

      if ((m_Config.ApplicationType == WeltaRia.PKToolsConfig.PKTools.BomGenerator) && clc > 2)
        clc = 2;

      ChangeControl = new PKChangeControl(clc, m_gUserID, m_sUserName, m_oEditorDA);

    }
    #endregion

    #region public properties

    public ZALDETIA.User.clsUser User { get; private set; }
    public Boolean IsTestOnlyMode { get; private set; }
    public BrandList Brands { get { return m_lBrands; } set { m_lBrands = value; } }
    public Brand CurrentBrand { get { return m_oCurrentBrand; } }
    /// <summary>
    /// Returns 0 when no brand is selected.
    /// </summary>
    public Int32 CurrentNonHotFixBrandID { get { return m_oCurrentBrand == null ? 0 : m_oCurrentBrand.NonHotFixBrandID; } }

    /// <summary>
    /// Returns an empty string, never null, both when no brand is selected and when the brand's
    /// name is null or empty.
    /// </summary>
    public String CurrentPKVendorBackendName
    {
      get
      {
        return ((m_oCurrentBrand == null) || string.IsNullOrEmpty(m_oCurrentBrand.PKVendorBackendName)) ?
          string.Empty : m_oCurrentBrand.PKVendorBackendName;
      }
    }
    public BrandList HFBrands { get { return m_lHFBrands; } set { m_lHFBrands = value; } }
    public Boolean BOMGeneratorExists { get { return m_BOMGeneratorExists; } }
    public EditorPreferences EditorPrefs { get { return m_Prefs; } }

    public Icon AppIcon { get { return m_AppIcon; } }
    public Guid UserID { get { return m_gUserID; } }
    public String UserName { get { return m_sUserName; } }
    public String UserPassword { get { return m_sPassword; } }
    public IEditorDataAccess DataAccess { get { return m_oEditorDA; } }
    public PKToolsConfig Config { get { return m_Config; } }
    public SourceCodeHelper SourceCodeHelper { get { return m_oSourceCodeHelper; } }
    public PKChangeControl ChangeControl { get; private set; }

    #endregion

    /// <summary>
    /// Computed on the first read from the current culture and cached, so a culture change after
    /// that first read is not picked up. Japanese, Chinese and Korean cultures give true; all
    /// others give false.
    /// </summary>
    public Boolean UseVerticalTextForColumnHeaders
    {
      get
      {
        if (_useVerticalTextForColumnHeaders == null)
        {
          _useVerticalTextForColumnHeaders = false;

          string language = System.Globalization.CultureInfo.CurrentCulture.TwoLetterISOLanguageName;
          if (language != null)
          {
            if (language.Equals("ja", StringComparison.OrdinalIgnoreCase) ||
                language.Equals("zh", StringComparison.OrdinalIgnoreCase) ||
                language.Equals("ko", StringComparison.OrdinalIgnoreCase))
            {
              _useVerticalTextForColumnHeaders = true;
            }
          }
        }

        return _useVerticalTextForColumnHeaders.Value;
      }
    }

    public String ApplicationPath { get; private set; }
    public String UserFilesPath { get; private set; }

    /// <summary>
    /// Null means not yet computed; the getter above fills it once.
    /// </summary>
    private Boolean? _useVerticalTextForColumnHeaders = null;


    //Add a function to grab the primary source code path for the editor to use.
    public string GetSourceCodePath()
    {
      // With no current brand this falls through to the main database name in the overload below.
      return GetSourceCodePath(this.CurrentBrand);
    }
    /// <summary>
    /// A null brand maps to Config.MainParadigmPlusDBName; the lookup and its default live in
    /// EditorPreferences.GetSourceCodePath.
    /// </summary>
    public string GetSourceCodePath(TormeVex.Brands.Brand brand)
    {
      return this.EditorPrefs.GetSourceCodePath((brand != null) ? brand.DatabaseName : this.Config.MainParadigmPlusDBName);
    }

    #region some helper utility functions

    /// <summary>
    /// Each of these helpers creates and opens a new SqlConnection that the caller owns and must
    /// dispose; Open throws if the server cannot be reached. This one uses
    /// ParadigmPlusConnectionString, while GetOpenBrandPPConnection uses PPlusConnectionString.
    /// </summary>
    public SqlConnection GetOpenMainPPConnection()
    {
      SqlConnection oParadigmPlusConnection = new SqlConnection(m_Config.ParadigmPlusConnectionString);
      oParadigmPlusConnection.Open();
      return oParadigmPlusConnection;
    }
    public SqlConnection GetOpenBrandPPConnection()
    {
      SqlConnection oPPlusConnection = new SqlConnection(m_Config.PPlusConnectionString);
      oPPlusConnection.Open();
      return oPPlusConnection;
    }
    public SqlConnection GetOpenPartsConnection()
    {
      SqlConnection oPartsConnection = new SqlConnection(m_Config.PartsConnectionString);
      oPartsConnection.Open();
      return oPartsConnection;
    }
    /// <summary>
    /// Returns null, not an open connection, when no Braberen connection string is configured.
    /// </summary>
    public SqlConnection GetOpenCPConnection()
    {
      SqlConnection oCPConnection = null;

      if (!string.IsNullOrEmpty(m_Config.BraberenConnectionString))
      {
        oCPConnection = new SqlConnection(m_Config.BraberenConnectionString);
        oCPConnection.Open();
      }

      return oCPConnection;
    }
    public SqlConnection GetOpenNonConfigConnection()
    {
      SqlConnection oConnection = new SqlConnection(m_Config.NonConfiguredConnectionString);
      oConnection.Open();
      return oConnection;
    }

    /// <summary>
    /// Builds ApplicationPath\Configurators\PP\Images and adds the brand's PKVendorBackendName as a
    /// subfolder when it is not null; for example, a backend name of Acme gives ...\Images\Acme.
    /// </summary>
    public string GetPKImagePath(Brand brand)
    {
      string retval = Path.Combine(ApplicationPath, "Configurators", "PP", "Images");

      if (brand != null && brand.PKVendorBackendName != null)
        retval = Path.Combine(retval, brand.PKVendorBackendName);

      return retval;
    }

    #endregion
  }


  /// <summary>
  /// Holds the editor's per-user settings in memory, reads them from EditorPreferences.xml in the
  /// user-files folder and writes them back. Source code paths and the icon folder are kept
  /// absolute in memory and stored relative to that folder.
  /// </summary>
  public class EditorPreferences
  {
    #region variable declaration
    /// <summary>
    /// Set only when a value actually changes; Load and Save clear it.
    /// </summary>
    private bool m_Dirty;
    public class GenerateScriptsOptions
    {
      public bool bWindowGrilleFilter;
      public bool bWindowGrilleDefault;
      public bool bPKLibrary120; //Old Pk Library columns 73-120
      public bool bWrapFilter;
      public bool bPricing;
      public bool bBOM;
      public bool bDrawing;
      public bool bEDMLModels;
      public bool bLimitations;

      /// <summary>
      /// True when any one of the nine script flags is set.
      /// </summary>
      public bool SelectedAnyScript()
      {
        return (bWindowGrilleDefault || bWindowGrilleFilter || bPKLibrary120 || bWrapFilter || bPricing || bBOM || bDrawing || bEDMLModels || bLimitations);
      }
    }
    public class CompileOptions
    {
      public bool bMockPKRelease;
      public bool bPKDriven;
      public bool bLibrary;
      public bool bPKLibrary;
      public bool bWindowGroup;
      public bool bCommon;
      public bool bParametrics;
      public bool bGrilleApps;
      public bool bGrillePatterns;
      public bool bGrilleEngine;
      public bool bWrapping;
      public bool bWindows;
      public bool bWindowsets;
      public bool bOptimizeCode;
      public bool bSourceCodeLocationFile;
      public bool bSourceCodeLocationDB;
      public int iPKVersion;

      /// <summary>
      /// Checks only the eleven content flags; bMockPKRelease, bPKDriven, bOptimizeCode, the two
      /// location flags and iPKVersion do not count as a selection.
      /// </summary>
      public bool SelectedAnyScript()
      {
        return (bLibrary || bPKLibrary || bWindowGroup || bCommon || bParametrics || bGrilleApps || bGrillePatterns || bGrilleEngine || bWrapping || bWindows || bWindowsets);
      }
    }

    private bool m_KeepProjectUserSettings;
    private int m_iSelectedBrandID;
    private string m_sDiffViewerParameters;
    private string m_sDiffViewerApplication;
    private int? m_iSourceRetrievalTimeoutSeconds;
    private string m_sWindowSetIconFolder;
    GenerateScriptsOptions m_GenerateScriptOptions = new GenerateScriptsOptions();
    CompileOptions m_CompileOptions = new CompileOptions();
    private Dictionary<string, string> m_dctSourceCodePath;
    private string m_sAppPath;
    private string m_sUserFilesPath;
    #endregion
    /// <summary>
    /// Starts from defaults only; the caller must call Load to read the file.
    /// </summary>
    internal EditorPreferences(string appPath, string userFilesPath)
    {
      m_sAppPath = appPath;
      m_sUserFilesPath = userFilesPath;
      this.ResetPreferences();
      m_Dirty = false;
    }

    #region public properties

    /// <summary>
    /// Returns the live object that Save serializes. Edits to its fields do not set m_Dirty, and
    /// the same holds for CompileOption.
    /// </summary>
    public EditorPreferences.GenerateScriptsOptions GenerateScriptsOption
    {
      get
      {
        return m_GenerateScriptOptions;
      }
    }
    public EditorPreferences.CompileOptions CompileOption
    {
      get
      {
        return m_CompileOptions;
      }
    }
    /// <summary>
    /// Leaves the compile and script options untouched, so values from an earlier Load stay unless
    /// the file supplies new ones.
    /// </summary>
    private void ResetPreferences()
    {
      // This goes through the property and can set m_Dirty when the value was true; the
      // constructor and Load clear the flag afterwards.
      KeepProjectUserSettings = false;
      m_iSelectedBrandID = 0;
      m_sDiffViewerParameters = string.Empty;
      m_sDiffViewerApplication = string.Empty;
      m_iSourceRetrievalTimeoutSeconds = null;
      m_sWindowSetIconFolder = string.Empty;
      //Don't reset scripts options.
      m_dctSourceCodePath = new Dictionary<string, string>();
    }

    /// <summary>
    /// This setter and the ones below mark the preferences dirty only when the new value differs,
    /// so SaveIfDirty skips writing after assignments that change nothing.
    /// </summary>
    public string WindowSetIconFolder
    {
      get { return (m_sWindowSetIconFolder); }
      set
      {
        if (m_sWindowSetIconFolder != value)
        {
          m_sWindowSetIconFolder = value;
          m_Dirty = true;
        }
      }
    }

    public bool KeepProjectUserSettings
    {
      get
      {
        return m_KeepProjectUserSettings;
      }
      set
      {
        if (m_KeepProjectUserSettings != value)
        {
          m_KeepProjectUserSettings = value;
          m_Dirty = true;
        }
      }
    }

    public Int32 SelectedBrandID
    {
      get { return m_iSelectedBrandID; }
      set
      {
        if (m_iSelectedBrandID != value)
        {
          m_iSelectedBrandID = value;
          m_Dirty = true;
        }
      }
    }

    public string DiffViewerApplication
    {
      get
      { return m_sDiffViewerApplication; }
      set
      {
        if (m_sDiffViewerApplication != value)
        {
          m_sDiffViewerApplication = value;
          m_Dirty = true;
        }
      }
    }
    public string DiffViewerParameters
    {
      get { return m_sDiffViewerParameters; }
      set
      {
        if (m_sDiffViewerParameters != value)
        {
          m_sDiffViewerParameters = value;
          m_Dirty = true;
        }
      }
    }
    /// <summary>
    /// Null means no timeout has been configured and Save then omits the element.
    /// </summary>
    public int? SourceRetrievalTimeoutSeconds
    {
      get { return m_iSourceRetrievalTimeoutSeconds; }
      set
      {
        if (m_iSourceRetrievalTimeoutSeconds != value)
        {
          m_iSourceRetrievalTimeoutSeconds = value;
          m_Dirty = true;
        }
      }
    }

    #endregion

    #region load/save

    /// <summary>
    /// Resets to defaults and then overwrites only the values found in the file. The fields are
    /// assigned directly, not through the setters, and parsing stops silently at the first
    /// exception, keeping whatever was read up to that point.
    /// </summary>
    public void Load()
    {
      string sSourceCodePath = null;

      string sTemp = null;
      string sTemp2 = null;
      string sWindowSetIconFolder = null;

      this.ResetPreferences();
      string sFileName = this.GetPrefFileName();

      // Read the XML file and overwrite default values
      if (File.Exists(sFileName))
      {
        try
        {
          XmlDocument xdoc = new XmlDocument();
          // Without a resolver, XmlDocument does not fetch external DTDs or entities that the file
          // refers to.
          xdoc.XmlResolver = null;
          xdoc.Load(sFileName);

          // Only direct children of the root element are examined, and element names not listed in
          // the switch are ignored.
          foreach (XmlNode EditorPreference in xdoc.DocumentElement)
          {
            if (EditorPreference.NodeType == XmlNodeType.Element)
            {
              switch (EditorPreference.Name)
              {
                case "KeepProjectUserSettings":
                  Boolean b;
                  if (Boolean.TryParse(EditorPreference.InnerText, out b))
                  {
                    m_KeepProjectUserSettings = b;
                  }
                  break;
                case "WindowSetIconFolder":
                  sWindowSetIconFolder = EditorPreference.InnerText;
                  break;
                case "SelectedBrandID":
                  // A value that does not parse leaves the brand ID at 0.
                  Int32.TryParse(EditorPreference.InnerText, out m_iSelectedBrandID);
                  break;
                case "DiffViewerApplication":
                  m_sDiffViewerApplication = EditorPreference.InnerText;
                  break;
                case "DiffViewerParameters":
                  m_sDiffViewerParameters = EditorPreference.InnerText;
                  break;
                case "SourceRetrievalTimeoutSeconds":
                  int t;
                  if (int.TryParse(EditorPreference.InnerText, out t))
                  {
                    // Negative values are ignored, so the timeout stays null.
                    if (t >= 0)
                      m_iSourceRetrievalTimeoutSeconds = t;
                  }
                  break;
                case "SourceCodePaths":
                  // Each child's element name is the database name used as the key. A repeated
                  // name makes Add throw, which ends the whole Load through the outer catch.
                  foreach (XmlNode path in EditorPreference.ChildNodes)
                  {
                    if (path.NodeType == XmlNodeType.Element)
                    {
                      sSourceCodePath = path.InnerText;

                      if (!string.IsNullOrEmpty(sSourceCodePath))
                      {
                        // Stored paths are relative to the user-files folder; they become absolute
                        // here.
                        sSourceCodePath = Relative2Absolute(sSourceCodePath, m_sUserFilesPath);
                      }

                      m_dctSourceCodePath.Add(path.Name, sSourceCodePath);
                    }
                  }
                  break;
                case "CompileOptions":
                  foreach (XmlNode Option in EditorPreference.ChildNodes)
                  {
                    if (Option.NodeType == XmlNodeType.Element)
                    {
                      sTemp = Option.InnerText;
                      sTemp2 = Option.Name;
                      switch (sTemp2)
                      {
                        case "Common":
                          // Convert.ToBoolean accepts only True or False in any case; other text
                          // throws and ends Load through the outer catch.
                          m_CompileOptions.bCommon = System.Convert.ToBoolean(sTemp);
                          break;
                        case "GrilleApps":
                          m_CompileOptions.bGrilleApps = System.Convert.ToBoolean(sTemp);
                          break;
                        case "GrilleEngine":
                          m_CompileOptions.bGrilleEngine = System.Convert.ToBoolean(sTemp);
                          break;
                        case "GrillePatterns":
                          m_CompileOptions.bGrillePatterns = System.Convert.ToBoolean(sTemp);
                          break;
                        case "Library":
                          m_CompileOptions.bLibrary = System.Convert.ToBoolean(sTemp);
                          break;
                        case "MockPKRelease":
                          m_CompileOptions.bMockPKRelease = System.Convert.ToBoolean(sTemp);
                          break;
                        case "Parametrics":
                          m_CompileOptions.bParametrics = System.Convert.ToBoolean(sTemp);
                          break;
                        case "PKDriven":
                          m_CompileOptions.bPKDriven = System.Convert.ToBoolean(sTemp);
                          break;
                        case "PKLibrary":
                          m_CompileOptions.bPKLibrary = System.Convert.ToBoolean(sTemp);
                          break;
                        case "PKVersion":
                          m_CompileOptions.iPKVersion = System.Convert.ToInt32(sTemp);
                          break;
                        case "OptimizeCode":
                          m_CompileOptions.bOptimizeCode = System.Convert.ToBoolean(sTemp);
                          break;
                        case "SourceCodeLocation":
                          // Expects the form written by WriteSettingsToXml, for example True_False
                          // giving file true and database false; a value without an underscore
                          // throws on s[1].
                          string[] s = sTemp.Split(new char[] { '_' });
                          m_CompileOptions.bSourceCodeLocationFile = System.Convert.ToBoolean(s[0]);
                          m_CompileOptions.bSourceCodeLocationDB = System.Convert.ToBoolean(s[1]);
                          break;
                        case "WindowGroup":
                          m_CompileOptions.bWindowGroup = System.Convert.ToBoolean(sTemp);
                          break;
                        case "Windows":
                          m_CompileOptions.bWindows = System.Convert.ToBoolean(sTemp);
                          break;
                        case "Windowsets":
                          m_CompileOptions.bWindowsets = System.Convert.ToBoolean(sTemp);
                          break;
                        case "Wrapping":
                          m_CompileOptions.bWrapping = System.Convert.ToBoolean(sTemp);
                          break;
                      }
                    }
                  }
                  break;
                case "GenerateScriptsOptions":
                  foreach (XmlNode Option in EditorPreference.ChildNodes)
                  {
                    if (Option.NodeType == XmlNodeType.Element)
                    {
                      sTemp = Option.InnerText;
                      sTemp2 = Option.Name;
                      switch (sTemp2)
                      {
                        case "WindowGrilleFilter":
                          m_GenerateScriptOptions.bWindowGrilleFilter = System.Convert.ToBoolean(sTemp);
                          break;
                        case "WindowGrilleDefault":
                          m_GenerateScriptOptions.bWindowGrilleDefault = System.Convert.ToBoolean(sTemp);
                          break;
                        case "WindowTransforms":
                          // The element is named WindowTransforms on disk but fills bPKLibrary120;
                          // Save writes it under the same name.
                          m_GenerateScriptOptions.bPKLibrary120 = System.Convert.ToBoolean(sTemp);
                          break;
                        case "WrapFilter":
                          m_GenerateScriptOptions.bWrapFilter = System.Convert.ToBoolean(sTemp);
                          break;
                        case "Pricing":
                          m_GenerateScriptOptions.bPricing = System.Convert.ToBoolean(sTemp);
                          break;
                        case "BOM":
                          m_GenerateScriptOptions.bBOM = System.Convert.ToBoolean(sTemp);
                          break;
                        case "Drawing":
                          m_GenerateScriptOptions.bDrawing = System.Convert.ToBoolean(sTemp);
                          break;
                        case "EDMLModels":
                          m_GenerateScriptOptions.bEDMLModels = System.Convert.ToBoolean(sTemp);
                          break;
                        case "Limitations":
                          m_GenerateScriptOptions.bLimitations = System.Convert.ToBoolean(sTemp);
                          break;
                      }
                    }
                  }
                  break;
              }
            }
          }
        }
        catch 
        { 
        }
      }

      // Resolved after the loop, and only when the file supplied a non-empty value; otherwise the
      // reset empty string stays.
      if (!string.IsNullOrEmpty(sWindowSetIconFolder))
      {
        m_sWindowSetIconFolder = Relative2Absolute(sWindowSetIconFolder, m_sUserFilesPath);
      }

      // A freshly loaded state counts as unchanged, even though ResetPreferences may have set the
      // flag.
      m_Dirty = false;
    }

    public void SaveIfDirty()
    {
      if (this.m_Dirty)
        this.Save();
    }

    /// <summary>
    /// Overwrites the file, writing each scalar element only when its value differs from the
    /// default that ResetPreferences gives. A Load that finds no element therefore falls back to
    /// that same default. Errors from creating the file propagate.
    /// </summary>
    public void Save()
    {
      using (XmlWriter SettingWriter = XmlWriter.Create(this.GetPrefFileName(), XmlSettingHelper.GetSettings()))
      {
        SettingWriter.WriteStartDocument();
        SettingWriter.WriteStartElement("EditorPreferences");

        if (m_KeepProjectUserSettings)
        {
          SettingWriter.WriteElementString("KeepProjectUserSettings", Boolean.TrueString);
        }

        // Brand IDs of 0 or less are not written, and Load then reads them back as 0.
        if (m_iSelectedBrandID > 0)
        {
          SettingWriter.WriteElementString("SelectedBrandID", m_iSelectedBrandID.ToString());
        }

        if (!string.IsNullOrEmpty(m_sDiffViewerApplication))
        {
          SettingWriter.WriteElementString("DiffViewerApplication", m_sDiffViewerApplication);
        }

        if (!string.IsNullOrEmpty(m_sDiffViewerParameters))
        {
          SettingWriter.WriteElementString("DiffViewerParameters", m_sDiffViewerParameters);
        }

        if (m_iSourceRetrievalTimeoutSeconds.HasValue)
        {
          SettingWriter.WriteElementString("SourceRetrievalTimeoutSeconds", m_iSourceRetrievalTimeoutSeconds.Value.ToString());
        }

        if (!string.IsNullOrEmpty(m_sWindowSetIconFolder))
        {
          SettingWriter.WriteElementString("WindowSetIconFolder", Absolute2Relative(m_sWindowSetIconFolder, m_sUserFilesPath));
        }

        if (m_dctSourceCodePath != null && m_dctSourceCodePath.Count > 0)
        {
          SettingWriter.WriteStartElement("SourceCodePaths");

          foreach (var GroupKeyValuePair in m_dctSourceCodePath)
          {
            // Empty paths are skipped, so after a save and reload such a database falls back to
            // the default folder from GetSourceCodePath.
            if (!string.IsNullOrEmpty(GroupKeyValuePair.Value))
            {
              // The database name becomes an XML element name, so a name that is not a valid
              // element name makes the writer throw.
              SettingWriter.WriteElementString(GroupKeyValuePair.Key, Absolute2Relative(GroupKeyValuePair.Value, m_sUserFilesPath));
            }
          }
          SettingWriter.WriteEndElement();
        }
        // The compile and script options are written on every save, whatever their values.
        this.WriteSettingsToXml(SettingWriter);
        SettingWriter.WriteEndDocument();

        SettingWriter.Flush();
        SettingWriter.Close();
      }

      m_Dirty = false;
    }

    private void WriteSettingsToXml(XmlWriter SettingWriter)
    {
      //Write the values from the compile options.
      SettingWriter.WriteStartElement("CompileOptions");
      SettingWriter.WriteElementString("Common", System.Convert.ToString(m_CompileOptions.bCommon));
      SettingWriter.WriteElementString("GrilleApps", System.Convert.ToString(m_CompileOptions.bGrilleApps));
      SettingWriter.WriteElementString("GrilleEngine", System.Convert.ToString(m_CompileOptions.bGrilleEngine));
      SettingWriter.WriteElementString("GrillePatterns", System.Convert.ToString(m_CompileOptions.bGrillePatterns));
      SettingWriter.WriteElementString("Library", System.Convert.ToString(m_CompileOptions.bLibrary));
      SettingWriter.WriteElementString("MockPKRelease", System.Convert.ToString(m_CompileOptions.bMockPKRelease));
      SettingWriter.WriteElementString("Parametrics", System.Convert.ToString(m_CompileOptions.bParametrics));
      SettingWriter.WriteElementString("PKDriven", System.Convert.ToString(m_CompileOptions.bPKDriven));
      SettingWriter.WriteElementString("PKLibrary", System.Convert.ToString(m_CompileOptions.bPKLibrary));
      SettingWriter.WriteElementString("PKVersion", System.Convert.ToString(m_CompileOptions.iPKVersion));
      // The two flags are joined with an underscore, for example True_False, which the
      // SourceCodeLocation branch of Load splits apart again.
      SettingWriter.WriteElementString("SourceCodeLocation", System.Convert.ToString(m_CompileOptions.bSourceCodeLocationFile.ToString() + "_" + m_CompileOptions.bSourceCodeLocationDB.ToString()));
      SettingWriter.WriteElementString("WindowGroup", System.Convert.ToString(m_CompileOptions.bWindowGroup));
      SettingWriter.WriteElementString("Windows", System.Convert.ToString(m_CompileOptions.bWindows));
      SettingWriter.WriteElementString("Windowsets", System.Convert.ToString(m_CompileOptions.bWindowsets));
      SettingWriter.WriteElementString("Wrapping", System.Convert.ToString(m_CompileOptions.bWrapping));
      SettingWriter.WriteEndElement();

      //write the values from the script options.
      SettingWriter.WriteStartElement("GenerateScriptsOptions");
      SettingWriter.WriteElementString("BOM", System.Convert.ToString(m_GenerateScriptOptions.bBOM));
      SettingWriter.WriteElementString("Drawing", System.Convert.ToString(m_GenerateScriptOptions.bDrawing));
      SettingWriter.WriteElementString("EDMLModels", System.Convert.ToString(m_GenerateScriptOptions.bEDMLModels));
      SettingWriter.WriteElementString("Pricing", System.Convert.ToString(m_GenerateScriptOptions.bPricing));
      SettingWriter.WriteElementString("WindowGrilleDefault", System.Convert.ToString(m_GenerateScriptOptions.bWindowGrilleDefault));
      SettingWriter.WriteElementString("WindowGrilleFilter", System.Convert.ToString(m_GenerateScriptOptions.bWindowGrilleFilter));
      SettingWriter.WriteElementString("WindowTransforms", System.Convert.ToString(m_GenerateScriptOptions.bPKLibrary120));
      SettingWriter.WriteElementString("WrapFilter", System.Convert.ToString(m_GenerateScriptOptions.bWrapFilter));
      SettingWriter.WriteElementString("Limitations",System.Convert.ToString(m_GenerateScriptOptions.bLimitations));
      SettingWriter.WriteEndElement();
    }

    #endregion

    #region source code paths

    /// <summary>
    /// Returns the stored path, or when none is stored or it is empty, UserFilesPath\Source. A
    /// database name ending in HotFix gets HotFix appended with no separator, so BrandHotFix maps
    /// to ...\SourceHotFix.
    /// </summary>
    public string GetSourceCodePath(string databaseName)
    {
      string path;
      m_dctSourceCodePath.TryGetValue(databaseName, out path);

      if (string.IsNullOrEmpty(path))
      {
        path = Path.Combine(m_sUserFilesPath, "Source");

        if (databaseName.EndsWith("HotFix"))
        {
          path = path + "HotFix";
        }
      }

      return (path);
    }

    /// <summary>
    /// Adds or replaces the path and always marks the preferences dirty; the path is kept as given,
    /// and only Save converts it to relative form.
    /// </summary>
    public void AddSourceCodePath(string databaseName, string path)
    {
      m_dctSourceCodePath[databaseName] = path;
      m_Dirty = true;
    }

    #endregion

    #region general util methods

    internal string GetPrefFileName()
    {
      return Path.Combine(m_sUserFilesPath, "EditorPreferences.xml");
    }

    /// <summary>
    /// Path.Combine returns inputPath itself when it is rooted, so rooted paths come back
    /// untouched. Relative ones are normalized: base C:\U\Files with ..\Src gives C:\U\Src.
    /// </summary>
    private static string Relative2Absolute(string inputPath, string basePath)
    {
      string s = Path.Combine(basePath, inputPath);
      if (s != inputPath)
      {
        s = Path.GetFullPath(s);
      }
      return s;
    }

    /// <summary>
    /// Only a non-empty rooted path on the same root as basePath, compared ignoring case, is made
    /// relative; anything else, including an empty string, is returned unchanged.
    /// </summary>
    private static string Absolute2Relative(string inputPath, string basePath)
    {
      if (inputPath.Length > 0 && Path.IsPathRooted(inputPath))
      {
        string sRoot = Path.GetPathRoot(basePath);
        string sRootOfInput = Path.GetPathRoot(inputPath);
        if (sRoot.Equals(sRootOfInput, StringComparison.InvariantCultureIgnoreCase))
        {
          return EvaluateRelativePath(basePath, inputPath);
        }
      }

      return inputPath;
    }

    // This method accepts two strings the represent two files or 
    // directory paths.  The method returns the path of 
    // the second path with a relative path from the first. 
    // If absolutePathB is on a different path than absolutePathA, the 
    // method returns absolutePathB without manipulating it.
    private static string EvaluateRelativePath(string mainDirPath, string absoluteFilePath)
    {
      // Paths are split on the directory separator after trimming it from both ends, so a trailing
      // separator does not add an empty segment.
      string[] firstPathParts = mainDirPath.
        Trim(Path.DirectorySeparatorChar).
        Split(Path.DirectorySeparatorChar);

      string[] secondPathParts = absoluteFilePath.
        Trim(Path.DirectorySeparatorChar).
        Split(Path.DirectorySeparatorChar);

      int sameCounter = 0;
      for (int i = 0; i < Math.Min(firstPathParts.Length, secondPathParts.Length); i++)
      {
        // Segments are compared without regard to case.
        if (!firstPathParts[i].ToLower().Equals(secondPathParts[i].ToLower()))
          break;

        sameCounter++;
      }

      // With no common first segment there is no relative form; Absolute2Relative only calls here
      // on matching roots, so this is normally at least 1.
      if (sameCounter == 0)
      {
        return absoluteFilePath;
      }

      // One .. is added per base segment after the common prefix. For example, base
      // C:\Users\A\Files and target C:\Users\A\Src\Proj share 3 segments and give ..\Src\Proj.
      String newPath = String.Empty;
      for (int i = sameCounter; i < firstPathParts.Length; i++)
      {
        if (i > sameCounter)
        {
          newPath += Path.DirectorySeparatorChar;
        }
        newPath += "..";
      }
      // A target inside the base has no .. steps, so C:\Users\A\Files\Sub gives .\Sub and the base
      // itself gives a lone dot.
      if (String.IsNullOrEmpty(newPath))
      {
        newPath = ".";
      }
      for (int i = sameCounter; i < secondPathParts.Length; i++)
      {
        newPath += Path.DirectorySeparatorChar;
        newPath += secondPathParts[i];
      }
      return newPath;
    }
    #endregion
  }
}
