/*
 * Wraps another remote SQL data-access object so that every call passes through a logging scope
 * before reaching it. Each override here builds a LogMethod from the wrapped object's MachineID,
 * UserID and ConnectionString plus the method's name. It then forwards its arguments unchanged to
 * the same-named method on m_oRemoteDataAccessSQL and returns that result, or simply returns for
 * void members. The using statement disposes the LogMethod when the forwarded call finishes,
 * whether it returns normally or throws. No state is kept between calls apart from the shared
 * wrapped instance, so the members can be called in any order the wrapped object allows.
 */
using System;

namespace ZALDETIA.RemoteDataAccessSQL
{
    partial class RemoteDataAccessSQLLogging : IDataAccess.ARemoteDataAccessSQL
    {
        /// <summary>
        /// Every member of this class has the same shape, so a new override should copy it exactly:
        /// create the LogMethod, call the wrapped member with the same arguments, and let the using
        /// block end the scope.
        /// </summary>
        public override Guid GetVendorID(Guid POID, string schedulerDataBaseLocation)
        {
            // The three identity values are read from the wrapped object when each call starts,
            // not cached here, so changes made to them on that object show up in the next call's
            // LogMethod. Worked trace: GetVendorID(id, path) builds LogMethod(machine, user, conn,
            // "GetVendorID"), calls the wrapped GetVendorID(id, path), gets a Guid back, disposes
            // the LogMethod, then returns that Guid.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetVendorID")) { return m_oRemoteDataAccessSQL.GetVendorID(POID,schedulerDataBaseLocation); }
        }
        public override CommonLibrary.DealerVendor.DealerVendorDefinitionList GetVendorList()
        {
            // With no arguments, the method-name string is the only thing that tells this call
            // apart in the LogMethod.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetVendorList")) { return m_oRemoteDataAccessSQL.GetVendorList(); }
        }
        public override Guid GetVersionID(int pkVersion, CommonLibrary.ConfiguratorTypes configuratorType)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetVersionID")) { return m_oRemoteDataAccessSQL.GetVersionID(pkVersion,configuratorType); }
        }
        public override CommonLibrary.ConfiguratorStruct GetVersionInfo(Guid VersionID, CommonLibrary.ConfiguratorClasses ClassToLoad)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetVersionInfo")) { return m_oRemoteDataAccessSQL.GetVersionInfo(VersionID, ClassToLoad); }
        }
        /// <summary>
        /// Both GetVersionsByBrand overloads pass the same name string, so the LogMethod cannot
        /// tell which overload ran or whether the archived-and-purged flag was given.
        /// </summary>
        public override System.Collections.Generic.List<int> GetVersionsByBrand(int BrandID, CommonLibrary.VersionType RuleType)
        {
            // Worked trace: GetVersionsByBrand(5, t) constructs the LogMethod, calls the wrapped
            // GetVersionsByBrand(5, t), and disposes the LogMethod before the returned list
            // reaches the caller, which receives the wrapped method's list itself.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetVersionsByBrand")) { return m_oRemoteDataAccessSQL.GetVersionsByBrand(BrandID, RuleType); }
        }
        public override System.Collections.Generic.List<int> GetVersionsByBrand(int BrandID, CommonLibrary.VersionType RuleType, bool IncludeArchivedAndPurged)
        {
            // The extra IncludeArchivedAndPurged flag is forwarded as given. Any default used by
            // the two-argument form is decided by the wrapped object, not here.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetVersionsByBrand")) { return m_oRemoteDataAccessSQL.GetVersionsByBrand(BrandID, RuleType,IncludeArchivedAndPurged); }
        }
        public override CommonLibrary.Warranty GetWarranty(int WarrantyID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetWarranty")) { return m_oRemoteDataAccessSQL.GetWarranty(WarrantyID); }
        }
        public override CommonLibrary.WarrantyLength GetWarrantyLength(int WarrantyLengthID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetWarrantyLength")) { return m_oRemoteDataAccessSQL.GetWarrantyLength(WarrantyLengthID); }
        }
        /// <summary>
        /// This overload shares the "GetWarrantyLength" name with the ID-only one. Records from the
        /// two cannot be told apart by name, only by what the wrapped object does with
        /// WarrantyDate.
        /// </summary>
        public override CommonLibrary.WarrantyLength GetWarrantyLength(int WarrantyID, DateTime WarrantyDate)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetWarrantyLength")) { return m_oRemoteDataAccessSQL.GetWarrantyLength(WarrantyID, WarrantyDate); }
        }
        public override CommonLibrary.WarrantyLengthList GetWarrantyLengthsForWarranty(int WarrantyID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetWarrantyLengthsForWarranty")) { return m_oRemoteDataAccessSQL.GetWarrantyLengthsForWarranty(WarrantyID); }
        }
        public override string GetZALRINEXProductTypes(string paradigmPlusUserConnectionString, int ZALRINEXProductType)
        {
            // The LogMethod receives the wrapped object's own ConnectionString, not the
            // paradigmPlusUserConnectionString argument. That argument reaches only the wrapped
            // method.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetZALRINEXProductTypes")) { return m_oRemoteDataAccessSQL.GetZALRINEXProductTypes(paradigmPlusUserConnectionString, ZALRINEXProductType); }
        }
        public override bool GetWhetherClientAssociatedWithInstaller(Guid gClientID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetWhetherClientAssociatedWithInstaller")) { return m_oRemoteDataAccessSQL.GetWhetherClientAssociatedWithInstaller(gClientID); }
        }
        public override CommonLibrary.Workflow GetWorkflow(int workflowID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetWorkflow")) { return m_oRemoteDataAccessSQL.GetWorkflow(workflowID); }
        }
        public override CommonLibrary.WorkflowGroup GetWorkflowGroup(int groupID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetWorkflowGroup")) { return m_oRemoteDataAccessSQL.GetWorkflowGroup(groupID); }
        }
        public override System.Collections.Generic.List<DateTime> GetWorkflowUnavailableDates(int licenseID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetWorkflowUnavailableDates")) { return m_oRemoteDataAccessSQL.GetWorkflowUnavailableDates(licenseID); }
        }
        public override bool HasActiveClientGroupings()
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "HasActiveClientGroupings")) { return m_oRemoteDataAccessSQL.HasActiveClientGroupings(); }
        }
        /// <summary>
        /// DefaultValue, null included, is forwarded untouched. This wrapper never substitutes it
        /// for a missing result, so any fallback to it happens inside the wrapped method.
        /// </summary>
        public override Nullable<int> GetLockPricesForXDaysFromQuoteCreation(Guid ClientID, Nullable<int> DefaultValue)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetLockPricesForXDaysFromQuoteCreation")) { return m_oRemoteDataAccessSQL.GetLockPricesForXDaysFromQuoteCreation(ClientID, DefaultValue); }
        }
        public override DateTime GetPriceLockClearDate(Guid ClientID, DateTime DefaultValue)
        {
            // As with the nullable variant above, the DateTime default is passed through and the
            // wrapped method's result is returned as is.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "GetPriceLockClearDate")) { return m_oRemoteDataAccessSQL.GetPriceLockClearDate(ClientID, DefaultValue); }
        }
        public override bool HasDeferredConversionCompleted(CommonLibrary.DeferredConversion deferredConversion)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "HasDeferredConversionCompleted")) { return m_oRemoteDataAccessSQL.HasDeferredConversionCompleted(deferredConversion); }
        }
        public override bool HasShippingDay(Guid ShippingID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "HasShippingDay")) { return m_oRemoteDataAccessSQL.HasShippingDay(ShippingID); }
        }
        public override int ImportClientDistributor(string backendName, int Version, bool isImportFromFTP)
        {
            // Import calls go through the same single scope as reads. The LogMethod wraps the
            // whole import, however many records the wrapped method processes.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "ImportClientDistributor")) { return m_oRemoteDataAccessSQL.ImportClientDistributor(backendName, Version, isImportFromFTP); }
        }
        public override int[] ImportClientGroupingHierarchies(CommonLibrary.ClientGroupingHierarchyList recordsToImport, int distributorID, bool searchOnly)
        {
            // searchOnly is not inspected here. Whether the import writes or only searches depends
            // entirely on the wrapped method, and the returned array is handed back without
            // copying or checking.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "ImportClientGroupingHierarchies")) { return m_oRemoteDataAccessSQL.ImportClientGroupingHierarchies(recordsToImport, distributorID, searchOnly); }
        }
        public override Guid[] ImportClientGroupings(CommonLibrary.ClientGroupingForAdminList recordsToImport, int distributorID, bool updateTimestamps, CommonLibrary.ClientGroupingChangeUserDetails oClientGroupingChangeUserDetails)
        {
            // All four arguments, including the change-user details object, are passed by
            // reference to the same instances the caller holds. Any changes the wrapped method
            // makes to them are visible to the caller.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "ImportClientGroupings")) { return m_oRemoteDataAccessSQL.ImportClientGroupings(recordsToImport, distributorID, updateTimestamps, oClientGroupingChangeUserDetails); }
        }
        public override int ImportClientGroupingVersion(Guid ClientGroupID, CommonLibrary.ClientGroupingVersion ClientGroupingVersion)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "ImportClientGroupingVersion")) { return m_oRemoteDataAccessSQL.ImportClientGroupingVersion(ClientGroupID, ClientGroupingVersion); }
        }
        public override Guid[] ImportClients(CommonLibrary.ClientsList recordsToImport, int distributorID, bool searchOnly)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "ImportClients")) { return m_oRemoteDataAccessSQL.ImportClients(recordsToImport, distributorID, searchOnly); }
        }
        public override void InstallationCategoriesDelete(CommonLibrary.InstallationCategoryList deletedCategories)
        {
            // A void member has nothing to return, so the using block only runs the call. If the
            // deletion throws, the LogMethod is still disposed and the exception goes on to the
            // caller.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "InstallationCategoriesDelete")) { m_oRemoteDataAccessSQL.InstallationCategoriesDelete(deletedCategories); }
        }
        public override bool IsClientGroupingUsedForBrandFiltering(Guid clientGroupingID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "IsClientGroupingUsedForBrandFiltering")) { return m_oRemoteDataAccessSQL.IsClientGroupingUsedForBrandFiltering(clientGroupingID); }
        }
        public override bool IsClientOnCreditHold(Guid clientID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "IsClientOnCreditHold")) { return m_oRemoteDataAccessSQL.IsClientOnCreditHold(clientID); }
        }
        public override bool IsFavoriteNameUnique(Guid userID, string favoriteName)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "IsFavoriteNameUnique")) { return m_oRemoteDataAccessSQL.IsFavoriteNameUnique(userID, favoriteName); }
        }
        public override bool IsCalnovioEnvironment()
        {
            // Like the other parameterless checks, this result comes straight from the wrapped
            // object on every call, and no answer is cached in this class.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "IsCalnovioEnvironment")) { return m_oRemoteDataAccessSQL.IsCalnovioEnvironment(); }
        }
        public override bool IsQuotePrintHeaderExist(string HeaderName)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "IsQuotePrintHeaderExist")) { return m_oRemoteDataAccessSQL.IsQuotePrintHeaderExist(HeaderName); }
        }
        public override bool IsQuoteVerificationRequiredForClient(Guid ClientID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "IsQuoteVerificationRequiredForClient")) { return m_oRemoteDataAccessSQL.IsQuoteVerificationRequiredForClient(ClientID); }
        }
        public override bool IsTableNeedExport(string Table)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "IsTableNeedExport")) { return m_oRemoteDataAccessSQL.IsTableNeedExport(Table); }
        }
        public override bool IsUsedCreditMemoType(Guid CreditMemoTypeID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "IsUsedCreditMemoType")) { return m_oRemoteDataAccessSQL.IsUsedCreditMemoType(CreditMemoTypeID); }
        }
        public override bool LineItemMasterExists(Guid lineItemMasterID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LineItemMasterExists")) { return m_oRemoteDataAccessSQL.LineItemMasterExists(lineItemMasterID); }
        }
        public override bool LineItemMasterHasChildren(Guid lineItemMasterID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LineItemMasterHasChildren")) { return m_oRemoteDataAccessSQL.LineItemMasterHasChildren(lineItemMasterID); }
        }
        public override bool LinesNeedEngineering(Guid QuoteID, Guid LineItemMasterID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LinesNeedEngineering")) { return m_oRemoteDataAccessSQL.LinesNeedEngineering(QuoteID, LineItemMasterID); }
        }
        public override System.Collections.Generic.Dictionary<int, string> LoadAllManufacturingBranches()
        {
            // The dictionary the wrapped object returns is passed back directly, so callers and
            // the wrapped object share the same instance.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadAllManufacturingBranches")) { return m_oRemoteDataAccessSQL.LoadAllManufacturingBranches(); }
        }
        public override System.Collections.Generic.Dictionary<Guid, string> LoadAllShippingCalendars()
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadAllShippingCalendars")) { return m_oRemoteDataAccessSQL.LoadAllShippingCalendars(); }
        }
        public override System.Collections.Generic.List<ResourceSchedulingClassLibrary.AppointmentObject> LoadAppointmentsForContacts(System.Collections.Generic.List<MindFusion.Scheduling.Contact> alUsers, DateTime dtStartDate, DateTime dtEndDate, int userContext)
        {
            // The contact list and both dates are forwarded as given. The date range and
            // userContext are not validated here, so an end date before the start date reaches the
            // wrapped method unchanged.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadAppointmentsForContacts")) { return m_oRemoteDataAccessSQL.LoadAppointmentsForContacts(alUsers, dtStartDate, dtEndDate, userContext); }
        }
        public override CommonLibrary.VersionFilterRule LoadBrandVersionFilterRule(int RuleID, bool AllClients)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadBrandVersionFilterRule")) { return m_oRemoteDataAccessSQL.LoadBrandVersionFilterRule(RuleID, AllClients); }
        }
        public override System.Collections.Generic.List<CommonLibrary.VersionFilterRuleForAdmin> LoadBrandVersionFilterRulesForBrand(int BrandID, CommonLibrary.VersionType RuleType)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadBrandVersionFilterRulesForBrand")) { return m_oRemoteDataAccessSQL.LoadBrandVersionFilterRulesForBrand(BrandID, RuleType); }
        }
        public override System.Collections.Generic.List<CommonLibrary.VersionFilterRuleForStoreView> LoadBrandVersionFilterRulesForClient(CommonLibrary.CatalogVersionFilterRulesSearchType eType, Guid? ClientID, bool bIncludeInactiveRule)
        {
            // A null ClientID is forwarded as null. How a missing client is treated for each
            // search type is left to the wrapped method.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadBrandVersionFilterRulesForClient")) { return m_oRemoteDataAccessSQL.LoadBrandVersionFilterRulesForClient(eType, ClientID, bIncludeInactiveRule); }
        }
        public override string LoadBrandVersionRuleDetails(int RuleID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadBrandVersionRuleDetails")) { return m_oRemoteDataAccessSQL.LoadBrandVersionRuleDetails(RuleID); }
        }
        public override System.Collections.Generic.List<CommonLibrary.VersionRuleHistory> LoadBrandVersionRuleHistory(int RuleID, bool IncludeInactiveRules, CommonLibrary.VersionType RuleType)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadBrandVersionRuleHistory")) { return m_oRemoteDataAccessSQL.LoadBrandVersionRuleHistory(RuleID, IncludeInactiveRules, RuleType); }
        }
        public override CommonLibrary.CentralizedProductFiltering.CentralizedProductFilterRule LoadCentralizedProductFilterRule(int RuleID, bool AllClients)
        {
            // The AllClients flag changes only what the wrapped method loads. The LogMethod gets
            // the same name string whichever value is passed.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadCentralizedProductFilterRule")) { return m_oRemoteDataAccessSQL.LoadCentralizedProductFilterRule(RuleID, AllClients); }
        }
        public override CommonLibrary.CentralizedProductFiltering.CentralizedProductFilterRuleSet LoadCentralizedProductFilterRuleSetForBrand(int BrandID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadCentralizedProductFilterRuleSetForBrand")) { return m_oRemoteDataAccessSQL.LoadCentralizedProductFilterRuleSetForBrand(BrandID); }
        }
        public override System.Collections.Generic.List<CommonLibrary.CentralizedProductFiltering.CentralizedProductFilterRuleForAdmin> LoadCentralizedProductFilterRulesForBrand(int BrandID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadCentralizedProductFilterRulesForBrand")) { return m_oRemoteDataAccessSQL.LoadCentralizedProductFilterRulesForBrand(BrandID); }
        }
        public override System.Collections.Generic.List<CommonLibrary.CentralizedProductFiltering.CentralizedProductFilterRuleForStoreView> LoadCentralizedProductFilterRulesForClient(Guid? ClientID, CommonLibrary.CentralizedProductFiltering.CentralizedProductFilterRulesSearchType SearchType)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadCentralizedProductFilterRulesForClient")) { return m_oRemoteDataAccessSQL.LoadCentralizedProductFilterRulesForClient(ClientID, SearchType); }
        }
        public override CommonLibrary.CentralizedProductFiltering.CentralizedProductFilterRuleSets LoadCentralizedProductFilterSets(Guid? clientID, CommonLibrary.ClientGroupingList clientGroupings, int? brandID)
        {
            // Both nullable arguments, clientID and brandID, and the grouping list are forwarded
            // without null checks, so every combination of missing values reaches the wrapped
            // method.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadCentralizedProductFilterSets")) { return m_oRemoteDataAccessSQL.LoadCentralizedProductFilterSets(clientID, clientGroupings, brandID); }
        }
        public override void LoadChildLineItemMasters(CommonLibrary.Quotation.clsLineItemMaster lineItemMaster, bool loadChildrenofChild, bool respectDataLoadedFlag)
        {
            // The void overloads of LoadChildLineItemMasters fill the objects they are given
            // rather than returning a result. This overload passes the master object in, and the
            // children end up wherever the wrapped method puts them.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadChildLineItemMasters")) { m_oRemoteDataAccessSQL.LoadChildLineItemMasters(lineItemMaster, loadChildrenofChild, respectDataLoadedFlag); }
        }
        public override void LoadChildLineItemMasters(CommonLibrary.Quotation.LineItemMasterList childLineItemMasters, Guid lineItemMasterID, bool loadChildrenofChild, bool respectDataLoadedFlag)
        {
            // This overload shares the same name string as the one above, but takes a target list
            // and a parent ID instead of a master object. The LogMethod cannot tell the two apart.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadChildLineItemMasters")) { m_oRemoteDataAccessSQL.LoadChildLineItemMasters(childLineItemMasters, lineItemMasterID, loadChildrenofChild, respectDataLoadedFlag); }
        }
        public override CommonLibrary.Quotation.QuoteRelationShip LoadChildQuote(Guid ParentQuoteID, Guid ChildQuoteID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadChildQuote")) { return m_oRemoteDataAccessSQL.LoadChildQuote(ParentQuoteID, ChildQuoteID); }
        }
        public override CommonLibrary.Quotation.QuoteRelationShipList LoadChildQuotes(Guid QuoteID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadChildQuotes")) { return m_oRemoteDataAccessSQL.LoadChildQuotes(QuoteID); }
        }
        public override void LoadDiscountsTranslations()
        {
            // With no arguments and no return value, any effect of this call is visible only
            // through state held by the wrapped object.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadDiscountsTranslations")) { m_oRemoteDataAccessSQL.LoadDiscountsTranslations(); }
        }
        public override string LoadEDIString(Guid lineItemID)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadEDIString")) { return m_oRemoteDataAccessSQL.LoadEDIString(lineItemID); }
        }
        public override void LoadEnvironmentInfo(ref Guid ParadigmGuid)
        {
            // The ref is forwarded as a ref, so a value the wrapped method assigns to ParadigmGuid
            // is written straight into the caller's variable. Passing a copy instead would lose
            // that output.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadEnvironmentInfo")) { m_oRemoteDataAccessSQL.LoadEnvironmentInfo(ref ParadigmGuid); }
        }
        public override bool LoadIntegrationQuoteInfo(ref DealerIntegration.Framework.StandardQuote quote, object additionalSettings)
        {
            // quote is forwarded by ref, so if the wrapped method replaces the StandardQuote
            // instance, the caller's variable points to the new one after this returns.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadIntegrationQuoteInfo")) { return m_oRemoteDataAccessSQL.LoadIntegrationQuoteInfo(ref quote, additionalSettings); }
        }
        public override bool LoadIntegrationQuoteInfo(ref DealerIntegration.Framework.StandardQuote quote, object additionalSettings, bool includePendingQuotes)
        {
            // This overload adds includePendingQuotes but logs under the same name as the
            // two-argument form. The ref quote follows the same pass-through rule.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadIntegrationQuoteInfo")) { return m_oRemoteDataAccessSQL.LoadIntegrationQuoteInfo(ref quote, additionalSettings, includePendingQuotes); }
        }
        public override void LoadLineItem(CommonLibrary.Quotation.clsLineItem oLI, CommonLibrary.Quotation.QuoteRowSchemaVersions quoteRowSchemaVersion)
        {
            // The line item is filled in by the wrapped method according to the schema version
            // given. This wrapper neither reads nor checks the version.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadLineItem")) { m_oRemoteDataAccessSQL.LoadLineItem(oLI, quoteRowSchemaVersion); }
        }
        public override CommonLibrary.Quotation.HistoryEntryList LoadLineItemHistory(Guid QuoteID, int majorNumber, int minorNumber)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadLineItemHistory")) { return m_oRemoteDataAccessSQL.LoadLineItemHistory(QuoteID, majorNumber, minorNumber); }
        }
        /// <summary>
        /// There are three LoadLineItemMaster overloads, and all pass the same name string to the
        /// LogMethod. This void form relies on the ref to hand back whatever master the wrapped
        /// method loads.
        /// </summary>
        public override void LoadLineItemMaster(ref CommonLibrary.Quotation.clsLineItemMaster oIM)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadLineItemMaster")) { m_oRemoteDataAccessSQL.LoadLineItemMaster(ref oIM); }
        }
        public override bool LoadLineItemMaster(ref CommonLibrary.Quotation.clsLineItemMaster oIM, Guid QuoteID)
        {
            // This form returns the wrapped method's bool as well as updating oIM through the ref.
            // A false result still reaches the caller after the LogMethod is disposed.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadLineItemMaster")) { return m_oRemoteDataAccessSQL.LoadLineItemMaster(ref oIM, QuoteID); }
        }
        public override void LoadLineItemMaster(ref CommonLibrary.Quotation.clsLineItemMaster lim, IDataAccess.LineLoadingOptions loadingOptions)
        {
            // Loading options are passed through untouched, so which parts of the master are
            // loaded is decided only by the wrapped method.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadLineItemMaster")) { m_oRemoteDataAccessSQL.LoadLineItemMaster(ref lim, loadingOptions); }
        }
        public override CommonLibrary.Quotation.HistoryEntryList LoadLineItemMasterHistory(Guid quoteID, int majorNumber)
        {
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadLineItemMasterHistory")) { return m_oRemoteDataAccessSQL.LoadLineItemMasterHistory(quoteID, majorNumber); }
        }
        public override void LoadLineLevelInstallationCharges(CommonLibrary.Quotation.clsLineItem oLI, System.Data.SqlClient.SqlConnection pplusConn)
        {
            // pplusConn comes from the caller and is handed over as is; this wrapper neither opens
            // nor closes it. The LogMethod still records the wrapped object's ConnectionString,
            // which need not match this connection.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadLineLevelInstallationCharges")) { m_oRemoteDataAccessSQL.LoadLineLevelInstallationCharges(oLI, pplusConn); }
        }
        public override CommonLibrary.Quotation.QuoteRelationShipList LoadParentQuotes(Guid QuoteID)
        {
            // Like LoadChildQuotes, this returns the relationship list from the wrapped object
            // unchanged, under its own method name.
            using (new LogMethod(m_oRemoteDataAccessSQL.MachineID, m_oRemoteDataAccessSQL.UserID, m_oRemoteDataAccessSQL.ConnectionString, "LoadParentQuotes")) { return m_oRemoteDataAccessSQL.LoadParentQuotes(QuoteID); }
        }
    }
}
