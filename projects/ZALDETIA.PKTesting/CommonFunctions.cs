using System;
using System.Collections;
using System.Collections.Generic;
using System.Data;
using System.IO;
using System.Text;
using System.Windows.Forms;
using System.Drawing;
using System.Xml;
using ZALDETIA.ApplicationObject;
using TormeVex;
using ZALDETIA.CallOldParadigm;
using TormeVex.Brands;
using TormeVex.NameValue;
using TormeVex.Quotation;
using ZALDETIA.GeneralUI;
using ZALDETIA.User;
using Microsoft.XmlDiffPatch;
using WeltaRia.ProgrammingPoints;

namespace ZALDETIA.PKTesting
{
	/// <summary>Common functions used by the testing classes.</summary>
	public class CommonFunctions
	{
		/// <summary>
		/// Writes the data to the file, overwriting any existing content.
		/// </summary>
		/// <param name="FileName">Path of the file to write.</param>
		/// <param name="Data">Text to write.</param>
		public static void WriteFile(string FileName, string Data)
		{
			// The writer is not closed if Write throws.
			StreamWriter writer = new StreamWriter(FileName, false);
			writer.Write(Data);
			writer.Close();
		}

		/// <summary>
		/// Get a list of ALL the brands that this user has access to.
		/// </summary>
		/// <param name="parentForm">Window that called this method.</param>
		/// <param name="appObject">Application object.</param>
		/// <param name="clientID">ID of the client we're working with. We need this to get user access.</param>
		/// <param name="versionInfo">Configurator we're getting all brands for.</param>
		internal static BrandList GetAvailableBrands(Form parentForm, clsApplicationObject appObject, Guid clientID, ConfiguratorStruct versionInfo)
		{
			// The list of available brands for the user. Not display
			BrandList brandList;
			// ConfiguratorRequest object for configurator we want to load.
			CallConfigurator oConfiguratorRequest;

			//Load the configurator
			oConfiguratorRequest = GetCallConfigurator(versionInfo, appObject, GetQuote(appObject, clientID, null, null, false), parentForm.Handle);
			//Load brand list.

			// We want all brands possible, so we need to pass the configurator class name, and the version
			brandList = new BrandList();

			return oConfiguratorRequest.GetBrands(brandList, false, true);
		}

		/// <summary>
		/// Show the brand selection screen if the configurator has more than one brand.
		/// </summary>
		/// <param name="parentForm">Window that called this method.</param>
		/// <param name="appObject">Application object.</param>
		/// <param name="clientID">ID of the client we're working with. We need this to get user access.</param>
		/// <param name="versionInfo">Configurator we're getting a brand for.</param>
		/// <param name="EnableBrandFiltering">True to restrict the list to the brands of the user.</param>
		internal static Brand SelectBrand(Form parentForm, clsApplicationObject appObject, Guid clientID, ConfiguratorStruct versionInfo, bool EnableBrandFiltering)
		{
			// A negative PKVersion stands for the newest PK, whose brand list is not checked here.
			// Only an explicit version with no local brands is rejected.
			if (versionInfo.BrandIDs.Count == 0 && versionInfo.PKVersion >= 0)
			{
				MessageBox.Show(parentForm, PKTestingResources.Strings.ThereAreNoBrandsAvailableLocallyForPK + versionInfo.PKVersion + ".",
					PKTestingResources.Strings.DataNotAvailable);
				return null;
			}

			// Get the client security xml and put it in the user object
			appObject.User.ConfiguratorSecurityXML = appObject.DataAccess.GetUserClientSecurity(clientID);

			var brands = GetAvailableBrands(parentForm, appObject, clientID, versionInfo);
			if (EnableBrandFiltering)
			{
				brands.FilterBrands(appObject.User.BrandIDs);
			}
			using (var frmBrandSelection = new BrandSelection(brands) { Icon = parentForm.Icon })
			if (frmBrandSelection.ShowDialog(parentForm) == DialogResult.OK)
			{
				Brand b = frmBrandSelection.SelectedBrand;
				// For an explicit PK version, the chosen brand must also be installed locally.
				// Otherwise the user is told, and null is returned just as if the dialog had been
				// cancelled.
				if (b != null && versionInfo.PKVersion > -1 && !versionInfo.BrandIDs.Contains(b.BrandID))
				{
					MessageBox.Show(parentForm, $"{PKTestingResources.Strings.Brand}{b.DisplayName}{PKTestingResources.Strings.ForPK}{versionInfo.PKVersion}{PKTestingResources.Strings.IsNotAvailableOnTheLocalMachine}",
						PKTestingResources.Strings.MissingPK);
				}
				else
				{
					return b;
				}
			}
			return null;
		}

		/// <summary>
		/// This method gets version info from the local data access object.
		/// If this object is not available in the local machine then a message
		/// is shown.  The newest version info is loaded if the PK version specified
		/// is -1.
		/// </summary>
		/// <param name="parentForm">A reference to the test case dialog</param>
		/// <param name="appObject">A reference to the application object</param>
		/// <param name="pkVersion">The version of the Product Knowledge</param>
		/// <param name="configType">The configurator type</param>
		/// <returns>A configurator structure containing version and brand info if successful,
		///			 null otherwise</returns>
		internal static ConfiguratorStruct GetVersionInfo(System.Windows.Forms.Form parentForm, ZALDETIA.ApplicationObject.clsApplicationObject appObject, int pkVersion, ConfiguratorTypes configType)
		{
			ConfiguratorStruct versionInfo;
			Guid configID;
			Guid versionID;

			// Get the version id
			if (pkVersion < 0)
			{
				configID = appObject.LocalDataAccess.GetConfiguratorID(configType);
				versionInfo = appObject.LocalDataAccess.GetNewestVersion(configID);
				// Get the newest PK
				// Set the dummy version to the value passed in (could be negative number)
				versionInfo.PKVersion = pkVersion;
			}
			else
			{
				versionID = appObject.LocalDataAccess.GetVersionID(pkVersion, configType);
				versionInfo = appObject.LocalDataAccess.GetVersionInfo(versionID);
			}

			// If we couldn't get the version info then show a message
			if (versionInfo.Version == Guid.Empty)
			{
				MessageBox.Show(parentForm, $"{PKTestingResources.Strings.PK}{pkVersion}{PKTestingResources.Strings.IsNotAvailableOnTheLocalMachine}", PKTestingResources.Strings.MissingPK);
				return null;
			}

			return versionInfo;
		}

