/*
 * Drives the creation, editing and revision refresh of window standards, windowset standards and
 * EDI windowsets. Each method gets a window group from the data access object, may run the product
 * selection dialog, then the graphic editor from CreateDec, and saves through oDA only when the
 * editor returns OK and the checks pass. Window standards are filtered to the allowed questions
 * before they are serialized and hashed, so the stored XML and hash come from the same trimmed
 * window. Legacy overloads take serialized line item masters, rebuild the object and hand off to
 * the object overloads. Small helpers build error XML, count messages by level, sum prices and
 * swap stained glass in for a while to show a bill of materials.
 */
#region ' -- ZALDETIA Standard Directives and Declarations -- '


using System;
using System.IO;
using System.IO.Compression;
using System.Collections;
using System.Collections.Generic;
using System.Linq;
using System.Windows.Forms;
using System.Data.Sql;
using System.Data.SqlClient;
using System.Data.OleDb;
using System.Xml;
using System.Runtime.InteropServices;
using ZALDETIA.Platform.Resources;
using WeltaRia.Data;
using WeltaRia.Data.SqlServer;
using TormeVex;
using TormeVex.Quotation;
using TormeVex.Extensions;
using TormeVex.ConfiguratorAndEditor;
using WeltaRia.CommonPLLogic;
using WeltaRia.CommonQAManagement;
using static WeltaRia.IASIClassFactory;
using WeltaRia.DataAccess;
using WeltaRia.Data;
using ZALDETIA.CommonQA;
using NameValue = TormeVex.NameValue.clsNameValueVisible;
using Quote = TormeVex.Quotation.clsQuotation;
using LegacyQuote = ZALDETIA.Framework.ParadigmEditor.Quote;
using LineItem = TormeVex.Quotation.clsLineItem;
using LineItemMaster = TormeVex.Quotation.clsLineItemMaster;
using LegacyLineItem = ZALDETIA.Framework.ParadigmEditor.LineItem;
using LegacyLineItemMaster = ZALDETIA.Framework.ParadigmEditor.LineItemMaster;
using Line = TormeVex.Quotation.clsLine;
using WeltaRia.Monitor;
using WeltaRia.ExceptionLogging;
using TormeVex.ABTesting;
using WeltaRia.StructuredMulls.MullProductLogic;
using WeltaRia.SaleNote;
using WeltaRia.DecGraphic;
using WeltaRia.BusinessLogic;

#endregion

namespace WeltaRia

{
    public partial class WindowAndDoorConfigurator

        : System.MarshalByRefObject, IABTestConsumer, IABTestConsumerInAppDomain, IConfigurator, IWindowAndDoorConfigurator, IConfiguratorNoDomain

