/*
 * Copies one row of an already positioned SqlDataReader into a quotation line item, reading each
 * column by ordinal in a fixed sequence and converting it to the matching property type.
 * Compressed binary columns are expanded with the TormeVex Zip helpers before assignment. Plain
 * values go through direct casts, Convert calls or text parsing, and each route accepts different
 * column types. A null column usually leaves the line item's existing value in place, but a few
 * columns force a fixed default instead. The caller must have moved the reader onto a row, and the
 * ref flag reports back when the drawing column was empty.
 */
using System;
using System.Data.SqlClient;
using System.Xml;
using System.Xml.Serialization;
using System.Web;
using System.Collections;
using System.Drawing;
using System.Drawing.Imaging;
using System.IO;
using System.Xml.Xsl;
using System.Security.Cryptography;
using TormeVex;

using TormeVex.Quotation;
using Microsoft.Win32;
using ZALDETIA.UpdatePKBusinessLogic;

namespace ZALDETIA.RemoteDataAccessSQL
{
    /// <summary>
    /// Provides remote (via web services) data access methods when ODBC is the underlying data store format.
    /// </summary>
    public partial class RemoteDataAccessSQL : ZALDETIA.IDataAccess.ARemoteDataAccessSQL
    {
        #region FillLineItemObject
        /// <summary>
        /// Helper function called by GetLineItemByCriteriaDS to populate a quotation line item with data from an already open datareader
        /// </summary>
        private void FillLineItemObject(clsLineItem oLI, SqlDataReader myReader, ref bool bCheckUnitDrawingTable)
        {
            // ************************************************************************************************************************************
            // IMPORTANT!!! ALWAYS MAKE SURE THIS SP STAYS IN SYNC WITH GET_LINE ITEM_BY_CRITERIA
            // ************************************************************************************************************************************


            // counting the number of fields will ensure that the stored procedure and this function are in sync
            int p = 0;

            // Reads one line item row by ordinal position, not by column name. Each block below
            // moves p on by one and reads column p - 1, so the SELECT column order in the stored
            // procedure must match this sequence exactly. Adding, removing or reordering a column
            // there shifts every read after it. A shifted read either throws on a cast or, when
            // neighbouring columns share a type, quietly loads one field's value into another. Any
            // failure is rethrown with the message below, and the original exception is kept as
            // the inner exception.
            try
            {
                // obj holds only the current column. Each block overwrites it, so no block can see
                // a value read by an earlier one. A SQL null arrives as the DBNull.Value
                // singleton, which is why every test compares against it before converting.
                object obj;

                // p counts columns read so far, so myReader[p - 1] is the zero-based ordinal.
                // After the first block p is 1 and column 0 has been read.
                p++;
                // The int indexer returns the column's boxed CLR value, for example Int32 for an
                // int column, byte[] for varbinary and Guid for uniqueidentifier. The conversion
                // chosen in each block has to fit that boxed type.
                obj = myReader[p - 1];
                // This method never clears LineColors first. Colours already on the object passed
                // in stay there, and a null column adds nothing.
                if (obj != System.DBNull.Value)
                {
                    // Empty segments are skipped. For example, "Red,,White," splits into four
                    // parts and adds only "Red" and "White".
                    string[] arr = Zip.UnZipData((byte[])obj).Split(",".ToCharArray());
                    // The split uses only the comma, so spaces are kept as part of a name. For
                    // example, "Red, White" adds "Red" and " White", and the two are not trimmed
                    // to match other entries.
                    foreach (string sz in arr)
                        if (sz != null && sz.Length > 0)
                            try
                            {
                                // Every exception from Add is swallowed, not only duplicates. A
                                // failing colour is dropped and the loop continues with the next
                                // one.
                                oLI.LineColors.Add(sz);
                            }
                            catch { } // just in case there are duplicates in an older line   
                }


                // Notes are stored compressed, and UnZipData turns the bytes back into text. A
                // null column leaves LINotes exactly as the caller supplied it.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.LINotes = TormeVex.Zip.UnZipData((byte[])obj);

                // The drawing primitives are unzipped with UnZipDataByte, which gives bytes rather
                // than text. They are handed over in a new MemoryStream positioned at zero, ready
                // to be read from the start.
                p++;
                obj = myReader[p - 1];
                // A null drawing column is the only thing that sets the caller's flag, and it is
                // only ever set to true here, never reset. The caller's starting value stands
                // whenever the column holds data.
                if (obj == System.DBNull.Value)
                    bCheckUnitDrawingTable = true;
                else
                    oLI.SerializedDrawingPrimes = new MemoryStream(TormeVex.Zip.UnZipDataByte((byte[])obj));

                // The image is stored compressed. If the unzipped bytes are not a valid image, the
                // Bitmap constructor throws, and the catch below turns that into the general load
                // error.
                p++;
                obj = myReader[p - 1];
                // The MemoryStream is deliberately not disposed, because GDI+ needs the source
                // stream to stay open for the life of a Bitmap built from it.
                if (obj != System.DBNull.Value)
                    oLI.SetImage(new Bitmap(new MemoryStream(Zip.UnZipDataByte((byte[])obj))));

                p++;
                obj = myReader[p - 1];
                // Stored and kept as raw bytes with no unzip step, unlike the compressed columns
                // around it.
                if (obj != System.DBNull.Value)
                    oLI.SpecialUnitDrawingNative = (byte[])obj;

                // Convert.ToBoolean accepts a bit column and also any numeric column, where zero
                // is false and any other value is true. A text column must read True or False, or
                // the conversion throws FormatException.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialUnitDrawingSet = Convert.ToBoolean(obj);

                // The description comes from a compressed column and is kept as text. It is
                // separate from DescriptionXML, which is read much further down as plain text.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Description = Zip.UnZipData((byte[])obj);

                // Kept as the raw stored bytes, with no unzip step. Whatever format they hold is
                // decoded by the line item itself, not here.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ExtraDataNative = (byte[])obj;

                // The special order changes document and the BOM that follows are both compressed
                // text. A null leaves the earlier value of each property untouched.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderChangesDocument = Zip.UnZipData((byte[])obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderBOM = Zip.UnZipData((byte[])obj);

                p++;
                obj = myReader[p - 1];
                // Unboxing with (int) succeeds only when the column's CLR type is exactly Int32. A
                // smallint or bigint column throws InvalidCastException. The blocks using
                // Convert.ToInt32 accept any numeric type.
                if (obj != System.DBNull.Value)
                    oLI.specialOrderStatus = (TormeVex.Quotation.SpecialOrderStatus)(int)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderOpened = Convert.ToBoolean(obj);

                // This status ID has its own column, apart from the enum status read two blocks
                // above. Nothing here checks that the two values agree.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderStatusID = (int)obj;

                // Routing and integration data for special orders are both unzipped to text. Any
                // exception from UnZipData aborts the whole row through the outer catch.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderRouting = Zip.UnZipData((byte[])obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderIntegrationData = Zip.UnZipData((byte[])obj);

                // These four special order flags are consecutive boolean columns. Swapping two of
                // them in the procedure would load without error but set the wrong properties.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderUnit = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderApproval = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderCanCopy = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialUnitPricingSet = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                // Unlike the other flags, a null here is not left at the object's default but
                // forced to true.
                oLI.MarginPreferencesSet = obj != System.DBNull.Value ? Convert.ToBoolean(obj) : true;

                p++;
                obj = myReader[p - 1];
                // A direct DateTime cast needs a datetime column. The blocks using
                // Convert.ToDateTime also accept text that parses as a date.
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderDate = (System.DateTime)obj;

                // Compressed text, like the other special order documents. An empty stored value
                // unzips to whatever UnZipData returns for that input.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderChangesNotApproved = Zip.UnZipData((byte[])obj);

                // Convert.ToDateTime parses text columns with the current culture. Text in another
                // date format can throw, or can read day and month the wrong way round.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderApprovalDate = Convert.ToDateTime(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderEmailSent = Convert.ToDateTime(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderExpireDate = Convert.ToDateTime(obj);

                // ToString works for any column type. A numeric column would simply yield its
                // digits as the file name.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderAttachementFileName = obj.ToString();

                // Attachment bytes are kept raw, with no decompression. A null column leaves any
                // attachment data already on the object in place.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderAttachmentData = (byte[])obj;

                p++;
                obj = myReader[p - 1];
                // Going through text lets any integer column type work. A non-integer value makes
                // Parse throw FormatException.
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderWorkStatus = (SpecialOrderWorkStatuses)Int32.Parse(obj.ToString());

                // Casting an int to an enum does not check that the value is defined. An unknown
                // number such as 99 is stored as-is on the line item.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderSchedulingType = (SpecialOrderSchedulingTypes)Int32.Parse(obj.ToString());

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderQuantityReapproval = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderExtraFieldsXml = Zip.UnZipData((byte[])obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderProcessComplete = Convert.ToBoolean(obj);

                // Parsed through text, so unlike the unboxing used for SpecialOrderStatusID, this
                // accepts any integer column type.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderStatusIDOriginal = Int32.Parse(obj.ToString());

                // The two custom text fields are consecutive string columns. Because both go
                // through ToString, a swap in the procedure would not be detected.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderCustomField1 = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderCustomField2 = obj.ToString();

                // Quantity and LineItemQuantity come from separate columns and are both narrowed
                // to float. Each therefore keeps only about seven significant digits.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Quantity = Convert.ToSingle(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.LineItemQuantity = Convert.ToSingle(obj);

                // Same unvalidated enum cast as the status above. The column must box as Int32, or
                // the unboxing throws InvalidCastException.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.productionStatus = (TormeVex.Quotation.ProductionStatus)(int)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.PackingCharge = Convert.ToDouble(obj);

                // Convert.ToInt32 rounds a decimal or float value to the nearest whole number,
                // with ties going to the even one. For example, 2.5 becomes 2 and 3.5 becomes 4
                // before the enum cast.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Canceled = (CanceledStatus)Convert.ToInt32(obj);

                // Read as a flag only. This method does not use it to check whether the quantities
                // loaded above are whole numbers.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.QuantityCanHaveDecimal = Convert.ToBoolean(obj);

                // The sequence ID unboxes as Int32, so a bigint column would throw rather than be
                // narrowed.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SeqID = (int)obj;

                // Comment and room are both compressed text columns, converted exactly like the
                // notes column read earlier.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Comment = Zip.UnZipData((byte[])obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Room = Zip.UnZipData((byte[])obj);

                // Product code and the descriptive strings that follow accept any column type,
                // because they go through ToString.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ProductCode = obj.ToString();

                // Unboxing to Guid needs a uniqueidentifier column. A text column that holds a
                // GUID string throws InvalidCastException instead of being parsed.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ShippingMethodID = (System.Guid)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ShippingZoneID = (System.Guid)obj;

                // Series, family and unit type are consecutive strings. A reordering among them
                // loads silently into the wrong properties.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Series = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Family = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.UnitType = obj.ToString();

                // Narrowed to float, so a stored volume such as 1.23456789 keeps only about seven
                // significant digits.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ShippingVolume = Convert.ToSingle(obj);

                // ConfigurationStatus comes from the TormeVex namespace, not Quotation. It uses
                // the same unvalidated int-to-enum cast.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ConfigurationStatus = (TormeVex.ConfigurationStatus)(int)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Warehouse = obj.ToString();

                // Category1 to Category5 are read from five consecutive columns in that order.
                // Since all are strings, a swap in the procedure would only show up as wrong data.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Category1 = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Category2 = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Category3 = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Category4 = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Category5 = obj.ToString();

                // Convert.ToString gives the same result as ToString for a non-null value, so the
                // null check above still decides whether the property is touched.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.IntegrationID = Convert.ToString(obj);

                // Weight is narrowed to float in the same way as shipping volume.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Weight = Convert.ToSingle(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SendToManufacturing = Convert.ToBoolean(obj);

                // The three dealer charges unbox straight to double, so their columns must be SQL
                // float. A decimal or money column throws InvalidCastException here.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DealerFreight = (double)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DealerHandling = (double)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DealerMisc = (double)obj;

                p++;
                obj = myReader[p - 1];
                // Both properties get the same stored value, so right after loading, Number equals
                // OrigNumber.
                if (obj != System.DBNull.Value)
                    oLI.Number = oLI.OrigNumber = (int)obj;

                // The lead time unboxes as Int32. A null leaves the line item's previous lead time
                // unchanged.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.PurchasingLeadTime = (int)obj;

                // Limitations are held as raw bytes, like the other Native properties, and are not
                // unzipped.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.LimitationsNative = (byte[])obj;

                p++;
                obj = myReader[p - 1];
                // (double)obj requires a float column. The decimal casts below require a decimal
                // or money column, and swapping the two column types throws.
                if (obj != System.DBNull.Value)
                    oLI.MarkupPct = (double)obj;

                p++;
                obj = myReader[p - 1];
                // Unboxes to decimal first, because a boxed decimal cannot be cast straight to
                // double.
                if (obj != System.DBNull.Value)
                    oLI.MarkupAmt = (double)(decimal)obj;

                p++;
                obj = myReader[p - 1];
                // Convert.ToSingle keeps about seven significant digits. For example, 12345.678 is
                // held as 12345.68.
                if (obj != System.DBNull.Value)
                    oLI.TwoStepMarkupAmt = Convert.ToSingle(obj);

                // Like the two-step markup amount above, the percentage is rounded to float
                // precision.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.TwoStepMarkupPct = Convert.ToSingle(obj);

                // The freight charge unboxes through decimal, so it needs a decimal or money
                // column, unlike the dealer freight read earlier.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.FreightCharge = (double)(decimal)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Tax1 = Convert.ToDouble(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Tax2 = Convert.ToDouble(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Tax3 = Convert.ToDouble(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Tax4 = Convert.ToDouble(obj);

                p++;
                obj = myReader[p - 1];
                // The decimal-to-double conversion never throws, but digits beyond about fifteen
                // significant places are lost.
                if (obj != System.DBNull.Value)
                    oLI.ManufacturerFreight = (double)(decimal)obj;

                // The percentage is narrowed to float. For example, 0.0825 is held as the nearest
                // float value, not exactly 0.0825.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.FreightPct = Convert.ToSingle(obj);

                p++;
                obj = myReader[p - 1];
                // Rounds through float before widening to double. For example, 0.1 comes back as
                // about 0.100000001490116, not 0.1.
                if (obj != System.DBNull.Value)
                    oLI.LaborBucketAmt = (double)Convert.ToSingle(obj);

                // Unlike LaborBucketAmt just above, the percentage stays a float and is not
                // widened to double.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.LaborBucketPct = Convert.ToSingle(obj);

                // The labour and freight taxable flags are consecutive boolean columns converted
                // with Convert.ToBoolean.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.LaborTaxable = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.FreightTaxable = Convert.ToBoolean(obj);

                // A null column skips the whole repair and leaves IntegrationData as it was. The
                // cleanup below runs only on data actually read from this row.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                {
                    // An empty unzipped string passes all of the tests below unchanged and stays
                    // empty.
                    oLI.IntegrationData = Zip.UnZipData((byte[])obj);

                    // Repairs integration data stored with one extra escaped level. The outer
                    // element wraps an entity-escaped copy of the real XML. Parsing it and taking
                    // InnerText decodes the entities. For example,
                    // "<integrationdata>&lt;integrationdata&gt;&lt;a/&gt;&lt;/integrationdata&gt;</integrationdata>"
                    // becomes "<integrationdata><a/></integrationdata>". Malformed text makes
                    // LoadXml throw, and that fails the whole line load through the outer catch.
                    if (oLI.IntegrationData.StartsWith("<integrationdata>&lt;integrationdata&gt;"))
                    {
                        // Deserializing from the previously build experimental "UserNotes" method
                        XmlDocument oDoc = new XmlDocument();
                        oDoc.LoadXml(oLI.IntegrationData);
                        // DocumentElement is the outer element. Its InnerText returns the decoded
                        // inner markup as a plain string, not as child nodes.
                        oLI.IntegrationData = oDoc.DocumentElement.InnerText;
                        // InnerText may have lost the root element, so it is put back. Later code
                        // can then rely on the text starting with the root tag.
                        if (oLI.IntegrationData.IndexOf("<integrationdata>") == -1)
                            oLI.IntegrationData = "<integrationdata>" + oLI.IntegrationData + "</integrationdata>";

                    }
                    else if (oLI.IntegrationData.StartsWith("<integrationdata><integrationdata>"))
                    {
                        // Deserializing from the previously build experimental "UserNotes" method
                        string sXML = oLI.IntegrationData;
                        // Replace removes every occurrence of the root tags, not just the outer
                        // pair. Any tags with the same name inside the payload go too. For
                        // example,
                        // "<integrationdata><integrationdata><a/></integrationdata></integrationdata>"
                        // becomes "<a/>", and the wrap below turns it into
                        // "<integrationdata><a/></integrationdata>".
                        sXML = sXML.Replace("<integrationdata>", "");
                        sXML = sXML.Replace("</integrationdata>", "");
                        // The stripped text is stored before the next test, so the escaped-copy
                        // check below sees it without the literal root tags.
                        oLI.IntegrationData = sXML;

                        // Stripping the literal tags can expose an escaped copy underneath. Only
                        // its root tags are unescaped here, so the text parses as one element.
                        // InnerText then decodes the entities still inside the payload before the
                        // root is added back.
                        if (oLI.IntegrationData.StartsWith("&lt;integrationdata&gt;"))
                        {
                            oLI.IntegrationData = oLI.IntegrationData.Replace("&lt;integrationdata&gt;", "<integrationdata>");
                            oLI.IntegrationData = oLI.IntegrationData.Replace("&lt;/integrationdata&gt;", "</integrationdata>");

                            // XML value is being encoded twice somewhere, so it needs to be decoded
                            XmlDocument oDoc = new XmlDocument();
                            oDoc.LoadXml(oLI.IntegrationData);
                            oLI.IntegrationData = "<integrationdata>" + oDoc.DocumentElement.InnerText + "</integrationdata>";

                        }

                        // Covers text that had no escaped copy, such as "<a/>" from the stripping
                        // step, so every non-empty result keeps the single root element.
                        if (oLI.IntegrationData.IndexOf("<integrationdata>") == -1)
                            oLI.IntegrationData = "<integrationdata>" + oLI.IntegrationData + "</integrationdata>";
                    }

                    // Runs after the repairs so repaired forms are tested too. A self-closing root
                    // found after the first character clears the data, and only this first test is
                    // case-insensitive. At position 0, the self-closing root clears the data only
                    // when it is the whole string. The third test catches an escaped root with no
                    // payload or closing tag.
                    if (oLI.IntegrationData.ToLower().IndexOf("<integrationdata />") > 0 || oLI.IntegrationData == "<integrationdata />" || oLI.IntegrationData == "<integrationdata>&lt;integrationdata&gt;")
                        oLI.IntegrationData = "";

                }

                // The list price needs a decimal or money column, because of the unboxing through
                // decimal.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ListPrice = (double)(decimal)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.OriginalDealerPrice = Convert.ToDouble(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.OriginalListPrice = Convert.ToDouble(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.OriginalManufacturerPrice = Convert.ToDouble(obj);


                // Always adds exactly twelve entries, one per consecutive column, with null stored
                // as an empty string. ExtraFields therefore always has twelve positions, each
                // matching one column in order. A null and a stored empty string cannot be told
                // apart afterwards.
                ArrayList EFColl = new ArrayList();
                // The twelve extra-field blocks are identical. Only their position decides which
                // slot they fill, so the first lands in index 0 and the last in index 11.
                p++;
                obj = myReader[p - 1];
                // ToString formats non-text column types with the current culture.
                EFColl.Add(obj != System.DBNull.Value ? obj.ToString() : string.Empty);
                p++;
                obj = myReader[p - 1];
                EFColl.Add(obj != System.DBNull.Value ? obj.ToString() : string.Empty);
                p++;
                obj = myReader[p - 1];
                EFColl.Add(obj != System.DBNull.Value ? obj.ToString() : string.Empty);
                p++;
                obj = myReader[p - 1];
                EFColl.Add(obj != System.DBNull.Value ? obj.ToString() : string.Empty);
                p++;
                obj = myReader[p - 1];
                EFColl.Add(obj != System.DBNull.Value ? obj.ToString() : string.Empty);
                p++;
                obj = myReader[p - 1];
                EFColl.Add(obj != System.DBNull.Value ? obj.ToString() : string.Empty);
                p++;
                obj = myReader[p - 1];
                EFColl.Add(obj != System.DBNull.Value ? obj.ToString() : string.Empty);
                p++;
                obj = myReader[p - 1];
                EFColl.Add(obj != System.DBNull.Value ? obj.ToString() : string.Empty);
                p++;
                obj = myReader[p - 1];
                EFColl.Add(obj != System.DBNull.Value ? obj.ToString() : string.Empty);
                p++;
                obj = myReader[p - 1];
                EFColl.Add(obj != System.DBNull.Value ? obj.ToString() : string.Empty);
                p++;
                obj = myReader[p - 1];
                EFColl.Add(obj != System.DBNull.Value ? obj.ToString() : string.Empty);
                p++;
                obj = myReader[p - 1];
                EFColl.Add(obj != System.DBNull.Value ? obj.ToString() : string.Empty);
                // The new array replaces any ExtraFields already on the line item, even when every
                // one of the twelve columns is null and all entries are empty strings.
                oLI.ExtraFields = (string[])EFColl.ToArray(typeof(string));

                // The category code is a separate column from the five category strings read
                // earlier.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CategoryCode = obj.ToString();

                // Each price from here to ManufacturerPrice unboxes to decimal first, so those
                // columns must be decimal or money. Beyond about fifteen significant digits,
                // precision is lost. For example, 1234567.891234567891 becomes roughly
                // 1234567.8912345679.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DealerPrice = (double)(decimal)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DealerExtendedPrice = (double)(decimal)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.TwoStepPrice = (double)(decimal)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.TwoStepExtendedPrice = (double)(decimal)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CustomerExtendedPrice = (double)(decimal)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CustomerPrice = (double)(decimal)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ManufacturerExtendedPrice = (double)(decimal)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ManufacturerPrice = (double)(decimal)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ManufacturerExtendedCost = Convert.ToDouble(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ManufacturerCost = Convert.ToDouble(obj);

                // The configurator ID needs a uniqueidentifier column, like the shipping IDs.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ConfiguratorID = (System.Guid)obj;

                p++;
                obj = myReader[p - 1];
                // Unboxing straight to the enum works only when the column's CLR type is the
                // enum's underlying type. Any other numeric type throws InvalidCastException.
                if (obj != System.DBNull.Value)
                    oLI.ConfiguratorType = (TormeVex.ConfiguratorTypes)obj;

                // Line item order, lead time and the purchasing and manufacturing statuses all
                // unbox as Int32. A smallint or bigint column would throw for any of them.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.LineItemOrder = (int)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.LeadTime = (int)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.PurchasingStatus = (int)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ManufacturingStatus = (int)obj;

                // The run of manufacturing, purchasing, shipping and invoicing dates below all use
                // Convert.ToDateTime. A null leaves each date at whatever value the line item
                // already held.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ExpectedReleaseToManufacturingDate = Convert.ToDateTime(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ReleasedToManufacturingDate = Convert.ToDateTime(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.StartByDate = Convert.ToDateTime(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ExpectedPurchaseDate = Convert.ToDateTime(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.PurchaseDate = Convert.ToDateTime(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ShipDate = Convert.ToDateTime(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DateInvoiced = Convert.ToDateTime(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DateShipped = Convert.ToDateTime(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.LastRevisionDate = Convert.ToDateTime(obj);

                // The assembly type goes through Convert.ToInt32, so any numeric column type
                // works. Values not defined in the enum are still stored.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.AssemblyType = (AssemblyTypes)Convert.ToInt32(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.IsPKGenerated = Convert.ToBoolean(obj);

                // The three override flags are consecutive boolean columns. A reorder among them
                // goes unnoticed.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.OverrideDealerPrice = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.OverrideDealerDiscount = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.OverrideCustomerPrice = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ZeroPrice = Convert.ToBoolean(obj);

                // The positive and negative DP values are both narrowed to float.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DPPositive = Convert.ToSingle(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DPNegative = Convert.ToSingle(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.RushOrder = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DealerMarkupPct = Convert.ToDouble(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DealerMarkupAmt = Convert.ToDouble(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.UnitDrawingHashCode = obj.ToString();

                // The hash check digit unboxes as Int32, unlike the hash code before it, which is
                // kept as text.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.UnitDrawingHashCheckDigit = (int)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CustomerListPrice = Convert.ToDouble(obj);

                p++;
                obj = myReader[p - 1];
                // Parses through text and rounds to float precision before widening to double, so
                // decimal places beyond about seven significant digits are lost.
                if (obj != System.DBNull.Value)
                    oLI.CustomerDiscountableAmount = (double)float.Parse(obj.ToString());

                // Deleted is loaded like any other flag. This method neither skips nor clears a
                // line that is marked deleted.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Deleted = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.TaskID = (int)obj;

                // float.Parse and ToString both use the current culture, so they match each other.
                // For example, 3.5 formats as "3,5" under a comma-decimal culture and parses back
                // to 3.5.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.JambDepth = float.Parse(obj.ToString());

                // The text form of the jamb depth is a separate column, and nothing here checks it
                // against the parsed value above.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.JambDepthText = obj.ToString();

                // Taxable, discountable, commissionable and pre-finished are four consecutive
                // boolean columns.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CustomerIsTaxable = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Discountable = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Commissionable = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.PreFinished = Convert.ToBoolean(obj);

                // Rough opening width and height use the same text round trip as the jamb depth,
                // and both are rounded to float precision.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.RoughOpeningWidth = float.Parse(obj.ToString());

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.RoughOpeningHeight = float.Parse(obj.ToString());

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.MaximumQty = float.Parse(obj.ToString());

                // Convert.ToInt32 on a text column parses it. Non-numeric text throws
                // FormatException and aborts the row.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CustomLineType = Convert.ToInt32(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.PartNumber = Convert.ToInt32(obj);

                // Any nonzero numeric value counts as true here, as with the other
                // Convert.ToBoolean reads.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CreatedByInternalUser = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DealerQuotePrice = Convert.ToDouble(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CustomerListPriceService = Convert.ToDouble(obj);

                // The four price lock flags below are consecutive boolean columns. Their order in
                // the procedure must match the order here.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DealerQuotePriceLocked = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CustomerListPriceLocked = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DealerPriceLocked = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CustomerPriceLocked = Convert.ToBoolean(obj);

                // The price factor is parsed from text and rounded to float. A stored 1.123456789
                // keeps only about seven significant digits.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.PriceAdjustmentFactor = float.Parse(obj.ToString());

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.IsManagedAccessory = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ManagedAccessoryCode = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.NeedsCustomColor = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                // Writes into the existing CustomColor object, so that member must already be set
                // whenever this column is non-null.
                if (obj != System.DBNull.Value)
                    oLI.CustomColor.LoadSerialization(TormeVex.Zip.UnZipData((byte[])obj));

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CustomColorType = obj.ToString();

                // PK notes are read as plain text, with no unzip step, unlike LINotes near the
                // start.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.PKNotes = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CanHaveServiceCharge = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.LineLevel = Convert.ToInt32(obj);

                // Project name, PO number and CPR number are consecutive strings. Any reordering
                // among them loads silently into the wrong fields.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ProjectName = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.PONumber = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CPRNumber = obj.ToString();

                // This is a direct DateTime cast again, so the column must be a datetime type.
                // ReasonCodeDate below has the same requirement.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CustomerDeliveryDate = (System.DateTime)obj;

                // Reason and responsibility codes accept any numeric column through
                // Convert.ToInt32, with fractional values rounded.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ReasonCode = Convert.ToInt32(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ResponsibilityCode = Convert.ToInt32(obj);

                // The four reference numbers are consecutive string columns and are kept as text,
                // not parsed.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.RefOrderNum = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.RefSpacerNum = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.RefItemNum = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.RefSequenceNum = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ReasonCodeDate = (System.DateTime)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ServiceCharge = Convert.ToDouble(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.LastModified = Convert.ToDateTime(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.GLCode = obj.ToString();

                p++;
                obj = myReader[p - 1];
                // Converts via text, so a numeric column round-trips through its string form in
                // the current culture.
                if (obj != System.DBNull.Value)
                    oLI.RestockPct = Convert.ToDouble(obj.ToString());

                // The source line item ID needs a uniqueidentifier column.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SourceLineItem = (System.Guid)obj;

                // DescriptionXML is plain text, while Description is unzipped from bytes. The two
                // come from different columns.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DescriptionXML = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.OSMCount = Convert.ToInt32(obj);

                // Installable comes from Convert.ToInt32, so values outside the enum's defined
                // members are kept without complaint.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Installable = (TormeVex.Quotation.Installable)Convert.ToInt32(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.OrderDate = Convert.ToDateTime(obj);

                // Paired with the flag that follows, which records whether the discount applies to
                // this overridden price.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.OverriddenDealerPrice = Convert.ToDouble(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ApplyDiscToOverriddenDealerPrice = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Backordered = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                // Same direct DateTime cast as above, so this column must be a datetime type.
                if (obj != System.DBNull.Value)
                    oLI.LastRepriceDate = (System.DateTime)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.InstallationCharge = Convert.ToDouble(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CustomTextField1 = obj.ToString();

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.IsScreen = Convert.ToBoolean(obj);

                // DelayedReleaseStatus uses the TormeVex enum, with the same unvalidated cast.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DelayedReleaseStatus = (TormeVex.DelayedReleaseStatus)Convert.ToInt32(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ManufacturerPricingLocked = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.OnceSpecialOrderApproved = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DealerIsTaxable = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.DealerTaxableLocked = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CustomerTaxableLocked = Convert.ToBoolean(obj);

                // PriceChangeType is held as a Guid, so its column must be uniqueidentifier.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.PriceChangeType = (System.Guid)obj;

                // The client SKU ID and version both unbox as Int32.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ClientSKUID = (int)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ClientSKUVersion = (int)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ManufacturingNotRequired = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.IsDoor = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.HasPKCustomSetupCharge = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.UseLinealFeet = Convert.ToBoolean(obj);

                // The PK generated line ID is kept as text, whatever the column type.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.PKGeneratedLineID = obj.ToString();

                p++;
                obj = myReader[p - 1];
                // A null here becomes Order rather than the enum's default value.
                oLI.UserContext = obj != System.DBNull.Value ? (UserContexts)Convert.ToInt32(obj) : UserContexts.Order;

                // The lock type goes through Convert.ToInt32 into the enum. A null leaves the
                // previous lock type in place, unlike UserContext just above.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.LockType = (LineItemLockType)Convert.ToInt32(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ProductCodeLocked = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.HiddenLine = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ProductTypeID = Convert.ToInt32(obj);


                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.IndependentCustomerPrice = Convert.ToBoolean(obj);

                // The manufacturing and shipping branch IDs both require uniqueidentifier columns.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ManufacturingBranchID = (Guid)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ShippingBranchID = (Guid)obj;

                // The four tax code IDs follow the same Tax1 to Tax4 order as the tax amounts read
                // earlier.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Tax1ClientsTaxCodeID = Convert.ToInt32(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Tax2ClientsTaxCodeID = Convert.ToInt32(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Tax3ClientsTaxCodeID = Convert.ToInt32(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.Tax4ClientsTaxCodeID = Convert.ToInt32(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.PrintSuppressFlag = Convert.ToBoolean(obj);

                // Unboxing straight to double needs a float column. A decimal column throws
                // InvalidCastException.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ContractAdjustedQuantity = (double)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.PKPreFinished = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                // Convert.ToByte throws OverflowException for values outside 0 to 255, and that
                // aborts the whole load through the outer catch.
                if (obj != System.DBNull.Value)
                    oLI.VendorIndependentCanceled = (TormeVex.Quotation.CanceledStatus)(int)Convert.ToByte(obj);

                p++;
                obj = myReader[p - 1];
                // A direct string cast needs a text column. Other text fields use ToString, which
                // accepts any type.
                if (obj != System.DBNull.Value)
                    oLI.PackageName = (string)obj;

                // PackageNumber uses the same string cast as PackageName, so it must also be a
                // text column.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.PackageNumber = (string)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SentToBackendSystem = Convert.ToBoolean(obj);

                // The BOM XML is compressed text, and the IntegrationData repairs are not applied
                // to it.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.BOMXML = Zip.UnZipData((byte[])obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.PricingComplete = Convert.ToBoolean(obj);

                // The backorder source is a Guid and needs a uniqueidentifier column.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.BackorderSource = (System.Guid)obj;

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.OriginalCustomerPrice = Convert.ToDouble(obj);

                // Frame height and width are narrowed to float with Convert.ToSingle.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.FrameHeight = Convert.ToSingle(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.FrameWidth = Convert.ToSingle(obj);

                // The two extended install warranty flags are separate columns, and nothing here
                // keeps them in step with each other.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.ExtendedInstallWarranty = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.PKExtendedInstallWarranty = Convert.ToBoolean(obj);


                p++;
                obj = myReader[p - 1];
                // Writes into TouchQuote, so that member must already be set whenever this column
                // is non-null.
                if (obj != System.DBNull.Value)
                    oLI.TouchQuote.CustomLineName = Convert.ToString(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.IsRemake = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.OriginalOrderNumber = Convert.ToString(obj);


                // The six special order category flags run in the order Glass, WoodType, Size,
                // Grilles, Accessory, Other. They are all booleans, so a swap goes unnoticed.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderGlass = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderWoodType = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderSize = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderGrilles = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderAccessory = Convert.ToBoolean(obj);

                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderOther = Convert.ToBoolean(obj);

                // Unlike LeadTime, which unboxes as Int32, this lead time uses Convert.ToInt32 and
                // accepts any numeric column.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderLeadTime = Convert.ToInt32(obj);


                // The customer pricing option is cast to its enum without validation.
                p++;
                obj = myReader[p - 1];
                if (obj != System.DBNull.Value)
                    oLI.CustomerPricingOption = (CustomerPricingOptions)Convert.ToInt32(obj);

                p++;
                // This is the last column read, so the procedure must return at least this many
                // columns. Reading past the end throws IndexOutOfRangeException. Extra trailing
                // columns are ignored without any error, so a new column added only to the
                // procedure loads nothing until a block is added here in the same position.
                obj = myReader[p - 1];
                // The internal notes are compressed like the other special order texts. Any
                // exception from UnZipData reaches the catch below and surfaces as the general
                // load error.
                if (obj != System.DBNull.Value)
                    oLI.SpecialOrderChangesInternalNotes = Zip.UnZipData((byte[])obj);
            }
            catch (Exception oErr)
            {
                // provides a more descriptie error message by trapping the exception before it gets back to the web form
                throw new Exception("There was an unexpected error loading a line item. Verify that RemoteDataAccess.dll and the line item loading stored procedure are up to date.", oErr);
            }
        }
        #endregion
    }
}
