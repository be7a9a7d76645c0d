/*
 * Part of the window-and-door configurator that serves as its string-based entry surface: most
 * public methods take or return serialized objects, load them into line item masters, parameter
 * bags or window groups, call an object-level overload to do the work, and write the result back
 * by serializing again. It builds new line item masters from window set XML, window set IDs, XML
 * line elements, custom options and mappable name/value attributes, and it generates
 * bill-of-materials output. These paths share instance state: the current window group, the
 * per-brand PK version map, the current brand ID, the minor line number counter and the
 * configurator app object with its session ID. Several wrappers set a flag on the app object
 * before delegating and clear it afterwards, so the object-level call sees it only for that one
 * request.
 */
using System;
using System.Collections;
using System.Collections.Generic;
using System.Data.Common;
using System.Drawing;
using System.Linq;
using System.Windows.Forms;
using System.Xml;
using System.Xml.Linq;
using ZALDETIA.ApplicationConfiguration;
using TormeVex;
using TormeVex.ABTesting;
using TormeVex.AppUsage;
using TormeVex.DataAccess;
using TormeVex.NameValue;
using TormeVex.PerformanceData;
using TormeVex.Quotation;
using ZALDETIA.Controls.RenderControl.Primes;
using WeltaRia.BusinessLogic;
using ZALDETIA.MultiLingual.Translation;
using ZALDETIA.Objects;
using WeltaRia.CommonQAManagement;
using WeltaRia.ZALRAZO;
using WeltaRia.ProductLines;
using TormeVex.IndividualLogging;
using WeltaRia.Data;
using WeltaRia.BusinessLogic.Pricing;
using WeltaRia.UnitConfig;
using WeltaRia.UnitConfigInterface.ConfigLogic;
using WeltaRia.WS.CommonUI;
using WeltaRia.UnitConfigInterface.Dealers;
using WeltaRia.UnitConfigInterface.UI;
using WeltaRia.UnitConfigInterface.UI.ConfiguratorQuoteScreen;
using WeltaRia.UnitConfigInterface.UI.ConfiguratorScreen;
using WeltaRia.UnitConfigInterface.UI.Controls;
using WeltaRia.UnitConfigInterface.UI.Controls.Events;
using WeltaRia.UnitConfigInterface.UI.Controls.ToolStripItems;
using WeltaRia.UnitConfigInterface.Interfaces;
using WeltaRia.WarmStart;
using Configurator.Globalization.PP1;
using DataAccess;
using ParadigmVideo;
using ZALDETIA.Wizard.IFTypes.IFWizardIFTypes;
using ZALDETIA.Wizard.IFTypes.PDOWizardIFTypes;
using System.Data.SQLite;
using TormeVex.PKVersioning;

namespace WeltaRia
{
	public partial class WindowAndDoorConfigurator : MarshalByRefObject, IABTestConsumer, IABTestConsumerInAppDomain, IConfigurator, IWindowAndDoorConfigurator, IConfiguratorNoDomain
	{
		/// <summary>
		/// Public setter with a protected getter, so outside callers can assign the serialized
		/// overlay repository but only this class and subclasses can read it back.
		/// </summary>
		public string ProdNodeImageOverlayRepositorySerialized { protected get; set; }

		public TormeVex.ProdNodeImageOverlayRepository ProdNodeImageOverlayRepository { protected get; set; }

		/// <summary>
		/// Creates the application configuration object at most once; later calls do nothing, even
		/// if m_sAppConfigCP has changed in the meantime.
		/// </summary>
		private void PrepareAppConfigCP()
		{
			if (m_oAppConfigCP == null)
			{
				m_oAppConfigCP = new clsApplicationConfiguration(null, true);
				// A null serialization leaves the freshly created configuration at its constructor
				// defaults.
				if (m_sAppConfigCP != null)
				{
					m_oAppConfigCP.LoadSerialization(m_sAppConfigCP);
				}
			}
		}

		public string OperatingPath
		{
			get
			{
				return operatingPath;
			}
			set
			{
				operatingPath = value;
			}
		}

		public ConfiguratorAppObject ConfigAppObject
		{
			get
			{
				return m_ConfigAppObject;
			}
		}

		public string PKPath
		{
			get
			{
				return spkpath;
			}
			set
			{
				spkpath = value;
			}
		}

		public List<int> BrandsAllowed
		{
			get
			{
				return m_lBrandIdsAllowed;
			}
			set
			{
				m_lBrandIdsAllowed = value;
			}
		}

		public int CurrentBrandID
		{
			get
			{
				return m_iCurrentBrandID;
			}
			set
			{
				m_iCurrentBrandID = value;
			}
		}

		/// <summary>
		/// Serializes the email messages again on every read, so each get returns a new string
		/// built from the current state.
		/// </summary>
		public string EmailMessages
		{
			get
			{
				return EmailMessagesNoDomain.GetSerialization();
			}
		}

		public bool ShowPKErrorDialog
		{
			set
			{
				// The value is inverted before it is passed on: setting true passes false to
				// ModfifyPkErrorXML, and setting false passes true.
				ModfifyPkErrorXML(!value);
			}
		}

		public DateTime EffectiveDate
		{
			set
			{
				dtEffectiveDate = value;
			}
		}

		public bool IsDealerQuoteLine
		{
			set
			{
				m_bIsDealerQuoteLine = value;
			}
		}

		public DateTime MarkupDate
		{
			set
			{
				m_dtMarkupDate = value;
			}
		}

		public int NextMinorLineNumber
		{
			set
			{
				m_iNextMinorLineNumber = value;
			}
		}

