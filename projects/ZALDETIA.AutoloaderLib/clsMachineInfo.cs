/*
 * Gathers a description of the local machine (runtime and OS version, processor, computer system,
 * operating system, logical disks, .NET Framework folders and version files for known
 * applications) into string fields and lists, and converts that data to and from XML. Every string
 * field starts as "Not Available" and is overwritten only by the gatherer that reads it.
 * GetMachineInformation runs all seven gatherers in turn, and each one catches its own exceptions,
 * so one failing source leaves its fields at their earlier values and the rest still run.
 * GetSerialization writes each value as an element holding a Value attribute. LoadSerilization
 * reads that layout back by taking each element's first attribute.
 */
using System;
using System.Collections;
using System.Reflection;
using System.ComponentModel;
using System.Management;
using System.Web.Services;
using System.Web;
using System.IO;
using System.Xml;
using System.Text;

namespace ZALDETIA.AutoloaderLib
{
	public class clsMachineInfo
	{
		private const string INVALID_DOT_NET = "Invalid Microsoft .Net Framework folder";
		private const string NO_DOT_NET = "Microsoft .Net Framework folder is corrupted";
		/// <summary>
		/// These names are compared exactly, including case, against the files found in the current
		/// directory by GetApplicationsVersion.
		/// </summary>
		private const string BRABEREN_VER_FILE = "_Braberen.ver";
		private const string CALNOVIO_VER_FILE = "_SchedulerBase.ver";
		private const string TRACKPOINT_VER_FILE = "_InventoryManager.ver";
		/// <summary>
		/// Digit group size used by InsertComma, so thousands separators are placed every three
		/// digits from the right.
		/// </summary>
		private const int INS_COMMA = 3;
		/// <summary>
		/// Sentinel left in any field whose gatherer was never called or threw before reaching it.
		/// </summary>
		private const string NOT_AVAILABLE = "Not Available";

		/// <summary>
		/// Directory passed to the constructor and used only to choose which logical disks to
		/// track; unrelated to m_sWindowsDirectory, which comes from the OS query.
		/// </summary>
		private string m_sWindowsDir;
		private string m_sInstalledDir;
		/// <summary>
		/// Filled only by GetComputerSystemInfo and not written by GetSerialization, so after
		/// loading from XML it keeps whatever value the object already had.
		/// </summary>
		private string m_sMachineName;
		private ArrayList m_alLogicalDisks;
		private ArrayList m_alDotNetVersions;
		private ArrayList m_alApplicationsVersion;

		//Environment
		private string m_sDotNetVersion;
		private string m_sEnvVersion;

		//System Info
		private string m_sComputerSystemType;
		private string m_sComputerModel;
		private string m_sComputerManufacturer;

		//Processor
		private string m_sProcessorName;
		private string m_sProcessorArchitecture;
		private string m_sProcessorFamily;
		private string m_sProcessorManufacturer;
		private string m_sProcessorMaxClockSpeed;

		//Operating System
		private string m_sOSName;
		private string m_sOSBuild;
		private string m_sOSVersion;
		private string m_sOSServicePackVersion;
		private string m_sOSManufacturer;
		private string m_sOSLocale;
		private string m_sWindowsDirectory;
		private string m_sFreePhysicalMemory;
		private string m_sTotalPhysicalMemory;
		private string m_sFreeVirtualMemory;
		private string m_sTotalVirtualMemory;

		/// <summary>
		/// Both directories default to "c:", so the two strings are equal and only one logical disk
		/// is tracked.
		/// </summary>
		public clsMachineInfo() : this("c:", "c:")
		{
		}

		public clsMachineInfo(string installedDirectory) : this(installedDirectory, "c:")
		{
		}

