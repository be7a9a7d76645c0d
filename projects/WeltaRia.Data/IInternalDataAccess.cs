using System;
using System.Collections;
using WeltaRia.Data.Cache;
using TormeVex;
using WeltaRia;
using TormeVex.Quotation;
using TormeVex.ProductGroups;
using TormeVex.CentralizedProductFiltering;

namespace WeltaRia.Data
{
    /// <summary>
    /// Listing IDataAccess again adds no members, since IAppDataAccess already inherits it. Being
    /// internal, these members are only reachable inside this assembly.
    /// </summary>
    internal interface IInternalDataAccess : IAppDataAccess, IDataAccess
    {
        clsQuotation Quote
        {
            get;
        }

        /// <summary>
        /// Non-generic Hashtable, so keys and values are object and readers must cast.
        /// ClearPropertyBag on IAppDataAccess empties this same bag of name/value pairs.
        /// </summary>
        Hashtable PropertyBag
        {
            get;
        }

        bool RemoteMode
        {
            get;
        }

        bool NoPkDLLs
        {
            get;
        }

        /// <summary>
        /// Nullable, so callers must check HasValue before use; null means no local provider type
        /// is set.
        /// </summary>
        DataProviderType? LocalDataProviderType
        {
            get;
        }

        bool EnableTranslator
        {
            get;
        }

        Translator Translator
        {
            get;
        }

        FENMEROObjectCache Cache
        {
            get;
        }

        DataAccessCacheTimeToLiveSettings CacheSettings
        {
            get;
        }

        Guid ClientID
        {
            get;
        }


        /// <summary>
        /// Exposes the PK data methods, which GeneratePKCache expects to read from a populated
        /// PKDataCache.
        /// </summary>
        PKDataMethods PKDataMethod
        {
            get;
        }

        string BusinessSegmentCode
        {
            get;
        }

        /// <summary>
        /// Used to get to specific product objects stored in the Product Groups
        /// </summary>
        /// <returns>Object that stores all of the Product Groups in the database</returns>
        clsProductGroupsHelper ProductGroupHelper
        {
            get;
        }

        /// <summary>
        /// Type of object data that was filtered by the Sproc incase AllProductGroupTypes was asked for
        /// </summary>
        /// <returns>LinkedObjectsForProductGroupsFlags of what we asked to filter</returns>
        LinkedObjectsForProductGroupsFlags UsedProductGroupObjectFilterTypes
        {
            get;
        }

        /// <summary>
        /// Gets all Centralized Product Filter RuleSets
        /// </summary>
        /// <returns>A CentralizedProductFilterRuleSet list</returns>
        CentralizedProductFilterRuleSet CPFRs
        {
            get;
        }

        /// <summary>
        /// Typed view of the PK cache. Per GeneratePKCache, the empty cache is stored on the data
        /// access object first and filled afterwards, so this may be empty until then.
        /// </summary>
        PKDataCache PKDataCacheTyped
        {
            get;
        }
        /// <summary>
        /// The only settable member on this interface, so the library object can be swapped after
        /// construction.
        /// </summary>
        AVSALibrary LibraryObject { get; set; }

        /// <summary>
        /// Gets all the discounts available to the current session.
        /// </summary>
        /// <returns>The DiscountInfoList for all discounts available to the current session.</returns>
        DiscountInfoList AvailableDiscounts
        {
            // Same type as GetAvailableDiscounts on IAppDataAccess; both describe discounts for
            // the currently loaded brand or session.
            get;
        }

        /// <summary>
        /// Gets a list of all promotions available to this session.
        /// </summary>
        PromotionList AvailablePromotions
        {
            get;
        }

        /// <summary>
        /// Gets the list of all warranties available to the current session.
        /// </summary>
        WarrantyList WarrantiesAvailable
        {
            get;
        }

        /// <summary>
        /// Takes a window group ID rather than a windowset ID.
        /// </summary>
        DimensionList GetWindowGroupDimensions(int WGID);
    }
}