		public string PKVersionXML
		{
			set
			{
				// Each assignment replaces the whole list; a null or empty string leaves an empty
				// list rather than keeping the previous entries.
				m_alPKDLLList = new PKDLLInfoByVersionList();
				if (value != null && value.Length > 0)
				{
					m_alPKDLLList.LoadSerialization(value, true);
				}
			}
		}

		public Dictionary<int, Guid> BrandConfiguratorVersions
		{
			get { return m_brandConfiguratorVersions; }
			set { m_brandConfiguratorVersions = value; }
		}

		public Dictionary<int, int> BrandPKVersions 
		{
			get { return m_brandPKversions; }
		}

		public virtual WindowAndDoorConfiguratorTypes WindowAndDoorConfiguratorType 
		{
			// Always reports Standard here; subclasses can override this to report a different
			// type.
			get { return WindowAndDoorConfiguratorTypes.Standard; }
		}

		/// <summary>
		/// Deserializes the line item master, runs the object overload, and writes the
		/// serialization back into olom only when that overload returns true and leaves a non-null
		/// master; on failure the caller's string is unchanged.
		/// </summary>
		public virtual bool GenerateBOMForUnitConfig(ref string olom)
		{
			clsLineItemMaster oTempLineItemMaster = new clsLineItemMaster();
			oTempLineItemMaster.LoadSerialization(olom);
			bool b = GenerateBOMForUnitConfig(ref oTempLineItemMaster);
			// The null check covers the overload replacing the master through its ref parameter.
			if (b && oTempLineItemMaster != null)
			{
				olom = oTempLineItemMaster.GetSerialization();
			}
			return b;
		}

		/// <summary>
		/// Same round trip as GenerateBOMForUnitConfig: deserialize, call the object overload, and
		/// reserialize only on success.
		/// </summary>
		public virtual bool GenerateBOM(ref string olom)
		{
			clsLineItemMaster oTempLineItemMaster = new clsLineItemMaster();
			oTempLineItemMaster.LoadSerialization(olom);
			bool b = GenerateBOM(ref oTempLineItemMaster);
			if (b && oTempLineItemMaster != null)
			{
				olom = oTempLineItemMaster.GetSerialization();
			}
			return b;
		}

		/// <summary>
		/// Rebuilds a window group from the line item master with no assessment type, then lets the
		/// convertor produce the BOM XML from that group.
		/// </summary>
		public virtual string GetBOMXml(clsLineItemMaster lom)
		{
			BusinessLogic.Convertor convertor = GetConvertor();
			AWindowGroup localWindowGroup = ConvertExistingLIMToWG(lom, false, TQWinAssessmentTypes.None, true);
			return convertor.GenerateBOMXml(localWindowGroup);
		}

		/// <summary>
		/// Converts the serialized Line Item Master into the proper xml format used by a downstream system, like T2
		/// </summary>
		/// <param name="lom">serialized Line Item Master, created by the 'GetLineItemMaster' method</param>
		/// <returns>T2 Xml representation</returns>
		public string GetBOMXml(string lom)
		{
			clsLineItemMaster oTempLineItemMaster = new clsLineItemMaster();
			oTempLineItemMaster.LoadSerialization(lom);
			return GetBOMXml(oTempLineItemMaster);
		}


		/// <summary>
		/// Gets the string serialization of the LineItemMaster object to be used to create a new 'Line' object
		/// which represents this configurated unit.
		/// </summary>
		/// <param name="lom">A reference to a string which becomes the serialization of a clsLineItemMaster object.</param>
		/// <returns>True if successful.</returns>
		public bool GetLineItemMaster(ref string lom)
		{
			// Starts as null and relies on the object overload to assign it; when that overload
			// returns false, lom keeps whatever the caller passed in.
			clsLineItemMaster oTempLineItemMaster = null;
			bool b = GetLineItemMaster(ref oTempLineItemMaster);
			if (b)
			{
				lom = oTempLineItemMaster.GetSerialization();
			}
			return b;
		}

		/// <summary>
		/// Loads the specified LineItemMaster object.
		/// </summary>
		/// <param name="olom">Serialization of a clsLineItemMaster object.</param>
		/// <returns>True if successful.</returns>
		public bool LoadLineItemMaster(string olom)
		{
			clsLineItemMaster oTempLineItemMaster = new clsLineItemMaster();
			oTempLineItemMaster.LoadSerialization(olom);
			return LoadLineItemMaster(oTempLineItemMaster);
		}


