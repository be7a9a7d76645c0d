/*
 * Converts catalogue parts into quote line-item masters and back, and rebuilds a part from the XML
 * unit configuration stored on a master. ConvertPartToLIM builds a master with one line item and
 * reuses identity, notes, room and images from an old master's first line when one is given. It
 * then prices the line: a stock-unit hash match can supply a price list, programming points or the
 * part's list price give the base price, and ApplyPartDiscount, FillLineItemPrice and
 * SetLineItemPrice turn that into rounded prices. Every conversion reads the context fixed by the
 * constructor. The static SyncLineItemMaster copies identity, locks and order fields from an old
 * master onto a newly built one, pairing lines by index. CreatePartUnitConfig and
 * ConvertUnitConfigToPart write and read the same XML element names.
 */
using System;
using System.Xml;
using System.IO;
using System.Text;
using System.Drawing;
using System.Windows.Forms;
using System.Collections;
using System.Collections.Generic;
using System.Globalization;
using System.Security.Cryptography;
using TormeVex;
using TormeVex.Quotation;
using ZALDETIA.Configurator;
using TormeVex.NameValue;
using TormeVex.StockUnits;
using WeltaRia.WebCommon.Encryption;
using WeltaRia.WebCommon;
using TormeVex.Hashing;
using ZALDETIA.Controls.RenderControl.Primes;
using ZALDETIA.Controls.RenderControl.DrawDXF;

namespace ZALDETIA.PartsConfigurator
{
    /// <summary>
    /// Holds the quote and configurator context for one conversion session and offers both
    /// conversion directions. Only SyncLineItemMaster and CopyValueAddLines work without an
    /// instance.
    /// </summary>
    public class Convertor
    {
        /// <summary>
        /// Used in three places: as the name of the pricing modifier that SetLineItemPrice adds, as
        /// a prefix match in FindBasePrice, and as a case-insensitive match on stock-unit price
        /// modification actions.
        /// </summary>
        private const string BASE_PRICE = "Base Price";
        /// <summary>
        /// Archive password passed to Zip.UnZipData when GetUnitConfigFromPPX extracts a unit
        /// configuration from a PPX file.
        /// </summary>
        private const string cPassword = "<ppx-archive-password>";
        private ZALDETIA.PartsConfigurator.Data.IDataAccess m_oDA = null;

        //Next Minor line number of the whole quote
        private int m_iNextMinorLineNumber;
        /// <summary>
        /// This configurator ID, and the version and PK version fields below, are stamped only onto
        /// parts that are not Configurable.
        /// </summary>
        private Guid m_gConfiguratorID;
        private Guid m_gVersionID;
        /// <summary>
        /// Values below 1 are written to the master as 1.
        /// </summary>
        private int m_iPKVersion;
        private string m_sImagesPath;
        private PartsAppConfig m_AppConfig;
        private bool m_bIsDealerQuoteLine;
        /// <summary>
        /// When true, ConvertPartToLIM writes the unit configuration and its hash onto the master
        /// and skips the stock-unit price lookup.
        /// </summary>
        private bool m_DefiningSKU;
        /// <summary>
        /// May be null; stock-unit matching is then skipped and pricing falls back to discounts
        /// only.
        /// </summary>
        private ZALDETIA.StockUnitDataAccess.IStockUnitDataAccess m_oStockUnitDA;

        /// <summary>
        /// Only stores the context. The data access is dereferenced without null checks by
        /// ConvertPartToLIM and by the catalogue branches of the other conversions, so it must be
        /// supplied.
        /// </summary>
        public Convertor(ZALDETIA.PartsConfigurator.Data.IDataAccess DA, int NextMinorLineNumber, Guid ConfiguratorID, Guid VersionID, int PKVersion, string ImagesPath, PartsAppConfig AppConfig, bool IsDealerQuoteLine, ZALDETIA.StockUnitDataAccess.IStockUnitDataAccess StockUnitDA, bool DefiningSKU)
        {
            this.m_iNextMinorLineNumber = NextMinorLineNumber;
            this.m_oDA = DA;
            this.m_gConfiguratorID = ConfiguratorID;
            this.m_gVersionID = VersionID;
            this.m_iPKVersion = PKVersion;
            this.m_sImagesPath = ImagesPath;
            this.m_AppConfig = AppConfig;
            this.m_bIsDealerQuoteLine = IsDealerQuoteLine;
            this.m_oStockUnitDA = StockUnitDA;
            this.m_DefiningSKU = DefiningSKU;
        }