		public clsMachineInfo(string installedDirectory, string windowsDirectory)
		{
			m_sMachineName = NOT_AVAILABLE;
			m_sWindowsDir = windowsDirectory;
			m_sInstalledDir = installedDirectory;

			m_alDotNetVersions = new ArrayList();
			m_alApplicationsVersion = new ArrayList();
			m_alLogicalDisks = new ArrayList();

			m_alLogicalDisks.Add(new LogicalDisk(m_sInstalledDir));
			// Exact, case-sensitive string comparison: "C:" and "c:" count as different and
			// produce two entries for the same drive.
			if (m_sInstalledDir != m_sWindowsDir)
			{
				m_alLogicalDisks.Add(new LogicalDisk(m_sWindowsDir));
			}

			m_sDotNetVersion = NOT_AVAILABLE;
			m_sEnvVersion = NOT_AVAILABLE;
			m_sComputerSystemType = NOT_AVAILABLE;
			m_sComputerModel = NOT_AVAILABLE;
			m_sComputerManufacturer = NOT_AVAILABLE;
			m_sProcessorName = NOT_AVAILABLE;
			m_sProcessorArchitecture = NOT_AVAILABLE;
			m_sProcessorFamily = NOT_AVAILABLE;
			m_sProcessorManufacturer = NOT_AVAILABLE;
			m_sProcessorMaxClockSpeed = NOT_AVAILABLE;
			m_sOSName = NOT_AVAILABLE;
			m_sOSBuild = NOT_AVAILABLE;
			m_sOSVersion = NOT_AVAILABLE;
			m_sOSServicePackVersion = NOT_AVAILABLE;
			m_sOSManufacturer = NOT_AVAILABLE;
			m_sOSLocale = NOT_AVAILABLE;
			m_sWindowsDirectory = NOT_AVAILABLE;
			m_sFreePhysicalMemory = NOT_AVAILABLE;
			m_sTotalPhysicalMemory = NOT_AVAILABLE;
			m_sFreeVirtualMemory = NOT_AVAILABLE;
			m_sTotalVirtualMemory = NOT_AVAILABLE;
		}

		/// <summary>
		/// The order does not matter for correctness because no gatherer reads another's results.
		/// The .NET and application lists are never cleared by their gatherers, so calling this
		/// twice appends a second set of entries.
		/// </summary>
		public void GetMachineInformation()
		{
			GetEnvironmentInfo();
			GetProcessorInfo();
			GetComputerSystemInfo();
			GetOperatingSystemInfo();
			GetLogicalDisksInfo();
			GetDotNetVersions();
			GetApplicationsVersion();
		}

		public void GetEnvironmentInfo()
		{
			try
			{
				m_sDotNetVersion = Environment.Version.ToString();
				m_sEnvVersion = Environment.OSVersion.ToString();
			}
			catch (Exception)
			{
			}
		}

		/// <summary>
		/// Returns the first WMI instance of the class by advancing the enumerator once; the result
		/// of MoveNext is not checked. Every caller reads the instance inside its own try/catch.
		/// </summary>
		private static ManagementBaseObject GetFirstInstance(string sClassName)
		{
			using (ManagementClass mcClass = new ManagementClass(sClassName))
			using (ManagementObjectCollection mocInstances = mcClass.GetInstances())
			using (ManagementObjectCollection.ManagementObjectEnumerator enumInstances = mocInstances.GetEnumerator())
			{
				enumInstances.MoveNext();
				return enumInstances.Current;
			}
		}

		public void GetProcessorInfo()
		{
			try
			{
				ManagementBaseObject moProcessor = GetFirstInstance("Win32_Processor");

				m_sProcessorName = moProcessor.Properties["Name"].Value.ToString();

				string sArchitecture = moProcessor.Properties["Architecture"].Value.ToString();
				EnumConverter ecArchitecture = new EnumConverter(typeof(ProcessorArchitectureType));
				// WMI returns the architecture as a number, which is parsed and turned into the
				// matching ProcessorArchitectureType member name by the EnumConverter; if either
				// step throws, the later processor fields stay unset.
				m_sProcessorArchitecture = ecArchitecture.ConvertToString(int.Parse(sArchitecture));

				string sFamily = moProcessor.Properties["Family"].Value.ToString();
				EnumConverter ecFamily = new EnumConverter(typeof(ProcessorFamilyType));
				m_sProcessorFamily = ecFamily.ConvertToString(int.Parse(sFamily));

				m_sProcessorManufacturer = moProcessor.Properties["Manufacturer"].Value.ToString();

				// For example, a MaxClockSpeed of "2400" becomes "2,400" and is stored as "~2,400
				// MHz".
				string sClockSpeed = InsertComma(moProcessor.Properties["MaxClockSpeed"].Value.ToString());
				m_sProcessorMaxClockSpeed = "~" + sClockSpeed + " MHz";
			}
			catch (Exception)
			{
			}
		}