		public static CallConfigurator GetCallConfigurator(ConfiguratorStruct versionInfo, clsApplicationObject appObject, clsQuotation quote, IntPtr ParentWindowHandle)
		{
			// Brand and version checks are switched off so that a tester can load any brand of the
			// exact PK version asked for, not the latest one.
			return new CallConfigurator(versionInfo, appObject, null, quote, null)
				{ UseLatestPK = false, RespectBrandVersionFilteringRule = false, SkipUserBrandAccessChecks = true, ParentWindowHandle = ParentWindowHandle };
		}

		public static clsQuotation GetQuote(clsApplicationObject appObject, Guid clientID, BusinessSegment businessSegment, string marketSegmentID, bool attributePricing)
		{
			clsQuotation quote = new clsQuotation();

			// Set up quote header xml
			quote.QuoteHeader.QuoteHeaderXML = GenerateQuoteHeaderXML(businessSegment, marketSegmentID, attributePricing);
			quote.PriceAdjustmentFactor = GetPriceAdjFactor(appObject, clientID);
			quote.ClientID = clientID;

			return quote;
		}

		static string GenerateQuoteHeaderXML(BusinessSegment businessSegment, string marketSegmentID, bool attributePricing)
		{
			var sb = new StringBuilder();

			var xmlCreator = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());

			// The element path written here must match the path that SetValueInQuoteHeader
			// searches for. Changing one without the other makes header updates silently do
			// nothing.
			xmlCreator.WriteStartElement("QuoteHeaderXML");
			xmlCreator.WriteStartElement("QuoteHeaderData");
			xmlCreator.WriteStartElement("QuoteHeader");
			xmlCreator.WriteStartElement("customcontrol");
			xmlCreator.WriteStartElement("CustomQuoteHeader");

			//Business Segment
			xmlCreator.WriteStartElement("BusinessSegment");
			if (businessSegment != null)
			{
				xmlCreator.WriteString(businessSegment.Code);
			}
			xmlCreator.WriteEndElement();

			//BusinessSegmentID
			xmlCreator.WriteStartElement("BusinessSegmentID");
			if (businessSegment != null)
			{
				xmlCreator.WriteString(businessSegment.ID.ToString());
			}
			xmlCreator.WriteEndElement();

			//MarketSegment
			xmlCreator.WriteStartElement("MarketSegment");
			if (!string.IsNullOrEmpty(marketSegmentID))
				xmlCreator.WriteString(marketSegmentID);
			xmlCreator.WriteEndElement();

			//AttributePricing
			xmlCreator.WriteStartElement("AttributePricing");
			// bool.ToString() writes "True" or "False". ApplyLinePKAttributesToQuote writes the
			// same form.
			xmlCreator.WriteString(attributePricing.ToString());
			xmlCreator.WriteEndElement();

			// Five end elements close the five wrapper elements opened above, from the innermost
			// outward.
			xmlCreator.WriteEndElement();
			xmlCreator.WriteEndElement();
			xmlCreator.WriteEndElement();
			xmlCreator.WriteEndElement();
			xmlCreator.WriteEndElement();

			xmlCreator.Flush();
			xmlCreator.Close();

			return sb.ToString();
		}

		/// <summary>
		/// This returns 0 when there is no client, no row, or a null or empty PriceAdjustmentPct.
		/// float.Parse uses the current culture and throws on text it cannot parse.
		/// </summary>
		static float GetPriceAdjFactor(clsApplicationObject appObject, Guid clientID)
		{
			float diffPercentage = 0;
			if (clientID != Guid.Empty)
			{
				// If the client ID is not empty then the grid will have something
				// so let's get the default client shipping information.

				// Now there might be some settings we can pull from the DB,
				// like the markup factor.  Let's try that.
				DataSet ds = appObject.DataAccess.GetClientShippingDefault(clientID);

				// Check to make sure we can get something from the tables.
				if (ds.Tables.Count > 0 && ds.Tables[0].Rows.Count > 0)
				{
					// Get the markup factor from the tables.
					if (ds.Tables[0].Rows[0]["PriceAdjustmentPct"] != DBNull.Value)
					{
						string temp = ds.Tables[0].Rows[0]["PriceAdjustmentPct"].ToString();
						if (temp.Length > 0)
						{
							diffPercentage = float.Parse(temp);
						}
					}
				}
			}
			return diffPercentage;
		}

		/// <summary>
		/// Method to set up the line items PK attributes using the line items as reference.
		/// </summary>
		/// <param name="itemMaster">Line item master containing the assigned line items.</param>
		/// <param name="linePKAttributes">Collection to hold the mandatory PK attributes.</param>
		/// <param name="simQty">Quantity to use for the attributes.</param>
		internal static void SetupLinePKAttributes(clsLineItemMaster itemMaster, clsNameValueList linePKAttributes, int simQty)
		{
			// A depth-first walk over the line items and all of their nested LineItems. The order
			// of the walk only decides which duplicate name is kept first. Every attribute gets
			// the same simQty value either way.
			Stack<clsLineItem> lineItems = new Stack<clsLineItem>();
			Dictionary<string, string> pkAttributes = new Dictionary<string, string>();

			// The caller's list is replaced, not appended to.
			linePKAttributes.Clear();

			//start with top item.
			foreach (clsLineItem item in itemMaster)
			{
				lineItems.Push(item);
			}

			while (lineItems.Count > 0)
			{
				//pop off item
				clsLineItem item = lineItems.Pop();
				//parse every pkAttr 
				foreach (clsNameValue nv in item.ExtraDataClass.ExtraFields)
				{
					//add pair to dictionary if not already there. 
					//we're trying to prevent multiple quantity's just in case the same PKAttr is specified by multiple line items.
					if (!pkAttributes.ContainsKey(nv.Name))
						pkAttributes.Add(nv.Name, simQty.ToString());
				}
				//push value add
				foreach (clsLineItem valItem in item.LineItems)
				{
					lineItems.Push(valItem);
				}
			}

			//add dictionary items to clsNameValueList.
			foreach (KeyValuePair<string, string> kvp in pkAttributes)
			{
				linePKAttributes.Add(new clsNameValue(kvp.Key, kvp.Value));
			}

		}