		/// <summary>
		/// Builds a serialized line item master from window set XML: the window group gets base
		/// number 100, the unit configuration is serialized with the brand's PK version, and one
		/// line item is added per mull window group.
		/// </summary>
		public string NewLineItemMasterEDI(string WindowSetXML)
		{
			clsLineItemMaster oLineItemMaster = null;
			AWindowGroup oWG = (AWindowGroup)GetWindowGroup();
			oWG.Context = WindowGroupContexts.ConfiguratorRun;
			oWG.BaseNumber = 100;
			oWG.LoadSerialization(WindowSetXML, false);
			// Grille steps are set up after the window set XML is loaded, because they are built
			// from the loaded windows.
			oWG.GrilleEngine.SetupSteps();

			clsLineItemMaster oTempLineItemMaster = new clsLineItemMaster(oWG.BaseNumber);
			float fLineItemMasterTotalPrice = 0.0f;
			float fSubTotal = 0.0f;
			oWG.CalcAllLimitations(true, true);
			Interrogator2Q.UpdateLegacyCommonStructures(oWG, false, true);
			// Falls back to pkversionnum unless the brand map holds an entry for the window
			// group's current brand. With a map of {3: 7}, brand 3 uses version 7 and brand 5 uses
			// pkversionnum.
			int PKVersion = pkversionnum;
			if (m_brandPKversions != null)
			{
				if (m_brandPKversions.ContainsKey(oWG.DataAccess.CurrentBrandID))
				{
					PKVersion = m_brandPKversions[oWG.DataAccess.CurrentBrandID];
				}
			}

			oTempLineItemMaster.UnitConfiguration = oWG.GetSerialization(true, true, PKVersion);
			oWG.DrawMe();

			ZALDETIA.Controls.RenderControl.PrimeConverter platformConverter = new ZALDETIA.Controls.RenderControl.PrimeConverter();
			oTempLineItemMaster.SerializedDrawingPrimes = platformConverter.ConvertPrimeToStream(oWG.GetPrimeContainers());
			// Header values are fixed: empty description, zero lead time and price, quantity 1 and
			// no room assigned; the per-unit data goes into the line items below.
			oTempLineItemMaster.Description = "";
			oTempLineItemMaster.LeadTime = 0;
			oTempLineItemMaster.Quantity = 1;
			oTempLineItemMaster.Price = 0.0;
			oTempLineItemMaster.Room = "None Assigned";

			foreach (AMullWindowGroup oMWG in oWG.GetMullWindowGroups(true))
			{
				// Each mull group is drawn through its wrapping and common DLLs before its prime
				// containers are collected, so the serialized drawing reflects the current state.
				ArrayList arlMWGPrimeContainers = new ArrayList();
				oMWG.WrappingDLL.DrawMe();
				oMWG.CommonDLL.DrawMe();
				arlMWGPrimeContainers = oMWG.GetPrimeContainers();
				oMWG.CommonDLL.GenerateDescriptions();
				// The start time is taken just before Pricing so that the recorded interval covers
				// only the pricing call.
				DateTime pricingStart = DateTime.Now;
				oMWG.CommonDLL.Pricing();
				// A performance record is written only when the app object exists, recording is
				// enabled and the static performance data object has been set; otherwise pricing
				// runs without timing.
				if (m_ConfigAppObject != null && m_ConfigAppObject.RecordPerformanceData && AddPerformanceDataStatic.AddPerformanceDataObject != null)
				{
					AddPerformanceDataStatic.AddPerformanceDataObject.InsertConfiguratorPerformanceRecordTimed(pricingStart, DateTime.Now, TimedInfoOperation.Pricing_BuildAndCalculateBasePrice, true, ConfiguratorTypes.NewLoad, Windowset.GetIdentifierForWindowSetList(oWG.WindowSets), m_ConfigAppObject.ConfiguratorSessionID, UseUXConfigurator(), oWG.DataAccess.CurrentBrandID);
				}
				clsLineItem oTempLineItem = new clsLineItem();
				oTempLineItem.SerializedDrawingPrimes = platformConverter.ConvertPrimeToStream(arlMWGPrimeContainers);
				if (oMWG.CommonDLL.ShortDescription != null)
				{
					oTempLineItem.Description = oMWG.CommonDLL.ShortDescription;
				}
				oTempLineItem.Limitations = Limitations.GetSerialization(oMWG.CalcAllLimitations(true));
				oTempLineItem.LeadTime = oMWG.LeadTime;
				oTempLineItem.PurchasingLeadTime = oMWG.PurchasingLeadTime;
				oTempLineItem.Quantity = 1;
				oTempLineItem.ProductCode = oMWG.CommonDLL.ProductCode;
				oTempLineItem.CategoryCode = oMWG.CommonDLL.CategoryCode;
				oTempLineItem.LineColors = CopyToStringList(oMWG.CommonDLL.LineColors);
				oTempLineItem.PackingCharge = oMWG.CommonDLL.PackingCharge;
				oTempLineItem.SpecialOrderUnit = oMWG.CommonDLL.CustomProcess;
				oTempLineItem.SpecialOrderStatusID = oMWG.CommonDLL.SpecialOrderStatusID;
				oTempLineItem.PKNotes = oMWG.CommonDLL.PKNotes;
				oTempLineItem.Installable =  oMWG.CommonDLL.Installable;
				oTempLineItem.OSMCount = oMWG.CommonDLL.OSMCount;
				oTempLineItem.InstallationCharge = oMWG.CommonDLL.InstallationCharge;
				oTempLineItem.IsScreen = oMWG.CommonDLL.IsScreen;
				oTempLineItem.IsDoor = oMWG.CommonDLL.IsDoor;
				oTempLineItem.IsRemake = oMWG.CommonDLL.IsRemake;
				oTempLineItem.OriginalOrderNumber = oMWG.CommonDLL.OriginalOrderNumber;
				oTempLineItem.Canceled = oMWG.CommonDLL.Cancelled;
				oTempLineItem.HasPKCustomSetupCharge = oMWG.CommonDLL.HasPKCustomSetupCharge;
				oTempLineItem.CanHaveServiceCharge = oMWG.CommonDLL.CanHaveServiceCharge;
				oTempLineItem.ServiceCharge = oMWG.CommonDLL.ServiceCharge;
				// Extra field slots 9 and 8 carry the glass count and the number of windows in the
				// common DLL, both as strings.
				oTempLineItem.ExtraFields[9] = oMWG.CommonDLL.GlassCount.ToString();
				oTempLineItem.ExtraFields[8] = ((ArrayList)oMWG.CommonDLL.Windows).Count.ToString();

				float fSpecialCharges = 0f;
				float fStdPriceReduction = 0f;
				// The subtotal starts at the DLL's base price and CalculatePrice adjusts it in
				// place, together with the special charges and standard price reduction it
				// outputs.
				fSubTotal = Convert.ToSingle(oMWG.CommonDLL.BasePrice);
				CalculatePrice(ref fSubTotal, ref fSpecialCharges, ref fStdPriceReduction, oMWG.CommonDLL);
				// Pricing modifiers, customer modifiers and discounts are copied into new
				// name/value objects, so the line item does not hold the DLL's own instances.
				foreach (clsNameValueVisible oOldPricingMod in (ArrayList)oMWG.CommonDLL.PricingModifiers)
				{
					clsNameValueVisible oTempNameValue = new clsNameValueVisible(oOldPricingMod.Name, oOldPricingMod.Value, oOldPricingMod.Visible);
					oTempLineItem.PricingModifiers.Add(oTempNameValue);
				}

				foreach (clsNameValueVisible oOldCustomerPricingMod in (ArrayList)oMWG.CommonDLL.CustomerPricingModifiers)
				{
					clsNameValueVisible oTempNameValue = new clsNameValueVisible(oOldCustomerPricingMod.Name, oOldCustomerPricingMod.Value, oOldCustomerPricingMod.Visible);
					oTempLineItem.PricingModifiersCustomer.Add(oTempNameValue);
				}

				oTempLineItem.CustomerDiscountableAmount = 0;
				// The customer discountable amount is the sum of all the modifier values as
				// floats; Convert.ToSingle throws if a value cannot be converted.
				foreach (clsNameValueVisible oCustomerDiscountableAmountMod in (ArrayList)oMWG.CommonDLL.CustomerDiscountableAmountMods)
				{
					new clsNameValueVisible(oCustomerDiscountableAmountMod.Name, oCustomerDiscountableAmountMod.Value, oCustomerDiscountableAmountMod.Visible);
					oTempLineItem.CustomerDiscountableAmount = oTempLineItem.CustomerDiscountableAmount + Convert.ToSingle(oCustomerDiscountableAmountMod.Value);
				}
				foreach (clsNameValueVisible oDiscount in oMWG.CommonDLL.Discounts)
				{
					clsNameValueVisible oTempNameValue = new clsNameValueVisible(oDiscount.Name, oDiscount.Value, oDiscount.Visible);
					oTempLineItem.Discounts.Add(oTempNameValue);
				}
				oTempLineItem.Room = "None Assigned";
				oTempLineItem.LineItemOrder = oMWG.LineNumber;
				// A counter value of 1 means the mull group's own line number is used. Any other
				// value is taken as the number and then incremented, so with the counter at 4 and
				// two mull groups the items get 4 and 5, and the field is left at 6 for the next
				// call.
				if (m_iNextMinorLineNumber == 1)
				{
					oTempLineItem.Number = oMWG.LineNumber;
				}
				else
				{
					oTempLineItem.Number = m_iNextMinorLineNumber;
					m_iNextMinorLineNumber += 1;
				}
				oTempLineItem.LineItemID = oMWG.ID;
				oTempLineItem.ConfiguratorID = ConfiguratorID;
				oTempLineItem.ConfiguratorType = ConfiguratorTypes.NewLoad;
				fLineItemMasterTotalPrice += fSubTotal;
			    oTempLineItem.ManufacturerFreight = oMWG.CommonDLL.ManufacturerFreight;
				oTempLineItemMaster.AddLineItem(oTempLineItem);
			}
			oLineItemMaster = oTempLineItemMaster;
			// The master's brand comes from m_iCurrentBrandID, while the PK version above was
			// chosen by the window group's data access brand.
			oLineItemMaster.BrandID = m_iCurrentBrandID;
			SetBrandPKAndConfiguratorVersion(oLineItemMaster);
			oLineItemMaster.CentralizedProductFilterRuleVersion = ((IAppDataAccess)oWG.DataAccess).GetCentralizedProductFilterRuleVersion();

			return oLineItemMaster.GetSerialization();
		}