		public void GetComputerSystemInfo()
		{
			try
			{
				ManagementBaseObject moSystem = GetFirstInstance("Win32_ComputerSystem");

				// Each of these calls ToString on the property value, so a null property throws
				// and leaves the remaining computer-system fields at their earlier values.
				m_sMachineName = moSystem.Properties["Name"].Value.ToString();
				m_sComputerSystemType = moSystem.Properties["SystemType"].Value.ToString();
				m_sComputerModel = moSystem.Properties["Model"].Value.ToString();
				m_sComputerManufacturer = moSystem.Properties["Manufacturer"].Value.ToString();
			}
			catch (Exception)
			{
			}
		}

		public void GetOperatingSystemInfo()
		{
			try
			{
				ManagementBaseObject moOS = GetFirstInstance("Win32_OperatingSystem");

				string sName = moOS.Properties["Name"].Value.ToString();
				// Assigning the full name first means that, when the name contains no '|', the
				// Substring call throws. m_sOSName then keeps the whole name, and the OS fields
				// after it stay as they were.
				m_sOSName = sName;
				m_sOSName = sName.Substring(0, sName.IndexOf("|"));
				m_sOSBuild = moOS.Properties["BuildNumber"].Value.ToString();
				m_sOSVersion = moOS.Properties["Version"].Value.ToString();
				m_sOSServicePackVersion = Convert.ToString(moOS.Properties["CSDVersion"].Value);
				m_sOSManufacturer = moOS.Properties["Manufacturer"].Value.ToString();

				string sLocale = moOS.Properties["Locale"].Value.ToString();
				m_sOSLocale = sLocale;
				EnumConverter ecLanguage = new EnumConverter(typeof(OSLanguageType));
				// The locale string is parsed as hexadecimal, for example "1A" gives 26, and then
				// mapped to an OSLanguageType member name. If the parse or the conversion throws,
				// the raw locale string set just above remains.
				m_sOSLocale = ecLanguage.ConvertToString(Convert.ToInt32(sLocale, 16));

				m_sWindowsDirectory = moOS.Properties["WindowsDirectory"].Value.ToString();
				// The memory figures are digit strings, formatted with separators and a KB suffix;
				// for example "8388608" becomes "8,388,608 KB".
				m_sFreePhysicalMemory = InsertComma(moOS.Properties["FreePhysicalMemory"].Value.ToString()) + " KB";
				m_sTotalPhysicalMemory = InsertComma(moOS.Properties["TotalVisibleMemorySize"].Value.ToString()) + " KB";
				m_sFreeVirtualMemory = InsertComma(moOS.Properties["FreeVirtualMemory"].Value.ToString()) + " KB";
				m_sTotalVirtualMemory = InsertComma(moOS.Properties["TotalVirtualMemorySize"].Value.ToString()) + " KB";
			}
			catch (Exception)
			{
			}
		}

		public void GetLogicalDisksInfo()
		{
			try
			{
				// A disk that throws ends the loop, so any disks after it in the list are not
				// refreshed.
				foreach (LogicalDisk ldDisk in m_alLogicalDisks)
				{
					ldDisk.GetLogicalDiskInfo();
				}
			}
			catch (Exception)
			{
			}
		}

