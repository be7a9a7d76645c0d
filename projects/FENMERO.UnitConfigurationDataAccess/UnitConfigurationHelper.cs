/*
 * Turns stored unit configuration bytes into compressed native bytes or XML text, optionally
 * repairing the XML against the line items first. The file loader reads the whole file and
 * forwards it to the binary-data loader. The shorter overloads fill in false for the PO and
 * canceled-line flags. The binary loader first decides whether the input bytes can stand as native
 * output, and then converts between formats so the requested one is filled.
 */
using System;
using System.IO;
using Common = TormeVex.Hashing;
using TormeVex;
using TormeVex.Quotation;
using System.Collections;

namespace FENMERO.UnitConfigurationDataAccess
{
    public class UnitConfigurationHelper
    {
        #region Private Constants
        const string cPassword = "<zip-password>";
        #endregion

        #region Public Methods

        public static void LoadUnitConfigurationFromFile(string FilePath, clsLineItemMaster LineItemMaster, DesiredUnitConfigurationFormat DesiredOutputFormat, out string UnitConfigurationXML, out byte[] UnitConfigurationNative, bool FixUnitConfigIfAppropriate, out bool NeedFixUnitConfig)
        {
            LoadUnitConfigurationFromFile(FilePath, LineItemMaster, DesiredOutputFormat, out UnitConfigurationXML, out UnitConfigurationNative, FixUnitConfigIfAppropriate, out NeedFixUnitConfig, false);
        }

        public static void LoadUnitConfigurationFromFile(string FilePath, clsLineItemMaster LineItemMaster, DesiredUnitConfigurationFormat DesiredOutputFormat, out string UnitConfigurationXML, out byte[] UnitConfigurationNative, bool FixUnitConfigIfAppropriate, out bool NeedFixUnitConfig, bool bEnablePOFunctionality)
        {
            LoadUnitConfigurationFromFile(FilePath, LineItemMaster, DesiredOutputFormat, out UnitConfigurationXML, out UnitConfigurationNative, FixUnitConfigIfAppropriate, out NeedFixUnitConfig, bEnablePOFunctionality, false);
        }

        public static void LoadUnitConfigurationFromFile(string FilePath, clsLineItemMaster LineItemMaster, DesiredUnitConfigurationFormat DesiredOutputFormat, out string UnitConfigurationXML, out byte[] UnitConfigurationNative, bool FixUnitConfigIfAppropriate, out bool NeedFixUnitConfig, bool bEnablePOFunctionality, bool LoadForCanceledLines)
        {
            UnitConfigurationXML = string.Empty;
            UnitConfigurationNative = null;
            NeedFixUnitConfig = false;

            if(File.Exists(FilePath))
            {
                LoadUnitConfigurationFromBinaryData(File.ReadAllBytes(FilePath), LineItemMaster, null, DesiredOutputFormat, FixUnitConfigIfAppropriate, out UnitConfigurationXML,out UnitConfigurationNative, bEnablePOFunctionality, LoadForCanceledLines);
                // NeedFixUnitConfig is true only when the caller declined the fix and something
                // was loaded. The caller can then run the fix later.
                NeedFixUnitConfig = !FixUnitConfigIfAppropriate && ((UnitConfigurationNative != null && UnitConfigurationNative.Length > 0) || !string.IsNullOrEmpty(UnitConfigurationXML));
            }
        }

        public static void LoadUnitConfigurationFromBinaryData(byte[] InputData, clsLineItemMaster LineItemMaster, LineItemIDList oLIDList, DesiredUnitConfigurationFormat DesiredOutputFormat,  bool FixXML, out string UnitConfigurationXML, out byte[] UnitConfigurationNative)
        {
            LoadUnitConfigurationFromBinaryData(InputData, LineItemMaster, oLIDList, DesiredOutputFormat, FixXML, out UnitConfigurationXML, out UnitConfigurationNative, false);
        }