		/// <summary>
		/// Creates a new quote(clone)
		/// </summary>
		/// <param name="baseQuote">Passed in reference quote</param>
		/// <param name="testCase">The incoming testcase</param>
		/// <param name="clientID">Optional client ID to set on the quote.</param>
		/// <returns>A cloned or a new quote.</returns>
		internal static clsQuotation SetupQuoteCloneForTestCase(clsQuotation baseQuote, PKTest testCase, Guid? clientID)
		{
			// Without a base quote, the new quote has no header XML, so the AttributePricing
			// update below does nothing.
			var quote = baseQuote == null ? new clsQuotation() : baseQuote.SmartClone(false, false);

			if (clientID != null && clientID.HasValue)
			{
				quote.ClientID = clientID.Value;
			}

			ApplyLinePKAttributesToQuote(quote, testCase);

			return quote;
		}

		/// <summary>
		/// Applies tc.linePKAttributes to the quote Header XML
		/// Also ensures quote.LinePKAttributes is set to tc.linePKAttributes
		/// </summary>
		/// <param name="quote">The quote which is being modified</param>
		/// <param name="testCase">The test case jobj</param>
		internal static void ApplyLinePKAttributesToQuote(clsQuotation quote, PKTest testCase)
		{
			// With no line PK attributes, the quote keeps its header and its own LinePKAttributes
			// unchanged.
			if (testCase != null && testCase.LinePKAttributes.Count > 0)
			{
				//apply them to our cloned quote.
				SetValueInQuoteHeader(quote, "AttributePricing", true.ToString());
				// The test case's list is assigned by reference, not copied.
				quote.LinePKAttributes = testCase.LinePKAttributes;
			}
		}

		/// <summary>
		/// Given a clsQuotation object with a QuoteHeader, find the node in the
		/// XML that corresponds to the name apssed in. Then update the value of the
		/// field to the incoming data string referenced in the parameter list
		/// </summary>
		/// <param name="quote">Reference to an existing quote</param>
		/// <param name="field">Field nae we are looking for</param>
		private static void SetValueInQuoteHeader(clsQuotation quote, string field, string value)
		{
			var quoteHeaderXML = "";
			XmlNode quoteHeaderNode;
			var xmlDocument = new XmlDocument();

			// With an empty header, or a field not on the fixed path, this does nothing and gives
			// no error.
			if (!String.IsNullOrEmpty(quote.QuoteHeader.QuoteHeaderXML))
			{
				quoteHeaderXML = quote.QuoteHeader.QuoteHeaderXML;
				xmlDocument.LoadXml(quoteHeaderXML);
				var node = xmlDocument.DocumentElement;

				if (node != null && node.ChildNodes.Count > 0)
				{
					//NOTE: This hard-coded portion of this XML path will need to be updated
					//if we ever get an XML schema that will tell us the structure.
					quoteHeaderNode = node.SelectSingleNode("QuoteHeaderData/QuoteHeader/customcontrol/CustomQuoteHeader/" + field);
					if (quoteHeaderNode != null)
					{
						quoteHeaderNode.InnerText = value;
						// Only the outer XML of the root element is stored back, so any XML
						// declaration from the original text is dropped.
						quote.QuoteHeader.QuoteHeaderXML = node.OuterXml;
					}
				}
			}
		}

		/// <summary>
		/// Method to get the Price for a value add.
		/// </summary>
		/// <param name="oLI">The Line Item for which you want the value add.</param>
		/// <returns>Price</returns>
		internal static double GetPriceForValueAdd(clsLineItem oLI)
		{
			double price = 0;
			// This reads only the first child line. It throws if the value add line has no child
			// lines.
			price += oLI.LineItems[0].ListPrice;
			return price;
		}

		/// <summary>
		/// Method to get the Customer Price for a value add.
		/// </summary>
		/// <param name="oLI">The Line Item for which you want the value add.</param>
		/// <returns>Price</returns>
		internal static double GetPriceForValueAddCustomer(clsLineItem oLI)
		{
			double price = 0;
			price += oLI.LineItems[0].CustomerListPrice;
			return price;
		}

		/// <summary>
		/// Method to get the Customer Total Price from a Line Item Master.
		/// </summary>
		/// <param name="oLIM">The Line Item Master containing the line items.</param>
		/// <returns>Price</returns>
		internal static double GetPriceCustomer(clsLineItemMaster oLIM)
		{
			double price = 0;
			foreach (clsLineItem oLI in oLIM.LineItems)
			{
				price += oLI.CustomerListPrice;
			}

			// The line prices are summed first and rounded to cents once. So two lines of 1.004
			// sum to 2.008 and round to 2.01, not 2.00.
			return Math.Round(price, 2);
		}


		/// <summary>
		/// Method to get the Total Price from a Line Item Master.
		/// </summary>
		/// <param name="oLIM">The Line Item Master containing the line items.</param>
		/// <returns>Price</returns>
		internal static double GetPrice(clsLineItemMaster oLIM)
		{
			double price = 0;
			foreach (clsLineItem oLI in oLIM.LineItems)
			{
				price += oLI.ListPrice;
			}

			return Math.Round(price, 2);
		}


		/// <summary>
		/// Method to get a list of price mods for a value add line item.
		/// Value add line items are very different from blank pk line items.
		/// They do not have child line items, because there is nothing that may be
		/// value added to a vaue add. Value adds are simply price mods, and their
		/// values cannot be tested, so an empty list is returned.
		/// </summary>
		/// <param name="oLIM">The Line Item Master containing the line items.</param>
		/// <returns>List of pricing modifier objects.</returns>
		internal static PKTestPriceModList GetPriceModsForValueAdd(clsLineItemMaster oLIM)
		{
			var arrPriceMods = new PKTestPriceModList();
			return arrPriceMods;
		}