		/// <summary>
		/// Deserializes both the master and the EDI data, delegates to the object overload, and
		/// writes olom back only when it succeeds with a non-null master.
		/// </summary>
		public bool NewEDILineItemMaster(ref string olom, string EdiData, ref string ErrorMessage)
		{
			clsLineItemMaster oLineItemMaster = new clsLineItemMaster();
			EDIConfiguratorData oData = new EDIConfiguratorData();
			oData.LoadSerialization(EdiData);
			oLineItemMaster.LoadSerialization(olom);
			bool b = NewEDILineItemMaster(ref oLineItemMaster, oData, ref ErrorMessage);
			if (b && oLineItemMaster != null)
			{
				olom = oLineItemMaster.GetSerialization();
			}
			return b;
		}

		/// <summary>
		/// Builds a test unit from a window set ID: selects the width-over-height answer that
		/// matches NumberWide, fills test dimensions and data, computes mulls, grilles and
		/// limitations, and converts the resulting window group into a new line item master.
		/// </summary>
		public bool NewLineItemMasterFromWSID(ref string sXML, int WSID, int NumberWide, ref string UnitXML, SelectUnitTestDimensionsParameters oParams)
		{
			// The wait cursor is reset to the default only at the end of the success path.
			Cursor.Current = Cursors.WaitCursor;
			clsLineItemMaster oTemp = new clsLineItemMaster();
			oTemp.LoadSerialization(sXML);
			AWindowGroup oWG = (AWindowGroup)GetWindowGroup();
			oWG.Context = WindowGroupContexts.ConfiguratorRun;
			try
			{
				// Only the base number is taken from the incoming master; the variable is cleared
				// and later reassigned from the conversion, which is what the final return value
				// tests.
				oWG.BaseNumber = oTemp.Number;
				oTemp = null;
				AWindowset oWS = (AWindowset)((IDataAccess)oDA).GetWindowSet(WSID, false);
				// Every width-over-height question is processed; the break leaves only the answer
				// loop, after the first answer whose float value exactly equals NumberWide. If no
				// answer matches, the question keeps its current answer.
				foreach (Question question in (TormeVex.ZALDETIAArrayList3)oWS.LayoutQuestions)
				{
					if (question.LayoutQuestionType == LayoutQuestionTypes.WidthOverHeight)
					{
						foreach (Answer answer in (TormeVex.ZALDETIAArrayList3)question.Answers)
						{
							if (answer.FloatValue == (float)NumberWide)
							{
								question.SetCurrentAnswerAndAnsweredBy(answer, question.AnsweredBy);
								break;
							}
						}
					}
				}
				oWG.WindowSets.Add(oWS);
				// FillWindowsWrap runs again after each step that changes the layout, the test
				// dimensions or the test data, so the windows are rebuilt from the latest state.
				oWS.ApplyLayoutChangesWrap();
				oWS.FillWindowsWrap();
				oWS.SelectUnitTestDimensions(oParams);
				oWS.SetTestData();
				oWS.FillWindowsWrap();
				bool bDim = false;
				// Only standard, visible, unlocked dimensions that are still zero or negative get
				// a generated value; locked ones stay as they are.
				foreach (Dimension dimension in (TormeVex.ZALDETIAArrayList3)oWS.Dimensions)
				{
					if (dimension.QuestionType == QuestionTypes.Standard)
					{
						if ((dimension.Value <= 0f) && (dimension.Visible))
						{
							if (!dimension.Locked)
							{
								// Random.Next excludes its upper bound, so the multiplier is 1 to
								// 4. With NumberWide 2 the value is 22 − 2k, one of 20, 18, 16 or
								// 14.
								oWS.TrackDimensionChange(dimension, (float)(22.0 - GetRandomNumber(1, 5) * oWS.NumberWide), AnsweredBy.Default);
								bDim = true;
							}
						}
					}
				}
				// The extra fill runs only if at least one dimension was set above.
				if (bDim)
				{
					oWS.FillWindowsWrap();
				}
				oWG.CalcMullWindowGroups(false);

				// Grilles are applied per window only after the mull groups have been calculated.
				foreach (AWindow w in (ArrayList)oWS.Windows)
				{
					w.GrilleEngine.SetupSteps();
					w.GrilleEngine.ApplyGrilles();
				}
				oWS.FillWindowsWrap();
				oWG.CalcAllLimitations(true, false);
				oWG.DrawMe();

				// Question dimensions and wrapping questions are validated on every mull group
				// once the group has been drawn.
				foreach (AMullWindowGroup mwg in oWG.mullWindowGroups)
				{
					mwg.CommonDLL.ValidateQuestionDimensions();
					mwg.WrappingDLL.ValidateWrappingQuestions();
				}
				// The new window group becomes the configurator's current group before it is
				// converted.
				windowgroup = oWG;
				oTemp = ConvertWGToLIMForNewLine(oTemp, oWG);

				sXML = oTemp.GetSerialization();
				Cursor.Current = Cursors.Default;
			}
			catch (Exception)
			{
				// On failure the current unit serialization is written to UnitXML, so the caller
				// gets the unit state at the point of failure. Any error while serializing is
				// swallowed, so the original exception is what gets rethrown.
				if (oWG != null)
				{
					try
					{
						int PKVersion = pkversionnum;
						if (m_brandPKversions != null)
						{
							if (m_brandPKversions.ContainsKey(oWG.DataAccess.CurrentBrandID))
							{
								PKVersion = m_brandPKversions[oWG.DataAccess.CurrentBrandID];
							}
						}

						UnitXML = oWG.GetSerialization(false, true, PKVersion);
					}
					catch
					{
					}
				}
				// A bare throw keeps the original exception's stack trace.
				throw;
			}
			return oTemp != null;
		}

