/*
 * Collects facts about one logical disk through WMI and keeps each one as display text: name,
 * description, drive type name, file system, and size and free space in comma-grouped MB. Each
 * field starts as "Not Available" and is filled by GetLogicalDiskInfo, which stops quietly at the
 * first failure. GetSerialization writes the fields as an XML fragment. LoadSerilization and
 * LoadSerialization read such a fragment back into the same fields, so a disk can be described
 * without querying WMI.
 */
using System;
using System.Xml;
using System.IO;
using ZALDETIA.AutoloaderLib;
using System.Management;
using System.ComponentModel;

namespace ZALDETIA.AutoloaderLib
{
	public class LogicalDisk
	{
		/// <summary>
		/// Placed between single quotes as the key in the Win32_LogicalDisk path.
		/// </summary>
		private string m_sRootDirectory;
		private string m_sLogicalDiskName;
		private string m_sLogicalDiskDescription;
		private	string m_sLogicalDiskType;
		private string m_sLogicalDiskFileSystem;
		private string m_sLogicalDiskSize;		
		private string m_sLogicalDiskFreeSpace;
					
		/// <summary>
		/// Digits per comma group, and also the offset of the first comma from the right.
		/// </summary>
		const int INS_COMMA = 3;

		public LogicalDisk(string rootDirectory)
		{
			m_sRootDirectory = rootDirectory;
			m_sLogicalDiskName = "Not Available";
			m_sLogicalDiskDescription = "Not Available";
			m_sLogicalDiskType = "Not Available";
			m_sLogicalDiskFileSystem = "Not Available";
			m_sLogicalDiskSize = "Not Available";
			m_sLogicalDiskFreeSpace = "Not Available";
		}

		/// <summary>
		/// Fields are set in order, and any exception is swallowed. If a property comes back null,
		/// ToString throws, so the fields set before it keep their new values and the rest stay
		/// "Not Available".
		/// </summary>
		public void GetLogicalDiskInfo()
		{
			try
			{
				ManagementPath p = new ManagementPath();
				p = ManagementPath.DefaultPath;
				p.RelativePath = "Win32_LogicalDisk='" + m_sRootDirectory + "'";

				ManagementObject PhysicalDrive = new ManagementObject(p);
				// Get loads the instance from WMI and throws if no disk matches the key.
				PhysicalDrive.Get();

				m_sLogicalDiskName = PhysicalDrive["Name"].ToString();
				m_sLogicalDiskDescription = PhysicalDrive["Description"].ToString();
				m_sLogicalDiskFileSystem = PhysicalDrive["FileSystem"].ToString();

				m_sLogicalDiskType = PhysicalDrive["DriveType"].ToString();

				// en is used only to supply the DriveType type to the converter.
				Enum en = (Enum)DriveType.Unknown;
				EnumConverter em = new EnumConverter(en.GetType());
				// The numeric code is turned into the matching member name, so 3 becomes
				// "LocalDisk". A code with no member throws and ends the method.
				m_sLogicalDiskType = em.ConvertToString(int.Parse(m_sLogicalDiskType));

				// DRIVE SIZE INFO
				string sDriveSize = PhysicalDrive["Size"].ToString();
				
				long lDriveSize = long.Parse(sDriveSize);  //Convert to long
				// Integer division by 1,024,000 truncates. 500,107,862,016 bytes gives 488,386,
				// shown as "488,386 MB".
				sDriveSize = (lDriveSize / 1024000).ToString();  //Convert to MB

				sDriveSize = InsertComma(sDriveSize);  //Insert the comma
				
				m_sLogicalDiskSize = sDriveSize + " MB";
	
				// FREE SPACE
				sDriveSize = PhysicalDrive["FreeSpace"].ToString();
				
				lDriveSize = long.Parse(sDriveSize);  //Convert to long
				sDriveSize = (lDriveSize / 1024000).ToString();  //Convert to MB

				sDriveSize = InsertComma(sDriveSize);  //Insert the comma
				
				m_sLogicalDiskFreeSpace = sDriveSize + " MB";
			}
			catch (Exception )
			{
			}		
		}

