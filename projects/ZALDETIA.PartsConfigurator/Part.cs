/*
 * Holds one part's catalog, pricing and classification data and derives its list price from them.
 * CalculateListPrice returns the stored custom cost for Custom parts and for any part whose
 * CustomPartCost is non-null. Otherwise it adds ListPriceAdder to ListPricePerUnit, and it scales
 * the per-unit price by cut length only for cut-length parts priced per cut unit. CustomPartCost
 * hides the stored cost for every type except Custom and NonStock, which is what sends stock parts
 * to the formula. GetProgrammingPointsPart copies a part into a
 * WeltaRia.ProgrammingPoints.PartConfiguratorPart, pricing it at copy time and turning
 * ParentTreeNodes into question-to-answer pairs.
 */
using System;
using System.Collections.Generic;
using WeltaRia.ProgrammingPoints;

namespace ZALDETIA.PartsConfigurator
{
    public class Part
    {
        public const Int32 ADDITIONAL_DB_ID_FOR_MAIN_PARTS_DB = 0;
        public const Int32 PK_BRAND_ID_FOR_NONBRANDED_AND_MAINPK = 0;

        /// <summary>
        /// Starts at -1 until set; BrandID, CatalogID, ProductID, StyleShapeID and LeadTime share
        /// that starting value.
        /// </summary>
        public int PartID = -1;
        public string PartNumber { get; set; }
        public string Description { get; set; }
        public string UnitOfMeasure { get; set; }
        public float ListPricePerUnit { get; set; }
        public bool Configurable;
        public bool AllowsCutLength;
        public bool AllowsFractionalQuantity;        
        public float ListPriceAdder;
        /// <summary>
        /// Unset dates sit at the ends of the DateTime range: available from the earliest date,
        /// with the end-of-manufacture and obsolete dates at the latest.
        /// </summary>
        public DateTime AvailableDate = DateTime.MinValue;
        public DateTime EndManufactureDate = DateTime.MaxValue;
        public DateTime ObsoleteDate = DateTime.MaxValue;
        public int TokenID;
        private int m_iOnHandQuantity;
        public string PricingUnitOfMeasure { get; set;}
        private string m_sCutLengthUnitOfMeasure;
        /// <summary>
        /// Starts as Undefined, so until a source is assigned, CalculateListPrice never multiplies
        /// by cut length and StandardListPriceDependsOnCutLength returns false.
        /// </summary>
        private TormeVex.PartUnitOfMeasureSource m_ePricingUnitOfMeasureSource = TormeVex.PartUnitOfMeasureSource.Undefined;
        public string ImageFileNameSVG = string.Empty;
        public string ImageFileNamePNG = string.Empty;
        public string Brand = string.Empty;
        public string Catalog = string.Empty;
        public string Product = string.Empty;
        public string StyleShape = string.Empty;
        public int BrandID = -1;
        public int CatalogID = -1;
        public int ProductID = -1;
        public int StyleShapeID = -1;
        public string StockUnitDXFImage = string.Empty;
        public string StockUnitPPXName = string.Empty;
        private float? m_fStockLength;
        public System.Nullable<Guid> SelectedClientID { get; set; }
        /// <summary>
        /// Name of the Replacement Discount for the part
        /// </summary>
        public string DiscountName;
        public int LeadTime = -1;
        private TormeVex.Quotation.Installable m_oInstallable;
        private double m_dLaborCharge;
        public int AdditionalDatabaseID;
        public float CutLength = 0;
        public System.Nullable<float> LineItemMasterQuantity;
        /// <summary>
        /// Backing value for CustomPartCost; it is stored for any PartType but read back only for
        /// Custom and NonStock parts.
        /// </summary>
        private float? m_fPartCost;
        public bool PricingComplete { get; set; }
        /// <summary>
        /// Ordered chain of tree nodes that the constructor leaves null; GetProgrammingPointsPart
        /// pairs each entry with the one after it.
        /// </summary>
        public List<PartTreeNode> ParentTreeNodes { get; set; }
        public List<String> AssociatedProductGroups { get; set; }
        public int PKBrandID { get; set; }
        public string PKBrandName { get; set; }

