/*
 * Runs a configurator update on one stock unit and turns any outcome into a PKConversionResult.
 * UpgradeStockUnit builds the configuration from the override path, clones the unit, runs the
 * update through SharedFunctions and attaches the new hash codes. It writes the unit back only
 * when saving is allowed, the run succeeded and a key field changed. A failed save or an exception
 * replaces the result.
 */
using System;
using ZALDETIA.ApplicationConfiguration;
using TormeVex.StockUnits;
using ZALDETIA.RemoteDataAccessSQL;
using ZALDETIA.StockUnitDataAccess;

namespace ZALDETIA.StockUnitManagement
{
    using RemoteDataAccessSQL = ZALDETIA.RemoteDataAccessSQL.RemoteDataAccessSQL;
    /// <summary>
    /// Functions that are shared among the Intellisku forms
    /// </summary>
    public class PublicSharedFunctions
    {
        public static PKConversionResult UpgradeStockUnit(StockUnit Unit, int PKVersion, bool skipPKUpdateSave, bool useDevelopmentPK, 
            RemoteDataAccessSQL RDA, SKURemoteDataAccessSQL SKURDA, string OverrideBrabeRenPath, bool BypassSKUUpdateWarnings)
        {
            // Removes the separator plus Configurators/PP/PP1 from the path to reach the
            // configuration root; on Windows, "C:\App\Configurators\PP\PP1" becomes "C:\App".
            // Every occurrence in the path is removed.
            var appConfig = new clsApplicationConfiguration(OverrideBrabeRenPath.Replace(System.IO.Path.DirectorySeparatorChar + System.IO.Path.Combine("Configurators", "PP", "PP1"), string.Empty));

            // make a copy to compare against to cut down on unnecessary writes to the database
            var origUnit = (StockUnit)Unit.Clone();
            var date = DateTime.Now;
            PKConversionResult result = null;
            string resultStr;
            try
            {
                // have to break this down a bit so it can be used elsewhere
                var actualResult = SharedFunctions.RunUpdatePK(Unit, false, false, useDevelopmentPK, PKVersion, date, null,
                    SKURDA, RDA, appConfig, OverrideBrabeRenPath, BypassSKUUpdateWarnings, false);
                result = actualResult.ConversionResult;
                result.UpdatedHashCodes = actualResult.HashCodes;
                // A save is tried only when it is not skipped, the run succeeded and the unit
                // differs from its clone. If the save returns false, this is reported as a locked
                // record and replaces the update's result, so its hash codes and message XML are
                // not returned.
                if (!skipPKUpdateSave && actualResult.Success && SavePKUpdates(Unit, origUnit) 
                    && !SharedFunctions.SavePKUpdates(actualResult, null, SKURDA, true, true, true, true))
                {
                    resultStr = "Updated unit could not be saved to the database, as the record was locked.";
                    result = new PKConversionResult { HardStop = true, ShortMessage = resultStr, ResultColor = PKConversionResult.RESULTCOLOR_HARDSTOP };
                }
            }
            catch (Exception ex)
            {
                // Any exception, including one thrown during the save, becomes a fatal result that
                // carries the message and stack trace.
                resultStr = "Exception encountered during update: " + ex.Message + Environment.NewLine + ex.StackTrace;
                result = new PKConversionResult { FatalError = true, ShortMessage = resultStr, ResultColor = PKConversionResult.RESULTCOLOR_FATALERROR };
            }

            return result;
        }

        // SKU-64: Don't save if the hash code is the same
        private static bool SavePKUpdates(StockUnit UpdatedStockUnit, StockUnit OriginalStockUnit)
        {
            // Returns true as soon as the hash code, its check digit, the token or the original
            // description differs from the clone; these four fields must be non-null on the
            // updated unit.
            if (!UpdatedStockUnit.UnitConfigHashCode.Equals(OriginalStockUnit.UnitConfigHashCode))
                return true;
            if (!UpdatedStockUnit.UnitConfigHashCodeCheckDigit.Equals(OriginalStockUnit.UnitConfigHashCodeCheckDigit))
                return true;
            if (!UpdatedStockUnit.Token.Equals(OriginalStockUnit.Token))
                return true;
            if (!UpdatedStockUnit.OriginalDescription.Equals(OriginalStockUnit.OriginalDescription))
                return true;

            return false;
        }
    }
}