    {

        #region ' ***** Constuctors, Destructors, and Initializers ***** '

        #region ' -- Initialization -- '



        #endregion

        #endregion

        #region ' ***** Public Methods ***** '

        #region ' -- Wrapped in TPConfigurator -- '

        #region "Revision Management"

        //This will only be for WS different than current
        public bool UpdateWindowStandard2(ref string sXML, ref float Height, ref float Width, ref int HashCode, int WID, System.Guid GroupID)
        {
            // Loads the stored window for WID and lays the standard's XML over it. It then trims
            // the window to what the group's questions allow, using an empty allowed-GUID list,
            // and returns the new serialization and group hash through the ref parameters. It
            // returns true whenever no call throws.
            AWindow oAWin = (AWindow)oDA.GetWindow(WID, null);
            string sResult = oAWin.LoadSerialization(sXML, false);
            sResult = "<messages>" + sResult + "</messages>";
            // The filter runs before serializing and hashing, so both are taken from the filtered
            // window.
            var stdSerFilter = new clsWindowStandardSerializeFilter(oAWin, new ArrayList(), (StandardGroupQuestions)oDA.GetStandardGroup(GroupID));
            stdSerFilter.Filter();

            sXML = oAWin.GetSerialization(true, false);
            HashCode = oAWin.CalculateWindowStandardHashCode(GroupID);
            return true;
        }
        //This will only be for WS different than current
        public bool UpdateWindowSetStandard(ref string sXML, ref float Height, ref float Width, ref int HashCode, int WSID)
        {
            // Does the same refresh for a windowset. The standard XML is loaded into the windowset
            // read for WSID, which is then serialized again and rehashed without any group.
            AWindowset oAWS = (AWindowset)oDA.GetWindowSet(WSID, false);
            oAWS.LoadStandardSerialization(sXML, true, null);

            sXML = oAWS.GetStandardSerialization();
            HashCode = oAWS.CalculateWindowSetStandardHashCode();
            return true;
        }

        #endregion "Revision Management"
        public string PerformanceInfo
        {
            get
            {
                // Returns null when no performance log object is attached, otherwise its
                // serialization.
                if (this.ppl != null)
                {
                    return this.ppl.GetSerialization();
                }
                else
                {
                    return null;
                }
            }
        }
        public ConfiguratorReturnCode ReturnCode
        {
            get { return m_iReturnCode; }
        }

        public string ReturnCodeSupplement
        {
            get { return m_sReturnCodeSupplement; }
        }

        public string QuoteSerialized
        {
            get{return this.m_oQuote.GetSerialization(false);}
            // Setting this replaces the held quote with a new one built from the string, so
            // changes made to the earlier quote object are no longer reachable here.
            set{ m_oQuote = new Quote(); m_oQuote.LoadSerialization(value); }
        }
        public string Token
        {
            set{ m_sToken = value; }
        }
        public bool AllowMultiSelect
        {
            get{ return m_AllowMultiSelect; }
            set{ m_AllowMultiSelect = value; }
        }
		
		//do not remove as even if it is only window and door configurator, it is still used in some code
        public bool AllowChangeBrandOnEdit
        {
            get;
            set;
        }

        public bool UpdateAssessmentBasedOnConfiguration
        {
            get;
            set;
        }

        // DO NOT COMMENT THIS OUT AS IT REQUIRED BY THE CLIENT ON ALL CONFIGURATORS -- 04/27/06

        public bool TestMode
        {
            set { m_bTestMode = value; }
        }
        public PricingVersions PricingVersion
        {
            set{ m_ePricingVersion = value; }
        }

        public double MaximumLineQuantity
        {
            // Reads always give 0 and writes are ignored, so no line quantity limit is kept.
            get { return 0; }
            set { return; }
        }

        #region ' -- Public Helper Prototypes -- '

        protected string GenerateFatalErrorXML(System.Exception e)
        {
            // Only these three exception types are reported with just their message at fatal
            // level. Every other exception goes to the shared helper, which builds its own fatal
            // XML.
            if (e is FilteredWindowsetException || e is MissingWindowsetException || e is MissingSeriesException)
                return GenerateErrorXML(e.Message, PKConversionErrorLevels.pkFatal, string.Empty); //Do not clutter the message with function stacks for these specific exceptions
            else
                return ConfiguratorUtilities.GenerateFatalErrorXml(e);
        }

        protected string GenerateErrorXML(string sValue, PKConversionErrorLevels eLevel, string sMessage)
        {
            // The level passes into the common library's enum by its integer value, so both enums
            // must keep the same numbers. For example, a level worth 2 here becomes whatever
            // member holds 2 there.
            return ConfiguratorUtilities.GenerateErrorXml(sValue, (PKConversionErrorLevelsCommonLibrary)Convert.ToInt32(eLevel), sMessage);
        }
        
        //Obsoleted method
        protected void ModfifyPkErrorXML(bool bData)
        {
            // Works on a PKError.config file in the folder of this assembly's file, not in the
            // working directory.
            string sPath = typeof(WindowAndDoorConfigurator).Assembly.Location;
            sPath = System.IO.Path.Combine(System.IO.Path.GetDirectoryName(sPath), "PKError.config");

            // Any exception while reading, changing or saving is caught and discarded, so callers
            // never learn whether the file changed.
            try
            {
                // A missing file is left alone; nothing is created.
                if (System.IO.File.Exists(sPath))
                {
                    // Normal clears read-only and the other flags so the Save below can overwrite
                    // the file.
                    System.IO.File.SetAttributes(sPath, System.IO.FileAttributes.Normal);
                    System.Xml.XmlDocument oDoc = new System.Xml.XmlDocument();
                    oDoc.Load(sPath);
                    System.Xml.XmlNode oNode = null;

                    // The RunningOnServer flag sits on the root element's first child. The
                    // attribute is removed, then appended again with bool.ToString() text, "True"
                    // or "False".
                    oNode = oDoc.DocumentElement.ChildNodes[0];

                    oNode.Attributes.RemoveNamedItem("RunningOnServer");

                    System.Xml.XmlAttribute oAtt = oDoc.CreateAttribute("RunningOnServer");

                    oAtt.Value = bData.ToString();
                    oNode.Attributes.Append(oAtt);

                    oDoc.Save(sPath);


                }
            }
            catch
            {
            }
        }

        protected int MessageCount(string sXML, PKConversionErrorLevels type)
        {
            // The level is compared as text with its integer value, so ErrorLevel="2" matches a
            // level of 2 but "02" does not. Text or comment children have no attributes and drop
            // out through the null checks.
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(sXML);

            // Counts the direct children of the root element whose ErrorLevel is the level's
            // number. Malformed XML throws XmlException.
            return doc.DocumentElement.ChildNodes.Cast<XmlNode>().Count(node => node.Attributes?["ErrorLevel"]?.Value == ((int)type).ToString());
        }



        #endregion

        #region ' -- Prototypes contained in newer configurator interfaces that need to be here for backwards compatibility -- '

        /// <summary>
        /// This method should not be used on the client side unless you are working with a legacy DCI client.  Use the single
        /// string parameter overload for new clients
        /// </summary>
        /// <param name="olom"></param>
        /// <returns></returns>
        public ArrayList GetPrimeContainers(string olom)
        {
            // Rebuilds the line item master from its serialized form and hands it to the object
            // overload.
            LineItemMaster oLIM = new LineItemMaster();
            oLIM.LoadSerialization(olom);
            return this.GetPrimeContainers(oLIM);
        }

        /// <summary>
        /// This method should not be used on the client side unless you are working with a legacy DCI client.  Use the single
        /// string parameter overload for new clients
        /// </summary>
        /// <param name="olomm"></param>
        /// <param name="DrawSection"></param>
        /// <returns></returns>
        public ArrayList GetPrimeContainers(string olomm, int DrawSection)
        {
            // Does the same rebuild as above and passes DrawSection through unchanged.
            LineItemMaster oLIM = new LineItemMaster();
            oLIM.LoadSerialization(olomm);
            return this.GetPrimeContainers(oLIM, DrawSection);
        }

        public bool ValidItemCode(string Code)
        {
            // Always false; no item code is accepted here.
            return false;
        }        

        /// <summary>
        /// This method should not be used on the client side unless you are working with a legacy DCI client.  Use the single
        /// string parameter overload for new clients
        /// </summary>
        /// <param name="olom"></param>
        /// <returns></returns>
        public virtual string GetLeadTime(string olom)
        {
            // Rebuilds the master and returns the object overload's lead time text as it comes.
            LineItemMaster oLIM = new LineItemMaster();
            oLIM.LoadSerialization(olom);
            return this.GetLeadTime(oLIM);
        }

        /// <summary>
        /// This method should not be used on the client side unless you are working with a legacy DCI client.  Use the single
        /// string parameter overload for new clients
        /// </summary>
        /// <param name="olom"></param>
        /// <param name="NewQuantity"></param>
        /// <param name="ErrorMessage"></param>
        /// <returns></returns>
        public bool ApplyQuantityChange(ref string olom,float NewQuantity,ref string ErrorMessage)
        {
            LineItemMaster oLIM = new LineItemMaster();
            oLIM.LoadSerialization(olom);
            // The object overload can replace oLIM through ref, hence the null check. The string
            // is rewritten only on success, so after a failure the caller keeps its original XML.
            bool result = ApplyQuantityChange(ref oLIM, NewQuantity, ref ErrorMessage);
            if(result && oLIM != null)
            {
                olom = oLIM.GetSerialization();
            }
            return result;
        }

       

        /// <summary>
        /// This method should not be used on the client side unless you are working with a legacy DCI client.  Use the single
        /// string parameter overload for new clients
        /// </summary>
        /// <param name="olom"></param>
        /// <param name="Data"></param>
        /// <returns></returns>
        public bool GetPKData(string olom,ref string Data)
        {
            LineItemMaster oLIM = new LineItemMaster();
            oLIM.LoadSerialization(olom);
            // Data is filled by the object overload. The master is not written back because olom
            // is passed by value.
            return this.GetPKData(oLIM, ref Data);
        }

        /// <summary>
        /// This method should not be used on the client side unless you are working with a legacy DCI client.  Use the single
        /// string parameter overload for new clients
        /// </summary>
        /// <param name="olom"></param>
        /// <param name="Data"></param>
        /// <returns></returns>
        public bool SetPKData(ref string olom, string Data)
        {
            LineItemMaster oLIM = new LineItemMaster();
            oLIM.LoadSerialization(olom);
            // As in ApplyQuantityChange, olom is serialized again only when the call succeeds and
            // leaves a non-null master.
            bool result = SetPKData(ref oLIM, Data);
            if (result && oLIM != null)
            {
                olom = oLIM.GetSerialization();
            }
            return result;
        }

        
        //to support Window Group Viewer Reporting Functionality
        public string GetWindowGroupReportingXML(string oLIMSerialization)
        {
            string result = string.Empty;
            try
            {
                var oLIM = new LineItemMaster();
                oLIM.LoadSerialization(oLIMSerialization);
                // Builds a window group from the master with PG assessment. Any failure here or
                // while building the report yields an empty string instead of an exception.
                var windowGroup = this.ConvertExistingLIMToWG(oLIM, false, TQWinAssessmentTypes.PG, true);
                result = windowGroup.CustomReportingXML();
            }
            catch
            {
                result = string.Empty;
            }

            return result;
        }

        #endregion

        #endregion

        #endregion

        #region ' -- Properties -- '

        public AWindowGroup Windowgroup
        {
            get
            {
                return this.windowgroup;
            }
            set
            {
                this.windowgroup = value;
            }
        }

        public IAppDataAccess CurrentDataAccess
        {
            get { 
                    // Exposes the same data access object that every standard method in this class
                    // reads and writes through.
                    return oDA; 
            }
        }

        #endregion

        #region ' ***** Public Methods ***** '


        #region ' -- Private methods specific to Standards -- '
        public bool NewWindowStandard(int WID, int? Series, int? ProductType, int? Shape, int? BaseProductType, int? ProductConfig, ref Guid StandardID, System.Collections.ArrayList oALAllowedGuids, System.Guid GroupID)
        {
            // Creates a window standard by hand: the user picks a product and edits it in the
            // graphic editor. The result is stored only if the first window matches WID and every
            // filter argument that is not null. StandardID gets the new ID only on success;
            // otherwise it stays as passed and the method returns false.
            bool result = false;
            var windowGroupfinal = (AWindowGroup)this.GetWindowGroup();
            // The context is set on the group before the same group object is passed to both
            // dialogs.
            windowGroupfinal.Context = WindowGroupContexts.StandardCreate;

            var psf = new WeltaRia.UI.ProductSelectionForm(windowGroupfinal, false,
                this.ValidateSecurity("CreateCustomMulledUnit"), m_iToken, this.NumericDisplayParameters, m_ConfigAppObject,
                false, iconAppIcon, ParentWindowHandle);

            // Cancelling product selection skips the editor entirely and returns false.
            if (psf.ShowDialog() == true)
            {
                // Legacy structures are refreshed from the chosen product before the editor is
                // built on the group.
                Interrogator2Q.UpdateLegacyCommonStructures(windowGroupfinal, false, true);
                Form oDecGraphic = (Form)CreateDec(null, windowGroupfinal, false, false, SpecialOrderStatus.None, false, false, false, iconAppIcon);
                oDecGraphic.ShowDialog();

                if (oDecGraphic.DialogResult == DialogResult.OK)
                {
                    // Only the first window of the first windowset is checked and saved.
                    AWindowset oAWS = windowGroupfinal.WindowSets[0];
                    AWindow oAWin = oAWS.Windows[0];
                    // Each non-null filter narrows the match, and a ProductConfig of -1 accepts
                    // any configuration. For example, WID 12 with Series 3 fails against a window
                    // in series 4, so nothing is saved even though the editor returned OK.
                    bool bCanSave = (oAWin.WID == WID);
                    if (Series != null)
                        bCanSave = bCanSave && (oAWin.SeriesID == Series.Value);
                    if (ProductType != null)
                        bCanSave = bCanSave && (oAWin.ProductTypeID == ProductType.Value);
                    if (Shape != null)
                        bCanSave = bCanSave && (oAWin.ShapeID == Shape.Value);
                    if (BaseProductType != null)
                        bCanSave = bCanSave && (oAWin.BaseProductTypeID == BaseProductType.Value);
                    if (ProductConfig != null)
                        bCanSave = bCanSave && ((oAWin.ProductConfigurationID == ProductConfig.Value) || (ProductConfig.Value == -1));

                    if (bCanSave)
                    {
                        // Filtering to the allowed GUIDs and the group's questions comes first, so
                        // the XML and hash are taken from the trimmed window.
                        var stdSerFilter = new clsWindowStandardSerializeFilter(oAWin, oALAllowedGuids, (StandardGroupQuestions)oDA.GetStandardGroup(GroupID));
                        stdSerFilter.Filter();
                        string sXML = oAWin.GetSerialization(true, false);

                        int HashCode = oAWin.CalculateWindowStandardHashCode(GroupID);

                        var Width = oAWin.Width;

                        var Height = oAWin.Height;

                        var DN = "Display Name" + oAWin.WID + " " + new Random(100).Next(10000);

                        // Guid.Empty is sent as the ID, and the stored standard's ID comes back
                        // from oDA.
                        StandardID = oDA.AddWindowStandard(Guid.Empty, DN, Height, Width, sXML, HashCode, oAWin.WID, oAWS.WSID, GroupID);
                        result = true;
                    }
                }
                // The editor is disposed whether or not it returned OK.
                oDecGraphic.Dispose();
            }

            return result;
        }

        public bool EditWindowStandard(int WID,int? Series, int? ProductType, int? Shape, int? BaseProductType, int? ProductConfig, Guid StandardID, ArrayList oALAllowedGuids, string Name, Guid GroupID)
        {
            // Reopens a stored window standard for editing. The windowset recorded for StandardID
            // is loaded into the group and the standard's saved answers are applied to its first
            // window. After the editor returns OK and the checks pass, the window is saved again
            // under the same ID with the given Name. A missing windowset shows a message and
            // returns false before any dialog opens.
            bool result = false;

            AWindowGroup windowGroupfinal = (AWindowGroup)this.GetWindowGroup();

            windowGroupfinal.Context = WindowGroupContexts.StandardModify;

            int WSID = oDA.GetStandardWSID(StandardID);

            AWindowset oAWS = (AWindowset)oDA.GetWindowSet(WSID, false);
            
            if (oAWS == null)
            {
                ZALDETIABox.Show(Strings.RequestedWindowsetCouldNotBeFound, Strings.MissingWindowset);
                return false;
            }

            // The windowset joins the group before its layout is applied and its windows are
            // filled. Mull groups are then computed over the whole group.
            windowGroupfinal.WindowSets.Add(oAWS);
            oAWS.ApplyLayoutChangesWrap();
            oAWS.FillWindows();

            Standard standardclass = null;

            // StandardsCouldBeNull is checked first. When it is null, standardclass stays null and
            // the standard is still applied from its stored points. Otherwise the first standard
            // with a matching ID is taken.
            if (oAWS.Windows[0].StandardsCouldBeNull != null)
            {
                foreach (Standard stdcls in oAWS.Windows[0].Standards)
                {
                    if (stdcls.ID == StandardID)
                    {
                        standardclass = stdcls;
                        break;
                    }
                }
            }

            windowGroupfinal.CalcMullWindowGroups(false);

            // The stored points are applied to the first window. Grilles, truncations and legacy
            // structures are then rebuilt, so the editor opens on the standard's state.
            string sPoints = oDA.GetWindowStandard(StandardID);
            new ApplyStandard().ApplyStandardToWindow(oAWS, oAWS.Windows[0], sPoints, oDA, false, true, GroupID, standardclass, AnsweredBy.TQCustomerWithSalesMan);

            windowGroupfinal.GrilleEngine.ApplyGrilles();
            windowGroupfinal.LoadGrillesTruncations(false);
            Interrogator2Q.UpdateLegacyCommonStructures(windowGroupfinal, false, true);
            
            Form oDecGraphic = (Form)CreateDec(null, windowGroupfinal, false, false, SpecialOrderStatus.None, false, false, false, iconAppIcon);
            oDecGraphic.ShowDialog();

            if (oDecGraphic.DialogResult == DialogResult.OK)
            {
                AWindow oAWin = oAWS.Windows[0];
                // Uses the same checks as creation: WID must match, every given filter must match,
                // and a ProductConfig of -1 acts as a wildcard.
                bool bCanSave = (oAWin.WID == WID);
                if (Series != null)
                    bCanSave = bCanSave && (oAWin.SeriesID == Series.Value);
                if (ProductType != null)
                    bCanSave = bCanSave && (oAWin.ProductTypeID == ProductType.Value);
                if (Shape != null)
                    bCanSave = bCanSave && (oAWin.ShapeID == Shape.Value);
                if (BaseProductType != null)
                    bCanSave = bCanSave && (oAWin.BaseProductTypeID == BaseProductType.Value);
                if (ProductConfig != null)
                    bCanSave = bCanSave && ((oAWin.ProductConfigurationID == ProductConfig.Value) || (ProductConfig.Value == -1));

                if (bCanSave)
                {
                    var stdSerFilter = new clsWindowStandardSerializeFilter(oAWin, oALAllowedGuids, (StandardGroupQuestions)oDA.GetStandardGroup(GroupID));
                    stdSerFilter.Filter();
                    string sXML = oAWin.GetSerialization(true, false);

                    int HashCode = oAWin.CalculateWindowStandardHashCode(GroupID);

                    var Width = oAWin.Width;

                    var Height = oAWin.Height;

                    var DN = Name;

                    // Overwrites the standard at StandardID with the new XML, hash, size and Name.
                    oDA.EditWindowStandard(StandardID, DN, Height, Width, sXML, HashCode, oAWin.WID, oAWS.WSID, GroupID);
                    result = true;
                }
            }
            // Disposed after both OK and cancel.
            oDecGraphic.Dispose();
            return result;
        }

        public bool NewWindowsetStandardEDI(ref Guid ID, string EDIcode, string DBConnection, string Desc, string CustomerItemNumber)
        {
            // Creates an EDI windowset. The whole group is serialized, not one window, and stored
            // with the EDI code, connection string, description and customer item number. ID is
            // sent to oDA and then replaced by the ID it returns; it is left as it is when either
            // dialog is cancelled.
            var result = false;
            var oAWG = (AWindowGroup)this.GetWindowGroup();

            oAWG.Context = WindowGroupContexts.StandardCreate;

            var psf = new WeltaRia.UI.ProductSelectionForm(oAWG, false, 
                this.ValidateSecurity("CreateCustomMulledUnit"), m_iToken, this.NumericDisplayParameters, m_ConfigAppObject,
                false, iconAppIcon, ParentWindowHandle);
           
            if (psf.ShowDialog() == true)
            {
                WeltaRia.CommonQAManagement.Interrogator2Q.UpdateLegacyCommonStructures(oAWG, false, true);

                var oDecGraphic = CreateDec(null, oAWG ,false, false, SpecialOrderStatus.None, false, false, false, iconAppIcon);
                oDecGraphic.ShowDialog();
   
                if (oDecGraphic.DialogResult == DialogResult.OK)
                {
                    // Serialization uses the brand's own PK version when m_brandPKversions lists
                    // the current brand, and pkversionnum otherwise. For example, with no map or
                    // no entry for the brand, pkversionnum is used.
                    int averticalTPPadjVal = pkversionnum;
                    if (m_brandPKversions != null && m_brandPKversions.ContainsKey(oAWG.DataAccess.CurrentBrandID))
                    {
                        averticalTPPadjVal = m_brandPKversions[oAWG.DataAccess.CurrentBrandID];
                    }
                    var oAWS = oAWG.WindowSets[0];
                    var sXML = oAWG.GetSerialization(true, true, averticalTPPadjVal);

                    var DN = "Display Name" + oAWS.WSID + " " + new Random(100).Next(10000);

                    // CurrentVersion is stored with the record, along with the WSID of the first
                    // windowset.
                    var oGuid = oDA.AddEDIWindowset(ID, Desc, sXML, oAWS.WSID, EDIcode, DBConnection, CustomerItemNumber, this.CurrentVersion);
                    ID = oGuid;

                    result = true;
                }
                oDecGraphic.Dispose();
            }

            return result;
        }
        public bool EditWindowsetStandardEDI(Guid ID, string EDIcode, string DBConnection, string Desc, int WSID, string Serialization, string CustomerItemNumber)
        {
            // Edits an EDI windowset from the given serialization rather than from the database,
            // and skips product selection. On OK it saves back through AddEDIWindowset under the
            // same ID; the ID that call returns is not kept.
            var result = false;

            AWindowGroup oAWG = (AWindowGroup)this.GetWindowGroup();
            oAWG.Context = WindowGroupContexts.StandardModify;

            oAWG.LoadSerialization(Serialization, false);
            WeltaRia.CommonQAManagement.Interrogator2Q.UpdateLegacyCommonStructures(oAWG, false, true);

            var oDecGraphic = CreateDec(null, oAWG ,false, false, SpecialOrderStatus.None, false, false, false, iconAppIcon);
            oDecGraphic.ShowDialog();

            if (oDecGraphic.DialogResult == DialogResult.OK)
            {
                int averticalTPPadjVal = pkversionnum;
                if (m_brandPKversions != null && m_brandPKversions.ContainsKey(oAWG.DataAccess.CurrentBrandID))
                {
                    averticalTPPadjVal = m_brandPKversions[oAWG.DataAccess.CurrentBrandID];
                }
                // Makes the same brand-or-default PK version choice as creation.
                var sXML = oAWG.GetSerialization(true, true, averticalTPPadjVal);

                var oAWS = oAWG.WindowSets[0];

                oDA.AddEDIWindowset(ID, Desc, sXML, oAWS.WSID, EDIcode, DBConnection, CustomerItemNumber, this.CurrentVersion);
                result = true;
            }

            // Disposed after both outcomes.
            oDecGraphic.Dispose();

            return result;

        }
        public bool NewWindowsetStandard(int WSID, ref Guid StandardID, ArrayList oALAllowedGuids, Guid? GroupID)
        {
            // Creates a windowset standard after product selection and editing, saved only when
            // the first windowset's WSID equals the argument. With a GroupID, only the group hash,
            // sizes and width count go to AddWindowSetStandard2. Without one, each window is
            // filtered by its own standard's allowed GUIDs and group, and then the set's standard
            // XML and a hash without a group are stored.
            bool result = false;
            var oAWG = (AWindowGroup)this.GetWindowGroup();
            oAWG.Context = WindowGroupContexts.StandardCreate;

            var psf = new WeltaRia.UI.ProductSelectionForm(oAWG, false,
                this.ValidateSecurity("CreateCustomMulledUnit"), m_iToken, this.NumericDisplayParameters, m_ConfigAppObject,
                false, iconAppIcon, ParentWindowHandle);

            if (psf.ShowDialog() == true)
            {
                WeltaRia.CommonQAManagement.Interrogator2Q.UpdateLegacyCommonStructures(oAWG, false, true);

                // The fourth argument is true here, while the window standard methods pass false.
                var decgraph = CreateDec(null, oAWG, false, true, SpecialOrderStatus.None, false, false, false, iconAppIcon);
                decgraph.ShowDialog();
               
                if (decgraph.DialogResult == DialogResult.OK)
                {
                    AWindowset oAWS = oAWG.WindowSets[0];
                    // If the user chose a different windowset, for example WSID 40 when 42 was
                    // asked for, nothing is saved and false is returned.
                    if (oAWS.WSID == WSID)
                    {
                        if (GroupID != null)
                        {
                            // No XML is sent on this path; the stored standard holds just the hash
                            // and sizes, keyed to the group.
                            int HashCode = oAWS.CalculateWindowSetStandardHashCode(GroupID.Value, false);
                            var width = oAWS.Width;

                            var height = oAWS.Height;

                            var DN = "Display Name" + oAWS.WSID + " " + new Random(100).Next(10000);

                            var GuidID = oDA.AddWindowSetStandard2(Guid.Empty, DN, height, width, HashCode, oAWS.WSID, oAWS.NumberWide, GroupID.Value);
                            StandardID = GuidID;
                            result = true;
                        }
                        else
                        {
                            ArrayList oALAllowedGuidsCurrWin;
                            foreach (AWindow win in oAWS.Windows)
                            {
                                // Each window looks up its own allowed list and the group of its
                                // current standard. GroupID is reused as a local here, and a null
                                // result makes .Value throw InvalidOperationException.
                                oALAllowedGuidsCurrWin = oDA.GetWindowStandardGUIDS(win.WID);
                                GroupID = oDA.GetWindowStandardGroupID(win.GetStandardID());
                                var stdSerFilter = new clsWindowStandardSerializeFilter(win, oALAllowedGuidsCurrWin, true, (StandardGroupQuestions)oDA.GetStandardGroup(GroupID.Value));
                                stdSerFilter.Filter();
                            }
                            string sXML = oAWS.GetStandardSerialization();
                            // Hashed with Guid.Empty and true, the same pair the edit method uses
                            // when there is no group.
                            int HashCode = oAWS.CalculateWindowSetStandardHashCode(Guid.Empty, true);
                            var width = (float)oAWS.Width;

                            var height = (float)oAWS.Height;

                            var DN = "Display Name" + oAWS.WSID + " " + new Random(100).Next(10000);

                            var GuidID = oDA.AddWindowSetStandard(Guid.Empty, DN, height, width, sXML, HashCode, oAWS.WSID, oAWS.NumberWide);                           
                            StandardID = GuidID;
                            result = true;
                        }
                    }
                }
                decgraph.Dispose();
            }

            return result;
        }
        public bool EditWindowsetStandard(int WID, Guid StandardID, ArrayList oALAllowedGuids, string Name, Guid? GroupID)
        {
            // Reopens a windowset standard. WID is treated as a windowset ID: the stored windowset
            // is loaded, the standard is applied, and after OK it is saved back under StandardID
            // with Name. GroupID chooses between the group-keyed standard and the serialized one,
            // both when applying and when saving.
            bool result = false;

            var oAWG = (AWindowGroup)this.GetWindowGroup();
            oAWG.Context = WindowGroupContexts.StandardModify;

            var iWSID = WID;

            AWindowset oAWS = (AWindowset)this.oDA.GetWindowSet(iWSID, false);
            // A missing windowset shows a message and returns false before any editor opens.
            if (oAWS == null)
            {
                ZALDETIABox.Show(Strings.RequestedWindowsetCouldNotBeFound, Strings.MissingWindowset);
                return false;
            }
            oAWG.WindowSets.Add(oAWS);

            ApplyStandard apply = new ApplyStandard();
            if (GroupID != null)
            {
                // Group standards are applied from their stored Standard object, others from the
                // stored points string.
                Standard OStd = (Standard)this.oDA.GetWindowSetStandard2Class(StandardID);
                apply.ApplyStandardToWindowSet(oAWS, oDA, OStd , AnsweredBy.TQCustomerWithSalesMan);
            }
            else
            {
                string sPoints = this.oDA.GetWindowSetStandard(StandardID);
                apply.ApplyStandardToWindowSet(oAWS, sPoints, oDA, false, false, null);
            }

            WeltaRia.CommonQAManagement.Interrogator2Q.UpdateLegacyCommonStructures(oAWG, false, true);

            // GroupID.Equals(null) is true when no group was given, so the fourth argument is true
            // only on the path without a group.
            Form oDecGraphic = (Form)CreateDec(null, oAWG, false, GroupID.Equals(null), SpecialOrderStatus.None, false, false, false, iconAppIcon);
            oDecGraphic.ShowDialog();

            if (oDecGraphic.DialogResult == DialogResult.OK)
            {
                // Saved only if the windowset still has the requested WSID.
                if (oAWS.WSID == WID)
                {
                    if (GroupID != null)
                    {
                        int HashCode = oAWS.CalculateWindowSetStandardHashCode(GroupID.Value, false);
                        var width = oAWS.Width;

                        var height = oAWS.Height;

                        var DN = Name;

                        this.oDA.EditWindowSetStandard2(StandardID, DN, height, width, HashCode, oAWS.WSID, oAWS.NumberWide, GroupID.Value);
                        result = true;
                    }
                    else
                    {
                        ArrayList oALAllowedGuidsCurrWin;
                        // Each window is filtered with its own allowed GUIDs and standard group
                        // before serializing, as in creation.
                        foreach (AWindow win in oAWS.Windows)
                        {
                            oALAllowedGuidsCurrWin = this.oDA.GetWindowStandardGUIDS(win.WID);
                            GroupID = this.oDA.GetWindowStandardGroupID(win.GetStandardID());
                            var stdSerFilter = new clsWindowStandardSerializeFilter(win, oALAllowedGuidsCurrWin, true, (StandardGroupQuestions)oDA.GetStandardGroup(GroupID.Value));
                            stdSerFilter.Filter();
                        }
                        string sXML = oAWS.GetStandardSerialization();
                        int HashCode = oAWS.CalculateWindowSetStandardHashCode(Guid.Empty, true);
                        var width = oAWS.Width;

                        var height = oAWS.Height;

                        var DN = Name;

                        this.oDA.EditWindowSetStandard(StandardID, DN, height, width, sXML, HashCode, oAWS.WSID, oAWS.NumberWide);
                        result = true;
                    }
                }
            }
            // Disposed after both outcomes.
            oDecGraphic.Dispose();
            return result;

        }
        #endregion


        #region "Helper Procedures"
        /// <summary>
        /// Yet Another Generic method to retrieve the Window Group from the App Object
        /// </summary>
        /// <returns>object - an instance of the Window Group</returns>
        protected object GetWindowGroup()
        {
            // The group comes from oDA and is cast here, but callers receive it as object and cast
            // it again.
            return (AWindowGroup)this.oDA.GetWindowGroupStandardObject();
        }
        protected bool ValidateSecurity(string SecurityPermission)
        {
            bool bSecurityValidated = false;

            // With no user set, every permission check returns false.
            if (m_oUser != null)
            {
                bSecurityValidated = m_oUser.ValidateSecurity(SecurityPermission);
            }

            return bSecurityValidated;
        }

        /// <summary>
        /// Adds to the incoming values rather than resetting them. listPrice grows by every pricing
        /// modifier, dealerPrice becomes that total minus all discounts, and customerPrice grows by
        /// the customer modifiers alone. For example, list 100 with modifiers 20 and -5 gives 115;
        /// discounts of 10 give a dealer price of 105; customer 0 with a modifier of 50 gives 50,
        /// apart from the list price.
        /// </summary>
        public void CalculatePrice(ref float listPrice, ref float dealerPrice, ref float customerPrice, AVSACommon common)
        {
            //# Calculate the Price By Looping Through The Price Modifiers -- 
            foreach (NameValue oNV in common.PricingModifiers)
            {
                listPrice += Convert.ToSingle(oNV.Value);
            }

            //# Calculate the dealer discounts by looping through the discounts -- 

            float dealerdiscount = 0f;
            // A value that Convert.ToSingle cannot read throws, leaving listPrice already updated
            // but dealerPrice not.
            foreach (NameValue oNV in common.Discounts)
            {
                dealerdiscount += Convert.ToSingle(oNV.Value);
            }

            dealerPrice = listPrice - dealerdiscount;

            // Calculate the Price By Looping Through The Customer Price Modifiers -- 
            foreach (NameValue oNV in common.CustomerPricingModifiers)
            {
                customerPrice += Convert.ToSingle(oNV.Value);
            }

        }
        /// <summary>
        /// Matches the public overload without the customer pricing, so list and dealer results
        /// agree for the same input.
        /// </summary>
        private void CalculatePrice(ref float listPrice, ref float dealerPrice, AVSACommon common)
        {
            //# Calculate the Price By Looping Through The Price Modifiers -- 
            foreach (NameValue oNV in common.PricingModifiers)
            {
                listPrice += Convert.ToSingle(oNV.Value);
            }

            //# Calculate the dealer discounts by looping through the discounts -- 
            
            float dealerdiscount = 0f;
            foreach (NameValue oNV in common.Discounts)
            {
                dealerdiscount += Convert.ToSingle(oNV.Value);
            }

            dealerPrice = listPrice - dealerdiscount;

        }
        private List<string> CopyToStringList(System.Collections.ArrayList list)
        {
            List<string> result = new List<string>();
            // Each element is cast to string: a non-string element throws InvalidCastException,
            // and null elements are copied as null.
            foreach (string element in list)
            {
                result.Add(element);
            }
            return result;
        }

        #endregion

        #region "View Bom multi"

        private void DisplayWarrantyInfo(LineItemMaster LIM)
        {
            // Shows nothing unless the held quote is a warranty child quote and the master has
            // line items.
            if (m_oQuote == null || m_oQuote.ChildType != ChildQuoteTypes.Warranty || LIM == null || LIM.LineItems.Count == 0)
                return;

            string sWarranty = string.Empty;
            foreach (LineItem oLine in LIM.LineItems)
            {
                foreach (LineItemWarranty w in oLine.Warranties)
                {
                    // Adds one line per warranty on every line item, giving its code and whether
                    // it is payable.
                    sWarranty += Strings.Warranty + w.Code + (w.Payable ? Strings.Is : Strings.IsNot) + Strings.Payable + Environment.NewLine;
                }
            }

            if (!String.IsNullOrEmpty(sWarranty))
            {
                ZALDETIABox.Show(sWarranty, Strings.WarrantyInformation);
            }
        }

        /// <summary>
        /// Shows the bill of materials as if the window with WindowID had stained glass SG. The
        /// window's stained glass is swapped in, the group is redrawn and the BOM view opened, then
        /// the earlier value is put back. Nothing happens when there is no group or SG is null.
        /// </summary>
        private void DisplaySGBOM(StainedGlass SG, Guid WindowID)
        {
            StainedGlass OldSG = null;

            if ((this.windowgroup != null) && (SG != null))
            {
                for (int iWS = 0; iWS < this.windowgroup.WindowSets.Count; iWS++)
                {
                    AWindowset oAWS;
                    oAWS = this.windowgroup.WindowSets[iWS];

                    for (int iWin = 0; iWin < oAWS.Windows.Count; iWin++)
                    {
                        AWindow oAWin;
                        oAWin = oAWS.Windows[iWin];

                        // The break leaves only the window loop; later windowsets are still
                        // scanned, and OldSG keeps the value from the last match.
                        if (oAWin.ID == WindowID)
                        {
                            OldSG = (WeltaRia.CommonPLLogic.StainedGlass)oAWin.StainedGlassObj;

                            oAWin.StainedGlassObj = SG;
                            break;
                        }
                    }
                }

                this.windowgroup.DrawMe();

                this.ViewBomMultiNew();

                // The restore uses the same search. If no window matched, OldSG stays null and
                // nothing is written back.
                for (int iWS = 0; iWS < this.windowgroup.WindowSets.Count; iWS++)
                {
                    AWindowset oAWS;
                    oAWS = this.windowgroup.WindowSets[iWS];

                    for (int iWin = 0; iWin < oAWS.Windows.Count; iWin++)
                    {
                        AWindow oAWin;
                        oAWin = oAWS.Windows[iWin];

                        if (oAWin.ID == WindowID)
                        {
                            oAWin.StainedGlassObj = OldSG;
                            break;
                        }
                    }
                }
            }
        }

        #endregion        

        #endregion       
    }
}