		public void GetDotNetVersions()
		{
			try
			{
				string sFrameworkDir = Environment.SystemDirectory.ToString();
				// Strips the last path segment of the system directory and appends the Framework
				// folder; for example "C:\Windows\System32" becomes
				// "C:\Windows\Microsoft.NET\Framework\".
				sFrameworkDir = sFrameworkDir.Substring(0, sFrameworkDir.LastIndexOf("\\"));
				sFrameworkDir += "\\Microsoft.NET\\Framework\\";

				DirectoryInfo diFramework = new DirectoryInfo(sFrameworkDir);
				// If the Framework folder does not exist, GetDirectories throws, the catch
				// swallows it, and not even the fallback entry below is added.
				DirectoryInfo[] diVersions = diFramework.GetDirectories("v*");

				foreach (DirectoryInfo diVersion in diVersions)
				{
					DotNetFramework dnFramework = new DotNetFramework();
					if (diVersion.Name == "v1.0.3705")
					{
						dnFramework.DotNetVersion = DotNetFrameworkType.DotNet_1_Point_0;
						dnFramework.Name = "Microsoft .Net Framework 1.0";
					}
					else if (diVersion.Name == "v1.1.4322")
					{
						dnFramework.DotNetVersion = DotNetFrameworkType.DotNet_1_Point_1;
						dnFramework.Name = "Microsoft .Net Framework 1.1";
					}
					else
					{
						// Any "v*" folder other than the two recognised names is still recorded,
						// marked Invalid, with its folder path.
						dnFramework.DotNetVersion = DotNetFrameworkType.Invalid;
						dnFramework.Name = INVALID_DOT_NET;
					}
					dnFramework.Folder = sFrameworkDir + diVersion.Name + "\\";
					m_alDotNetVersions.Add(dnFramework);
				}

				// Every folder found adds one entry, so this fallback runs only when no "v*"
				// folder exists and the list was still empty from earlier calls.
				if (diVersions.Length == 0 || m_alDotNetVersions.Count == 0)
				{
					DotNetFramework dnNone = new DotNetFramework();
					dnNone.DotNetVersion = DotNetFrameworkType.None;
					dnNone.Name = NO_DOT_NET;
					dnNone.Folder = "Either no valid MS .Net Framework folder exist or user has no read access to Windows SystemDirectory folder.";
					m_alDotNetVersions.Add(dnNone);
				}
			}
			catch (Exception)
			{
			}
		}

		public void GetApplicationsVersion()
		{
			try
			{
				// Version files are looked up in the process's current directory, not in the
				// installed directory given to the constructor.
				DirectoryInfo diCurrent = new DirectoryInfo(Environment.CurrentDirectory);
				FileInfo[] fiVerFiles = diCurrent.GetFiles("*.ver");

				foreach (FileInfo fiVer in fiVerFiles)
				{
					ApplicationTypes appType;
					// Only the three known file names are recorded; any other .ver file is skipped
					// without adding an entry.
					if (fiVer.Name == BRABEREN_VER_FILE)
						appType = ApplicationTypes.Braberen;
					else if (fiVer.Name == CALNOVIO_VER_FILE)
						appType = ApplicationTypes.Calnovio;
					else if (fiVer.Name == TRACKPOINT_VER_FILE)
						appType = ApplicationTypes.Trackpoint;
					else
						continue;

					if (!fiVer.Exists)
						continue;

					string sVersion;
					using (FileStream fsVer = fiVer.OpenRead())
					{
						// The whole file is read as ASCII and trimmed, so a trailing newline in
						// the file does not become part of the version string.
						byte[] abContent = new byte[(int)fsVer.Length];
						fsVer.Read(abContent, 0, abContent.Length);
						sVersion = Encoding.ASCII.GetString(abContent).Trim();
					}

					ApplicationObj appObj = new ApplicationObj();
					appObj.AppType = appType;
					appObj.VersionNumber = sVersion;
					m_alApplicationsVersion.Add(appObj);
				}

				// A single Other entry with version "Unknown" is added when no known version file
				// was found, so the serialized list is never empty after a successful run.
				if (fiVerFiles.Length == 0 || m_alApplicationsVersion.Count == 0)
				{
					ApplicationObj appOther = new ApplicationObj();
					appOther.AppType = ApplicationTypes.Other;
					appOther.VersionNumber = "Unknown";
					m_alApplicationsVersion.Add(appOther);
				}
			}
			catch (Exception)
			{
			}
		}

		/// <summary>
		/// Every scalar value is written as an empty element whose only attribute is Value;
		/// GetAttrValue depends on this layout when reading it back.
		/// </summary>
		private static void WriteValueElement(XmlWriter xwWriter, string sElementName, string sValue)
		{
			xwWriter.WriteStartElement(sElementName);
			xwWriter.WriteAttributeString("Value", sValue);
			xwWriter.WriteEndElement();
		}