        /// <summary>
        /// Returns a new master numbered BaseNumber whose single line takes the next minor line
        /// number. When oOldLIM has lines, its first line supplies the line ID (unless copyLI),
        /// notes, room and images, and with bKeepOverRidePricing its overridden dealer price.
        /// loadImage controls whether any image is set, and programmingPoints, when given, replaces
        /// both list-price calculation and discount selection.
        /// </summary>
        public clsLineItemMaster ConvertPartToLIM(Part part, int BaseNumber, clsLineItemMaster oOldLIM, bool bKeepOverRidePricing, bool copyLI, clsQuotation quote, ApplicationObject.clsApplicationObject applicationObject, ParadigmPlus.ProgrammingPoints.AProgrammingPoints programmingPoints, bool loadImage)
        {
            // Client 0 is used as the local client. The part's AdditionalDatabaseID selects the
            // foreign client, and a null foreign client turns off stock-unit matching.
            TormeVex.ClientInfo localClient = m_oDA.GetClient(0);
            TormeVex.ClientInfo foreignClient = m_oDA.GetClient(part.AdditionalDatabaseID);
            clsLineItem oOldLI = null;
            // Only the first old line is reused. An old master with no lines behaves like no old
            // master for line data, but it still supplies the product groups further down.
            if (oOldLIM != null && oOldLIM.LineItems.Count > 0)
            {
                oOldLI = (clsLineItem)oOldLIM.LineItems[0];
            }
            clsLineItemMaster oLIM = new clsLineItemMaster(BaseNumber);
            clsLineItem oLI = new clsLineItem();
            oLI.LineItemOrder = 1;
            oLI.Number = m_iNextMinorLineNumber;
            oLI.PricingComplete = part.PricingComplete;

            if (oOldLI == null)
            {
                oLI.LineItemID = Guid.NewGuid();
            }
            else
            {
                // A copy gets a fresh ID so it does not share identity with its source line; notes
                // are carried over in both cases.
                if (copyLI)
                {
                    oLI.LineItemID = Guid.NewGuid();
                }
                else
                {
                    oLI.LineItemID = oOldLI.LineItemID;
                }
                oLI.LINotes = oOldLI.LINotes;
            }
            oLIM.AddLineItem(oLI);
            oLI.ProductCode = part.PartNumber;
            // Custom parts have no catalogue ID, so -1 marks them; ConvertLIMToPart checks for -1
            // to decide whether to rebuild a custom part or look one up.
            if (part.PartType == PartType.CustomPart)
            {
                oLI.PartNumber = -1; //-1 is the default part number for the parts configurator.
            }
            else
            {
                oLI.PartNumber = part.PartID;
            }
            // ConvertLIMToPart reads ExtraFields[0] back as a custom part's unit of measure.
            oLI.ExtraFields[0] = part.UnitOfMeasure;//if the user changed the OUM, keep the record
            // For cut-length parts, LineItemQuantity carries the cut length and the master records
            // that as its unit source; ConvertLIMToPart restores CutLength from this field.
            if (part.AllowsCutLength)
            {
                oLI.LineItemQuantity = part.CutLength;
                oLIM.PartUnitOfMeasureSource = PartUnitOfMeasureSource.CutLength;
            }
            else
            {
                oLIM.PartUnitOfMeasureSource = PartUnitOfMeasureSource.LineQuantity;
            }
            // A negative part lead time leaves the line's default; the master's lead time is set
            // to -1 below regardless.
            if (part.LeadTime >= 0)
            {
                oLI.LeadTime = part.LeadTime;
            }

            // The room comes from the old line when there is one, and the master always mirrors
            // the line's room.
            if (oOldLI != null)
            {
                oLI.Room = oOldLI.Room;
            }
            oLIM.Room = oLI.Room;
            oLIM.CallConfiguratorOnQtyChange = false;
            if (part.PartType == PartType.CustomPart)
            {
                oLI.Description = part.Description;
            }
            else
            {
                // Example: part number A12, description Rail, cut length 2.5 and unit ft give
                // three lines: "A12", "Rail" and "Length: 2.5 ft". The length uses the current
                // culture's number format.
                if (part.AllowsCutLength)
                {
                    oLI.Description = part.PartNumber + "\r\n" + part.Description + "\r\nLength: " + part.CutLength.ToString() + " " + part.CutLengthUnitOfMeasure;
                }
                else
                {
                    oLI.Description = part.PartNumber + "\r\n" + part.Description;
                }
            }
            oLIM.Description = oLI.Description;
            oLIM.LeadTime = -1;

            // A null quantity defaults to 1 on both master and line, so they start equal.
            oLIM.Quantity = part.LineItemMasterQuantity.GetValueOrDefault(1f);
            oLIM.Price = 0;
            oLI.Quantity = part.LineItemMasterQuantity.GetValueOrDefault(1f);

            oLI.PackingCharge = 0;

            // Decimal quantities are allowed only when the app config enables them, the part
            // allows them and the part is not cut-length, since cut-length parts already carry
            // their measure in LineItemQuantity.
            oLIM.QuantityCanHaveDecimal = m_AppConfig.EnableFractionalQuantityParts == true && part.AllowsCutLength == false && part.AllowsFractionalQuantity == true ? true : false;
            oLI.QuantityCanHaveDecimal = oLIM.QuantityCanHaveDecimal;

            // The token name is looked up only for positive token IDs; otherwise the master keeps
            // its default token.
            if (part.TokenID > 0)
            {
                oLIM.Token = m_oDA.GetTokenNodeName(part.TokenID);
            }

            // The brand ID is resolved through the part's database, and the discount code and
            // stock-unit lookups below use this resolved value.
            oLIM.BrandID = m_oDA.GetPKBrandID(part.BrandID, part.AdditionalDatabaseID);

            // The old line's images take precedence over the image file. The file path is the
            // images path, then "..\\<brand>Images\\" when a brand name exists, then the PNG name.
            // For example, images path C:\img\, brand B and file x.png give
            // C:\img\..\BImages\x.png.
            if (loadImage)
            {
                if (oOldLI != null)
                {
                    oLIM.SetImage(oOldLIM.GetImage());
                    oLI.SetImage(oOldLI.GetImage());
                }
                else if (part.ImageFileNamePNG.Length > 0)
                {
                    string brandName = m_oDA.GetPKBrandName(part.BrandID, part.AdditionalDatabaseID);
                    string brandPath = string.IsNullOrEmpty(brandName) ? string.Empty : "..\\" + brandName + "Images\\";
                    string imageFilePath = m_sImagesPath + brandPath + part.ImageFileNamePNG;
                    // Any failure to load the bitmap is swallowed, so the line and master simply
                    // get no image. Both hold the same Bitmap object.
                    try
                    {
                        Bitmap bmpImage = new Bitmap(imageFilePath);
                        oLI.SetImage(bmpImage);
                        oLIM.SetImage(bmpImage);
                    }
                    catch { }
                }
            }

            // Configurable parts get empty configurator identity and PK version 0; all other parts
            // are tied to this converter's configurator, version and PK version.
            if (part.Configurable)
            {
                oLI.ConfiguratorID = System.Guid.Empty;
                oLI.ConfiguratorType = ConfiguratorTypes.None;
                oLIM.ProductKnowledgeVer = 0;
                oLIM.ConfiguratorID = System.Guid.Empty;
                oLIM.ConfiguratorVersion = System.Guid.Empty;
            }
            else
            {
                oLI.ConfiguratorID = m_gConfiguratorID;
                oLI.ConfiguratorType = ConfiguratorTypes.PartsConfigurator;
                if (m_iPKVersion < 1)
                {
                    oLIM.ProductKnowledgeVer = 1;
                }
                else
                {
                    oLIM.ProductKnowledgeVer = m_iPKVersion;
                }
                oLIM.ConfiguratorID = m_gConfiguratorID;
                oLIM.ConfiguratorVersion = m_gVersionID;
            }

            // The date window is written only when the part has a real available date or a real
            // obsolete date. The quote and ship windows are left effectively open, and only the
            // order window follows the part.
            if (part.AvailableDate != DateTime.MinValue || part.ObsoleteDate != DateTime.MaxValue)
            {
                oLI.StartQuoteDate = new DateTime(2000, 1, 1); //static date to [pretty much] guarantee start quote date is greater than or equal to an order
                oLI.StopQuoteDate = DateTime.MaxValue;
                oLI.StartShipDate = DateTime.MinValue;
                oLI.StopShipDate = DateTime.MaxValue;
                oLI.StartOrderDate = part.AvailableDate;
                oLI.StopOrderDate = part.ObsoleteDate;
            }

            // The discount code carries the master's resolved brand ID, not the part's raw
            // BrandID.
            if (!string.IsNullOrEmpty(part.DiscountCodeName))
            {
                TormeVex.NameValue.DiscountCode dc = new TormeVex.NameValue.DiscountCode();
                dc.BrandID = oLIM.BrandID;
                dc.Name = part.DiscountCodeName;
                oLI.DiscountCodes.Add(dc);
            }

            // Get price as Stock Unit
            StockUnitPriceList oPriceList = null;
            // SKU definition: the master stores the unit configuration, its hash computed with the
            // quote's hash-type version, and a check digit equal to the configuration length.
            // oPriceList stays null, so the dealer price below still comes from ApplyPartDiscount
            // unless behaviour is BASIC.
            if (m_DefiningSKU) //special scenario where we do not want the pricing logic
            {
                string unitConfig = CreatePartUnitConfig(part);
                oLIM.UnitConfiguration = unitConfig;
                oLIM.UnitConfigurationHashCode = Hash.CalculateQuoteHashAsText(unitConfig, QuoteHashCodeType.UnitConfiguration, clsQuotation.GetQuoteHashTypeVersion(quote));
                oLIM.UnitConfigurationHashCheckDigit = unitConfig.Length;
            } 
            else if (!part.Configurable && m_oStockUnitDA!=null && foreignClient!=null)
            {
                string unitConfig = CreatePartUnitConfig(part);
                StockUnitHashCode hashCode = new StockUnitHashCode();
                hashCode.HashMethod = ZensaVik.MD5Hash;
                hashCode.HashCode = Hash.CalculateStockUnitHashCode(unitConfig);
                hashCode.Checksum = unitConfig.Length;

                DateTime discountEffectiveDate = DateTime.Today;
                // Without a quote, the lookups use today's date.
                if(quote!=null)
                {                    
                    discountEffectiveDate = quote.GetDiscountEffectiveDate();
                }

                int matchingStockUnitID = m_oStockUnitDA.GetFirstHashCodeMatchID(hashCode, foreignClient, oLIM.BrandID, discountEffectiveDate);
                // A match ID of 0 or less means no stock unit matched, so oPriceList stays null.
                if (matchingStockUnitID > 0)
                {
                    TormeVex.StockUnits.StockUnitDescription SUD = m_oStockUnitDA.GetStockUnitDescription(oLIM.BrandID, matchingStockUnitID);
                    TormeVex.StockUnits.StockUnitDescriptionList associatedSUDList = m_oStockUnitDA.GetAssociatedLIStockUnitDescriptionsForLIMStockUnit(matchingStockUnitID, oLIM.BrandID);
                    oLIM.ApplyClientSKU(SUD, associatedSUDList);
                    // Order matters here: the price list is requested with oLI.ClientSKUID, which
                    // is read after ApplyClientSKU has run on the master.
                    oPriceList = m_oStockUnitDA.GetStockUnitPricing(oLI.ClientSKUID, oLIM.BrandID, foreignClient.ClientID,discountEffectiveDate);
                }
            }


            // One programming-points view of the part serves both the price calculation and the
            // discount selection below.
            ParadigmPlus.ProgrammingPoints.PartConfiguratorPart programmingPointsPart = Part.GetProgrammingPointsPart(part, localClient);

            float price = 0;
            // Programming points, when present, compute the list price. Otherwise the part's own
            // list price is used, with null treated as 0.
            if (programmingPoints != null)
            {
                ParadigmPlus.ProgrammingPoints.CalculatePartConfiguratorPartPriceParams calculatePriceParams = new ParadigmPlus.ProgrammingPoints.CalculatePartConfiguratorPartPriceParams(programmingPointsPart, applicationObject, quote);
                price = programmingPoints.CalculatePartConfiguratorPartPrice(calculatePriceParams);
            }
            else
            {
                price = part.CalculateListPrice().GetValueOrDefault(0);
            }
            // discountToApply stays null without programming points; ApplyPartDiscount then picks
            // a discount by name from the part or the app config.
            DiscountInfoList discounts = m_oDA.GetDiscounts(part.AdditionalDatabaseID);
            clsNamefValue discountToApply = null;
            ParadigmPlus.ProgrammingPoints.PartConfiguratorPartParam programmingPointsPartParam = new ParadigmPlus.ProgrammingPoints.PartConfiguratorPartParam(programmingPointsPart, discounts, oLIM);
            if (programmingPoints != null)
            {
                discountToApply = programmingPoints.SelectPartConfiguratorPartDiscount(new ParadigmPlus.ProgrammingPoints.SelectPartConfiguratorPartDiscountParams(programmingPointsPartParam, applicationObject, quote));
            }

            float dealerPrice = 0;
            // BASIC behaviour applies no discount at all, so the dealer price equals the list
            // price.
            if (m_AppConfig.PartConfiguratorBehaviorType == PartConfiguratorBehaviorType.BASIC)
            {
                dealerPrice = price;
            }
            else if ((oPriceList != null) && (oPriceList.Count > 0))
            {
                // BOM matching with Stock Unit Catalog ==> Dealer filtering is required (PLAT-4899)
                StockUnitPriceList localClientStockUnitPriceList = oPriceList.GetByChildClient(localClient.ClientID);
                // The price list is narrowed to entries for the local client; when none exist, the
                // whole list is used instead.
                if (localClientStockUnitPriceList.Count == 0)
                {
                    localClientStockUnitPriceList = oPriceList; 
                }
                // The entry with the latest effective-to date is treated as current. Its first
                // action named Base Price, matched ignoring case, transforms the list price before
                // discounting, and later steps use the transformed price.
                StockUnitPrice unitPrice = localClientStockUnitPriceList.FindMaxEffectiveTo();// get the "current price" from the local client price
                StockUnitPriceModActionList basePriceModList = unitPrice.PriceModActions.GetByModName(BASE_PRICE, StringComparison.InvariantCultureIgnoreCase);
                if (basePriceModList.Count > 0)
                {
                    price = basePriceModList[0].ApplyAction(price);
                }
                dealerPrice = ApplyPartDiscount(price, discounts, oLI, part, quote, discountToApply);
                // An override applies only when the discounted price exceeds it by more than
                // rounding noise. Example: discounted 120 and override 100 show a Stock Unit
                // Discount of 20 and set the dealer price to 100. An override of 130 gives -10 and
                // changes nothing.
                if (unitPrice.HasOverrideDealerPrice)
                {
                    
                    float overrideAmt = dealerPrice - unitPrice.OverrideDealerPrice;                    
                    if (!GeneralMath.LessThanOrEqualWithinFiveDecimals(overrideAmt, 0.0f))
                    {
                        clsNameValueVisible overrideDisplay = new clsNameValueVisible("Stock Unit Discount", overrideAmt.ToString(), true);
                        oLI.Discounts.Add(overrideDisplay);
                        dealerPrice = unitPrice.OverrideDealerPrice;
                    }
                 }
            }
            else
            {
                dealerPrice = ApplyPartDiscount(price, discounts, oLI, part, quote, discountToApply);
            }

            // Prices are written before the BASIC extras below, which do not change prices.
            FillLineItemPrice(oLI, price, dealerPrice, oOldLI, bKeepOverRidePricing);
               
            if (m_AppConfig.PartConfiguratorBehaviorType == PartConfiguratorBehaviorType.BASIC)
            {
                // In BASIC mode, ExtraFields[3] holds the part number and ExtraFields[4] the list
                // price text, which is empty when the list price is null.
                oLI.ExtraFields[3] = part.PartNumber;
                oLI.ExtraFields[4] = part.CalculateListPrice().ToString();
                
                if ((part.StockUnitDXFImage != null) && (part.StockUnitDXFImage.Length > 0))
                {
                    // The DXF path is the shared directory and the file name joined by plain
                    // concatenation, so the directory needs its trailing separator. A missing file
                    // throws and aborts the whole conversion.
                    FileInfo DXFFile = new FileInfo(this.m_AppConfig.StockUnitDXFSharedDirectory + part.StockUnitDXFImage);
                    if (DXFFile.Exists == true)
                    {
                        StreamReader sr = File.OpenText(DXFFile.FullName);
                        try
                        {
                            ArrayList PrimeList = new RenderDXF().RenderDXFDrawing(sr);
                            // An empty drawing leaves SpecialUnitDrawingSet false. When the flag
                            // is set, SyncLineItemMaster keeps this drawing on the synced line.
                            if (PrimeList != null && PrimeList.Count > 0)
                            {
                                oLI.SpecialUnitDrawing = new PrimeConverter().ConvertPrimeToStream(PrimeList);
                                oLI.SpecialUnitDrawingSet = true;
                                oLIM.SpecialUnitDrawing = oLI.SpecialUnitDrawing;
                            }
                        }
                        finally
                        {
                            // The reader is closed even when rendering throws.
                            sr.Close();
                            sr = null;
                        }
                    }
                    else
                    {
                        throw new System.ApplicationException("The DXF file " + DXFFile.FullName + " does not exist.");
                    }
                }
                if ((part.StockUnitPPXName != null) && (part.StockUnitPPXName.Length > 0))
                {
                    // A missing PPX file throws from GetUnitConfigFromPPX; an empty extracted
                    // configuration leaves UnitConfiguration untouched.
                    string unitConfiguration = GetUnitConfigFromPPX(this.m_AppConfig.StockUnitPPXSharedDirectory + part.StockUnitPPXName);
                    if ((unitConfiguration != null) && (unitConfiguration.Length > 0))
                    {
                        string debugInfo = string.Empty;
                        bool stnChanged = false;
                        // Adjust the UnitConfig to point to the part number defined in this stock unit (which
                        // could be different than the original part number when stock unit backup was performed)
                        oLIM.UnitConfiguration = UnitConfigHash.FixUnitConfig(oLIM, unitConfiguration, ref debugInfo, out stnChanged);
                    }
                }
            }
            // The master keeps the list price, including any stock-unit base-price action, not the
            // discounted dealer price. ConvertLIMToPart reads this value back as a custom part's
            // cost.
            oLIM.Price = (double)price;
            
            if (oOldLIM == null)
            {
                oLIM.AssociatedProductGroups = part.AssociatedProductGroups;
            }
            else
            {
                // Reached when an old master exists, whether copying or replacing, so the replacement
                // keeps the product groups already on the quote instead of the catalogue's.
                oLIM.AssociatedProductGroups = oOldLIM.AssociatedProductGroups;
            }

            oLI.Installable = part.Installable;
            oLI.DealerMisc = part.LaborCharge;

            // The custom conversion hook runs last, after all line fields and prices are set, and
            // only when both an application object and programming points are supplied.
            if ((applicationObject != null) && (programmingPoints != null))
            {
                ParadigmPlus.ProgrammingPoints.PartsConfiguratorCustomConversionParam customConversionParam = new ParadigmPlus.ProgrammingPoints.PartsConfiguratorCustomConversionParam(applicationObject, oLI, Part.GetProgrammingPointsPart(part, localClient),ParadigmPlus.ProgrammingPoints.PartsConfiguratorCustomConversionDirection.PartToLineItem, quote);
                programmingPoints.PartsConfiguratorCustomConversion(customConversionParam);                      
            }
            return oLIM;
        }