		/// <summary>
		/// Method to get a list of price mods.
		/// </summary>
		/// <param name="oLIM">The Line Item Master containing the line items.</param>
		/// <returns>List of pricing modifier objects.</returns>
		internal static PKTestPriceModList GetPriceModsCustomer(clsLineItemMaster oLIM)
		{
			var arrPriceMods = new PKTestPriceModList();
			// ModOrder counts across all lines, starting from 0, while LineItemNumber starts at 1
			// for each top-level line. For example, with 2 mods on line 1 and 1 mod on line 2, the
			// orders are 0, 1, 2 and the line numbers are 1, 1, 2. double.Parse throws on a value
			// that is not numeric.
			int modCount = 0;
			int lineCount = 1;
			foreach (var lineItem in oLIM.LineItems)
			{
				foreach (clsNameValueVisible priceMod in ((clsLineItem)lineItem).PricingModifiersCustomer)
				{
					var oTestPriceMod = new PKTestPriceMod();
					oTestPriceMod.ModName = string.Copy(priceMod.Name);
					oTestPriceMod.ModOrder = modCount;
					oTestPriceMod.ModValue = double.Parse(priceMod.Value);
					oTestPriceMod.ModVisible = priceMod.Visible;
					oTestPriceMod.LineItemNumber = lineCount;

					arrPriceMods.Add(oTestPriceMod);
					modCount++;
				}
				lineCount++;
			}
			return arrPriceMods;
		}


		/// <summary>
		/// Method to get a list of price mods.
		/// </summary>
		/// <param name="oLIM">The Line Item Master containing the line items.</param>
		/// <returns>List of pricing modifier objects.</returns>
		public static PKTestPriceModList GetPriceMods(clsLineItemMaster oLIM)
		{
			var arrPriceMods = new PKTestPriceModList();
			int iCount = 0;
			int lineCount = 1;
			foreach (var lineItem in oLIM.LineItems)
			{
				foreach (clsNameValueVisible oPriceMod in ((clsLineItem)lineItem).PricingModifiers)
				{
					var oTestPriceMod = new PKTestPriceMod();
					oTestPriceMod.ModName = string.Copy(oPriceMod.Name);
					oTestPriceMod.ModOrder = iCount;
					oTestPriceMod.ModValue = double.Parse(oPriceMod.Value);
					oTestPriceMod.ModVisible = oPriceMod.Visible;
					oTestPriceMod.LineItemNumber = lineCount;

					arrPriceMods.Add(oTestPriceMod);
					iCount++;
				}
				lineCount++;
			}
			return arrPriceMods;
		}

		public static clsNameValueVisibleList GetPriceMods(clsNameValueVisibleList priceMods, string priceModName)
		{
			var returnList = new clsNameValueVisibleList();

			foreach (clsNameValueVisible pkTestPriceMod in priceMods)
			{
				// The names are compared without regard to case, using the current culture's
				// upper-casing.
				if (pkTestPriceMod.Name.ToUpper() == priceModName.ToUpper())
					returnList.Add(pkTestPriceMod);
			}
			return returnList;
		}

		/// <summary>
		/// Creates a list of PKTests to run with specified options
		/// </summary>
		/// <param name="alList">The line item masters to create test cases from</param>
		/// <param name="PKTestGroupID">ID of the group to add these testcases to</param>
		/// <param name="updatePKVersion">Boolean specifying if the PK try should be updated with PK in quote</param>
		/// <param name="updateDrawing">Boolean specifying if the PK try should be updated with Drawing in quote</param>
		/// <param name="updatePricing">Boolean specifying if the PK try should be updated with pricing in quote</param>
		/// <returns>The list of PK Tests to run</returns>
		public static PKTestList CreatePKTestsFromLineItemMaster(List<LineItemMasterWrapper> alList, int PKTestGroupID, bool updatePKVersion, bool updateDrawing, bool updatePricing)
		{
			//holder for list of pktests created
			var pkTests = new PKTestList();

			foreach (var oWrapper in alList)
			{
				//common PK test object
				var oTest = new PKTest();
				var lineItemMaster = oWrapper.LineItemMaster;

				//standard brgui stuff
				oTest.ConfiguratorClass = lineItemMaster.ConfiguratorClass;
				oTest.Name = "Quote: " + oWrapper.QuoteNumber + " LineItem: " + lineItemMaster.NumberForDisplay.ToString();
				oTest.PKTestGroupID = PKTestGroupID;
				// -1 marks a test that has not been stored yet.
				oTest.PKTestID = -1;
				// add ProductCode (SEL_MODELNO) to testcases to identify what the model number is for the testcase
				oTest.ProductCode = lineItemMaster.LineItems[0].ProductCode;

				// If this is a pk type line, then pricing should be sync-ed between UI & DLL
				// Pricing will be zero in the UI for Value Add lines.
				oTest.SyncPrice = lineItemMaster.LineItems[0].ConfiguratorType == ConfiguratorTypes.Unit ? true : false;

				oTest.UnitConfigurationNative = lineItemMaster.UnitConfigurationNative;
				oTest.BrandID = lineItemMaster.BrandID;

				// Update the PK version if it was a non-brg line item master
				if (updatePKVersion) oTest.PKVersion = lineItemMaster.ProductKnowledgeVer;

				// Update the PK Try from the run
				if (updateDrawing) oTest.Drawing = GetUnitDrawing(lineItemMaster.SerializedDrawingPrimes);

				// update pricing
				if (updatePricing)
					UpdatePricing(oTest, lineItemMaster);

				pkTests.Add(oTest);
			}
			return pkTests;
		}

		public static string GetAttrValue(string xml, int Count)
		{
			var doc = new XmlDocument();
			doc.LoadXml(xml);
			// Count is a zero-based position in the root element's attribute list. An index out of
			// range gives a null item, and reading Value from it throws.
			return doc.DocumentElement.Attributes.Item(Count).Value;
		}

		/// <summary>
		/// Gets the value of an attribute from an XmlNode
		/// </summary>
		/// <param name="node">The node the attribute is on</param>
		/// <param name="Count">The index of the attribute, this is not ordinal since some combinations of attributes are allowed</param>
		/// <returns>string value of the attribute, fails if not given valid node</returns>
		public static string GetAttrValue(XmlNode node, int Count)
		{
			return node.Attributes.Item(Count).Value;
		}