		/// <summary>
		/// Builds the XML as UTF-8 bytes and decodes them back to text as UTF-8. Each value sits
		/// in a "Value" attribute, and LoadSerialization reads it
		/// back by position.
		/// </summary>
		public string GetSerialization()
		{
			string result = "";

			// Use a simple UTF-8 encoder with no byte-order mark.
			// Can't anticipate where the data is going 
			// (this way we'll support a wider range of apps).
			
			byte[] array = null;


			MemoryStream stream = new MemoryStream();
			
			// No WriteStartDocument is called, so the output begins at the logicaldisk element
			// with no XML declaration.
			XmlTextWriter tw = new XmlTextWriter(stream,null);

			tw.Formatting = System.Xml.Formatting.Indented;

			// Start writing the document
			tw.WriteStartElement("logicaldisk");

			tw.WriteStartElement("name");
			tw.WriteAttributeString("Value", m_sLogicalDiskName);
			tw.WriteEndElement();

			tw.WriteStartElement("description");
			tw.WriteAttributeString("Value", m_sLogicalDiskDescription);
			tw.WriteEndElement();

			tw.WriteStartElement("type");
			tw.WriteAttributeString("Value", m_sLogicalDiskType);
			tw.WriteEndElement();

			tw.WriteStartElement("filesystem");
			tw.WriteAttributeString("Value", m_sLogicalDiskFileSystem);
			tw.WriteEndElement();

			tw.WriteStartElement("size");
			tw.WriteAttributeString("Value", m_sLogicalDiskSize);
			tw.WriteEndElement();
		
			tw.WriteStartElement("freespace");
			tw.WriteAttributeString("Value", m_sLogicalDiskFreeSpace);
			tw.WriteEndElement();

			tw.WriteEndElement();  //Close </logicaldisk>

			// Flush must come before ToArray, or buffered output would be missing from the array.
			tw.Flush();
			array = stream.ToArray();

			result = System.Text.Encoding.UTF8.GetString(array);

			tw.Close();
			tw = null;
			stream.Close();
			stream = null;

			return result;
		}

		/// <summary>
		/// Parses the text, which throws on malformed XML, and hands the root element to
		/// LoadSerialization.
		/// </summary>
		public void LoadSerilization(string serializedData)
		{
			XmlDocument controlSettings = new XmlDocument();
			controlSettings.XmlResolver = null;
			controlSettings.LoadXml(serializedData);
	
			XmlNode Logical_DS = (XmlNode)controlSettings.DocumentElement;

			LoadSerialization(Logical_DS);
		}

		/// <summary>
		/// Each child element is found by name with SelectSingleNode. A missing child gives null
		/// and makes GetAttrValue throw, and fields assigned earlier keep their new values.
		/// </summary>
		public void LoadSerialization(XmlNode node)
		{
			XmlNode LDNode = node.SelectSingleNode("name");
			m_sLogicalDiskName = GetAttrValue(LDNode, 0);
	
			LDNode = node.SelectSingleNode("description");
			m_sLogicalDiskDescription = GetAttrValue(LDNode, 0);

			LDNode = node.SelectSingleNode("type");
			m_sLogicalDiskType = GetAttrValue(LDNode, 0);

			LDNode = node.SelectSingleNode("filesystem");
			m_sLogicalDiskFileSystem = GetAttrValue(LDNode, 0);

			LDNode = node.SelectSingleNode("size");
			m_sLogicalDiskSize = GetAttrValue(LDNode, 0);

			LDNode = node.SelectSingleNode("freespace");
			m_sLogicalDiskFreeSpace = GetAttrValue(LDNode, 0);
		}

		public string LogicalDiskName
		{
			get{return m_sLogicalDiskName;}
		}
		public string LogicalDiskDescription
		{
			get{return m_sLogicalDiskDescription;}
		}
		public string LogicalDiskType
		{
			get{return m_sLogicalDiskType;}
		}
		public string LogicalDiskFileSystem
		{
			get{return m_sLogicalDiskFileSystem;}
		}
		public string LogicalDiskSize
		{
			get{return m_sLogicalDiskSize;}
		}
		public string LogicalDiskFreeSpace
		{
			get{return m_sLogicalDiskFreeSpace;}
		}
		
		/// <summary>
		/// Commas go in from the right at positions counted from the original length. For "1234567"
		/// (length 7) a comma goes in at index 4, giving "1234,567", then at index 1, giving
		/// "1,234,567". Strings of three digits or fewer come back unchanged.
		/// </summary>
		private string InsertComma(string input)
		{
			string outPut = input;
			int INPUT_LENGTH = input.Length;
			for (int i=INS_COMMA; i<INPUT_LENGTH; i=i+3)
			{
				outPut = input.Insert(INPUT_LENGTH-i, ",");
				input = outPut;
			}
			return outPut;
		}

		private string GetAttrValue(XmlNode node, int Count)
		{
			XmlNamedNodeMap NDN  = node.Attributes;
			// Returns the attribute at position Count. An element with too few attributes gives
			// null here, and reading Value then throws.
			return NDN.Item(Count).Value;
		}
	}
}