        /// <summary>
        /// Sets PartType to Stock before clearing CustomPartCost, leaves ParentTreeNodes null and
        /// the Boolean flags false, and marks pricing as complete.
        /// </summary>
        public Part(int intAdditionalDatabaseID)
		{
			this.CutLength = 0;
			this.PartType = PartType.Stock;
			this.CustomPartCost = null;
			this.IntegrationID = string.Empty;
			this.PartNumber = string.Empty;
			this.Description = string.Empty;
			this.UnitOfMeasure = string.Empty;
			this.ListPricePerUnit = 0;
			this.m_iOnHandQuantity = 0;
			this.ReplacementItemMasterCode = string.Empty;
			this.AdditionalDatabaseID = intAdditionalDatabaseID;
			this.DiscountCodeName = string.Empty;
            this.PricingComplete = true;
            this.AssociatedProductGroups = new List<string>();
		}

        public float? CalculateListPrice()
        {
            return CalculateListPrice(CutLength);
        }

        /// <summary>
        /// The parameter hides the CutLength field, so a caller can price another length without
        /// changing the part. Example: adder 2, per-unit price 1.5 and length 10 on a cut-length
        /// part priced per cut unit give 2 + 10 × 1.5 = 17; any other part gives 2 + 1.5 = 3.5.
        /// </summary>
        public float? CalculateListPrice(float CutLength)
        {
            // A Custom part returns its cost even when that cost is null. The getter yields null
            // for Stock, so the second test can only catch a NonStock part with a stored cost; a
            // NonStock part without one falls through to the formula.
            if (PartType == ZALDETIA.PartsConfigurator.PartType.Custom || CustomPartCost != null)
                return CustomPartCost;

            float formulaResult;
            // The first else binds to the inner test, and the last else covers parts that do not
            // allow cut lengths; both of these branches compute the same plain sum.
            if (AllowsCutLength)
                if (this.m_ePricingUnitOfMeasureSource == TormeVex.PartUnitOfMeasureSource.PartCutUnitOfMeasure)
                    formulaResult = this.ListPriceAdder + (CutLength * this.ListPricePerUnit);
                else
                    formulaResult = this.ListPriceAdder + this.ListPricePerUnit;
            else
                formulaResult = this.ListPriceAdder + this.ListPricePerUnit;
            return formulaResult;
        }

        public int OnHandQuantity
        {
            get
            {
                return this.m_iOnHandQuantity;
            }
            set
            {
                this.m_iOnHandQuantity = value;
            }
        }

        public string CutLengthUnitOfMeasure
        {
            get
            {
                return this.m_sCutLengthUnitOfMeasure;
            }
            set
            {
                this.m_sCutLengthUnitOfMeasure = value;
            }
        }

        public TormeVex.PartUnitOfMeasureSource PricingUnitOfMeasureSource
        {
            get
            {
                return this.m_ePricingUnitOfMeasureSource;
            }
            set
            {
                this.m_ePricingUnitOfMeasureSource = value;
            }
        }
        public float? StockLength
        {
            get
            {
                return this.m_fStockLength;
            }
            set
            {
                this.m_fStockLength = value;
            }
        }
        public string ReplacementItemMasterCode { get; set; }
        public double LaborCharge
        {
            get
            {
                return this.m_dLaborCharge;
            }
            set
            {
                this.m_dLaborCharge = value;
            }
        }
        public TormeVex.Quotation.Installable Installable
        {
            get
            {
                return this.m_oInstallable;
            }
            set
            {
                this.m_oInstallable = value;
            }
        }
        public string DiscountCodeName { get; set; }
        public string FormattedPrice { get; set; }

        public PartType PartType { get; set; }
        
        /// <summary>
        /// Returns the stored cost only for Custom and NonStock parts and null for Stock, whatever
        /// was assigned; the setter stores the value for every type, so changing PartType later can
        /// reveal or hide it.
        /// </summary>
        public float? CustomPartCost 
        { 
            get
            {
                if (this.PartType == PartType.Custom || this.PartType == PartType.NonStock)
                    return m_fPartCost;
                else
                    return null;
            }
            set
            {
                m_fPartCost = value;
            }
        }
        public string IntegrationID { get; set;}