        /// <summary>
        /// Rebuilds a part from the master's first line. It returns null for a null or empty
        /// master, and also when a catalogue part cannot be found, in which case the hook is
        /// skipped.
        /// </summary>
        public Part ConvertLIMToPart(clsLineItemMaster oLIM, ParadigmPlus.ProgrammingPoints.AProgrammingPoints programmingPoints, ApplicationObject.clsApplicationObject applicationObject, clsQuotation quote)
        {
            if (oLIM == null || oLIM.LineItems.Count == 0)
            {
                return null;
            }

            clsLineItem oLI = (clsLineItem)oLIM.LineItems[0];
            Part oPart = null;
            if (oLI.PartNumber == -1)
            {
                oPart = new Part(0);
                oPart.PartType = PartType.CustomPart;
                oPart.PartNumber = oLI.ProductCode;
                oPart.Description = oLI.Description;
                oPart.PartID = -1;
                oPart.UnitOfMeasure = oLI.ExtraFields[0].ToString();
                // The cost comes from the master's Price, which ConvertPartToLIM sets to the list
                // price.
                oPart.CustomPartCost = (float)(oLIM.Price);
            }
            else
            {
                // The part's database is recovered from the master's brand, because the line
                // stores only the part ID.
                int additionalDatabase = m_oDA.GetAdditionalDataBaseID(oLIM.BrandID);
                oPart = m_oDA.GetPart(oLI.PartNumber, additionalDatabase);
                if (oPart != null)
                {
                    oPart.LaborCharge = oLI.DealerMisc;
                    oPart.Installable = oLI.Installable;

                    // LineItemQuantity holds the cut length for cut-length parts, as
                    // ConvertPartToLIM stored it.
                    if (oPart.AllowsCutLength)
                    {
                        oPart.CutLength = oLI.LineItemQuantity;
                    }
                }
            }
            if (oPart != null)
            {
                oPart.LineItemMasterQuantity = (float)(oLIM.Quantity);
            }

            // The hook needs all four inputs. Afterwards the listed fields are copied back from
            // the hook's part, so its values replace those on oPart; a part type outside the three
            // mapped cases leaves oPart's type unchanged.
            if ((oPart != null) && (applicationObject != null) && (programmingPoints != null) && (quote != null))
            {
                ClientInfo localClient = m_oDA.GetClient(0);
                ParadigmPlus.ProgrammingPoints.PartsConfiguratorCustomConversionParam customConversionParam = new ParadigmPlus.ProgrammingPoints.PartsConfiguratorCustomConversionParam(applicationObject, oLI, Part.GetProgrammingPointsPart(oPart, localClient), ParadigmPlus.ProgrammingPoints.PartsConfiguratorCustomConversionDirection.LineItemToPart, quote);
                programmingPoints.PartsConfiguratorCustomConversion(customConversionParam);

                oPart.Brand = customConversionParam.Part.Brand;
                oPart.Catalog = customConversionParam.Part.Catalog;
                oPart.Product = customConversionParam.Part.Product;
                oPart.StyleShape = customConversionParam.Part.Shape;
                oPart.UnitOfMeasure = customConversionParam.Part.UnitOfMeasure;
                oPart.CustomPartCost = customConversionParam.Part.CustomPartCost;
                oPart.Description = customConversionParam.Part.Description;
                oPart.PartNumber = customConversionParam.Part.PartNumber;
                oPart.SelectedClientID = customConversionParam.Part.SelectedClientID;
                switch (customConversionParam.Part.PartType)
                {
                    case ParadigmPlus.ProgrammingPoints.PartConfiguratorPartType.CustomPart:
                        oPart.PartType = PartType.CustomPart;
                        break;
                    case ParadigmPlus.ProgrammingPoints.PartConfiguratorPartType.StockPart:
                        oPart.PartType = PartType.StockPart;
                        break;
                    case ParadigmPlus.ProgrammingPoints.PartConfiguratorPartType.FavoritePart:
                        oPart.PartType = PartType.FavoritePart;
                        break;
                }
            }
            
            return oPart;
        }