		private int GetRandomNumber(int Min, int Max)
		{
			Random RandNum = new Random();

			return RandNum.Next(Min, Max);
		}

	/// <summary>
	/// Turns one XML line element into a line item master: builds a window group from the line's
	/// window set ID, maps the line's attributes onto it, and reports every attribute that did not
	/// map cleanly as a warning.
	/// </summary>
	public clsLineItemMaster GetLineItemMasterFromXML(System.Xml.Linq.XElement lineElem, out Dictionary<string, TormeVex.PKConversionErrorLevels> errors)
	{
		// The errors dictionary is always created, so callers get an empty one rather than null
		// when all attributes map.
		errors = new Dictionary<string, TormeVex.PKConversionErrorLevels>();
		BusinessLogic.XMLLineParser.XMLLineItem line = BusinessLogic.XMLLineParser.ParseXMLForLine(lineElem);
		NewWindowGroupFromWSID(line.WindowsetID);
		if (Windowgroup == null)
		{
			throw new Exception("Window group creation failed.");
		}

		// Could pass in quantity, but it is always 1
		Windowgroup.Quantity = 1;
		// Checks to see if all of the attributes really map and if any do not.
		var attributeMappingResults = ConfigurationAttributeMapper.MapAttributes(line.Attributes, Windowgroup);
		// The results hold both the attempted mappings and the group attributes that no input
		// mapped to, so both kinds can produce warnings.
		attributeMappingResults.AddRange(ConfigurationAttributeMapper.GetAttributesNotMapped(attributeMappingResults, Windowgroup));

		clsLineItemMaster lim = new clsLineItemMaster();
		lim = ConvertWGToLIMForNewLine(lim, Windowgroup);
		lim.EnsureUnitConfigurationFixed();
		foreach (AttributeMappingResult item in attributeMappingResults)
		{
			if (item.MappingResult != MappingResults.Pass)
			{
				// Warnings are keyed by their message; Dictionary.Add throws if two results
				// produce the same message.
				errors.Add(item.GetErrorMessage(), TormeVex.PKConversionErrorLevels.Warning);
			}
		}
		return lim;
	}