        public static void LoadUnitConfigurationFromBinaryData(byte[] InputData, clsLineItemMaster LineItemMaster, LineItemIDList oLIDList, DesiredUnitConfigurationFormat DesiredOutputFormat, bool FixXML, out string UnitConfigurationXML, out byte[] UnitConfigurationNative, bool bEnablePOFunctionality)
        {
            LoadUnitConfigurationFromBinaryData(InputData, LineItemMaster, oLIDList, DesiredOutputFormat, FixXML, out UnitConfigurationXML, out UnitConfigurationNative, bEnablePOFunctionality, false);
        }

        /// <summary>
        /// Outputs default to null native bytes and an empty XML string, and they stay that way for
        /// null or empty input. LineItemMaster must be non-null, because its line item count is
        /// read even when oLIDList is given.
        /// </summary>
        public static void LoadUnitConfigurationFromBinaryData(byte[] InputData, clsLineItemMaster LineItemMaster, LineItemIDList oLIDList, DesiredUnitConfigurationFormat DesiredOutputFormat, bool FixXML, out string UnitConfigurationXML, out byte[] UnitConfigurationNative, bool bEnablePOFunctionality, bool LoadForCanceledLines)
        {
            UnitConfigurationNative = null;
            UnitConfigurationXML = string.Empty;

            if (InputData != null && InputData.Length > 0)
            {
                string sMessage = string.Empty;

                // Repair runs only when line items exist to check against, either in the master or
                // in the supplied ID list. Without any, the input passes through as native bytes.
                if (LineItemMaster.LineItemCount() > 0 || (oLIDList != null && ((ArrayList)oLIDList).Count > 0))
                {
                    if (FixXML)
                    {
                        // The stored bytes are unzipped with the class password to get the XML to
                        // repair.
                        string sTemp = TormeVex.Zip.UnZipData(InputData, UnitConfigurationHelper.cPassword);
                        bool bNeedFix = false;
                        // A supplied ID list takes precedence, and that overload ignores the PO
                        // and canceled-line flags.
                        if (oLIDList != null)
                        {
                             UnitConfigurationXML = Common.UnitConfigHash.FixUnitConfig(oLIDList, sTemp, ref sMessage, ref bNeedFix);
                        }
                        else
                        {
                            UnitConfigurationXML = Common.UnitConfigHash.FixUnitConfig(LineItemMaster, sTemp, ref sMessage, ref bNeedFix, bEnablePOFunctionality, LoadForCanceledLines);

                        }

                        // Repair messages are copied onto the line item master; an empty message
                        // leaves its existing error text untouched.
                        if (!string.IsNullOrEmpty(sMessage))
                        {
                            LineItemMaster.LineItemControlErrorMessage = sMessage;
                        }
                        // The original bytes are reused as native only when no repair was needed.
                        // After a repair, native stays null, so a native request re-zips the
                        // repaired XML.
                        if (!bNeedFix && !string.IsNullOrEmpty(UnitConfigurationXML))
                        {
                            UnitConfigurationNative = InputData;
                        }
                    }
                    else
                    {
                        UnitConfigurationNative = InputData;
                    }
                }
                else
                {
                    UnitConfigurationNative = InputData;
                }

                // Convert Native and XML
                if (DesiredOutputFormat == DesiredUnitConfigurationFormat.Native)
                {
                    if ((UnitConfigurationNative == null || UnitConfigurationNative.Length == 0) && !string.IsNullOrEmpty(UnitConfigurationXML))
                    {
                        UnitConfigurationNative = TormeVex.Zip.ZipData(UnitConfigurationXML);
                    }
                }
                else if (DesiredOutputFormat == DesiredUnitConfigurationFormat.XML)
                {
                    if (string.IsNullOrEmpty(UnitConfigurationXML) && (UnitConfigurationNative != null && UnitConfigurationNative.Length > 0))
                    {
                        UnitConfigurationXML = TormeVex.Zip.UnZipData(UnitConfigurationNative);
                    }
                }
            }
        }
        #endregion
    }
}
