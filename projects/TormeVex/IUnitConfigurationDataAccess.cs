using TormeVex.Quotation;
namespace TormeVex
{
    /// <summary>
    /// Data access for unit configuration data from the pack table, used for line items.
    /// </summary>
    public interface IUnitConfigurationDataAccess
    {
        /// <summary>
        /// Gets the url location of the pack table dll and related unitconfig files.
        /// </summary>
        /// <value>The database location.</value>
        string DatabaseLocation
        {
            get;
        }
        /// <summary>
        /// Gets a value indicating whether [enable PO functionality].
        /// </summary>
        /// <value>
        /// <c>true</c> if [enable PO functionality]; otherwise, <c>false</c>.
        /// </value>
        bool EnablePOFunctionality { get;}

        /// <summary>
        /// Returns the native bytes and reports through NeedFixUnitConfig whether the configuration
        /// needs fixing; FixUnitConfigIfAppropriate asks for that fix to be applied where it
        /// applies.
        /// </summary>
        byte[] UnitConfigurationNative(clsLineItemMaster LineItemMaster, 
                                       bool FixUnitConfigIfAppropriate, 
                                       out bool NeedFixUnitConfig);

        /// <summary>
        /// Same as the overload above, but LoadForCanceledLines controls whether canceled lines are
        /// loaded.
        /// </summary>
        byte[] UnitConfigurationNative(clsLineItemMaster LineItemMaster, 
                                       bool FixUnitConfigIfAppropriate, 
                                       out bool NeedFixUnitConfig,
                                       bool LoadForCanceledLines);

        /// <summary>
        /// String form of the unit configuration for the line item.
        /// </summary>
        string UnitConfiguration(clsLineItemMaster LineItemMaster);
    }
}