        public bool NewLineItemMasterFromWindowSetID(ConfiguratorLineItemMasterParams parameters)
        {
            bool success = true;
            
            // If the window group cannot be created, no line item master is generated and the
            // parameter's master is left untouched.
            success &= NewWindowGroupFromWSID(parameters.WindowSetID);
            if (success)
            {
                
                success &= GenerateLineItemMaster(Windowgroup, out var clm);
                // The out value is stored even when GenerateLineItemMaster returns false.
                parameters.LineItemMaster = clm;
            }
            return success;
        }

        /// <summary>
        /// Returns false and leaves the current window group as it was when the warm-start builder
        /// returns null; otherwise the new group replaces the current one.
        /// </summary>
        public bool NewWindowGroupFromWSID(int WSID)
        {
            var wg = WarmStartPKWindowset.NewWindowGroupFromWSID(m_ConfigAppObject, WSID, oDA, bScreensRequired,
                ParentConfiguratorType);
            if (wg is null)
            {
                return false;
            }

            Windowgroup = wg;
            return true;
        }

	    /// <summary>
	    /// Applies the custom options XML to a new window group and, if no validation message comes
	    /// back, converts that group into the parameter's line item master. The parameters are
	    /// always reserialized into sParams, including the error message.
	    /// </summary>
	    public bool NewLineItemMasterFromXML(ref string sParams)
		{
			ConfiguratorLineItemMasterParams oParams = new ConfiguratorLineItemMasterParams();
			oParams.LoadSerialization(sParams);

			bool success = false;
			clsLineItemMaster oLineItemMaster = oParams.LineItemMaster;
			string validationErrorMessage = string.Empty;
			try
			{
				AWindowGroup oAWindowGroup = (AWindowGroup)GetWindowGroup();
				oAWindowGroup.CallConfiguratorOnQtyChange = oLineItemMaster.CallConfiguratorOnQtyChange;
				// A quantity of zero or less becomes 1.
				oAWindowGroup.Quantity = oLineItemMaster.Quantity > 0 ? oLineItemMaster.Quantity : 1;
				oAWindowGroup.BaseNumber = oLineItemMaster.Number;
				oAWindowGroup.ScreensRequired = bScreensRequired;
				oAWindowGroup.Context = WindowGroupContexts.ConfiguratorRun;

				oAWindowGroup.ApplyCustomOptions(oParams.CustomOptionsXml, ref validationErrorMessage);

				// An empty or whitespace-only validation message counts as success; any text
				// leaves success false and the master unconverted.
				if (validationErrorMessage == null || validationErrorMessage.Trim().Length == 0)
				{
					oLineItemMaster = ConvertWGToLIMForNewLine(oLineItemMaster, oAWindowGroup);
					windowgroup = oAWindowGroup;
					success = true;
				}
				oParams.ErrorMessage = validationErrorMessage;
			}
			catch (Exception ex)
			{
				// With RethrowErrors set, the exception reaches the caller; otherwise its full
				// text is returned in the error message and false is returned.
				if (oParams.RethrowErrors)
				{
					throw;
				}
				validationErrorMessage = "Error creating WindowGroup." + Environment.NewLine + ex.ToString();
				success = false;
			}
			oParams.LineItemMaster = oLineItemMaster;
			oParams.ErrorMessage = validationErrorMessage;
			sParams = oParams.GetSerialization();
			return success;
		}

		/// <summary>
		/// Starts a new configuration session: a fresh GUID goes into both the app object and the
		/// session performance data before delegating, and the update-preferences flag is cleared
		/// after the call returns.
		/// </summary>
		public bool NewLineItemMasterFromWindowSetID(ref string sParams)
		{
			ConfiguratorLineItemMasterParams oParams = new ConfiguratorLineItemMasterParams();
			oParams.LoadSerialization(sParams);
			m_ConfigAppObject.UpdatePreferencesAvailableOnDEC = oParams.UpdatePreferences;

			// Whenever a unit is "configured" a new unique ID for the enire configuration session should
			// be created and used to track anything that is stored with the PerformanceData property bag
			m_ConfigAppObject.ConfiguratorSessionID = System.Guid.NewGuid();
			ConfigurationSessionPerformanceData.ConfigurationSessionID = m_ConfigAppObject.ConfiguratorSessionID;

			bool success = NewLineItemMasterFromWindowSetID(oParams);
			m_ConfigAppObject.UpdatePreferencesAvailableOnDEC = false;
			sParams = oParams.GetSerialization();
			return success;
		}

