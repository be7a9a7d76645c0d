/*
 * Plain data holders whose public fields XmlSerializer writes and reads as child elements; the
 * XmlType attribute on each class puts every type in one shared XML namespace.
 */
namespace ZALDETIA.AutoloaderLib.sSecureService
{
	using System.Xml.Serialization;
	using System;
	using System.Web.Services; 
	using System.ComponentModel;
	using System.Web.Services.Protocols;
	using System.Web.Services;
	
	[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
	public class UserData 
	{
		
		public string UserName;
		
		public string Password;
		
		public string SecurityXML;
		
		public string QuoteHeaderConfigXML;
		
		public System.DateTime LastUpdate;
		
		/// <summary>
		/// Value-type fields such as these Guids, the floats and the bool keep their defaults
		/// (Guid.Empty, 0, false) when the XML being deserialized leaves out their element.
		/// </summary>
		public System.Guid UserID;
		
		public string SessionID;
		
		public System.Guid MachineID;
		
		public System.Guid GroupID;
		
		public bool Manufacturer;
		
		public float MinMarkupPct;
		
		public float MaxMarkupPct;
		
		public float MinMarkupAmt;
		
		public float MaxMarkupAmt;
	}
	
	[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
	public class UserXml 
	{
		
		public string sUserToClientXml;
	}
	
	[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
	public class UserClient 
	{
		
		/// <summary>
		/// Here the IDs and SecurityLevel are strings, unlike the Guid and Int32 fields of the same
		/// names in UserData and Group.
		/// </summary>
		public string UserID;
		
		public string UserName;
		
		public string ClientID;
		
		public string ClientName;
		
		public string SecurityXML;
		
		public string SecurityLevel;
	}

	[System.Xml.Serialization.XmlTypeAttribute(Namespace="http://tempuri.org/")]
	public class Group 
	{
		
		public System.Guid GroupID;
		
		public string Name;
		
		public string SecurityXML;
		
		public string Description;
		
		public Int32 SecurityLevel;

		public Int32 CanEditXML;

	}
}
