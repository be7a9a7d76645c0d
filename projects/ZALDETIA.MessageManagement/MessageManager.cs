/*
 * Extracts results from XML replies whose root is ZALDETIAMessages by walking the ZALDETIAMessage
 * children in document order and reading each one's first child by position: the first attribute
 * is the status and the second, if present, is extra text. AcquireObject selects the message whose
 * type attribute matches the requested object type, while CheckMessageStatus reads the first
 * messagedata child. IsPending and CreateFriendlyString scan for a pending status or a message
 * attribute. fHasValidXML in the result separates unparsable input from a valid reply that has no
 * match.
 */
using System;
using System.Collections;
using System.Xml;
using System.Globalization ;

namespace ZALDETIA.MessageManagement
{
	/// <summary>
	/// Parses replies shaped as a ZALDETIAMessages root holding ZALDETIAMessage children, each with a
	/// first child carrying status attributes.
	/// </summary>
	public class MessageManager
	{
		/// <summary>
		/// Example: with sObjectType "user", the reply &lt;ZALDETIAMessages&gt;&lt;ZALDETIAMessage
		/// type="user" CultureInfo="fr-FR"&gt;&lt;obj s="pass"
		/// m="ok"&gt;&lt;a/&gt;&lt;/obj&gt;&lt;/ZALDETIAMessage&gt;&lt;/ZALDETIAMessages&gt; yields
		/// fReturn true, sXMLObject "&lt;a/&gt;", sAdditionalInfo "ok" and format set to fr-FR; the
		/// child's attribute names don't matter, only their order.
		/// </summary>
		public static MessagingReturnStatus AcquireObject(string sXMLMessage , string sObjectType,ref string sXMLObject, out IFormatProvider format)
		{
			MessagingReturnStatus rtn = new MessagingReturnStatus ();
			// The constructor defaults fReturn to true, so it is cleared here because the message
			// loop runs only while it is false.
			rtn.fReturn = false;
			rtn.fHasValidXML = false;
			rtn.sAdditionalInfo = "No message found.";
			IFormatProvider provider =null;
			format = null;

			XmlDocument doc = new XmlDocument();
			// With no resolver, external DTDs and entities referenced by the message are not
			// fetched.
			doc.XmlResolver = null;
			try
			{
				doc.LoadXml ( sXMLMessage );
			}
			catch
			{
				// Unparsable input returns early with fHasValidXML false, format null and
				// sXMLObject untouched.
				return rtn;
			}
			
			rtn.fHasValidXML = true;
			
			XmlNode root = doc.DocumentElement;
			if ((root != null) && root.Name.Equals( "ZALDETIAMessages" ) && root.HasChildNodes) 
			{		      
				root = root.FirstChild;
				
				while ((root != null) && ( rtn.fReturn == false) )
				{
					if (root.Name.Equals( "ZALDETIAMessage" ))
					{
                        if (root.Attributes != null)
                        {
                            XmlNode formatnode = root.Attributes.GetNamedItem("CultureInfo");
                            if (formatnode == null)
                            {
                                provider = CultureInfo.InvariantCulture;
                            }
                            else
                            {
                                // An unrecognised culture name makes this constructor throw, and
                                // nothing here catches it.
                                provider = (IFormatProvider) new CultureInfo(formatnode.Value, true);
                            }
                        }
						IEnumerator enum1 = root.Attributes.GetEnumerator();
						enum1.Reset ();
						XmlAttribute att;
						String sValue;

						while ( enum1.MoveNext() )
						{		
							att = (XmlAttribute) enum1.Current;
							if (att.Name.Equals( "type" ))
							{
								sValue = Convert.ToString( att.Value );
								if (sValue.Equals( sObjectType ))
								{
									// Reads the child through its own variable, so the outer
									// loop's NextSibling continues from the message.
									XmlNode child = root.FirstChild;
									if ((child != null) && (child.Attributes != null))
									{
										IEnumerator enum2 = child.Attributes.GetEnumerator();
										enum2.Reset ();
										if ( enum2.MoveNext() ) 
										{
											att = (XmlAttribute) enum2.Current;
											sValue = Convert.ToString( att.Value );

											// A status other than "pass" only raises
											// fDisplayMessage, and the outer loop keeps going, so
											// a later message of the same type can still succeed
											// and overwrite sAdditionalInfo.
											if (sValue.Equals( "pass" ))
											{
												sXMLObject = child.InnerXml ;
												rtn.fReturn = true;

											}
											else
												rtn.fDisplayMessage = true ;

											if ( enum2.MoveNext() )
											{
												att = (XmlAttribute) enum2.Current;
												rtn.sAdditionalInfo = Convert.ToString( att.Value );
											}
											// format is set only once a matching message's child
											// has an attribute, and otherwise stays null even
											// though provider was computed.
											format = provider;
											// Leaves the attribute loop only; the outer loop stops
											// because fReturn is true, or moves to the message's
											// sibling.
											break;
										}

									}
								}
							}
						}
					}					
					root = root.NextSibling;
				}

			}
			// When nothing matches, the result keeps fReturn false and "No message found." but has
			// fHasValidXML true.
			return rtn;
		}
		//Overload
		public static MessagingReturnStatus AcquireObject(string sXMLMessage , string sObjectType,ref string sXMLObject)
		{
			// This overload discards the culture provider.
			IFormatProvider fmt =null;
			return AcquireObject(sXMLMessage,sObjectType,ref sXMLObject,out fmt);
		}