		/// <summary>
		/// Same session and flag handling as the window-set-ID wrapper, delegating to the quick
		/// code overload.
		/// </summary>
		public bool NewLineItemMasterFromQuickCode(ref string sParams)
		{
			ConfiguratorLineItemMasterParams oParams = new ConfiguratorLineItemMasterParams();
			oParams.LoadSerialization(sParams);
			m_ConfigAppObject.UpdatePreferencesAvailableOnDEC = oParams.UpdatePreferences;

			// Whenever a unit is "configured" a new unique ID for the enire configuration session should
			// be created and used to track anything that is stored with the PerformanceData property bag
			m_ConfigAppObject.ConfiguratorSessionID = System.Guid.NewGuid();
			ConfigurationSessionPerformanceData.ConfigurationSessionID = m_ConfigAppObject.ConfiguratorSessionID;

			bool success = NewLineItemMasterFromQuickCode(oParams);
			m_ConfigAppObject.UpdatePreferencesAvailableOnDEC = false;
			sParams = oParams.GetSerialization();
			return success;
		}

		/// <summary>
		/// Round-trips the name/value parameters through their serialization, so log messages and
		/// results set by the object overload reach the caller.
		/// </summary>
		public bool NewLineItemMasterFromNameValuePairs(ref string param)
		{
			var oParams = new ConfiguratorLineItemMasterFromNameValuesParams();
			oParams.LoadSerialization(param);
			var b = NewLineItemMasterFromNameValuePairs(oParams);
			param = oParams.GetSerialization();
			return b;
		}

		/// <summary>
		/// This function calls the Configurator to create a LineItemMaster based on mappable attribute
		/// key/values. This function assumes the caller will handle group layouts and mulling.
		/// </summary>
		/// <param name="oParams">ConfiguratorLineItemMasterFromNameValuesParams object</param>
		/// <returns></returns>
		public bool NewLineItemMasterFromNameValuePairs(ConfiguratorLineItemMasterFromNameValuesParams oParams)
		{
			// Maps the input once per brand data access and keeps only the brands whose import
			// script has at least one window set; exactly one brand must remain.
			var possibleTargets = new Dictionary<int, FENMEROImport>();
			var objBusinessLogicLineImport = new WeltaRia.BusinessLogic.BusinessLogicLineImport();

			var oLog = new FENMEROUnitImportLog(oParams.LineData.EnableLogging);
			// Log messages are passed as delegates rather than strings.
			oLog.AddMessage(() =>"Start");
			oLog.AddMessage(() => "===Input Data===");
			oLog.AddMessage(() => oParams.LineData.GetDisplay());
			oLog.AddMessage(() => "===End Input Data===");

			foreach (var possibleBrand in m_dctDataAccess.All)
			{
				var t = objBusinessLogicLineImport.GenerateImportScriptFromInput(oParams.LineData, possibleBrand.Value, oLog);
				if (t != null && t.Windowsets.Count > 0)
				{
					possibleTargets.Add(possibleBrand.Key, t);
				}
			}
			oLog.AddMessage(() =>string.Format("Input data mapped to {0} brand(s)", possibleTargets.Count));

			// Two or more matching brands throw, no match returns false with the log attached, and
			// a single match makes that brand current.
			if (possibleTargets.Count > 1)
			{
				// This is not a technical limitation, just nobody wants to support that. Needs discussiong with the apac team
				throw new NotImplementedException(string.Format("Multiple possible brands ({0}) that support the input data where found. Not supported", possibleTargets.Count));
			}
			
			if (possibleTargets.Count == 0)
			{
				oParams.LineData.LogMessages = oLog.GetAllMessages();
				return false;
			}

			SwitchCurrentBrand(m_dctDataAccess.All[possibleTargets.Keys.First()]);

			var target = possibleTargets.Values.First();
			// More than one window set means the unit must be mulled, which is accepted only when
			// AddSideBySide is enabled.
			if(!oDA.ParadigmPlusAppConfig.AddSideBySide && target.Windowsets.Count > 1)
			{
				throw new Exception("There are multiple windowsets, which means that mulling is required. However, 'AddSideBySide' is set to false in configurator.config.enc. This is the only mulling workflow we support");
			}

			var ioDataAccess = oDA;
			// The used-brand list is reset to the current brand ID after the switch; it is used
			// below to fetch the updated preferences.
			m_lsBrandIDsUsed = new List<int>();
			m_lsBrandIDsUsed.Add(m_iCurrentBrandID);

			m_ConfigAppObject.DisableConfiguratorQty = oParams.ConfiguratorCalledFromPurchaseView;

			var oLimToConsume = oParams.LineItemMaster;
			oLimToConsume.IsUnitConfigurationLoaded = true;

			LineItemMasterList listCompleteLineMaster;
			// The interactive path runs only when the caller asks for the UI and the UX or step
			// configurator is in use; otherwise the group is built and converted with no UI, and
			// the return code is set here.
			if (oParams.ShowConfiguratorUI && (UseUXConfigurator() || UseStepConfigurator()))
			{
				var imporedWG = CreateWindowGroupFromImportData(target, oLimToConsume, ioDataAccess, oLog);//fills the data access
				RunCombinedProductSelectionAndDECForEdit(imporedWG, oLimToConsume, 
					                                     AllowMultiSelect, oLimToConsume, out listCompleteLineMaster);
			}
			else
			{
				listCompleteLineMaster = new LineItemMasterList();
				AWindowGroup oWG = CreateWindowGroupFromImportData(target, oLimToConsume, ioDataAccess, oLog);//fills the data access
				//wg has been created and calculated, now create a LIM from it
				if (oWG != null)
				{
					var tempLim = ConvertWGToLIMForNewLine(oParams.LineItemMaster, oWG);
					listCompleteLineMaster.Add(tempLim);
					m_iReturnCode = ConfiguratorReturnCode.Success;
				}
				else
				{
					m_iReturnCode = ConfiguratorReturnCode.Fail;
				}
			}
			// Preferences, the resulting master list and the log are written to the parameters on
			// both paths before the success check.
			oParams.UpdatePreferences = m_ConfigAppObject.UpdateConfigurationPreferences;
			oParams.UpdatedPreferences = ((IDataAccess)ioDataAccess).GetPreferences(m_lsBrandIDsUsed);
			oParams.LineItemMasterList = listCompleteLineMaster;
			oParams.LineData.LogMessages = oLog.GetAllMessages();

			return ReturnCode == ConfiguratorReturnCode.Success;
		}