		public static void UpdateUserSecurity(string Name, string Value, clsUser user)
		{
			var bUpdate = false;

			var xmlDOM = new XmlDocument();
			// With no existing security XML, the user is left unchanged and nothing is created.
			if (user != null && user.ConfiguratorSecurityXML != null && user.ConfiguratorSecurityXML.Length > 0)
			{
				xmlDOM.LoadXml(user.ConfiguratorSecurityXML);

				XmlNode colNodes, colNode, colSubNode;
				colNodes = xmlDOM.DocumentElement.SelectSingleNode("ConfiguratorNameValues");
				if (colNodes != null)
				{
					foreach (XmlNode x in colNodes)
					{
						colSubNode = x.SelectSingleNode("Name");
						// A child without a Name element throws here, because the result of
						// SelectSingleNode is used without a null check.
						if (colSubNode.InnerText == Name)
						{
							bUpdate = true;
							colSubNode = x.SelectSingleNode("Value");
							//Is there is a Value, update it
							if (colSubNode != null)
							{
								colSubNode.InnerText = Value;
							}
							else
							{
								//Else add it.
								var oElem = xmlDOM.CreateElement("Value");
								oElem.InnerText = Value;
								x.AppendChild(oElem);
							}
							// Only the first entry with a matching name is updated.
							break;
						}
					}
					// If we couldn't find a node to update we have to add a new node
					if (!bUpdate)
					{
						// Create the new node
						var oNode = xmlDOM.CreateElement("ConfiguratorNameValue");
						colNodes.AppendChild(oNode);
						var oElem = xmlDOM.CreateElement("Name");
						oElem.InnerText = Name;
						oNode.AppendChild(oElem);
						oElem = xmlDOM.CreateElement("Value");
						oElem.InnerText = Value;
						oNode.AppendChild(oElem);
					}
				}
				else
				{
					//just create the stuff.
					var oNodeConfigValues = xmlDOM.CreateElement("ConfiguratorNameValues");
					xmlDOM.DocumentElement.AppendChild(oNodeConfigValues);

					var node = xmlDOM.CreateElement("ConfiguratorNameValue");
					oNodeConfigValues.AppendChild(node);

					var oElem = xmlDOM.CreateElement("Name");
					oElem.InnerText = Name;
					node.AppendChild(oElem);
					oElem = xmlDOM.CreateElement("Value");
					oElem.InnerText = Value;
					node.AppendChild(oElem);
				}
				user.ConfiguratorSecurityXML = xmlDOM.OuterXml;
			}
		}

		public static void DisplayUsingXmlDiff(Icon icon, string SourceFile, string DestFile, string HtmlFile)
		{
			// Child order and comments are ignored, so reordered elements do not count as a
			// difference.
			var oXmlDiff = new XmlDiff(XmlDiffOptions.IgnoreChildOrder | XmlDiffOptions.IgnoreComments);
			oXmlDiff.Algorithm = XmlDiffAlgorithm.Precise;
			var sb = new StringBuilder();
			var diff = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
			var same = oXmlDiff.Compare(SourceFile, DestFile, false, diff);
			diff.Flush();
			diff.Close();
			if (!same)
			{
				var sResult = sb.ToString();

				// FileMode.Create overwrites any earlier report at HtmlFile.
				TextWriter writer = new StreamWriter(new FileStream(HtmlFile, FileMode.Create, FileAccess.Write));
				writer.WriteLine("<html><head>");
				writer.WriteLine("<style TYPE='text/css' MEDIA='screen'>");
				writer.Write("<!-- td { font-family: Courier New; font-size:14; } th { font-family: Arial; } p { font-family: Arial; } -->");
				writer.WriteLine("</style></head>");
				writer.WriteLine("<body><h3 style='font-family:Arial'>XmlDiff view</h3><table border='0'><tr><td><table border='0'>");
				writer.WriteLine("<tr><th>" + SourceFile + "</th><th>" + DestFile + "</th></tr><tr><td colspan=2><hr size=1></td></tr>");

				// This is always false at this point, because this block only runs when the files
				// differ.
				if (same)
					writer.WriteLine("<tr><td colspan='2' align='middle'>Files are identical.</td></tr>");
				else
					writer.WriteLine("<tr><td colspan='2' align='middle'>Files are different.</td></tr>");

				// load the orignal file			  
				var view = new XmlDiffView();
				var origDoc = new XmlTextReader(SourceFile);
				// The resolver is cleared so that the source file does not load external DTDs or
				// entities while it is being read.
				origDoc.XmlResolver = null;
				// load the diffgram
				view.Load(origDoc, new XmlTextReader(new StringReader(sResult)));
				view.GetHtml(writer);
				writer.WriteLine("</table></table></body></html>");
				writer.Close();
				origDoc.Close();
				// Display the form showing the results
				using (var oForm = new FormViewXmlDocument(icon, HtmlFile))
					oForm.ShowDialog();

			}
			else
			{
				ZALDETIABox.Show(PKTestingResources.Strings.ResultsMatch, PKTestingResources.Strings.Match);
			}
		}

		/// <summary>
		/// Determines if the PK Test Harness exists in the same folder as this application.
		/// </summary>
		/// <returns>True, if the exe exits and false if it doesn't</returns>
		internal static bool TestHarnessExists()
		{
			return File.Exists(GetTestHarnessPath());
		}

		/// <summary>
		/// Returns the path to the PK Test Harness exe assuming it is on the same folder as this application.
		/// Note: This method does not ensure that the file exists.  Use testHarnessExists for that.
		/// </summary>
		/// <returns>A string containing the fully qualified path to the PKTestHarness.exe or what the path would be in the same folder if it doesn't exist.</returns>
		internal static string GetTestHarnessPath()
		{
			return System.Windows.Forms.Application.StartupPath + "\\" + "PKTestHarness.exe";
		}

		/// <summary>
		/// Adds an argument to an existing arguments string.
		/// Calls a helper method to ensure the argument in valid to passed in to a command line.
		/// </summary>
		/// <param name="currentArguments">Existing argument list.  Can be empty</param>
		/// <param name="argumentToAdd">The value to turn into a command line argument.</param>
		public static void AddArgument(ref string currentArguments, string argumentToAdd)
		{
			if (currentArguments == null)
				currentArguments = string.Empty;
			// A leading space is always added, so the first argument also starts with a space.
			currentArguments = currentArguments + " " + MakeArgumentStringValid(argumentToAdd);
		}