        /// <summary>
        /// Reads the XML produced by CreatePartUnitConfig and returns null when there is no
        /// configuration. Each "//" query takes the first matching element anywhere in the
        /// document.
        /// </summary>
        public Part ConvertUnitConfigToPart(clsLineItemMaster oLIM)
        {
            if(oLIM == null || String.IsNullOrEmpty(oLIM.UnitConfiguration))
            {
                return null;
            }
            int partID = -1;
            float cutLength = 0;
            XmlDocument doc = new XmlDocument();
            doc.LoadXml(oLIM.UnitConfiguration);
            XmlNode node;
            Part result = null;
            // A missing PartType element means a stock part; an unrecognised name makes Enum.Parse
            // throw.
            PartType type = PartType.StockPart;
            node = doc.SelectSingleNode("//PartType");
            if(node!=null)
            {
                type = (PartType)Enum.Parse(typeof(PartType),node.InnerText);
            }
            if(type==PartType.CustomPart)
            {
                result = new Part(0);
                node = doc.SelectSingleNode("//PartNumber");
                if(node!=null)
                {
                    result.PartNumber = node.InnerText;
                }
                node = doc.SelectSingleNode("//Description");
                if(node!=null)
                {
                    result.Description = node.InnerText;
                }
                node = doc.SelectSingleNode("//UnitOfMeasure");
                if(node!=null)
                {
                    result.UnitOfMeasure = node.InnerText;
                }
                node = doc.SelectSingleNode("//Cost");
                float cost;
                // A Cost element written empty for a null cost fails TryParse, so the cost stays
                // unset. Currency style with the invariant culture accepts text such as "12.50".
                if(node!=null && Single.TryParse(node.InnerText, NumberStyles.Currency, CultureInfo.InvariantCulture, out cost))
                {
                    result.CustomPartCost = cost;
                }
            }
            else
            {
                // PartID is read first, with PartNumber parsed as an integer as a fallback. When
                // both are missing, -1 is passed to GetPart; non-numeric text makes Int32.Parse
                // throw.
                node = doc.SelectSingleNode("//PartID");
                if(node!=null)
                {
                    partID = Int32.Parse(node.InnerText);
                }
                else
                {
                    node = doc.SelectSingleNode("//PartNumber"); // for legacy
                    if(node!=null)
                    {
                        partID = Int32.Parse(node.InnerText);
                    }
                }
                node = doc.SelectSingleNode("//CutLength");
                if(node!=null && node.InnerText.Length>0)
                {
                    cutLength = Single.Parse(node.InnerText, CultureInfo.InvariantCulture);
                }
                int additionalDatabase = m_oDA.GetAdditionalDataBaseID(oLIM.BrandID);
                result = m_oDA.GetPart(partID, additionalDatabase);
                // The cut length is applied only when the found part allows it; otherwise the
                // parsed value is dropped.
                if (result != null && result.AllowsCutLength)
                {
                    result.CutLength = cutLength;
                }
            }
            return result;
        }