        /// <summary>
        /// The part must not be null. ListPrice is computed once, here, from the part's current
        /// CutLength and prices.
        /// </summary>
        public static WeltaRia.ProgrammingPoints.PartConfiguratorPart GetProgrammingPointsPart(Part part, TormeVex.ClientInfo clientInfo)
        {
            WeltaRia.ProgrammingPoints.PartConfiguratorPart ppPart = new WeltaRia.ProgrammingPoints.PartConfiguratorPart();
            ppPart.PartID = part.PartID;
            ppPart.Brand = part.Brand;
            ppPart.Catalog = part.Catalog;
            ppPart.Product = part.Product;
            ppPart.Shape = part.StyleShape;
            ppPart.UnitOfMeasure = part.UnitOfMeasure;
            ppPart.CustomPartCost = part.CustomPartCost;
            ppPart.Description = part.Description;
            ppPart.PartNumber = part.PartNumber;
            ppPart.PartType = Part.GetProgrammingPointsPartType(part.PartType);
            ppPart.ListPrice = part.CalculateListPrice();
            ppPart.ClientInfo = clientInfo;
            ppPart.PricingUnitOfMeasure = part.PricingUnitOfMeasure;
            ppPart.SelectedClientID = part.SelectedClientID;
            ppPart.LineItemMasterQuantity = part.LineItemMasterQuantity;
            ppPart.DiscountName = part.DiscountName;
            // Each node's QuestionName is paired with the next node's Label, so the last node adds
            // only its label and a chain of fewer than two nodes yields an empty dictionary. Null
            // or empty question names are skipped, and the first pairing for a repeated question
            // wins. Example: nodes (Q "Size"), (Label "10 mm", Q "Finish"), (Label "Matte") give
            // Size→10 mm and Finish→Matte.
            ppPart.ParentTreeNodes = new Dictionary<string, string>();
            if(part.ParentTreeNodes != null)
                for (int i = 1; i < part.ParentTreeNodes.Count; i++)
                {
                    if (part.ParentTreeNodes[i - 1].QuestionName != null && part.ParentTreeNodes[i - 1].QuestionName != string.Empty && !ppPart.ParentTreeNodes.ContainsKey(part.ParentTreeNodes[i - 1].QuestionName))
                        ppPart.ParentTreeNodes.Add(part.ParentTreeNodes[i - 1].QuestionName, part.ParentTreeNodes[i].Label);
                }
            ppPart.AllowsCutLength = part.AllowsCutLength;
            ppPart.CutLength = part.CutLength;
            ppPart.ListPriceAdder = part.ListPriceAdder;
            ppPart.ListPricePerUnit = part.ListPricePerUnit;
            ppPart.PricingUnitOfMeasureSource = part.PricingUnitOfMeasureSource;
            ppPart.LeadTime = part.LeadTime;
            ppPart.AllowsFractionalQuantity = part.AllowsFractionalQuantity;
            
            return ppPart;
        }

        /// <summary>
        /// Any value other than NonStock or Custom, including undefined enum values, maps to Stock.
        /// </summary>
        private static WeltaRia.ProgrammingPoints.PartConfiguratorPartType GetProgrammingPointsPartType(PartType partType)
        {
            switch (partType)
            {
                case PartType.NonStock:
                    return WeltaRia.ProgrammingPoints.PartConfiguratorPartType.NonStock;
                case PartType.Custom :
                    return WeltaRia.ProgrammingPoints.PartConfiguratorPartType.Custom;
                case PartType.Stock :
                default :
                    return WeltaRia.ProgrammingPoints.PartConfiguratorPartType.Stock;
            }
        }

        /// <summary>
        /// True only when all four tests pass: cut lengths allowed, not configurable, priced per
        /// cut unit and a nonzero per-unit price. This is stricter than the multiplying branch of
        /// CalculateListPrice, which ignores Configurable and zero prices, and it does not consider
        /// CustomPartCost.
        /// </summary>
        public bool StandardListPriceDependsOnCutLength
        {
            get
            {
                if (!this.AllowsCutLength)
                    return false;

                if (this.Configurable)
                    return false;

                if (this.PricingUnitOfMeasureSource != TormeVex.PartUnitOfMeasureSource.PartCutUnitOfMeasure)
                    return false;

                if (this.ListPricePerUnit == 0)
                    return false;

                return true;
            }
        }
    }
}