		public string GetSerialization()
		{
			// The XML is built in memory and returned as a string, with the root element
			// MachineInformation holding one child section per gatherer.
			MemoryStream msBuffer = new MemoryStream();
			XmlTextWriter xwWriter = new XmlTextWriter(msBuffer, null);
			xwWriter.Formatting = Formatting.Indented;

			xwWriter.WriteStartElement("MachineInformation");

			xwWriter.WriteStartElement("environment");
			WriteValueElement(xwWriter, "dotnetversion", m_sDotNetVersion);
			WriteValueElement(xwWriter, "version", m_sEnvVersion);
			xwWriter.WriteEndElement();

			xwWriter.WriteStartElement("computersystem");
			WriteValueElement(xwWriter, "type", m_sComputerSystemType);
			WriteValueElement(xwWriter, "model", m_sComputerModel);
			WriteValueElement(xwWriter, "manufacturer", m_sComputerManufacturer);
			xwWriter.WriteEndElement();

			xwWriter.WriteStartElement("processor");
			WriteValueElement(xwWriter, "name", m_sProcessorName);
			WriteValueElement(xwWriter, "architecture", m_sProcessorArchitecture);
			WriteValueElement(xwWriter, "family", m_sProcessorFamily);
			WriteValueElement(xwWriter, "manufacturer", m_sProcessorManufacturer);
			WriteValueElement(xwWriter, "maxclockspeed", m_sProcessorMaxClockSpeed);
			xwWriter.WriteEndElement();

			xwWriter.WriteStartElement("operatingsystem");
			WriteValueElement(xwWriter, "name", m_sOSName);
			WriteValueElement(xwWriter, "build", m_sOSBuild);
			WriteValueElement(xwWriter, "version", m_sOSVersion);
			WriteValueElement(xwWriter, "spversion", m_sOSServicePackVersion);
			WriteValueElement(xwWriter, "manufacturer", m_sOSManufacturer);
			WriteValueElement(xwWriter, "locale", m_sOSLocale);
			WriteValueElement(xwWriter, "windowsdir", m_sWindowsDirectory);
			WriteValueElement(xwWriter, "freephysicalmemory", m_sFreePhysicalMemory);
			WriteValueElement(xwWriter, "totalphysicalmemory", m_sTotalPhysicalMemory);
			WriteValueElement(xwWriter, "freevirtualmemory", m_sFreeVirtualMemory);
			WriteValueElement(xwWriter, "totalvirtualmemory", m_sTotalVirtualMemory);
			xwWriter.WriteEndElement();

			xwWriter.WriteStartElement("logicaldisks");
			foreach (LogicalDisk ldDisk in m_alLogicalDisks)
			{
				// Each disk's XML is inserted unescaped, so it must already be well-formed markup
				// for the result to parse in LoadSerilization.
				xwWriter.WriteRaw(ldDisk.GetSerialization());
			}
			xwWriter.WriteEndElement();

			xwWriter.WriteStartElement("dotnetversions");
			foreach (DotNetFramework dnFramework in m_alDotNetVersions)
			{
				xwWriter.WriteStartElement("dotnetversion");
				// The framework type is stored as its integer value and cast back to
				// DotNetFrameworkType on load.
				WriteValueElement(xwWriter, "version", ((int)dnFramework.DotNetVersion).ToString());
				WriteValueElement(xwWriter, "name", dnFramework.Name);
				WriteValueElement(xwWriter, "folder", dnFramework.Folder);
				xwWriter.WriteEndElement();
			}
			xwWriter.WriteEndElement();

			xwWriter.WriteStartElement("applicationsver");
			foreach (ApplicationObj appObj in m_alApplicationsVersion)
			{
				xwWriter.WriteStartElement("applicationver");
				// The application type goes into an element named ApplicationObj as an integer,
				// and LoadSerilization looks it up under that same element name.
				WriteValueElement(xwWriter, "ApplicationObj", ((int)appObj.AppType).ToString());
				WriteValueElement(xwWriter, "version", appObj.VersionNumber);
				xwWriter.WriteEndElement();
			}
			xwWriter.WriteEndElement();

			xwWriter.WriteEndElement();
			// Without this Flush the writer could still hold buffered output, and the bytes taken
			// from the stream below would be incomplete.
			xwWriter.Flush();

			// The writer's UTF-8 bytes are decoded back to text. No WriteStartDocument call is
			// made, so there is no XML declaration.
			byte[] abXml = msBuffer.ToArray();
			string sSerialization = Encoding.UTF8.GetString(abXml);

			xwWriter.Close();
			msBuffer.Close();
			return sSerialization;
		}

		public void LoadSerilization(string serializedData)
		{
			XmlDocument xdDocument = new XmlDocument();
			// LoadXml throws on malformed input; nothing here catches it.
			xdDocument.LoadXml(serializedData);
			LoadSerilization(xdDocument.DocumentElement);
		}

