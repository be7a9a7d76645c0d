/*
 * Builds an XML report of an inventory count and checks its part rows for tolerance, uncounted and
 * problem conditions, all on DataRow and DataTable data. GenerateReportXml writes the count header
 * and then one Part element per live part row, optionally filtered through IsPartAProblemPart,
 * which relies on RowExceedsTolerance. CheckToleranceForInventoryCountParts and
 * CheckUncountedParts scan the part table and write a summary flag back onto the count row.
 * MergePartList adds part rows that are missing by key, and GetIDFieldValueByNameFromDataTable
 * looks up an integer ID by a name column.
 */
using System;
using System.Text;
using System.Xml;
using System.Data;

namespace InventoryCountUI
{
    /// <summary>
    /// Holds no state; every method works only on the rows and tables passed in.
    /// </summary>
    public static class InventoryCountHelper
    {
        /// <summary>
        /// Returns the report as a string built in memory. The count row must hold non-null
        /// StartDate, EndDate, Closed and ExceedsTolerance values, since they are cast directly;
        /// dates use the current culture's short date format and booleans render as True or False.
        /// Each part column is written as an element even when null, leaving it empty, so every
        /// Part has the same set of child elements.
        /// </summary>
        public static string GenerateReportXml(DataRow drInventoryCount, DataTable dtParts, DataTable dtPartsTags, bool OnlyIncludeProblemParts)
        {
            StringBuilder sb = new StringBuilder();

            // The writer is flushed and closed at the end before the buffer is read, so that all
            // buffered output reaches the StringBuilder.
            XmlWriter xmlWriter = XmlWriter.Create(sb, TormeVex.XmlSettingHelper.GetSettings());
            xmlWriter.WriteStartElement("InventoryCountReport");

            xmlWriter.WriteStartElement("Name");
            xmlWriter.WriteString(drInventoryCount["Name"].ToString());
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("StartDate");
            xmlWriter.WriteString(((DateTime)drInventoryCount["StartDate"]).ToShortDateString());
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("EndDate");
            xmlWriter.WriteString(((DateTime)drInventoryCount["EndDate"]).ToShortDateString());
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("Closed");
            xmlWriter.WriteString(((bool)drInventoryCount["Closed"]).ToString());
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("ExceedsTolerance");
            xmlWriter.WriteString(((bool)drInventoryCount["ExceedsTolerance"]).ToString());
            xmlWriter.WriteEndElement();

            xmlWriter.WriteStartElement("Parts");
            // These flags are passed by reference into IsPartAProblemPart, which only ever sets
            // them to true, so they accumulate across all parts in the loop.
            bool skipCount = false;
            bool noCount = false;
            bool exceeds = false;
            foreach (DataRow drPart in dtParts.Rows)
            {
                // Rows marked Deleted throw when their fields are read, so they and Detached rows
                // are skipped before any column access.
                if (drPart.RowState == DataRowState.Deleted || drPart.RowState == DataRowState.Detached)
                {
                    continue;
                }
                // When the filter is off, the short-circuit means IsPartAProblemPart is never
                // called, so no problem checks or flag updates happen.
                if (OnlyIncludeProblemParts == false ||
                    (OnlyIncludeProblemParts && IsPartAProblemPart(drPart, ref skipCount, ref noCount, ref exceeds)))
                {
                    xmlWriter.WriteStartElement("Part");
                    xmlWriter.WriteStartElement("PartCode");
                    xmlWriter.WriteString(drPart["PartCode"].ToString());
                    xmlWriter.WriteEndElement();

                    xmlWriter.WriteStartElement("Description");
                    xmlWriter.WriteString(drPart["Description"].ToString());
                    xmlWriter.WriteEndElement();

                    xmlWriter.WriteStartElement("UnitDrawing");
                    xmlWriter.WriteString(drPart["UnitDrawing"].ToString());
                    xmlWriter.WriteEndElement();

                    xmlWriter.WriteStartElement("BranchName");
                    xmlWriter.WriteString(drPart["BranchName"].ToString());
                    xmlWriter.WriteEndElement();

                    // A part's own tolerance wins; when it is null the count-level
                    // CountMinTolerance is used, and if both are null the element is left empty.
                    // RowExceedsTolerance applies the same fallback but treats both-null as zero.
                    xmlWriter.WriteStartElement("MinTolerance");
                    if (drPart["MinTolerance"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(drPart["MinTolerance"].ToString());
                    }
                    else
                    {
                        if (drPart["CountMinTolerance"] != DBNull.Value)
                        {
                            xmlWriter.WriteString(drPart["CountMinTolerance"].ToString());
                        }
                    }
                    xmlWriter.WriteEndElement();

                    // Same part-then-count fallback as MinTolerance, using the maximum columns.
                    xmlWriter.WriteStartElement("MaxTolerance");
                    if (drPart["MaxTolerance"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(drPart["MaxTolerance"].ToString());
                    }
                    else
                    {
                        if (drPart["CountMaxTolerance"] != DBNull.Value)
                        {
                            xmlWriter.WriteString(drPart["CountMaxTolerance"].ToString());
                        }
                    }
                    xmlWriter.WriteEndElement();

                    xmlWriter.WriteStartElement("ActualTolerance");
                    if (drPart["ActualTolerance"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(drPart["ActualTolerance"].ToString());
                    }
                    xmlWriter.WriteEndElement();


                    xmlWriter.WriteStartElement("PartCount");
                    if (drPart["PartCount"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(drPart["PartCount"].ToString());
                    }
                    xmlWriter.WriteEndElement();

                    xmlWriter.WriteStartElement("Notes");
                    if (drPart["Notes"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(drPart["Notes"].ToString());
                    }
                    xmlWriter.WriteEndElement();


                    xmlWriter.WriteStartElement("SkipCount");
                    if (drPart["SkipCount"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(((bool)drPart["SkipCount"]).ToString());
                    }
                    xmlWriter.WriteEndElement();


                    xmlWriter.WriteStartElement("OnHandQuantity");
                    if (drPart["OnHandQuantity"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(drPart["OnHandQuantity"].ToString());
                    }
                    xmlWriter.WriteEndElement();


                    xmlWriter.WriteStartElement("IncludeWIPQuantity");
                    if (drPart["IncludeWIPQuantity"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(((bool)drPart["IncludeWIPQuantity"]).ToString());
                    }
                    xmlWriter.WriteEndElement();


                    // These two elements are named Current... but read the ILOnHandQuantity and
                    // ILWIPQuantity columns, so element and column names differ.
                    xmlWriter.WriteStartElement("CurrentOnHandQuantity");
                    if (drPart["ILOnHandQuantity"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(drPart["ILOnHandQuantity"].ToString());
                    }
                    xmlWriter.WriteEndElement();


                    xmlWriter.WriteStartElement("CurrentWIPQuantity");
                    if (drPart["ILWIPQuantity"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(drPart["ILWIPQuantity"].ToString());
                    }
                    xmlWriter.WriteEndElement();


                    xmlWriter.WriteStartElement("InventoryCountVarianceReason");
                    if (drPart["InventoryCountVarianceReason"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(drPart["InventoryCountVarianceReason"].ToString());
                    }
                    xmlWriter.WriteEndElement();


                    // The Tags element is always written, but it gets child Tag elements only when
                    // UsesTags is non-null and true.
                    xmlWriter.WriteStartElement("Tags");
                    object eUsesTags = drPart["UsesTags"];
                    if (eUsesTags != DBNull.Value && Convert.ToBoolean(eUsesTags))
                    {
                        int PartID = Convert.ToInt32(drPart["InventoryCountPartID"]);
                        // Tags are matched by InventoryCountPartID with a full scan of the tag
                        // table for every written part, so cost grows with parts times tags; each
                        // tag row needs a non-null InventoryCountPartID for Convert.ToInt32.
                        foreach (DataRow PartTag in dtPartsTags.Rows)
                        {
                            if (Convert.ToInt32(PartTag["InventoryCountPartID"]) == PartID)
                            {
                                xmlWriter.WriteStartElement("Tag");

                                xmlWriter.WriteStartElement("TagCount");

                                // A null TagCount is written as 0 rather than left empty, unlike
                                // the other tag fields; the same variable then holds TagNumber and
                                // TagNotes in turn.
                                object TagCount = PartTag["TagCount"];
                                xmlWriter.WriteString(((TagCount != DBNull.Value) ? Convert.ToDecimal(TagCount) : 0).ToString());

                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("TagNumber");
                                TagCount = PartTag["TagNumber"];
                                if (TagCount != DBNull.Value)
                                {
                                    xmlWriter.WriteString(TagCount.ToString());
                                }
                                xmlWriter.WriteEndElement();

                                xmlWriter.WriteStartElement("TagNotes");
                                TagCount = PartTag["TagNotes"];
                                if (TagCount != DBNull.Value)
                                {
                                    xmlWriter.WriteString(TagCount.ToString());
                                }
                                xmlWriter.WriteEndElement();



                                xmlWriter.WriteEndElement();
                            }
                        }
                    }
                    xmlWriter.WriteEndElement();

                    xmlWriter.WriteStartElement("StockUOM");
                    if (drPart["StockUOM"] != DBNull.Value)
                    {
                        xmlWriter.WriteString(drPart["StockUOM"].ToString());
                    }
                    xmlWriter.WriteEndElement();


                    xmlWriter.WriteEndElement();
                }
            }
            // Closes Parts; the next end element closes the InventoryCountReport root.
            xmlWriter.WriteEndElement();



            xmlWriter.WriteEndElement();

            xmlWriter.Flush();
            xmlWriter.Close();
            return sb.ToString();
        }


        /// <summary>
        /// Decides whether a part belongs in a problem-only report and reports which kinds of
        /// problem it has through the ref flags, which are only set to true and never cleared, so
        /// callers must reset them. A part with a positive InventoryCountVarianceReasonID is never
        /// a problem. Otherwise SkipCount true gives a skip-count problem, exceeding tolerance with
        /// a null or zero PartCount gives a no-count problem, and exceeding tolerance while
        /// counting all sub-locations gives an exceeds-tolerance problem. Example: ActualTolerance
        /// -5, MinTolerance 3, PartCount 0, CountAllSubLocations false sets only NoCountProblem and
        /// returns true.
        /// </summary>
        public static bool IsPartAProblemPart(DataRow oPartRow, ref bool SkipCountProblem, ref bool NoCountProblem, ref bool ExceedsToleranceProblem)
        {
            bool IsPartAProblemPart = false;
            object oCountAllSubLocations = oPartRow["CountAllSubLocations"];
            // A missing or null CountAllSubLocations counts as true, so only an explicit false
            // suppresses the exceeds-tolerance problem.
            bool CountAllSubLocations = oCountAllSubLocations == null || oCountAllSubLocations == DBNull.Value || Convert.ToBoolean(oCountAllSubLocations);

            // The ID column is unboxed directly to int, so it must hold Int32 values; zero or
            // negative is treated like null.
            if (oPartRow["InventoryCountVarianceReasonID"] == DBNull.Value || (int)oPartRow["InventoryCountVarianceReasonID"] <= 0)
            {
                if (oPartRow["SkipCount"] != DBNull.Value && (bool)oPartRow["SkipCount"])
                {
                    IsPartAProblemPart = true;
                    SkipCountProblem = true;
                }
                if (RowExceedsTolerance(oPartRow))
                {
                    // PartCount must be a decimal column for this cast.
                    if (oPartRow["PartCount"] == DBNull.Value || (decimal)oPartRow["PartCount"] == 0)
                    {
                        IsPartAProblemPart = true;
                        NoCountProblem = true;
                    }
                }

                if (CountAllSubLocations && RowExceedsTolerance(oPartRow))
                {
                    IsPartAProblemPart = true;
                    ExceedsToleranceProblem = true;
                }
            }

            return IsPartAProblemPart;
        }

        /// <summary>
        /// Writes true to the count row's ExceedsTolerance column if any part row exceeds
        /// tolerance, stopping at the first one; a null table writes false. Deleted and Detached
        /// rows are passed through, but RowExceedsTolerance returns false for them.
        /// </summary>
        public static void CheckToleranceForInventoryCountParts(DataRow oInventoryCountRow, DataTable Parts)
        {
            bool ExceedsTolerance = false;
            if (Parts != null)
            {
                foreach (DataRow oPartRow in Parts.Rows)
                {
                    if (RowExceedsTolerance(oPartRow))
                    {
                        ExceedsTolerance = true;
                        break;
                    }

                }
            }
            oInventoryCountRow["ExceedsTolerance"] = ExceedsTolerance;
        }


        /// <summary>
        /// Writes true to HasUncountedParts when some live part has a positive OnHandQuantity but a
        /// null or zero PartCount; parts with zero or negative on-hand never count. OnHandQuantity
        /// is unboxed as double, so it must be a non-null double column, while PartCount is read as
        /// decimal. Example: on-hand 12 with PartCount null sets the flag; on-hand 0 with PartCount
        /// null does not.
        /// </summary>
        public static void CheckUncountedParts(DataRow oInventoryCountRow, DataTable Parts)
        {

            bool HasUncountedParts = false;
            if (Parts != null)
            {
                foreach (DataRow oPartRow in Parts.Rows)
                {
                    if (oPartRow.RowState != DataRowState.Deleted && oPartRow.RowState != DataRowState.Detached)
                    {
                        if (((double)oPartRow["OnHandQuantity"]) > 0)
                        {
                            if (oPartRow["PartCount"] == DBNull.Value || (decimal)oPartRow["PartCount"] == 0)
                            {
                                HasUncountedParts = true;
                                break;
                            }
                        }
                    }
                }
            }
            oInventoryCountRow["HasUncountedParts"] = HasUncountedParts;
        }


        /// <summary>
        /// Returns whether the part's actual variance lies outside its allowed band: a negative
        /// ActualTolerance is compared by magnitude against the minimum tolerance, a positive one
        /// against the maximum, and zero never exceeds. Missing values default to 0, and the limits
        /// fall back to the count-level columns as in the report. Example: actual -4 with min 5
        /// stays within (4 &gt; 5 is false); actual 6 with max 5 exceeds; with both limits null any
        /// nonzero actual exceeds. Deleted and Detached rows return false.
        /// </summary>
        public static bool RowExceedsTolerance(DataRow oPartRow)
        {
            bool ExceedsTolerance = false;
            if (oPartRow.RowState != DataRowState.Deleted && oPartRow.RowState != DataRowState.Detached)
            {
                decimal cActualTolerance = 0;
                decimal cMinTolerance = 0;
                decimal cMaxTolerance = 0;

                // All tolerance columns must be decimal, since they are unboxed directly.
                if (oPartRow["ActualTolerance"] != DBNull.Value)
                {
                    cActualTolerance = (decimal)oPartRow["ActualTolerance"];
                }

                if (oPartRow["MinTolerance"] != DBNull.Value)
                {
                    cMinTolerance = (decimal)oPartRow["MinTolerance"];
                }
                else
                {
                    if (oPartRow["CountMinTolerance"] != DBNull.Value)
                    {
                        cMinTolerance = (decimal)oPartRow["CountMinTolerance"];
                    }
                }
                if (oPartRow["MaxTolerance"] != DBNull.Value)
                {
                    cMaxTolerance = (decimal)oPartRow["MaxTolerance"];
                }
                else
                {
                    if (oPartRow["CountMaxTolerance"] != DBNull.Value)
                    {
                        cMaxTolerance = (decimal)oPartRow["CountMaxTolerance"];
                    }
                }

                if (cActualTolerance < 0)
                {
                    if (Math.Abs(cActualTolerance) > cMinTolerance)
                    {
                        ExceedsTolerance = true;
                    }
                }
                else if (cActualTolerance > 0)
                {
                    if (cActualTolerance > cMaxTolerance)
                    {
                        ExceedsTolerance = true;
                    }
                }
            }

            return ExceedsTolerance;
        }

        /// <summary>
        /// Appends each row of dtPartsToMerge whose ItemMasterID and BranchID pair is not already
        /// present among the live rows of dtPartsExisting. Because imported rows join
        /// dtPartsExisting at once, a key repeated inside dtPartsToMerge is added only once.
        /// ImportRow copies the row into the existing table, keeping its values and row state. Both
        /// ID columns must hold non-null Int32 values, and each merged row scans every existing
        /// row.
        /// </summary>
        public static void MergePartList(DataTable dtPartsExisting, DataTable dtPartsToMerge)
        {
            if (dtPartsExisting == null)
            {
                dtPartsExisting = dtPartsToMerge;
                return;
            }

            foreach (DataRow drMerge in dtPartsToMerge.Rows)
            {

                bool IsNewPartToAdd = true;
                foreach (DataRow drExisting in dtPartsExisting.Rows)
                {
                    if (drExisting.RowState != DataRowState.Deleted && drExisting.RowState != DataRowState.Detached)
                    {
                        if ((int)drExisting["ItemMasterID"] == (int)drMerge["ItemMasterID"] && (int)drExisting["BranchID"] == (int)drMerge["BranchID"])
                        {
                            IsNewPartToAdd = false;
                            break;
                        }
                    }
                }

                if (IsNewPartToAdd)
                {
                    dtPartsExisting.ImportRow(drMerge);
                }
            }
        }


        /// <summary>
        /// Returns the integer in column colID of the first row whose colName value matches
        /// valueToMatch by ordinal, case-insensitive comparison, or -1 when an argument is blank,
        /// the table is null or empty, or nothing matches. Example: looking up "west" against a
        /// Name value of "West" returns that row's ID. A null colName value converts to an empty
        /// string and so never matches a non-blank value.
        /// </summary>
        public static int GetIDFieldValueByNameFromDataTable(DataTable trgtDataTable, string colID, string colName, string valueToMatch)
        {
            if (String.IsNullOrWhiteSpace(valueToMatch) ||
                String.IsNullOrWhiteSpace(colID) ||
                String.IsNullOrWhiteSpace(colName))
            {
                return -1;
            }

            if (trgtDataTable == null || trgtDataTable.Rows.Count == 0) { return -1; }

            foreach (DataRow oRow in trgtDataTable.Rows)
            {
                if (oRow[colName].ToString().Equals(valueToMatch, StringComparison.OrdinalIgnoreCase))
                {
                    return Convert.ToInt32(oRow[colID]);
                }
            }
            return -1;
        }

    }
}
