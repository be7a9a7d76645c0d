/*
 * Costing for bills of materials (BOMs) and the part records it produces.
 * CostingFunctions.GetPartsCostFromBOM walks a BOM tree into a flat list of PartInfo entries and
 * writes them to a SQL working table under a fresh session GUID. It then runs a stored procedure
 * that returns one costed row per part and turns the rows into PartCost objects with order and
 * current totals. The same tree walk also feeds a quantity-by-code dictionary, and GetFlatBOM
 * flattens BOM trees per window. PartCost can render itself as XML and round-trip through a
 * versioned binary format.
 */
using System;
using System.Collections.Generic;
using System.Data.SqlClient;

using WeltaRia.WebCommon;
using FENMERO.ParadigmSqlRetry.SqlServer;

#region CommonLibrary
namespace TormeVex.Inventory
{
    #region Shared part classes

    /// <summary>
    /// One costed part line: per-unit order and current cost plus the quantity, with XML output for
    /// display and a versioned binary form for storage.
    /// </summary>
    [Serializable()]
    public class PartCost : AWTSBinarySerialization
    {
        /// <summary>
        /// Written first in the binary stream and checked on load, so any change to the field list
        /// or order needs a new value.
        /// </summary>
        const short m_iBinarySerializeVersion = 1;

        // Cost
        public decimal OrderCost { get; set; } = 0;
        public decimal CurrentCost { get; set; } = 0;

        // Quantity to Order
        public decimal PartQuantity { get; set; } = 0;

        // Part Code
        public string PartCode { get; set; } = "";

        // Description
        public string Description { get; set; }

        // Unit Of Measure
        public string UOM { get; set; }

        /// <summary>
        /// Always writes a PartCost element, but fills in child elements only when PartCode is
        /// non-empty; an empty code yields an empty element.
        /// </summary>
        public void ToXml(System.Xml.XmlTextWriter writer)
        {
            writer.WriteStartElement("PartCost");
            if (PartCode.Length > 0)
            {
                writer.WriteStartElement("PartCode");
                writer.WriteString(PartCode);
                writer.WriteEndElement();

                writer.WriteStartElement("Description");
                writer.WriteString(Description);
                writer.WriteEndElement(); 
                
                writer.WriteStartElement("UOM");
                writer.WriteString(UOM);
                writer.WriteEndElement();

                writer.WriteStartElement("PartQuantity");
                writer.WriteString(PartQuantity.ToString());
                writer.WriteEndElement();

                writer.WriteStartElement("OrderCostPerPart");
                // Money values are prefixed with "$" and formatted with the "N" format, so
                // separators and decimals follow the current culture.
                writer.WriteString("$" + OrderCost.ToString("N"));
                writer.WriteEndElement();

                // Line totals are quantity times unit cost; for example, a PartQuantity of 3 and
                // an OrderCost of 1.50 give an OrderCost element of "$4.50".
                decimal dcost = PartQuantity * OrderCost;
                writer.WriteStartElement("OrderCost");
                writer.WriteString("$" + dcost.ToString("N"));
                writer.WriteEndElement();

                writer.WriteStartElement("CurrentCostPerPart");
                writer.WriteString("$" + CurrentCost.ToString("N"));
                writer.WriteEndElement();

                dcost = PartQuantity * CurrentCost;
                writer.WriteStartElement("CurrentCost");
                writer.WriteString("$" + dcost.ToString("N"));
                writer.WriteEndElement();
            }
            writer.WriteEndElement();
        }

        /// <summary>
        /// Field order here must match LoadBinarySerialization exactly, because the reader reads
        /// values by position and not by name.
        /// </summary>
        protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)
        {
            writer.WriteOptimized(m_iBinarySerializeVersion);
            writer.WriteOptimized(CurrentCost);
            writer.WriteOptimized(Description);
            writer.WriteOptimized(OrderCost);
            writer.WriteOptimized(PartCode);
            writer.WriteOptimized(PartQuantity);
            writer.WriteOptimized(UOM);
            return SerializationWriter.ReturnData(writer, CalledFromParent);
        }// end of protected override byte[] GetBinarySerialization(SerializationWriter writer, bool CalledFromParent)

        protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
        {
            // Rejects any stream written with a different version number instead of trying to read
            // a mismatched layout.
            if (reader.ReadOptimizedInt16() != m_iBinarySerializeVersion)
            {
                throw (new Exception(SerializationReader.GetVersionMismatchMessage()));
            }
            CurrentCost = reader.ReadOptimizedDecimal();
            Description = reader.ReadOptimizedString();
            OrderCost = reader.ReadOptimizedDecimal();
            PartCode = reader.ReadOptimizedString();
            PartQuantity = reader.ReadOptimizedDecimal();
            UOM = reader.ReadOptimizedString();

            // The reader is closed only for a standalone load; when a parent object is
            // deserializing, it still owns the reader and keeps reading from it.
            if (!CalledFromParent)
            {
                reader.Close();
            }
        }// end of protected override void LoadBinarySerialization(SerializationReader reader, bool CalledFromParent)
    }// end of public class PartCost : AWTSBinarySerialization
    #endregion

    /// <summary>
    /// Plain data holder for one purchased part on a purchase order, with dates, cost, quantity and
    /// storage location; it has no behaviour of its own.
    /// </summary>
    public class PurchasePartInfo
    {
        private string sPartNumber;
        private int iPartSequence;
        private string sAssembly;
        private string sAssemblyDescription;
        private int iStatus;
        private DateTime dtPurchaseDate;
        private DateTime dtExpectedDate;
        private string sDescription;
        private string sComment;
        private double fCost;
        private double fQty;
        public string PONum { get; set; } = string.Empty;  
        private DateTime dActualReceivedDate;
        public double Qty
        {
            get { return fQty; }
            set
            {
                fQty = value;
            }
        }

        public string PartNumber
        {
            get { return sPartNumber; }
            set { sPartNumber = value; }
        }

        public int PartSequence
        {
            get { return iPartSequence; }
            set { iPartSequence = value; }
        }

        public string Assembly
        {
            get { return sAssembly; }
            set { sAssembly = value; }
        }

        public string AssemblyDescription
        {
            get { return sAssemblyDescription; }
            set { sAssemblyDescription = value; }
        }

        public int Status
        {
            get { return iStatus; }
            set { iStatus = value; }
        }

        public DateTime PurchaseDate
        {
            get { return dtPurchaseDate; }
            set { dtPurchaseDate = value; }
        }

        public DateTime ExpectedDate
        {
            get { return dtExpectedDate; }
            set { dtExpectedDate = value; }
        }

        public string Description
        {
            get { return sDescription; }
            set { sDescription = value; }
        }

        public string Comment
        {
            get { return sComment; }
            set { sComment = value; }
        }

        public double Cost
        {
            get { return fCost; }
            set { fCost = value; }
        }

        public DateTime ActualReceivedDate
        {
            get { return dActualReceivedDate; }
            set { dActualReceivedDate = value; }
        }

        private DateTime dLastReceivedDate;

        public DateTime LastReceivedDate { get { return dLastReceivedDate; } set { dLastReceivedDate = value; } }
        
        public string Rack { get; set; }
        public string Slot { get; set; }
        public string Location { get; set; }
        public string SubLocation { get; set; }          
    }// end of public class PurchasePartInfo

    /// <summary>
    /// Stateless helpers that flatten BOM trees, collect their parts and cost them against the
    /// inventory database.
    /// </summary>
    public static class CostingFunctions
    {
        /// <summary>
        /// Uses a SqlServerRetry on the given connection string to run the whole insert, calculate
        /// and delete sequence as one retryable unit with a connection and transaction. The
        /// returned OverallPartCost carries both the order date and today's date.
        /// </summary>
        public static OverallPartCost GetPartsCostFromBOM(MultilevelBomList Bom, DateTime OrderDate, string InventoryConnection)
        {
            SqlServerRetry myInventory = new SqlServerRetry(InventoryConnection, null);
            OverallPartCost oPartCost = new OverallPartCost();
            oPartCost.OrderDate = OrderDate;
            oPartCost.TodaysDate = System.DateTime.Today;
            List<PartInfo> lParts = new List<PartInfo>();
            // The part list and the session GUID are built once, before the retryable block, so
            // every attempt inserts the same parts under the same session ID.
            CostingFunctions.ProcessBOMForParts(Bom, 1, ref lParts);
            Guid gSessionID = Guid.NewGuid();

            // Everything inside this lambda may run more than once on retry. All state must be
            // built or reset inside it, because a retry has to start clean.
            return myInventory.ExecuteWithRetry<OverallPartCost>((conn, trans) =>
            {
                // WARNING!!!! Do not create variables outside, This represents one transaction
                // and must be re-callable in case of a retry, so it will not find the variable
                oPartCost.Parts.Clear();

                // Each part becomes one working-table row tagged with the session ID, so the
                // stored procedure only sees this call's parts. Null codes and locations are sent
                // as empty strings.
                foreach (PartInfo pi in lParts)
                {
                    SqlCommand cmdInsert = new SqlCommand("INSERT INTO dbo.PartCostingFromBOMWorkingTable (SessionID, PartCode, PartQuantity, WarehouseLocation, SpecialOrder) VALUES (@SessionID, @PartCode, @PartQuantity, @WarehouseLocation, @SpecialOrder)", conn, trans);
                    cmdInsert.Parameters.Add("@SessionID", System.Data.SqlDbType.UniqueIdentifier).Value = gSessionID;
                    cmdInsert.Parameters.Add("@PartCode", System.Data.SqlDbType.NVarChar).Value = (object)pi.Code ?? string.Empty;
                    cmdInsert.Parameters.Add("@PartQuantity", System.Data.SqlDbType.Float).Value = pi.Value;
                    cmdInsert.Parameters.Add("@WarehouseLocation", System.Data.SqlDbType.NVarChar).Value = (object)pi.WarehouseLocation ?? string.Empty;
                    // Converts the special-order flag to 0 or 1 for the Int column.
                    cmdInsert.Parameters.Add("@SpecialOrder", System.Data.SqlDbType.Int).Value = Convert.ToInt32(pi.IsSpecialOrder);
                    cmdInsert.ExecuteNonQuery();
                }

                SqlCommand cmd = new SqlCommand("CalculatePartCostFromBOM", conn, trans);
                cmd.CommandType = System.Data.CommandType.StoredProcedure;
                cmd.CommandTimeout = 540; // 9 minutes.  There is too much going on here to not take a long time.
                cmd.Parameters.Add("@SessionID", System.Data.SqlDbType.UniqueIdentifier);
                cmd.Parameters["@SessionID"].Value = gSessionID;
                cmd.Parameters.Add("@OrderDate", System.Data.SqlDbType.SmallDateTime);
                // KLUDGE!!!! hack.  For some reason vendors seem to save parts lists with the date 1 day too early.  To "hack"
                // it we force the system to see it as the next day.  
                cmd.Parameters["@OrderDate"].Value = OrderDate.AddDays(1);
                
                // The stored procedure returns the costed rows. Each row is matched to lParts by
                // position through iNx, so the row order has to follow the insertion order.
                using (SqlDataReader reader = cmd.ExecuteReader())
                {
                    decimal orderTotal = 0, currentTotal = 0;
                    int iNx = 0;
                    // Null columns are skipped, which leaves the PartCost defaults in place: zero
                    // for costs and quantity, an empty code, and null description and UOM.
                    while (reader.Read())
                    {
                        PartCost pc = new PartCost();
                        if (reader["PartCode"] != System.DBNull.Value) pc.PartCode = reader["PartCode"].ToString();
                        if (reader["Description"] != System.DBNull.Value) pc.Description = reader["Description"].ToString();
                        if (reader["UOMStock"] != System.DBNull.Value) pc.UOM = reader["UOMStock"].ToString();
                        if (reader["PartQuantity"] != System.DBNull.Value) pc.PartQuantity = Convert.ToDecimal(reader["PartQuantity"]);
                        bool bSPOProcessed = false;
                        // The special-order path runs only when SpecialOrder,
                        // BaseCostPartInstruction and VendorCost are all non-null. The PartInfo at
                        // the same index then derives the unit cost from the instruction and the
                        // vendor cost.
                        if (reader["SpecialOrder"] != System.DBNull.Value && 
                            reader["BaseCostPartInstruction"] != System.DBNull.Value && reader["VendorCost"] != System.DBNull.Value)
                        {
                            PartInfo pi = lParts[iNx];
                            string sInstruction = reader["BaseCostPartInstruction"].ToString();
                            decimal dVendorCost = Convert.ToDecimal(reader["VendorCost"]);
                            decimal? dCost = pi.GetCostFromPartInstruction(sInstruction, dVendorCost);
                            if (dCost != null)
                            {
                                // Order Cost
                                pc.OrderCost = dCost.Value;
                                orderTotal += (pc.OrderCost * pc.PartQuantity);
                                // Current Cost same as order cost since we are doing special order and we cannot look at inventory
                                pc.CurrentCost = dCost.Value;
                                currentTotal += (pc.CurrentCost * pc.PartQuantity);
                                bSPOProcessed = true;
                            }
                        }
                        // Falls back to the procedure's OrderCost and CurrentCost columns when the
                        // row is not special order or the instruction gave no cost (null).
                        if (!bSPOProcessed)
                        {
                            if (reader["OrderCost"] != System.DBNull.Value)
                            {
                                pc.OrderCost = Convert.ToDecimal(reader["OrderCost"]);
                                // Totals add quantity times unit cost per row; for example,
                                // PartQuantity 4 at OrderCost 2.50 adds 10.00 to orderTotal.
                                orderTotal += (pc.OrderCost * pc.PartQuantity);
                            }
                            if (reader["CurrentCost"] != System.DBNull.Value)
                            {
                                pc.CurrentCost = Convert.ToDecimal(reader["CurrentCost"]);
                                currentTotal += (pc.CurrentCost * pc.PartQuantity);
                            }
                        }
                        oPartCost.Parts.Add(pc); // Don't add duplicate records anymore since we do that in the sql
                        iNx++;
                    }
                    
                    // Sorting happens only after every row is read, because sorting earlier would
                    // break the positional match between rows and lParts.
                    oPartCost.Parts.Sort(SortPartCostByCode);

                    // Totals are reassigned on each attempt rather than added to, so a retry does
                    // not double them.
                    oPartCost.TotalOrderCost = orderTotal;
                    oPartCost.TotalCurrentCost = currentTotal;
                }
                // Deletes this session's working-table rows inside the same transaction before
                // returning the result.
                var cmd2 = new SqlCommand("DeleteFromPartCostingFromBOMWorkingTable", conn, trans);
                cmd2.CommandType = System.Data.CommandType.StoredProcedure;
                cmd2.CommandTimeout = 540; // 9 minutes.  There is too much going on here to not take a long time.
                cmd2.Parameters.Add("@SessionID", System.Data.SqlDbType.UniqueIdentifier);
                cmd2.Parameters["@SessionID"].Value = gSessionID;
                cmd2.ExecuteNonQuery();
                return oPartCost;
            });
        }

        /// <summary>
        /// Builds one flattened entry per top-level BOM. Window assemblies are keyed by their
        /// ReferenceID parsed as a GUID, and all other types by Guid.Empty.
        /// </summary>
        public static MultiLevelBOMFlatList GetFlatBOM(ZALDETIAArrayList multiBOM)
        {
            MultiLevelBOMFlatList mlBOMFlatList = new MultiLevelBOMFlatList();
            foreach (MultilevelBom bom in multiBOM)
            {
                if (bom.BomAssemblyType == BomAssemblyTypes.Window)
                {
                    mlBOMFlatList.Add(new Guid(bom.ReferenceID), AddFlatBOM(new Guid(bom.ReferenceID), bom));
                }
                else
                {
                    mlBOMFlatList.Add(new Guid(), AddFlatBOM(new Guid(), bom));
                }
            }

            return mlBOMFlatList;
        }

        /// <summary>
        /// The flattened list starts with the BOM itself, followed by all of its descendants in
        /// depth-first order.
        /// </summary>
        private static MultiLevelBOMFlat AddFlatBOM(Guid windowID, MultilevelBom bom)
        {
            MultiLevelBOMFlat mlBOMFlat = new MultiLevelBOMFlat(windowID);
            mlBOMFlat.MultilevelBoms.Add(new MultilevelBomWithCost(bom));
            mlBOMFlat.MultilevelBoms.AddRange(AddFlatBOMChildren(bom));

            return mlBOMFlat;
        }

        /// <summary>
        /// Recursively collects each child and then that child's own subtree, so a parent always
        /// comes before its descendants.
        /// </summary>
        private static List<MultilevelBomWithCost> AddFlatBOMChildren(MultilevelBom bom)
        {
            List<MultilevelBomWithCost> lMultilevels = new List<MultilevelBomWithCost>();
            foreach (MultilevelBom child in bom)
            {
                lMultilevels.Add(new MultilevelBomWithCost(child));
                lMultilevels.AddRange(AddFlatBOMChildren((MultilevelBom)child));
            }
            // Clears the child collection of the source BOM after copying it, so the input tree is
            // emptied as it is flattened and cannot be walked again.
            bom.Clear();

            return lMultilevels;
        }

        /// <summary>
        /// Collapses the flat part list into a quantity per part code. A code that appears more
        /// than once is summed; for example, entries of 2 and 3 for the same code become 5.
        /// </summary>
        public static void ProcessBOMForParts(MultilevelBomList mlbl, double Multiplier, ref Dictionary<string, double> dicPartList)
        {
            List<PartInfo> lPartInfo = new List<PartInfo>();

            ProcessBOMForParts(mlbl, Multiplier, ref lPartInfo);

            string sCode;

            foreach (PartInfo pi in lPartInfo)
            {
                sCode = pi.Code;
                if (!dicPartList.ContainsKey(sCode)) dicPartList.Add(sCode, pi.Value);
                else dicPartList[sCode] += pi.Value; // if same part appears more than once, combine quantities
            }
        }
        
        /// <summary>
        /// Starts every top-level BOM with a multiplier of 1, whatever the multiplier argument
        /// holds.
        /// </summary>
        public static void ProcessBOMForParts(MultilevelBomList mlbl, double multiplier, ref List<PartInfo> partList)
        {
            foreach (MultilevelBom mlb in mlbl) ProcessBOM(mlb, 1, ref partList);
        }
        
        /// <summary>
        /// Each child level is walked with its parent's Value times the inherited multiplier. For
        /// example, a root with Value 2 passes 2 to its children and a child with Value 3 passes 6
        /// to its own children. The parts at a level get the multiplier inherited from above, not
        /// that level's Value.
        /// </summary>
        private static void ProcessBOM(MultilevelBom Bom, double Multiplier, ref List<PartInfo> partList)
        {
            foreach (MultilevelBom mlb in Bom) ProcessBOM(mlb, Bom.Value * Multiplier, ref partList);
        
            foreach (MultilevelBomPart mblp in Bom.Parts) partList.Add(new PartInfo(Bom, mblp, Multiplier));
        }

        /// <summary>
        /// Comparison for List.Sort: a null entry sorts before any non-null entry, two nulls are
        /// equal, and otherwise the order follows string.CompareTo on PartCode.
        /// </summary>
        private static int SortPartCostByCode(PartCost x, PartCost y)
        {
            if (x == null)
            {
                if (y == null)
                {
                    return 0; // equal
                }
                else
                {
                    return (-1); // if x is null and y is not then y > x
                }
            }
            else
            {
                if (y == null)
                {
                    return 1; // if y is null and x is not then x > y
                }
            }

            return x.PartCode.CompareTo(y.PartCode);
        }

    }// end of public static class CostingFunctions    
}// end of namespace CommonLibrary
#endregion