		/// <summary>
		/// The environment, computer system, processor, operating system and logical disk sections
		/// must all exist: SelectSingleNode returns null for a missing one, and the next call on it
		/// throws without being caught. The .NET and application sections are optional.
		/// </summary>
		public void LoadSerilization(XmlNode rootNode)
		{
			XmlNode xnSection;

			xnSection = rootNode.SelectSingleNode("environment");
			m_sDotNetVersion = GetAttrValue(xnSection.SelectSingleNode("dotnetversion"), 0);
			m_sEnvVersion = GetAttrValue(xnSection.SelectSingleNode("version"), 0);

			xnSection = rootNode.SelectSingleNode("computersystem");
			m_sComputerSystemType = GetAttrValue(xnSection.SelectSingleNode("type"), 0);
			m_sComputerModel = GetAttrValue(xnSection.SelectSingleNode("model"), 0);
			m_sComputerManufacturer = GetAttrValue(xnSection.SelectSingleNode("manufacturer"), 0);

			xnSection = rootNode.SelectSingleNode("processor");
			m_sProcessorName = GetAttrValue(xnSection.SelectSingleNode("name"), 0);
			m_sProcessorArchitecture = GetAttrValue(xnSection.SelectSingleNode("architecture"), 0);
			m_sProcessorFamily = GetAttrValue(xnSection.SelectSingleNode("family"), 0);
			m_sProcessorManufacturer = GetAttrValue(xnSection.SelectSingleNode("manufacturer"), 0);
			m_sProcessorMaxClockSpeed = GetAttrValue(xnSection.SelectSingleNode("maxclockspeed"), 0);

			xnSection = rootNode.SelectSingleNode("operatingsystem");
			m_sOSName = GetAttrValue(xnSection.SelectSingleNode("name"), 0);
			m_sOSBuild = GetAttrValue(xnSection.SelectSingleNode("build"), 0);
			m_sOSVersion = GetAttrValue(xnSection.SelectSingleNode("version"), 0);
			m_sOSServicePackVersion = GetAttrValue(xnSection.SelectSingleNode("spversion"), 0);
			m_sOSManufacturer = GetAttrValue(xnSection.SelectSingleNode("manufacturer"), 0);
			m_sOSLocale = GetAttrValue(xnSection.SelectSingleNode("locale"), 0);
			m_sWindowsDirectory = GetAttrValue(xnSection.SelectSingleNode("windowsdir"), 0);
			m_sFreePhysicalMemory = GetAttrValue(xnSection.SelectSingleNode("freephysicalmemory"), 0);
			m_sTotalPhysicalMemory = GetAttrValue(xnSection.SelectSingleNode("totalphysicalmemory"), 0);
			m_sFreeVirtualMemory = GetAttrValue(xnSection.SelectSingleNode("freevirtualmemory"), 0);
			m_sTotalVirtualMemory = GetAttrValue(xnSection.SelectSingleNode("totalvirtualmemory"), 0);

			// The disk list is cleared before its section is looked up, so a missing logicaldisks
			// section leaves the list empty when the exception is thrown.
			m_alLogicalDisks.Clear();
			xnSection = rootNode.SelectSingleNode("logicaldisks");
			foreach (XmlNode xnDisk in xnSection.ChildNodes)
			{
				// The drive passed here is only a starting value; LoadSerialization is expected to
				// replace it from the XML node.
				LogicalDisk ldDisk = new LogicalDisk("C:");
				ldDisk.LoadSerialization(xnDisk);
				m_alLogicalDisks.Add(ldDisk);
			}

			m_alDotNetVersions.Clear();
			xnSection = rootNode.SelectSingleNode("dotnetversions");
			// When this section is absent, the list stays empty after the Clear above instead of
			// keeping its earlier entries.
			if (xnSection != null)
			{
				foreach (XmlNode xnFramework in xnSection.ChildNodes)
				{
					DotNetFramework dnFramework = new DotNetFramework();
					// Convert.ToInt32 throws on a non-numeric value; a number with no matching
					// DotNetFrameworkType member is still cast without a check.
					dnFramework.DotNetVersion = (DotNetFrameworkType)Convert.ToInt32(GetAttrValue(xnFramework.SelectSingleNode("version"), 0));
					dnFramework.Name = GetAttrValue(xnFramework.SelectSingleNode("name"), 0);
					dnFramework.Folder = GetAttrValue(xnFramework.SelectSingleNode("folder"), 0);
					m_alDotNetVersions.Add(dnFramework);
				}
			}

			m_alApplicationsVersion.Clear();
			xnSection = rootNode.SelectSingleNode("applicationsver");
			if (xnSection != null)
			{
				foreach (XmlNode xnApplication in xnSection.ChildNodes)
				{
					ApplicationObj appObj = new ApplicationObj();
					appObj.AppType = (ApplicationTypes)Convert.ToInt32(GetAttrValue(xnApplication.SelectSingleNode("ApplicationObj"), 0));
					appObj.VersionNumber = GetAttrValue(xnApplication.SelectSingleNode("version"), 0);
					m_alApplicationsVersion.Add(appObj);
				}
			}
		}