        /// <summary>
        /// Builds the XML that identifies a part for hashing and round-tripping. A stock part with
        /// ID 42 and cut length 2.5 gives
        /// &lt;PartUnitConfiguration&gt;&lt;PartType&gt;StockPart&lt;/PartType&gt;&lt;PartID&gt;42&lt;/PartID&gt;&lt;CutLength&gt;2.5&lt;/CutLength&gt;&lt;/PartUnitConfiguration&gt;,
        /// plus whatever the writer settings add. The text is hashed for both SKU and stock-unit
        /// matching, so any change in element order or number formatting changes the hashes.
        /// </summary>
        private string CreatePartUnitConfig(Part part)
        {
            StringBuilder sb = new StringBuilder();
            XmlWriter writer = XmlWriter.Create(sb, XmlSettingHelper.GetSettings());
            writer.WriteStartElement("PartUnitConfiguration");
            // Invariant formatting keeps numbers such as 2.5 identical across machine cultures,
            // which keeps hashes stable and parsing in ConvertUnitConfigToPart consistent.
            IFormatProvider provider = CultureInfo.InvariantCulture;
            writer.WriteElementString("PartType", part.PartType.ToString());
            if(part.PartType==PartType.CustomPart)
            {
                writer.WriteElementString("PartNumber", part.PartNumber);
                writer.WriteElementString("Description", part.Description);
                writer.WriteElementString("UnitOfMeasure", part.UnitOfMeasure);
                if(part.CustomPartCost!=null)
                {
                    writer.WriteElementString("Cost", part.CustomPartCost.Value.ToString(CultureInfo.InvariantCulture.NumberFormat));
                }
                else
                {
                    // A null cost is written as an empty element, and the reader then leaves the
                    // cost unset.
                    writer.WriteElementString("Cost","");
                }
            }
            else
            {
                writer.WriteStartElement("PartID");
                writer.WriteString(part.PartID.ToString(provider));
                writer.WriteEndElement();
                if(part.AllowsCutLength)
                {
                    writer.WriteStartElement("CutLength");
                    writer.WriteString(part.CutLength.ToString(provider));
                    writer.WriteEndElement();
                }
            }
            writer.WriteEndElement();
            // The writer must be flushed and closed before reading the builder, or buffered output
            // could be missing from the returned text.
            writer.Flush();
            writer.Close();
            return sb.ToString();
        }

        /// <summary>
        /// Checks that the file exists, reads all of it into memory and unzips it with the archive
        /// password, returning the extracted unit configuration text.
        /// </summary>
        private string GetUnitConfigFromPPX(string PPXFilePath)
        {
            if (!File.Exists(PPXFilePath))
            {
                throw new System.ApplicationException("The PPX file " + PPXFilePath + " does not exist.");
            }
            return Zip.UnZipData(GetFile(PPXFilePath), cPassword);
        }

        /// <summary>
        /// Reads a whole file into an array sized to its length. Convert.ToInt32 throws
        /// OverflowException for files larger than int.MaxValue bytes.
        /// </summary>
        private byte[] GetFile(string FileAndPath)
        {
            byte[] result = null;
            // Open file for reading
            FileStream fileStream = new FileStream(FileAndPath, FileMode.Open, FileAccess.Read);
            BinaryReader binaryReader = new BinaryReader(fileStream);

            result = new byte[fileStream.Length];

            binaryReader.Read(result, 0, Convert.ToInt32(fileStream.Length));

            // Close everything
            binaryReader.Close();
            fileStream.Close();

            return result;
        }