		/// <summary>
		/// The update-preferences flag is on only while the single-unit overload runs and is
		/// cleared once it returns.
		/// </summary>
		public virtual bool NewLineItemMasterSingle(ref string sParams)
		{
			ConfiguratorLineItemMasterParams oConfiguratorLineItemMasterParams = new ConfiguratorLineItemMasterParams();
			oConfiguratorLineItemMasterParams.LoadSerialization(sParams);
			m_ConfigAppObject.UpdatePreferencesAvailableOnDEC = oConfiguratorLineItemMasterParams.UpdatePreferences;
			bool oReturnValue = NewLineItemMasterSingle(oConfiguratorLineItemMasterParams);
			m_ConfigAppObject.UpdatePreferencesAvailableOnDEC = false;
			sParams = oConfiguratorLineItemMasterParams.GetSerialization();
			return oReturnValue;
		}

		/// <summary>
		/// Unlike the single-unit wrapper, this one does not touch the update-preferences flag.
		/// </summary>
		public bool NewLineItemMasterMulti(ref string sParams)
		{
			ConfiguratorLineItemMasterParams oConfiguratorLineItemMasterParams = new ConfiguratorLineItemMasterParams();
			oConfiguratorLineItemMasterParams.LoadSerialization(sParams);
			bool oReturnValue = NewLineItemMasterMulti(oConfiguratorLineItemMasterParams);
			sParams = oConfiguratorLineItemMasterParams.GetSerialization();
			return oReturnValue;
		}

		/// <summary>
		/// Gets the top-level path of the current application domain.
		/// </summary>
		/// <returns></returns>
		private string GetApplicationPath()
		{
			string sAppPath = string.Empty;
			// The path is derived from the executing assembly's location, not from the current
			// directory.
			sAppPath = System.Reflection.Assembly.GetExecutingAssembly().Location;
			// Cuts the file name, then removes the configurator subfolder so the path points at
			// the application root.
			sAppPath = sAppPath.Substring(0, sAppPath.LastIndexOf(System.IO.Path.DirectorySeparatorChar));
			// The replace is case-sensitive and removes every occurrence. For example,
			// C:\App\Configurators\PP\PP1\X.dll becomes C:\App\Configurators\PP\PP1 after the cut
			// and then C:\App\ with its trailing separator kept.
			sAppPath = sAppPath.Replace(@"Configurators\PP\PP1", string.Empty);
			return sAppPath;
		}


		/// <summary>
		/// Writes a message to the external log object if it exists.
		/// </summary>
		/// <param name="message"></param>
		private void WriteVerboseDebugMessage(string message)
		{
			if (m_oCallerVerboseDebugLog != null)
			{
				m_oCallerVerboseDebugLog.PostMessage(message);
			}
		}

		/// <summary>
		/// This function will update the LineItemMaster converting it from the previous version of the
		/// Configurator or Parm.
		/// </summary>
		/// <param name="paramsSerialization"></param>
		/// <returns></returns>
		public virtual bool UpdateLineItemMasterForCopy(ref string paramsSerialization)
		{
			// The serialization is written back only on success; on failure the caller's string is
			// left as it was.
			CallConfiguratorCopyParams oParams = new CallConfiguratorCopyParams();
			oParams.LoadSerialization(paramsSerialization);
			var success = UpdateLineItemMasterForCopy(oParams);
			if (success)
			{
			    paramsSerialization = oParams.GetSerialization();
			}
			return success;
		}

		/// <summary>
		/// Picks the graphic DEC when UseGraphicDec is given as true, or, when it is null, when the
		/// app config enables it; otherwise it builds the classic DEC form. Either form gets its
		/// title from the app config and client info.
		/// </summary>
		private IDecInterface CreateDec(bool? UseGraphicDec, AWindowGroup oWG, bool AddingStandard, bool AddingWindowsetStandard, SpecialOrderStatus status, bool Edit, bool DisableAddDelete, bool preLoading, System.Drawing.Icon FormIcon)
		{
			Form oTemp;
			if (UseGraphicDec.HasValue ? UseGraphicDec.Value : oWG.ParadigmPlusAppConfig.UseGraphicDec)
			{
				oTemp = CreateGraphicDecFormWrapper(oWG, AddingStandard, AddingWindowsetStandard, status, Edit, DisableAddDelete, preLoading);
			}
			else
			{
				oTemp = new DECForm(oWG, AddingStandard, NumericDisplayParameters, iconAppIcon, bDebug, AddingWindowsetStandard, m_oUser, status, pkversionnum, bReadOnly, m_iToken, Edit, DisableAddDelete, m_ConfigAppObject, preLoading, ConfigurationSessionPerformanceData);
			}
			oTemp.Text = BusinessLogicDEC.GetDECFormTitle(oWG.ParadigmPlusAppConfig, oClientInfo);

            // A null icon leaves the form with the icon it was created with.
            if (FormIcon != null)
            {
                oTemp.Icon = FormIcon;
            }

			// The cast is checked at run time and throws InvalidCastException if the created form
			// does not implement IDecInterface.
			return (IDecInterface)(object)oTemp;
		}
	}
}
