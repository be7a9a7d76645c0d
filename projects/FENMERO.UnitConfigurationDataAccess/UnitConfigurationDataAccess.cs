/*
 * Offers two IUnitConfigurationDataAccess implementations. The no-op one reports no location and
 * returns an empty string or null, with NeedFixUnitConfig false. The local one looks for a file
 * named after the line item master ID in a UnitConfigurations folder under Save, next to the
 * configured database location. It hands the file to UnitConfigurationHelper, asking for native
 * bytes or XML. The public methods all route through one private method that returns object, and
 * each caller casts the result to the type it requested.
 */
using System;
using System.IO;
using ZALDETIA.ApplicationConfiguration;
using TormeVex;
using TormeVex.Hashing;
using TormeVex.Quotation;

namespace FENMERO.UnitConfigurationDataAccess
{
    public class NoOpUnitConfigurationDataAccess : IUnitConfigurationDataAccess
    {
        public string DatabaseLocation
        {
            get { return string.Empty; }
        }

        public bool EnablePOFunctionality => false;

        #region Methods

        public string UnitConfiguration(clsLineItemMaster LineItemMaster)
        {
            return string.Empty;
        }

        public byte[] UnitConfigurationNative(clsLineItemMaster LineItemMaster, bool FixUnitConfigIfAppropriate, out bool NeedFixUnitConfig)
        {
            NeedFixUnitConfig = false;
            return null;
        }

        #endregion

        public byte[] UnitConfigurationNative(clsLineItemMaster LineItemMaster, bool FixUnitConfigIfAppropriate, out bool NeedFixUnitConfig, bool LoadForCanceledLines)
        {
            NeedFixUnitConfig = false;
            return null;
        }
    }


    public class LocalUnitConfigurationDataAccess : IUnitConfigurationDataAccess
    {
        #region Private Properties
        private LocalUnitConfigurationDataAccessConfiguration _configuration;
        private const string sUnitConfigDirectory = "UnitConfigurations";

        #endregion
        #region Public Properties

        public string DatabaseLocation
        {
            get { return _configuration.DatabaseLocation; }
        }
        public bool EnablePOFunctionality
        {
            get
            {
                return _configuration.EnablePOFunctionality;
            }
        }
        #endregion

        #region Constructor(s)

        public LocalUnitConfigurationDataAccess(LocalUnitConfigurationDataAccessConfiguration configuration)
        {
            _configuration = configuration;
        }
        #endregion

        #region Methods
        #region Internal Methods

        public byte[] UnitConfigurationNative(clsLineItemMaster LineItemMaster, bool FixUnitConfigIfAppropriate, out bool NeedFixUnitConfig)
        {
            return (byte[])ObtainUnitConfiguration(LineItemMaster, true, FixUnitConfigIfAppropriate, out NeedFixUnitConfig, false);
        }

        public byte[] UnitConfigurationNative(clsLineItemMaster LineItemMaster, bool FixUnitConfigIfAppropriate, out bool NeedFixUnitConfig, bool LoadForCanceledLines)
        {
            return (byte[])ObtainUnitConfiguration(LineItemMaster, true, FixUnitConfigIfAppropriate, out NeedFixUnitConfig, LoadForCanceledLines);
        }

        public string UnitConfiguration(clsLineItemMaster LineItemMaster)
        {
            bool NeedFixUnitConfig;
            // XML requests always ask for the configuration to be fixed, so NeedFixUnitConfig
            // comes back false and is discarded.
            return (string)ObtainUnitConfiguration(LineItemMaster, false, true, out NeedFixUnitConfig, false);
        }

        #endregion

        #region Private methods

        /// <summary>
        /// Returns byte[] when AsZipped is true and string otherwise. When the location is empty or
        /// the folder is missing, the result is an empty string or null and NeedFixUnitConfig stays
        /// false.
        /// </summary>
        private object ObtainUnitConfiguration(clsLineItemMaster LineItemMaster, bool AsZipped, bool FixUnitConfigIfAppropriate, out bool NeedFixUnitConfig, bool LoadForCanceledLines)
        {
            string UnitConfigurationXML = string.Empty;
            byte[] UnitConfigurationNative = null;
            NeedFixUnitConfig = false;
            string sDir;

            if (!string.IsNullOrEmpty(_configuration.DatabaseLocation))
            {
                // The location is lowercased and every separator becomes a backslash, so the path
                // can be built uniformly before being converted back.
                string sSelectedDbLocation = _configuration.DatabaseLocation.ToLower().Replace(Path.DirectorySeparatorChar, '\\');
                sDir = (sSelectedDbLocation.Contains("\\") ? sSelectedDbLocation.Substring(0, sSelectedDbLocation.LastIndexOf("\\")) : sSelectedDbLocation) + "\\Save\\";
                sDir += sUnitConfigDirectory + "\\";
                sDir = sDir.Replace('\\', Path.DirectorySeparatorChar);

                if (Directory.Exists(sDir))
                {
                    // The file name is the bare ID string with no extension. A missing file inside
                    // an existing folder is handled by the helper, which returns empty outputs.
                    UnitConfigurationHelper.LoadUnitConfigurationFromFile(sDir + LineItemMaster.LineItemMasterID.ToString(), LineItemMaster, (AsZipped ? DesiredUnitConfigurationFormat.Native : DesiredUnitConfigurationFormat.XML), out UnitConfigurationXML, out UnitConfigurationNative, FixUnitConfigIfAppropriate, out NeedFixUnitConfig, this.EnablePOFunctionality, LoadForCanceledLines);
                }
            }

            if (AsZipped)
            {
                return UnitConfigurationNative;

            }
            return UnitConfigurationXML;

        }
        #endregion

        #endregion
    }

}