        /// <summary>
        /// Returns the list price minus the discount dollars and records each applied discount on
        /// line.Discounts. Bucket discounting picks at most one percentage bucket; name discounting
        /// applies every discount whose name matches.
        /// </summary>
        private float ApplyPartDiscount(float listPrice, DiscountInfoList availableDiscounts, clsLineItem line, Part part, clsQuotation quote, clsNamefValue discountToApply)
        {
            float totalDiscountDollars = 0;
            if (m_AppConfig.BucketDiscounting == true)
            {
                double totalDollarsInConfigurator = 0.0;
                if (quote != null)
                {
                    totalDollarsInConfigurator = quote.TotalManufacturerPriceInConfigurator;
                }
                // Bucket thresholds are compared against the quote's configurator manufacturer
                // total, falling back to this part's list price when there is no quote or the
                // total is zero.
                if (totalDollarsInConfigurator == 0.0)
                {
                    totalDollarsInConfigurator = (double)listPrice;
                }

                // Filter out buckets based on available discounts and total dollars in configurator
                DiscountBucketList availableBuckets = new DiscountBucketList();
                if (availableDiscounts != null)
                {
                    foreach (DiscountInfo di in availableDiscounts)
                    {
                        foreach (DiscountBucket db in di.Buckets)
                        {
                            // Both bounds are inclusive, so a total of 500 falls into both a 0–500
                            // bucket and a 500–1000 bucket.
                            if ((totalDollarsInConfigurator >= db.LowThreshold) && (totalDollarsInConfigurator <= db.HighThreshold))
                            {
                                availableBuckets.Add(db);
                            }
                        }
                    }
                }

                // We have all the available buckets at this point.
                // Now get the appropriate % discount from the previously got Discountinfos.
                // The parent windowid of this parts as array. 
                // The logic here is to get the discount % for this part's  
                // StyleShape, first, then productId, then catalogId and then  
                // for the brand if no style, no product no catalog is there for the discount.
                // This tree work has to be done ony once is Ideal.
                DiscountBucket apprDiscountBucket = null;
                // The bucket search goes from most to least specific: style shape, product,
                // catalog, brand. Levels with ID -1 are skipped, and at each level the first
                // available bucket whose TreeID is in that level's tree IDs wins, in
                // availableBuckets order.
                List<int> parentWindowIds;
                if (part.StyleShapeID != -1)
                {
                    parentWindowIds = m_oDA.GetStyleWindowTreeIDs(part.StyleShapeID, part.AdditionalDatabaseID);
                    if (parentWindowIds.Count > 0)
                    {
                        foreach (DiscountBucket db in availableBuckets)
                        {
                            if (parentWindowIds.Contains(db.TreeID) == true)
                            {
                                apprDiscountBucket = db;
                                break;
                            }
                        }
                    }
                }
                if (apprDiscountBucket == null && part.ProductID != -1)
                {
                    parentWindowIds = m_oDA.GetProductWindowTreeIDs(part.ProductID, part.AdditionalDatabaseID);
                    if (parentWindowIds.Count > 0)
                    {
                        foreach (DiscountBucket db in availableBuckets)
                        {
                            if (parentWindowIds.Contains(db.TreeID) == true)
                            {
                                apprDiscountBucket = db;
                                break;
                            }
                        }
                    }
                }
                if (apprDiscountBucket == null && part.CatalogID != -1)
                {
                    parentWindowIds = m_oDA.GetCatalogWindowTreeIDs(part.CatalogID, part.AdditionalDatabaseID);
                    if (parentWindowIds.Count > 0)
                    {
                        foreach (DiscountBucket db in availableBuckets)
                        {
                            if (parentWindowIds.Contains(db.TreeID) == true)
                            {
                                apprDiscountBucket = db;
                                break;
                            }
                        }
                    }
                }
                if (apprDiscountBucket == null && part.BrandID != -1)
                {
                    parentWindowIds = m_oDA.GetBrandWindowTreeIDs(part.BrandID, part.AdditionalDatabaseID);
                    if (parentWindowIds.Count > 0)
                    {
                        foreach (DiscountBucket db in availableBuckets)
                        {
                            if (parentWindowIds.Contains(db.TreeID) == true)
                            {
                                apprDiscountBucket = db;
                                break;
                            }
                        }
                    }
                }
                // We know the Discount percentage at this point. Now we find the actual discount in dollars
                // and apply them to the line items. The thing to remember here is that the discount %s are set
                // based on list price regardless, so the dollar amount does not need to be adjusted for
                // dollar based discounting like it does in the discount file parsing
                if (apprDiscountBucket != null)
                {
                    // DiscountPercent is a percentage. For example, a list price of 200 at 15
                    // gives 30 dollars off and a returned price of 170.
                    float dollars = listPrice * apprDiscountBucket.DiscountPercent / 100;
                    totalDiscountDollars = dollars;
                    string str_discValue = dollars.ToString();

                    // An empty configured name falls back to Parts Discount for the display entry.
                    string discountNameToUse = m_AppConfig.DiscountName;
                    if (discountNameToUse == null || discountNameToUse.Length == 0)
                    {
                        discountNameToUse = "Parts Discount";
                    }
                    clsNameValueVisible displayDiscount = new clsNameValueVisible(discountNameToUse, str_discValue, true, false, false, str_discValue);
                    line.Discounts.Add(displayDiscount);
                }
            }
            else
            {
                // The name is chosen in this order: the programming-point discount, then the
                // part's DiscountName, then the app config name.
                string discountNameToUse;
                if (discountToApply != null && !string.IsNullOrEmpty(discountToApply.Name))
                {
                    discountNameToUse = discountToApply.Name;
                }
                else if(string.IsNullOrEmpty(part.DiscountName))
                {
                    discountNameToUse = m_AppConfig.DiscountName;
                }
                else
                {
                    discountNameToUse = part.DiscountName;
                }

                // With no name or no available discounts, nothing is added and the list price is
                // returned unchanged.
                if (discountNameToUse != null && discountNameToUse.Length > 0 && availableDiscounts != null)
                {
                    // User has specified a specific discount name to use.  Need to find it based on the name and pull the %
                    foreach (clsNamefValue discountItem in availableDiscounts)
                    {
                        // Here Value is a fraction, not a percentage: a list price of 200 with
                        // value 0.1 gives 20 off. Every entry with the same name is applied, so
                        // two such entries give 40 off.
                        if (discountItem.Name.Equals(discountNameToUse, StringComparison.OrdinalIgnoreCase))
                        {
                            // We found the discount that matches the selected discount program.  Update the
                            // appropriate prices
                            float dollars = listPrice * discountItem.Value;
                            totalDiscountDollars += dollars;
                            clsNameValueVisible displayDiscount = new clsNameValueVisible(discountNameToUse, dollars.ToString(), true, false, false, dollars.ToString());//CR 98255 2008-10-27
                            line.Discounts.Add(displayDiscount);
                        }
                    }
                }
            }

            return listPrice - totalDiscountDollars;
        }

