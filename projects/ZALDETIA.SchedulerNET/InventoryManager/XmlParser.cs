/*
 * Reads ImportDBF.config from the assembly's folder and builds the conversion definition for the
 * chosen dbf file. VerifyTable walks the children of /ImportDBFConfig/Tables and compares each
 * one's first attribute with the file name, ignoring case. For the first match, it reads the
 * second attribute as the import flag and turns the Name and FieldMappings children into a
 * TableConversionDefinition holding FieldMapping and OriginalField objects. It reports the outcome
 * through the ref Status, and the returned definition is non-null only when Status is Success.
 */
using System;
using System.Xml;
using System.Windows.Forms;
using System.Collections;

namespace ZALDETIA.InventoryManager
{
	public class XmlParser
	{
		/// <summary>
		/// On the normal path it advances the progress bar twice, once after loading and once at
		/// the end; a load failure returns before either.
		/// </summary>
		public static TableConversionDefinition VerifyTable(IImportThread oTStatus, string FileName, ref StartImportStatus Status)
		{
			TableConversionDefinition oReturn = null;
			bool bFound = false, bImportable = false;
			string sFilePath = typeof(XmlParser).Assembly.Location;
			// Takes the folder of the assembly's location and appends ImportDBF.config.
			sFilePath = sFilePath.Substring(0, sFilePath.LastIndexOf("\\")) + "\\ImportDBF.config";
			XmlTextReader reader = null;
			reader = new XmlTextReader(sFilePath);
			reader.WhitespaceHandling = WhitespaceHandling.None;
			XmlDocument defDoc = new XmlDocument();

			try 
			{
				defDoc.Load(reader);
			} 
			catch(Exception exc) 
			{
				oTStatus.Status = "Exception occurred: " + exc.Message;
				Status = StartImportStatus.XmlError;
				return null;
			}
			finally
			{
				reader.Close();
			}

			XmlNode tables = defDoc.SelectSingleNode("/ImportDBFConfig/Tables");
			oTStatus.UpdateProgressBar();
			if(tables != null) 
			{
				foreach( XmlNode table in tables.ChildNodes ) 
				{
					// get attributes of table
					XmlNamedNodeMap table_attrs = table.Attributes;
					// Relies on attribute order, not on attribute names: the first attribute is
					// the file name and the second is the import flag.
					string tableFileName = table_attrs.Item(0).Value.ToLower();
					// check file name
					if(tableFileName == FileName.ToLower()) 
					{
						bFound = true;
						bool bImport = System.Convert.ToBoolean(table_attrs.Item(1).Value.ToLower());
						if(!bImport) 
						{
							// The first match ends the search; a table marked not importable
							// leaves oReturn null.
							break;
						}
						else
							bImportable = true;

						try 
						{
							// setup table
							XmlNode tableItem, fieldItem, dataType, newField, origFields;
							oReturn = new TableConversionDefinition();
							oReturn.FileName = tableFileName.Replace("&", "&&");
							oReturn.Import = bImport;
							// A table without a Name element still returns a definition, with an
							// empty Name and no mappings, and is reported as Success.
							tableItem = table.SelectSingleNode("Name");
							if(tableItem != null) 
							{
								oReturn.Name = tableItem.InnerText;
								tableItem = table.SelectSingleNode("FieldMappings");
								if(tableItem != null) {
									foreach(XmlNode field in tableItem.ChildNodes) 
									{
										FieldMapping oFm = new FieldMapping();
										dataType = field.SelectSingleNode("DataType");
										oFm.FieldType = dataType.InnerText.ToLower();
										newField = field.SelectSingleNode("NewField");
										oFm.NewFieldName  = newField.InnerText;
										origFields = field.SelectSingleNode("OrigFields");
										foreach(XmlNode origField in origFields.ChildNodes) 
										{
											// get original field names
											OriginalField oOf = new OriginalField();
											table_attrs = origField.Attributes;
											// The first attribute of each OrigFields child sets
											// the kind. lookup, multiply and add keep the text as
											// a field name, and static keeps it as a value. Any
											// other kind still adds an OriginalField with the
											// constructor defaults: type Lookup, and an empty name
											// and value.
											string sFieldType = table_attrs.Item(0).Value.ToLower();
											switch(sFieldType)
											{
												case "lookup":
													oOf.FieldType = OriginalFieldType.Lookup;
													oOf.FieldName = origField.InnerText;
													oOf.FieldValue = null;
													break;
												case "static":
													oOf.FieldType = OriginalFieldType.Static;
													oOf.FieldName = null;
													oOf.FieldValue = origField.InnerText;
													break;
												case "multiply":
													oOf.FieldType = OriginalFieldType.Multiply;
													oOf.FieldName = origField.InnerText;
													oOf.FieldValue = null;
													break;
												case "add":
                                                    oOf.FieldType = OriginalFieldType.Add;
													oOf.FieldName = origField.InnerText;
													oOf.FieldValue = null;
													break;
											}
											oFm.OriginalFieldNames.Add(oOf);
										}
										oReturn.FieldMappings.Add(oFm);
									}
								}
							}
							break;
						} 
                        catch 
						{
							oReturn = null;
							Status = StartImportStatus.XmlError;
							break;
						}
					} // end if(tableFileName == FileName)
				} // end foreach(XmlNode)
			} // end if(tables != null)
			
			oTStatus.UpdateProgressBar();
			// The checks run in order, so NotFound beats NotImportable, which beats XmlError;
			// Success needs a found, importable table and a built definition.
			if(!bFound)
				Status = StartImportStatus.NotFound;
			else if(bFound && !bImportable)
				Status = StartImportStatus.NotImportable;
			else if(bFound && bImportable && oReturn == null)
				Status = StartImportStatus.XmlError;
			else if(bFound)
				if(bImportable)
					Status = StartImportStatus.Success;
			return oReturn;
		} // end method VerifyTable()
	} // end class XmlParser

	/// <summary>
	/// FieldMappings holds FieldMapping objects in config order, and ImportTable applies them in
	/// that order.
	/// </summary>
	public class TableConversionDefinition
	{
		public string Name;
		public string FileName;
		public bool Import;
		public ArrayList FieldMappings;
		public TableConversionDefinition() 
		{
			Name = "";
			FileName = "";
			Import = false;
			FieldMappings = new ArrayList();
		}
	}

	/// <summary>
	/// FieldType is one of the lowercase names ImportTable switches on; OriginalFieldNames holds
	/// OriginalField objects, and the first gives the starting value.
	/// </summary>
	public class FieldMapping 
	{
		public string FieldType;
		public string NewFieldName;
		public ArrayList OriginalFieldNames;
		public FieldMapping() 
		{
			FieldType = "";
			NewFieldName = "";
			OriginalFieldNames = new ArrayList();
		}
	}

	/// <summary>
	/// FieldName is used by lookup and operand entries and FieldValue by static ones; the parser
	/// sets the unused one to null.
	/// </summary>
	public class OriginalField
	{
		public string FieldName;
		public OriginalFieldType FieldType;
		public string FieldValue;
		public OriginalField()
		{
			FieldName = "";
			FieldType = OriginalFieldType.Lookup;
			FieldValue = "";
		}
	}
} // end ns ZALDETIA.InventoryManager