		/// <summary>
		/// This method is used to check to see if an argument can be placed into the command line as is.
		/// Anything with a space in it needs to be in quotes.  Empty strings also need special treatment.
		/// This method checks to see if the string to be added as an argument is valid.  If the string
		/// contains a space, quotes are added around it and the resultant string is returned.
		/// Otherwise the incoming string is returned.
		/// </summary>
		/// <param name="Argument">The value to turn into a command line argument.</param>
		/// <returns>A string that is valid to put into the command line.  Is the same as the incoming
		/// string if there isn't anything wrong with it.</returns>
		public static string MakeArgumentStringValid(string Argument)
		{
			// An empty argument is written as "" so that it still takes up a position on the
			// command line.
			if (string.IsNullOrEmpty(Argument))
			{
				// Command line argument that is empty requires two quotes with no space.
				return "\"\"";
			}
			else if (Argument.Contains(" "))
			{
				// We have a space so we need to make sure that it is wrapped in quotes.
				return "\"" + Argument + "\"";
			}
			else
			{
				// this argument should be OK in the command line.
				return Argument;
			}
		}

		/// <summary>
		/// Method to update the price data.
		/// </summary>
		/// <param name="test">Name of the case we're updating.</param>
		/// <param name="lim">Line Item Master obtained from one of the DLLs.</param>
		public static void UpdatePricing(PKTest test, clsLineItemMaster lim)
		{
			test.PriceMods = GetPriceMods(lim);
			test.Price = GetPrice(lim);
			test.PriceCustomer = GetPriceCustomer(lim);
			test.PriceModsCustomer = GetPriceModsCustomer(lim);
		}

		#region Run Mode Methods

		/// <summary>
		/// Converts the serialized drawing primes to a string
		/// </summary>
		/// <param name="Primes">Serialized unit drawing to convert if possible</param>
		/// <returns>Unit drawing as a string</returns>
		public static string GetUnitDrawing(Stream Primes)
		{
			var Drawing = "";
			if ((Primes != null) && (Primes.Length > 0))
			{
				byte[] b = null;
				b = new byte[Primes.Length];
				// The stream is rewound so the whole drawing is read, whatever its position was
				// before. Only one Read call is made, and the bytes are decoded as UTF-8.
				Primes.Position = 0;
				Primes.Read(b, 0, (int)Primes.Length);
				var sb = new StringBuilder(b.Length);

				Drawing = Encoding.UTF8.GetString(b);
			}
			return Drawing;
		}

		/// <summary>
		/// Gets the line item master for a specific configurator type
		/// </summary>
		/// <param name="test">PKTest to pull the unit configuration and brandid from</param>
		/// <param name="configurator">ConfiguratorStruct containing the classname</param>
		/// <returns>If it is a PK Type line item, the LIM containing the line item from the unit configuration</returns>
		public static clsLineItemMaster GetLineItemMasterFromPKTestForConfigurator(PKTest test, ConfiguratorStruct configurator, clsApplicationObject appObject)
		{
			var lim = new clsLineItemMaster();
			lim.UnitConfiguration = test.UnitConfiguration;
			lim.BrandID = test.BrandID;

			lim.ConfiguratorClass = configurator.ClassToLoad;

			// The security XML of the test group's client is loaded into the shared user object,
			// so it replaces the settings of whatever client was loaded before.
			var clientId = appObject.PKTestDataAccess.GetClientIDFromPKGroup(test.PKTestGroupID);
			appObject.User.ConfiguratorSecurityXML = appObject.DataAccess.GetUserClientSecurity(clientId);

			//parse it as a line item...
			if (((ConfiguratorTypes)configurator.ConfiguratorType == ConfiguratorTypes.Part) || ((ConfiguratorTypes)configurator.ConfiguratorType == ConfiguratorTypes.ManufacturedPart) || ((ConfiguratorTypes)configurator.ConfiguratorType == ConfiguratorTypes.TableTopChassis))
			{
				var line = new clsLineItem();
				line.ProductCode = test.ProductCode;
				line.PartNumber = test.PartNumber;
				line.Description = "";
				line.Quantity = 1;

				lim.AddLineItem(line);
			}
			return lim;
		}

		/// <summary>
		/// This method compares a priceMod price and total price, and returns whether a match is found.  
		/// It will also return whether the prices are an exact match.
		/// </summary>
		/// <param name="matchFound">returns true if the prices match within the specified tolerance</param>
		/// <param name="exactMatchFound">returns true if prices match exactly.  exactMatchFound is always false if matchFound is false.</param>
		/// <param name="matchedPriceModList">This will update the arraylist passed in with the pricemod that matched.</param>
		/// <param name="priceModToCompare">PriceMod value to compare to the total price</param>
		/// <param name="priceForComparison">Total Price that we will compare the priceModToCompare to</param>
		public static void CompareAndFindExactMatch(ref bool matchFound, ref bool exactMatchFound, ref ArrayList matchedPriceModList, clsNameValueVisible priceModToCompare, double priceForComparison, PkTestingClass oTesting)
		{
			// The price mod is rounded to cents, away from zero, before any comparison. So 10.005
			// becomes 10.01 and -10.005 becomes -10.01. The total price it is compared with is
			// used as given. Double.Parse throws if the value is not numeric.
			double priceModValueToCompare = Math.Round(Double.Parse(priceModToCompare.Value), 2, MidpointRounding.AwayFromZero);
			if (oTesting.UsePercentages || oTesting.UsePercentagesRange)
			{
				double pricePercentageDifference = 0;

				// We are comparing percentage range.
				if (oTesting.UsePercentagesRange)
				{
					// Range mode takes the signed percentage change of the price mod against the
					// total price. For example, a mod of 105 against 100 gives +5, and a mod of 95
					// gives -5. Both limits are inclusive. If the total price is zero, the
					// division gives infinity or NaN, and the comparisons then fail.
					pricePercentageDifference = ((priceModValueToCompare - priceForComparison) / priceForComparison) * 100;
					if (pricePercentageDifference <= oTesting.PricingTolTgtModHi && pricePercentageDifference >= oTesting.PricingTolTgtModLo)
					{
						matchFound = true;
						// Every match branch sets matchFound, and sets exactMatchFound only when
						// the two prices are equal. Neither flag is ever reset to false
						// here, so a true value from an earlier call carries over.
						exactMatchFound |= priceModValueToCompare == priceForComparison;
						matchedPriceModList.Add(priceModToCompare);
					}
				}
					// We wanted prices within a certain percentage difference.
				else
				{
					// Percentage mode takes the unsigned distance of the ratio from 100%. For
					// example, 98 against 100 gives |98 - 100| = 2, which passes when
					// PricingTolerancePriceMod is 2 or more.
					pricePercentageDifference = Math.Abs((priceModValueToCompare / priceForComparison) * 100 - 100);
					if (pricePercentageDifference <= oTesting.PricingTolerancePriceMod)
					{
						matchFound = true;
						exactMatchFound |= priceModValueToCompare == priceForComparison;
						matchedPriceModList.Add(priceModToCompare);
					}
				}
			}
			else // Price must match within the absolute tolerance
			{
				if (CommonFunctions.WithinTolerance(priceForComparison, priceModValueToCompare, oTesting.PricingTolerancePriceMod))
				{
					matchFound = true;
					exactMatchFound |= priceModValueToCompare == priceForComparison;
					matchedPriceModList.Add(priceModToCompare);
				}
			}
		}