		public string MachineName
		{
			get { return m_sMachineName; }
		}

		public string DotNetVersion
		{
			get { return m_sDotNetVersion; }
		}

		public string EnvVersion
		{
			get { return m_sEnvVersion; }
		}

		public string ComputerSystemType
		{
			get { return m_sComputerSystemType; }
		}

		public string ComputerModel
		{
			get { return m_sComputerModel; }
		}

		public string ComputerManufacturer
		{
			get { return m_sComputerManufacturer; }
		}

		public string ProcessorName
		{
			get { return m_sProcessorName; }
		}

		public string ProcessorArchitecture
		{
			get { return m_sProcessorArchitecture; }
		}

		public string ProcessorFamily
		{
			get { return m_sProcessorFamily; }
		}

		public string ProcessorManufacturer
		{
			get { return m_sProcessorManufacturer; }
		}

		public string ProcessorMaxClockSpeed
		{
			get { return m_sProcessorMaxClockSpeed; }
		}

		public string OSName
		{
			get { return m_sOSName; }
		}

		public string OSBuild
		{
			get { return m_sOSBuild; }
		}

		public string OSVersion
		{
			get { return m_sOSVersion; }
		}

		public string OSServicePackVersion
		{
			get { return m_sOSServicePackVersion; }
		}

		public string OSManufacturer
		{
			get { return m_sOSManufacturer; }
		}

		public string OSLocale
		{
			get { return m_sOSLocale; }
		}

		public string WindowsDirectory
		{
			get { return m_sWindowsDirectory; }
		}

		public string FreePhysicalMemory
		{
			get { return m_sFreePhysicalMemory; }
		}

		public string TotalPhysicalMemory
		{
			get { return m_sTotalPhysicalMemory; }
		}

		public string FreeVirtualMemory
		{
			get { return m_sFreeVirtualMemory; }
		}

		public string TotalVirtualMemory
		{
			get { return m_sTotalVirtualMemory; }
		}

		/// <summary>
		/// These properties return the object's own lists, so changes a caller makes are seen by
		/// GetSerialization and by later gatherer calls.
		/// </summary>
		public ArrayList LogicalDisks
		{
			get { return m_alLogicalDisks; }
		}

		public ArrayList DotNetVersions
		{
			get { return m_alDotNetVersions; }
		}

		public ArrayList ApplicationsVersion
		{
			get { return m_alApplicationsVersion; }
		}

		/// <summary>
		/// Inserts commas from right to left, computing each position from the original length;
		/// earlier insertions only shift text to their right, so the positions stay valid. For
		/// "1234567" the comma goes in at index 4, giving "1234,567", then at index 1, giving
		/// "1,234,567". Inputs of three or fewer characters, including an empty string, are
		/// returned unchanged.
		/// </summary>
		private string InsertComma(string input)
		{
			string sResult = input;
			int iLength = input.Length;
			for (int iPos = INS_COMMA; iPos < iLength; iPos += INS_COMMA)
			{
				sResult = input.Insert(iLength - iPos, ",");
				input = sResult;
			}
			return sResult;
		}

		private string GetAttrValue(XmlNode node, int Count)
		{
			// Returns the Value of the attribute at the given position; every caller passes 0,
			// which relies on Value being the first attribute. A null node or a node with no
			// attributes throws.
			return node.Attributes.Item(Count).Value;
		}
	}
}