		/// <summary>
		/// Unlike AcquireObject, the message type is ignored here and the first child must be named
		/// messagedata.
		/// </summary>
		public static MessagingReturnStatus CheckMessageStatus(string sXMLMessage)
		{
			MessagingReturnStatus rtn = new MessagingReturnStatus ();
			rtn.fReturn = false;
			rtn.fHasValidXML = false;
			rtn.sAdditionalInfo = "No message found.";

			XmlDocument doc = new XmlDocument();
			doc.XmlResolver = null;
			try
			{
				doc.LoadXml ( sXMLMessage );
			}
			catch
			{
				return rtn;
			}
			
			rtn.fHasValidXML = true;

			XmlNode root = doc.DocumentElement;
			if ((root != null) && root.Name.Equals( "ZALDETIAMessages" ) && root.HasChildNodes) 
			{		      
				root = root.FirstChild;
				
				while ((root != null) && ( rtn.fReturn == false) )
				{
					if (root.Name.Equals( "ZALDETIAMessage" ))
					{
						XmlNode child = root.FirstChild;
						if ((child != null) && child.Name.Equals( "messagedata" ))
						{
							IEnumerator enum1 = child.Attributes.GetEnumerator();
							enum1.Reset ();
							if ( enum1.MoveNext() )
							{
								XmlAttribute att = (XmlAttribute) enum1.Current;
								String sValue = Convert.ToString( att.Value );
								if (sValue.Equals( "pass" ))
								{
									// A second attribute on messagedata replaces this inner XML
									// just below.
									rtn.sAdditionalInfo = child.InnerXml ;
									rtn.fReturn = true;
								}
								if ( enum1.MoveNext() )
								{
									att = (XmlAttribute) enum1.Current;
									rtn.sAdditionalInfo = Convert.ToString( att.Value );
								}
								// This break leaves the message loop itself, so only the first
								// messagedata child with an attribute is examined, whether it
								// passed or not.
								break; 
							}
						}
					}
					// root still points at the message, so this walks the message's
					// siblings.
					root = root.NextSibling;
				}
			}
			return rtn;

		}


		/// <summary>
		/// Scans the root's direct children for a status element whose first attribute is
		/// "pending", whatever the root is named; malformed XML throws from LoadXml to the caller.
		/// </summary>
		public static bool IsPending( string sXMLObject )
		{
			bool fRC = false;
			XmlDocument doc = new XmlDocument();
			doc.XmlResolver = null;
			doc.LoadXml ( sXMLObject );

			XmlNode root = doc.DocumentElement;
			if ( root != null)
			{
				root = root.FirstChild;
				while ( root != null )
				{
                    if (root.Name.Equals("status"))
                    {
                        IEnumerator enum1 = root.Attributes.GetEnumerator();
                        enum1.Reset();
                        if (enum1.MoveNext())
                        {
                            XmlAttribute att = (XmlAttribute)enum1.Current;
                            String sValue = Convert.ToString(att.Value);
                            if (sValue.Equals("pending" ))
                            {
                                fRC = true;
                                break;
                            }
                        }
                    }
					root = root.NextSibling ;
				}		
			}
			return fRC;

		}
		/// <summary>
		/// Returns the message attribute of the first ZALDETIAMessage child that has one, or an
		/// empty string.
		/// </summary>
		public static string CreateFriendlyString(string sXMLMessage )
		{
			string sFriendlyMessage = "";

			XmlDocument doc = new XmlDocument();
			doc.XmlResolver = null;
			// A parse failure here is not caught and reaches the caller.
			doc.LoadXml ( sXMLMessage );
			XmlNode root = doc.DocumentElement;

			if ( (root != null) && root.Name.Equals("ZALDETIAMessages") && root.HasChildNodes)
			{
				root = root.FirstChild ;
				while ( root != null)
				{
					if ( root.Name.Equals( "ZALDETIAMessage" ) )
					{
						XmlNode child = root.FirstChild ;
						if ( (child != null) && (child.Attributes != null) )
						{
							IEnumerator enum1 = child.Attributes.GetEnumerator();
							enum1.Reset ();
							while ( enum1.MoveNext() )
							{
								XmlAttribute att = (XmlAttribute) enum1.Current;
								if ( att.Name.Equals("message") )
								{
									sFriendlyMessage = Convert.ToString( att.Value );
									return sFriendlyMessage;
								}
							}
						}
					}
					root = root.NextSibling;
				}
			}

			return sFriendlyMessage;
		}
	}
}