		/// <summary>
		/// This method takes two prices and a tolerance value and determines if a price is within that specified tolerance.
		/// </summary>
		/// <param name="firstPrice">One of the prices to check for tolerance (the second price will be compared to this value) This price acts as the baseline in a percentage comparison.</param>
		/// <param name="secondPrice">One of the prices to check for tolerance (the first price will be compared to this value) This price is the one that is compared to the first price for percentage calculations.</param>
		/// <param name="tolerance">The amount of tolerance for the comparison. (This must be between 0 and 100)</param>
		/// <returns>True if the prices differ by no more than the tolerance.</returns>
		private static bool WithinTolerance(double firstPrice, double secondPrice, double tolerance)
		{
			bool withinTolerance = true;

			// The specification values are no longer in use so we only need to check for just the tolerance we want.
			if (Math.Abs(firstPrice - secondPrice) > tolerance)
			{
				withinTolerance = false;
			}
			return withinTolerance;
		}

		/// <summary>
		/// This method contains the message to display to the user when a priceMod value does not match as expected.
		/// It also builds the stringBuilder used to display this message to the user later.
		/// </summary>
		/// <param name="firstPrice">First Price to compare</param>
		/// <param name="secondPrice">Second Price to compare</param>
		/// <param name="firstPriceDescriptor">Desriptive string for the first price (ex. "UI" or "DLL")</param>
		/// <param name="secondPriceDescriptor">Desriptive string for the second price (ex. "UI" or "DLL")</param>
		/// <param name="priceModName">The name of the pricemod that failed</param>
		/// <param name="stringBuilder">A reference to the stringbuilder (this will be updated to contain failure information)</param>
		/// <param name="lineCount">The line count for the failing priceMod (this is used to give a line number to the user)</param>
		/// <param name="priceFailureCount">The number of price failures (this is used to determine if testing should continue)</param>
		public static void BuildModFailMsg(double firstPrice, double secondPrice, string firstPriceDescriptor, string secondPriceDescriptor, string priceModName, ref StringBuilder stringBuilder, int lineCount, ref int priceFailureCount, PkTestingClass oTesting)
		{
			if (oTesting.UsePercentages || oTesting.UsePercentagesRange)
			{
				//Check if we're testing under certain percentage or within a certain range
				double pricePercentageDifference = 0;
				if (oTesting.UsePercentagesRange)
				{
					// The same signed percentage as CompareAndFindExactMatch, with firstPrice as
					// the baseline. Here it fails outside the inclusive Lo..Hi range, so a pass
					// there is never reported as a failure here.
					pricePercentageDifference = ((secondPrice - firstPrice) / firstPrice) * 100;
					if (pricePercentageDifference < oTesting.PricingTolTgtModLo || pricePercentageDifference > oTesting.PricingTolTgtModHi)
					{
						stringBuilder.Append("Price mod " + priceModName + "(Line " + lineCount + ") does not fall within the targeted range");
						stringBuilder.Append(System.Environment.NewLine);
						stringBuilder.Append(System.Environment.NewLine);
						stringBuilder.Append("Price mod value " + firstPriceDescriptor + " : " + firstPrice);
						stringBuilder.Append(System.Environment.NewLine);
						stringBuilder.Append("Price mod value " + secondPriceDescriptor + ": " + secondPrice);
						stringBuilder.Append(System.Environment.NewLine);
						stringBuilder.Append(System.Environment.NewLine);
						// Only the price mod messages increase priceFailureCount.
						// BuildPriceFailMsg appends its text but never counts a failure.
						priceFailureCount++;
					}
				}
				else
				{
					// The same unsigned percentage distance as CompareAndFindExactMatch, with
					// firstPrice as the baseline. A difference exactly equal to the tolerance does
					// not fail.
					pricePercentageDifference = Math.Abs((secondPrice / firstPrice) * 100 - 100);
					if (pricePercentageDifference > oTesting.PricingTolerancePriceMod)
					{
						stringBuilder.Append("Price mod " + priceModName + "(Line " + lineCount + ") does not match the value from " + firstPriceDescriptor);
						stringBuilder.Append(System.Environment.NewLine);
						stringBuilder.Append(System.Environment.NewLine);
						stringBuilder.Append("Price mod value " + firstPriceDescriptor + " : " + firstPrice);
						stringBuilder.Append(System.Environment.NewLine);
						stringBuilder.Append("Price mod value " + secondPriceDescriptor + " : " + secondPrice);
						stringBuilder.Append(System.Environment.NewLine);
						stringBuilder.Append(System.Environment.NewLine);
						priceFailureCount++;
					}
				}
			}
			else
			{
				// Absolute mode: 10.00 against 10.03 with a tolerance of 0.05 differs by 0.03 and
				// does not fail.
				if (!WithinTolerance(firstPrice, secondPrice, oTesting.PricingTolerancePriceMod))
				{
					stringBuilder.Append("Price mod " + priceModName + "(Line " + lineCount + ") does not match the value from " + firstPriceDescriptor);
					stringBuilder.Append(System.Environment.NewLine);
					stringBuilder.Append(System.Environment.NewLine);
					stringBuilder.Append("Price mod value " + firstPriceDescriptor + " : " + firstPrice);
					stringBuilder.Append(System.Environment.NewLine);
					stringBuilder.Append("Price mod value " + secondPriceDescriptor + " : " + secondPrice);
					stringBuilder.Append(System.Environment.NewLine);
					stringBuilder.Append(System.Environment.NewLine);
					priceFailureCount++;
				}
			}
		}