        /// <summary>
        /// The manufacturer price is always the list price. The dealer price keeps the old line's
        /// value only when that line overrode it and the caller asks to keep overrides; the
        /// original dealer price always records the computed discounted price.
        /// </summary>
        private void FillLineItemPrice(clsLineItem oLI, float listPrice, float discountedPrice, clsLineItem oOldLI, bool bKeepOverRidePricing)
        {
            float dealerPrice = 0;
            float manufacturerPrice = 0;

            //If price locking   
            if (oOldLI != null && oOldLI.OverrideDealerPrice && bKeepOverRidePricing)
            {
                manufacturerPrice = listPrice;
                dealerPrice = Convert.ToSingle(oOldLI.DealerPrice);
                oLI.OverrideDealerPrice = oOldLI.OverrideDealerPrice;

                SetLineItemPrice(oLI, listPrice, manufacturerPrice, dealerPrice, listPrice, manufacturerPrice, discountedPrice);
            }
            else
            {
                manufacturerPrice = listPrice;
                dealerPrice = discountedPrice;
                SetLineItemPrice(oLI, listPrice, manufacturerPrice, dealerPrice, listPrice,manufacturerPrice,discountedPrice);
            }

        }

        /// <summary>
        /// Returns the first modifier whose name starts with Base Price, or null when there is
        /// none; the match is case-sensitive.
        /// </summary>
        private clsNameValueVisible FindBasePrice(clsNameValueVisibleList pricingModifiers)
        {
            clsNameValueVisible basePrice = null;
            for (int i = 0; i < pricingModifiers.Count; i++)
            {
                clsNameValueVisible pm = pricingModifiers[i];
                if (pm.Name.StartsWith(BASE_PRICE))
                {
                    basePrice = pm;
                    break;
                }
            }

            return basePrice;
        }

        /// <summary>
        /// The base-price modifier is added only when the config asks for it and none exists yet,
        /// so repeated pricing never adds a second one.
        /// </summary>
        private void SetLineItemPrice(clsLineItem oLI, float listPrice, float mfrPrice, float dlrPrice, float OrigListPrice, float OrigMfrPrice, float OrigDlrPrice)
        {
            if (m_AppConfig.AddPriceAsModifier && FindBasePrice(oLI.PricingModifiers) == null)
            {
                clsNameValueVisible basePriceModifier = new clsNameValueVisible();
                basePriceModifier.Name = BASE_PRICE;
                basePriceModifier.Value = listPrice.ToString();
                basePriceModifier.OriginalValue = listPrice.ToString();
                oLI.PricingModifiers.Add(basePriceModifier);
            }

            //CR 96564 - Round When Setting
            oLI.ListPrice = Math.Round((double)listPrice, 2);
            // Math.Round with two digits uses the default to-even midpoint rule. The customer
            // price starts equal to the dealer price.
            oLI.ManufacturerPrice = Math.Round((double)mfrPrice, 2);
            oLI.DealerPrice = Math.Round((double)dlrPrice, 2);
            oLI.CustomerPrice = Math.Round((double)dlrPrice, 2);

            oLI.OriginalDealerPrice = Math.Round((double)OrigDlrPrice, 2);
            oLI.OriginalListPrice = Math.Round((double)OrigListPrice, 2);
            oLI.OriginalManufacturerPrice = Math.Round((double)OrigMfrPrice, 2);

            // Extended prices use the already rounded unit price: 19.99 times 3 gives 59.97.
            oLI.ManufacturerExtendedPrice = Math.Round(oLI.ManufacturerPrice * oLI.Quantity,2);
            oLI.DealerExtendedPrice = Math.Round(oLI.DealerPrice * oLI.Quantity,2);
            oLI.CustomerExtendedPrice = Math.Round(oLI.CustomerPrice * oLI.Quantity,2);
        }