		/// <summary>
		/// This method contains the message to display to the user when a priceMod value does not match as expected for the two PK versions.
		/// It also builds the stringBuilder used to display this message to the user later.
		/// </summary>
		/// <param name="firstPrice">First Price to compare</param>
		/// <param name="secondPrice">Second Price to compare</param>
		/// <param name="priceModName">The name of the pricemod that failed</param>
		/// <param name="stringBuilder">A reference to the stringbuilder (this will be updated to contain failure information)</param>
		/// <param name="lineCount">The line count for the failing priceMod (this is used to give a line number to the user)</param>
		/// <param name="priceFailureCount">The number of price failures (this is used to determine if testing should continue)</param>
		public static void BuildModFailMsg(double firstPrice, double secondPrice, string priceModName, ref StringBuilder stringBuilder, int lineCount, ref int priceFailureCount, PkTestingClass oTesting)
		{
			BuildModFailMsg(firstPrice, secondPrice, PKTestingResources.Strings.VersionNamePK1, PKTestingResources.Strings.VersionNamePK2, priceModName, ref stringBuilder, lineCount, ref priceFailureCount, oTesting);
		}

		/// <summary>
		/// This method contains the message to display to the user when a price does not match as expected.
		/// It also builds the stringBuilder used to display this message to the user later.
		/// </summary>
		/// <param name="firstPrice">First Price to compare</param>
		/// <param name="secondPrice">Second Price to compare</param>
		/// <param name="firstPriceDescriptor">Desriptive string for the first price (ex. "UI" or "DLL")</param>
		/// <param name="secondPriceDescriptor">Desriptive string for the second price (ex. "UI" or "DLL")</param>
		/// <param name="stringBuilder">A reference to the stringbuilder (this will be updated to contain failure information)</param>
		public static void BuildPriceFailMsg(double firstPrice, double secondPrice, string firstPriceDescriptor, string secondPriceDescriptor, ref StringBuilder stringBuilder, PkTestingClass oTesting)
		{
			//Check if we're testing under certain percentage or within a certain range
			if (oTesting.UsePercentages || oTesting.UsePercentagesRange)
			{
				double pricePercentageDifference = 0;
				if (oTesting.UsePercentagesRange)
				{
					// Total price range mode uses the PricingTolTgtPrice limits, not the
					// PricingTolTgtMod ones, so price mods and totals can have different ranges.
					pricePercentageDifference = ((secondPrice - firstPrice) / firstPrice) * 100;
					if (pricePercentageDifference < oTesting.PricingTolTgtPriceLo || pricePercentageDifference > oTesting.PricingTolTgtPriceHi)
					{
						stringBuilder.Append("Price not within range");
						stringBuilder.Append(System.Environment.NewLine);
						stringBuilder.Append(System.Environment.NewLine);
						stringBuilder.Append(firstPriceDescriptor + " Generated Price : " + firstPrice);
						stringBuilder.Append(System.Environment.NewLine);
						stringBuilder.Append(secondPriceDescriptor + " Generated Price : " + secondPrice);
						stringBuilder.Append(System.Environment.NewLine);
						stringBuilder.Append(System.Environment.NewLine);
					}
				}
				else
				{
					pricePercentageDifference = Math.Abs((secondPrice / firstPrice) * 100 - 100);
					// Totals use PricingToleranceTotalPrice, while price mods use
					// PricingTolerancePriceMod.
					if (pricePercentageDifference > oTesting.PricingToleranceTotalPrice)
					{
						stringBuilder.Append("Prices do not match");
						stringBuilder.Append(System.Environment.NewLine);
						stringBuilder.Append(System.Environment.NewLine);
						stringBuilder.Append(firstPriceDescriptor + "  Generated Price : " + firstPrice);
						stringBuilder.Append(System.Environment.NewLine);
						stringBuilder.Append(secondPriceDescriptor + " Generated Price : " + secondPrice);
						stringBuilder.Append(System.Environment.NewLine);
						stringBuilder.Append(System.Environment.NewLine);
					}
				}
			}
			else
			{
				if (!WithinTolerance(firstPrice, secondPrice, oTesting.PricingToleranceTotalPrice))
				{
					stringBuilder.Append("Prices do not match");
					stringBuilder.Append(System.Environment.NewLine);
					stringBuilder.Append(System.Environment.NewLine);
					stringBuilder.Append(firstPriceDescriptor + " Generated Price : " + firstPrice);
					stringBuilder.Append(System.Environment.NewLine);
					stringBuilder.Append(secondPriceDescriptor + " Generated Price : " + secondPrice);
					stringBuilder.Append(System.Environment.NewLine);
					stringBuilder.Append(System.Environment.NewLine);
				}
			}
		}

		/// <summary>
		/// This method contains the message to display to the user when a price does not match as expected.
		/// It also builds the stringBuilder used to display this message to the user later.
		/// </summary>
		/// <param name="firstPrice">First Price to compare</param>
		/// <param name="secondPrice">Second Price to compare</param>
		/// <param name="stringBuilder">A reference to the stringbuilder (this will be updated to contain failure information)</param>
		public static void BuildPriceFailMsg(double firstPrice, double secondPrice, ref StringBuilder stringBuilder, PkTestingClass oTesting)
		{
			BuildPriceFailMsg(firstPrice, secondPrice, PKTestingResources.Strings.VersionNamePK1, PKTestingResources.Strings.VersionNamePK2, ref stringBuilder, oTesting);
		}
		#endregion

	}
}