        /// <summary>
        /// Copies state from oOldLIM onto oNewLIM; both must be non-null, and so must the old
        /// DealerVendor, which is cloned. The master ID is always kept, the ItemID only when not
        /// copying and the original master ID only when copying.
        /// </summary>
        public static void SyncLineItemMaster(clsLineItemMaster oOldLIM, clsLineItemMaster oNewLIM, bool copyLM, ApplicationConfiguration.clsApplicationConfiguration AppConfigCP, PartsAppConfig PartsAppConfig, clsQuotation Quote, bool KeepOverrideDealerPricing, bool KeepOverrideCustomerPricing)
        {
            oNewLIM.LineItemMasterID = oOldLIM.LineItemMasterID;
            oNewLIM.SpecialUnitDrawing = oOldLIM.SpecialUnitDrawing;
            if (!copyLM)
            {
                oNewLIM.ItemID = oOldLIM.ItemID;
            }
            oNewLIM.LineItemMasterHashCode = oOldLIM.LineItemMasterHashCode;
            oNewLIM.isFromQuoteTemplate = oOldLIM.isFromQuoteTemplate;
            oNewLIM.POControlState = oOldLIM.POControlState;
            oNewLIM.DealerVendor = oOldLIM.DealerVendor.Clone();
            if (oOldLIM.NumberLocked)
            {
                oNewLIM.NumberLocked = true;
                oNewLIM.Number = oOldLIM.Number;
            }

            if (copyLM)
            {
                oNewLIM.OriginalLineItemMasterID = oOldLIM.OriginalLineItemMasterID;
            }

            // Value Add Solutions
            if (oOldLIM.MyBuild != null)
            {
                oNewLIM.MyBuild = oOldLIM.MyBuild.Clone();
            }

            // Contract Pricing Adjustments
            oNewLIM.ContractAdjustment = oOldLIM.ContractAdjustment;
            oNewLIM.SourceLineItemMaster = oOldLIM.SourceLineItemMaster;

            oNewLIM.LastPKUpdateSkipStatus = oOldLIM.LastPKUpdateSkipStatus;

            // Lines are paired by index; new lines beyond the old count keep the values from their
            // own conversion.
            for (int i = 0; i < oNewLIM.LineItems.Count; i++)
            {
                clsLineItem liNew = (clsLineItem)oNewLIM.LineItems[i];

                if (i < oOldLIM.LineItemCount())
                {
                    clsLineItem liOld = (clsLineItem)oOldLIM.LineItems[i];

                    CopyValueAddLines(liNew, liOld);

                    liNew.ManufacturerPricingLocked = liOld.ManufacturerPricingLocked;
                    liNew.DealerPriceLocked = liOld.DealerPriceLocked;
                    liNew.CustomerPriceLocked = liOld.CustomerPriceLocked;

                    // When manufacturer pricing is locked, the old list, dealer and manufacturer
                    // prices are restored together with copies of the old modifier and discount
                    // lists.
                    if (liNew.ManufacturerPricingLocked)
                    {
                        liNew.ListPrice = liOld.ListPrice;
                        liNew.DealerPrice = liOld.DealerPrice;
                        liNew.ManufacturerPrice = liOld.ManufacturerPrice;
                        liNew.PricingModifiers = new clsNameValueVisibleList(liOld.PricingModifiers);
                        liNew.Discounts = new clsNameValueVisibleList(liOld.Discounts);
                    }

                    liNew.MarginPreferencesSet = liOld.MarginPreferencesSet;

                    liNew.ChildLineItemVisible = liOld.ChildLineItemVisible;

                    //Deal with visibility flags.
                    liNew.CustomLineItemControlVisibility = liOld.CustomLineItemControlVisibility;

                    //Print management
                    liNew.PackageNumber = liOld.PackageNumber;
                    liNew.PackageName = liOld.PackageName;
                    liNew.SentToBackendSystem = liOld.SentToBackendSystem;

                    //PLAT-2467; assign PK2 values from old line to new
                    liNew.IntegrationData = liOld.IntegrationData;
                    liNew.ProductTypeID = liOld.ProductTypeID;
                    liNew.Retentions = new LineItemRetentionList(liOld.Retentions);
                    liNew.HeldItems = new LineItemHeldItemList(liOld.HeldItems);
                    liNew.IndependentCustomerPrice = liOld.IndependentCustomerPrice;
                    liNew.MarkupPct = liOld.MarkupPct;
                    liNew.MarkupAmt = liOld.MarkupAmt;
                    liNew.CustomerPricingOption = liOld.CustomerPricingOption;
                    liNew.TwoStepMarkupAmt = liOld.TwoStepMarkupAmt;
                    liNew.TwoStepMarkupPct = liOld.TwoStepMarkupPct;
                    liNew.FreightPct = liOld.FreightPct;
                    liNew.FreightCharge = liOld.FreightCharge;
                    liNew.FreightTaxable = liOld.FreightTaxable;
                    liNew.LaborBucketPct = liOld.LaborBucketPct;
                    liNew.LaborBucketAmt = liOld.LaborBucketAmt;
                    liNew.LaborTaxable = liOld.LaborTaxable;
                    liNew.Tax1 = liOld.Tax1;
                    liNew.Tax2 = liOld.Tax2;
                    liNew.Tax3 = liOld.Tax3;
                    liNew.Tax4 = liOld.Tax4;
                    liNew.ExtraFields[1] = liOld.ExtraFields[1];

                    liNew.SpecialOrderApproval = liOld.SpecialOrderApproval;
                    liNew.SpecialOrderApprovalDate = liOld.SpecialOrderApprovalDate;
                    liNew.SpecialOrderCanCopy = liOld.SpecialOrderCanCopy;
                    liNew.SpecialOrderChangesDocument = liOld.SpecialOrderChangesDocument;
                    liNew.SpecialOrderChangesInternalNotes = liOld.SpecialOrderChangesInternalNotes;
                    liNew.SpecialOrderExpireDate = liOld.SpecialOrderExpireDate;
                    liNew.SpecialOrderIntegrationData = liOld.SpecialOrderIntegrationData;
                    liNew.SpecialOrderRouting = liOld.SpecialOrderRouting;
                    liNew.specialOrderStatus = liOld.specialOrderStatus;
                    // The old line's drawing wins when it was set; otherwise a special-order line
                    // falls back to its own serialized drawing primes.
                    if (liOld.SpecialUnitDrawingSet)
                    {
                        liNew.SpecialUnitDrawing = liOld.SpecialUnitDrawing;
                    }
                    else if (liNew.SpecialOrderUnit)
                    {
                        liNew.SpecialUnitDrawing = liNew.SerializedDrawingPrimes;
                    }
                    liNew.Discountable = liOld.Discountable;
                    liNew.CustomerIsTaxable = liOld.CustomerIsTaxable;
                    liNew.Commissionable = liOld.Commissionable;
                    liNew.PreFinished = liOld.PreFinished;
                    liNew.CustomerTaxableLocked = liOld.CustomerTaxableLocked;
                    liNew.DealerTaxableLocked = liOld.DealerTaxableLocked;
                    liNew.DealerIsTaxable = liOld.DealerIsTaxable;
                    liNew.ProjectName = liOld.ProjectName;
                    liNew.PONumber = liOld.PONumber;
                    liNew.CPRNumber = liOld.CPRNumber;
                    liNew.ReasonCodeDate = liOld.ReasonCodeDate;
                    liNew.ReasonCode = liOld.ReasonCode;
                    liNew.ResponsibilityCode = liOld.ResponsibilityCode;
                    liNew.RefItemNum = liOld.RefItemNum;
                    liNew.RefOrderNum = liOld.RefOrderNum;
                    liNew.RefSequenceNum = liOld.RefSequenceNum;
                    liNew.RefSpacerNum = liOld.RefSpacerNum;
                    liNew.Comment = liOld.Comment;
                    liNew.TaskID = liOld.TaskID;
                    liNew.SpecialUnitDrawingSet = liOld.SpecialUnitDrawingSet;
                    liNew.SpecialUnitPricingSet = liOld.SpecialUnitPricingSet;
                    liNew.SpecialOrderEmailSent = liOld.SpecialOrderEmailSent;
                    liNew.SpecialOrderOpened = liOld.SpecialOrderOpened;
                    liNew.HiddenLine = liOld.HiddenLine;

                    liNew.SourceLineItem = liOld.SourceLineItem;
                    if (copyLM)
                    {
                        liNew.OriginalLineItemID = liOld.OriginalLineItemID;
                    }

                    // The description comes from the new conversion, so the Special prefix is
                    // added once per sync.
                    if (liNew.SpecialOrderUnit)
                    {
                        liNew.Description = "Special " + liNew.Description;
                    }

                    liNew.productionStatus = liOld.productionStatus;

                    liNew.ManufacturingStatus = liOld.ManufacturingStatus;
                    clsLineItemHelper.SetLineItemBackorderStatus(liNew, liOld.Backordered);
                    // A null application config counts as false. Pricing sync runs last so that it
                    // sees the locks and values copied above.
                    bool priceLockingLocksAllNetPrices = ((AppConfigCP != null) && AppConfigCP.PriceLockingLocksAllPrices);
                    Pricing.ConfiguratorSyncPricing(liNew, liOld, KeepOverrideDealerPricing, KeepOverrideCustomerPricing, PartsAppConfig.RecalculateDiscounts, copyLM, false, priceLockingLocksAllNetPrices, Quote);
                }
            }
        }

        /// <summary>
        /// Appends the old line's value-add children to the new line's children; other children are
        /// not carried over.
        /// </summary>
        private static bool CopyValueAddLines(clsLineItem liNew, clsLineItem liOld)
        {
            bool copiedLineExists = false;
            for (int c = 0; c < liOld.LineItems.Count; c++)
            {
                clsLineItem child = (clsLineItem)liOld.LineItems[c];
                if (child.ConfiguratorType == ConfiguratorTypes.ValueAdd)
                {
                    liNew.LineItems.Add(child);
                }
            }
            return copiedLineExists;
        }
    }
}
