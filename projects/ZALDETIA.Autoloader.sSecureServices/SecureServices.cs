namespace ZALDETIA.Autoloader.sSecureServices {
    using System.Diagnostics;
    using System.Xml.Serialization;
    using System.Web.Services.Protocols;
    using System.Web.Services;
    
    
    [System.CodeDom.Compiler.GeneratedCodeAttribute("System.Web.Services", "2.0.50727.5420")]
    [System.Diagnostics.DebuggerStepThroughAttribute()]
    [System.ComponentModel.DesignerCategoryAttribute("code")]
    [System.Web.Services.WebServiceBindingAttribute(Name="SecureServicesSoap", Namespace="http://tempuri.org/")]
    public partial class SecureServices : System.Web.Services.Protocols.SoapHttpClientProtocol {
        
        private System.Threading.SendOrPostCallback SaveTouchTimeInfoForQuoteOperationCompleted;
        
        private System.Threading.SendOrPostCallback SaveUnavailableDatesForResourceGroupOperationCompleted;
        
        private System.Threading.SendOrPostCallback SaveUnavailableDatesForUserOperationCompleted;
        
        private System.Threading.SendOrPostCallback SaveUserContactTypeOperationCompleted;
        
        private System.Threading.SendOrPostCallback SaveUsersOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateLineItemDescriptionsOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdatePlannedShipDatesOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdatePlannedShipDates1OperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateQuoteToScheduledStatusOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetLineItemInstallationChargesForQuoteOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetLineItemInstallationChargesForQuoteVersionedOperationCompleted;
        
        private ZALDETIASoapHeader zaldeTiaSoapHeaderValueField;
        
        private System.Threading.SendOrPostCallback GetSchedulableHeldItemsForQuoteOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateSchedulableHeldItemsForQuoteOperationCompleted;
        
        private System.Threading.SendOrPostCallback CompleteAppointmentOperationCompleted;
        
        private System.Threading.SendOrPostCallback CancelAppointmentOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetTouchTimeOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllTouchTimesOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllBraberenViewsOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateTouchTimeOperationCompleted;
        
        private System.Threading.SendOrPostCallback DeleteTouchTimeOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetTouchTimeDataOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllTouchTimeDataOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateTouchTimeDataOperationCompleted;
        
        private System.Threading.SendOrPostCallback TouchTimeInUseOperationCompleted;
        
        private System.Threading.SendOrPostCallback TouchTimeDataInUseOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetTouchTimeRelationshipsOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateTouchTimeRelationshipOperationCompleted;
        
        private System.Threading.SendOrPostCallback DeleteTouchTimeRelationshipsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetTouchTimePricingOperationCompleted;
        
        private System.Threading.SendOrPostCallback UpdateTouchTimePricingOperationCompleted;
        
        private System.Threading.SendOrPostCallback DeleteTouchTimePricingOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetAllTouchTimeRelationshipsOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetTemplateInfoOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetDataForLocalSyncOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetQBMSConnectionTicketForClientOperationCompleted;
        
        private System.Threading.SendOrPostCallback HasTemplatesOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetLoginSynchronizationCategoriesOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetLoginSynchronizationCategories2OperationCompleted;
        
        private System.Threading.SendOrPostCallback ResetPasswordOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetSystemMarginSettingsOperationCompleted;
        
        private System.Threading.SendOrPostCallback SaveClientOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetClientListForContactInfoOperationCompleted;
        
        private System.Threading.SendOrPostCallback GetLocalizationsOperationCompleted;
        
        private System.Threading.SendOrPostCallback QuoteTaskHasAppointmentsOperationCompleted;

        private System.Threading.SendOrPostCallback SaveClientToSalesRepOperationCompleted;

        private System.Threading.SendOrPostCallback SumOfLineItemsOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientsForScheduledQuoteTasksOperationCompleted;

        private System.Threading.SendOrPostCallback GetQuoteTaskSearchResultsOperationCompleted;

        private System.Threading.SendOrPostCallback GetScheduledTaskQuoteDetailsOperationCompleted;

        private System.Threading.SendOrPostCallback GetMiscDataOperationCompleted;

        private System.Threading.SendOrPostCallback GetTrainingDataOperationCompleted;

        private System.Threading.SendOrPostCallback NeedAUsernameOperationCompleted;

        private System.Threading.SendOrPostCallback GetAttributeSignOffDisclaimerOperationCompleted;

        private System.Threading.SendOrPostCallback SaveAttributeSignOffDisclaimerOperationCompleted;

        private System.Threading.SendOrPostCallback DeleteAttributeSignOffDisclaimerOperationCompleted;

        private System.Threading.SendOrPostCallback GetSalesTerritoriesForUserOperationCompleted;

        private System.Threading.SendOrPostCallback GetAllCustomerPriceItemsOperationCompleted;

        private System.Threading.SendOrPostCallback GetMachineNameOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientNameOperationCompleted;

        private System.Threading.SendOrPostCallback GetShippingMethodNameOperationCompleted;

        private System.Threading.SendOrPostCallback GetShippingZoneNameOperationCompleted;

        private System.Threading.SendOrPostCallback GetTwoStepCompanyNameOperationCompleted;

        private System.Threading.SendOrPostCallback InitializeVersioningOperationCompleted;

        private System.Threading.SendOrPostCallback GetTranslatedPrefsGlobalChangesOperationCompleted;

        private System.Threading.SendOrPostCallback GetBrandVersionFilteringRulesOperationCompleted;

        private System.Threading.SendOrPostCallback GetCentralizedProductFilterRuleVersionsOperationCompleted;

        private System.Threading.SendOrPostCallback GetUserQuotePrintHeaderLastUpdateOperationCompleted;

        private System.Threading.SendOrPostCallback GetQuotePrintHeadersOperationCompleted;

        private System.Threading.SendOrPostCallback GetGlobalSettingsOperationCompleted;

        private System.Threading.SendOrPostCallback ReleaseCacheManagerLockOperationCompleted;

        private System.Threading.SendOrPostCallback IsAliveOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientsForUserOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientsForUser2OperationCompleted;

        private System.Threading.SendOrPostCallback GetUserClientNameOperationCompleted;

        private System.Threading.SendOrPostCallback SetUserPasswordOperationCompleted;

        private System.Threading.SendOrPostCallback GetBraberenDBPasswordOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientsOperationCompleted;

        private System.Threading.SendOrPostCallback GetUserMgtDataOperationCompleted;

        private System.Threading.SendOrPostCallback GetUserSecurityXMLOperationCompleted;

        private System.Threading.SendOrPostCallback SetUserSecurityXMLOperationCompleted;

        private System.Threading.SendOrPostCallback RemoveUserOperationCompleted;

        private System.Threading.SendOrPostCallback RemoveUserToClientOperationCompleted;

        private System.Threading.SendOrPostCallback CreateUserOperationCompleted;

        private System.Threading.SendOrPostCallback CreateUserClientOperationCompleted;

        private System.Threading.SendOrPostCallback GetUserMinMaxMarginsOperationCompleted;

        private System.Threading.SendOrPostCallback GetAllMessageOfTheDayOperationCompleted;

        private System.Threading.SendOrPostCallback GetMessageOfTheDayToApplicationsOperationCompleted;

        private System.Threading.SendOrPostCallback GetServerCultureOperationCompleted;

        private System.Threading.SendOrPostCallback GetLastMsgOfTheDayUpdatedOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientNotesOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientNoteTypesOperationCompleted;

        private System.Threading.SendOrPostCallback GetPayTermsOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientsPayTermsOperationCompleted;

        private System.Threading.SendOrPostCallback GetSalesRepOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientsSalesRepOperationCompleted;

        private System.Threading.SendOrPostCallback GetShippingBranchesOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientExternalClientSearchUpdateTimeStampOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientExternalClientSearchUpdateTimeStamp2OperationCompleted;

        private System.Threading.SendOrPostCallback GetShippingMethodsOperationCompleted;

        private System.Threading.SendOrPostCallback GetTwoStepCompaniesForClientsOperationCompleted;

        private System.Threading.SendOrPostCallback GetShippingZonesOperationCompleted;

        private System.Threading.SendOrPostCallback GetBusinessSegmentsOperationCompleted;

        private System.Threading.SendOrPostCallback GetUserBusinessSegmentsOperationCompleted;

        private System.Threading.SendOrPostCallback GetOrderTypesOperationCompleted;

        private System.Threading.SendOrPostCallback GetSecuritySettingsOperationCompleted;

        private System.Threading.SendOrPostCallback GetSecuritySettings2OperationCompleted;

        private System.Threading.SendOrPostCallback GetCustomLineTypesOperationCompleted;

        private System.Threading.SendOrPostCallback GetTaxCodeForBillingOperationCompleted;

        private System.Threading.SendOrPostCallback GetTaxCodeForBillingByDateOperationCompleted;

        private System.Threading.SendOrPostCallback GetTaxCodeForBillingListOperationCompleted;

        private System.Threading.SendOrPostCallback GetTaxCodeForBillingListByDateOperationCompleted;

        private System.Threading.SendOrPostCallback GetTaxCodeGroupsOperationCompleted;

        private System.Threading.SendOrPostCallback GetTaxCodeGroupsByDateOperationCompleted;

        private System.Threading.SendOrPostCallback GetTaxCodeGroupsByDateObjOperationCompleted;

        private System.Threading.SendOrPostCallback GetTaxCodeScheduleOperationCompleted;

        private System.Threading.SendOrPostCallback GetTaxCodeScheduleByDateOperationCompleted;

        private System.Threading.SendOrPostCallback GetTaxCodeScheduleByDateObjOperationCompleted;

        private System.Threading.SendOrPostCallback GetReasonCodesOperationCompleted;

        private System.Threading.SendOrPostCallback GetResponsibilityCodesOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientInstallersOperationCompleted;

        private System.Threading.SendOrPostCallback GetAccessoryManagementOperationCompleted;

        private System.Threading.SendOrPostCallback GetCustomSetupChargesOperationCompleted;

        private System.Threading.SendOrPostCallback GetUserCacheOptionsOperationCompleted;

        private System.Threading.SendOrPostCallback GetFaxDataTypeOperationCompleted;

        private System.Threading.SendOrPostCallback GetAllWarrantiesOperationCompleted;

        private System.Threading.SendOrPostCallback GetAllWarrantyLengthsOperationCompleted;

        private System.Threading.SendOrPostCallback GetDataSetFromLicensedProcedureOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientDisclaimersForUserOperationCompleted;

        private System.Threading.SendOrPostCallback AddToEmailQueueOperationCompleted;

        private System.Threading.SendOrPostCallback CheckUserAccessToResourceSchedulesOperationCompleted;

        private System.Threading.SendOrPostCallback CheckUserAvailabilityOperationCompleted;

        private System.Threading.SendOrPostCallback DeleteAppointmentOperationCompleted;

        private System.Threading.SendOrPostCallback DeleteResourceGroupOperationCompleted;

        private System.Threading.SendOrPostCallback FillHistoricalServiceTableOperationCompleted;

        private System.Threading.SendOrPostCallback GetAllUsersOperationCompleted;

        private System.Threading.SendOrPostCallback GetAppointmentCancellationReasonsOperationCompleted;

        private System.Threading.SendOrPostCallback GetAvailableSchedulePercentagesOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientInformationOperationCompleted;

        private System.Threading.SendOrPostCallback GetContactsForResourceGroupOperationCompleted;

        private System.Threading.SendOrPostCallback GetHistoricalServiceTableOperationCompleted;

        private System.Threading.SendOrPostCallback GetLineItemsForQuoteOperationCompleted;

        private System.Threading.SendOrPostCallback GetTouchTimeDataSetOperationCompleted;

        private System.Threading.SendOrPostCallback GetTouchTimeInfoForQuoteOperationCompleted;

        private System.Threading.SendOrPostCallback GetScheduleInfoForGroupByDateOperationCompleted;

        private System.Threading.SendOrPostCallback GetSchedulableUsersOperationCompleted;

        private System.Threading.SendOrPostCallback GetServiceInfoForAppointmentOperationCompleted;

        private System.Threading.SendOrPostCallback GetServiceInfoForQuoteOperationCompleted;

        private System.Threading.SendOrPostCallback GetServiceQuoteSearchResultsOperationCompleted;

        private System.Threading.SendOrPostCallback GetUnavailableDatesForResourceGroupOperationCompleted;

        private System.Threading.SendOrPostCallback GetUnavailableDatesForUserOperationCompleted;

        private System.Threading.SendOrPostCallback LoadAppointmentsForContactsOperationCompleted;

        private System.Threading.SendOrPostCallback LoadResourceGroupsOperationCompleted;

        private System.Threading.SendOrPostCallback SaveAppointmentOperationCompleted;

        private System.Threading.SendOrPostCallback SaveAppointmentCancellationReasonsOperationCompleted;

        private System.Threading.SendOrPostCallback SaveResourceGroupOperationCompleted;

        private System.Threading.SendOrPostCallback GetUserOperationCompleted;

        private System.Threading.SendOrPostCallback GetUserLastUpdateOperationCompleted;

        private System.Threading.SendOrPostCallback GetUserEmailOperationCompleted;

        private System.Threading.SendOrPostCallback GetDealerVendorsOperationCompleted;

        private System.Threading.SendOrPostCallback GetPKVendorsOperationCompleted;

        private System.Threading.SendOrPostCallback LoadWorkflowStatusOperationCompleted;

        private System.Threading.SendOrPostCallback LoadWorkflowGroupOperationCompleted;

        private System.Threading.SendOrPostCallback LoadEnvironmentInfoOperationCompleted;

        private System.Threading.SendOrPostCallback GetAllWorkflowsOperationCompleted;

        private System.Threading.SendOrPostCallback SaveWorkflowOperationCompleted;

        private System.Threading.SendOrPostCallback DeleteWorkflowOperationCompleted;

        private System.Threading.SendOrPostCallback GetAllTasksOperationCompleted;

        private System.Threading.SendOrPostCallback SaveTaskOperationCompleted;

        private System.Threading.SendOrPostCallback GetAllWorkflowGroupsOperationCompleted;

        private System.Threading.SendOrPostCallback GetWorkflowGroupOperationCompleted;

        private System.Threading.SendOrPostCallback SaveWorkflowGroupOperationCompleted;

        private System.Threading.SendOrPostCallback GetCountTasksWithWorkflowGroupOperationCompleted;

        private System.Threading.SendOrPostCallback GetCountTasksWithTaskIDOperationCompleted;

        private System.Threading.SendOrPostCallback DeleteWorkflowGroupOperationCompleted;

        private System.Threading.SendOrPostCallback DeleteTaskOperationCompleted;

        private System.Threading.SendOrPostCallback FindWorkflowOperationCompleted;

        private System.Threading.SendOrPostCallback SaveQuoteWFInfoOperationCompleted;

        private System.Threading.SendOrPostCallback DeleteQuoteWFInfoOperationCompleted;

        private System.Threading.SendOrPostCallback GetAllQuoteWFInfosOperationCompleted;

        private System.Threading.SendOrPostCallback GetQuoteWFInfosForUserOperationCompleted;

        private System.Threading.SendOrPostCallback GetQuoteTasksForUserOperationCompleted;

        private System.Threading.SendOrPostCallback GetCustomProcessQuoteTasksForUserOperationCompleted;

        private System.Threading.SendOrPostCallback GetCustomProcessTasksForUserOperationCompleted;

        private System.Threading.SendOrPostCallback GetLineItemInfoOperationCompleted;

        private System.Threading.SendOrPostCallback GetLineItemInfoVersionedOperationCompleted;

        private System.Threading.SendOrPostCallback GetNotificationsForUserOperationCompleted;

        private System.Threading.SendOrPostCallback GetQuoteWFInfoOperationCompleted;

        private System.Threading.SendOrPostCallback SaveWorkflowUnavailableDatesOperationCompleted;

        private System.Threading.SendOrPostCallback GetWorkflowUnavailableDatesOperationCompleted;

        private System.Threading.SendOrPostCallback GetLicenseIDsForUserOperationCompleted;

        private System.Threading.SendOrPostCallback GetLicenseIDForClientOperationCompleted;

        private System.Threading.SendOrPostCallback GetLicensedApplicationsOperationCompleted;

        private System.Threading.SendOrPostCallback GetLicensesOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientsToLicensesOperationCompleted;

        private System.Threading.SendOrPostCallback DealerCallBackNeedsQuestionOperationCompleted;

        private System.Threading.SendOrPostCallback DealerCallBackSaveResponseOperationCompleted;

        private System.Threading.SendOrPostCallback GetInstallationChargesAllOperationCompleted;

        private System.Threading.SendOrPostCallback GetInstallationChargesAllVersionedOperationCompleted;

        private System.Threading.SendOrPostCallback GetInstallationCategoriesOperationCompleted;

        private System.Threading.SendOrPostCallback GetInstallationCategoriesVersionedOperationCompleted;

        private System.Threading.SendOrPostCallback InstallationCategoriesDeleteOperationCompleted;

        private System.Threading.SendOrPostCallback SaveInstallationCategoryListOperationCompleted;

        private System.Threading.SendOrPostCallback DeleteInstallationChargesOperationCompleted;

        private System.Threading.SendOrPostCallback SaveInstallationChargesOperationCompleted;

        private System.Threading.SendOrPostCallback AuthenticateMachineIDOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientsToReportsAssociationSettingOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientTaxCodesOperationCompleted;

        private System.Threading.SendOrPostCallback GetPriceBooksOperationCompleted;

        private System.Threading.SendOrPostCallback GetQuoteHeaderExpandableFieldsOperationCompleted;

        private System.Threading.SendOrPostCallback GetQuoteTemplatesOperationCompleted;

        private System.Threading.SendOrPostCallback GetDealerCustomerPaymentTermsOperationCompleted;

        private System.Threading.SendOrPostCallback GetDealerCustomerPaymentTermsListOperationCompleted;

        private System.Threading.SendOrPostCallback GetExcludeDaysOperationCompleted;

        private System.Threading.SendOrPostCallback GetDiscountCodesOperationCompleted;

        private System.Threading.SendOrPostCallback GetPreferencesGlobalChangesOperationCompleted;

        private System.Threading.SendOrPostCallback GetPreferencesGlobalChanges2OperationCompleted;

        private System.Threading.SendOrPostCallback GetPreferencesGlobalChangesTranslationsOperationCompleted;

        private System.Threading.SendOrPostCallback GetServerTimeStampOperationCompleted;

        private System.Threading.SendOrPostCallback FillUserDataOperationCompleted;

        private System.Threading.SendOrPostCallback GetAllReportsOperationCompleted;

        private System.Threading.SendOrPostCallback GetClientsToReportsOperationCompleted;

        private System.Threading.SendOrPostCallback GetPromotionsOperationCompleted;

        private System.Threading.SendOrPostCallback GetPromotions2OperationCompleted;

        private System.Threading.SendOrPostCallback GetPromotionsForClientsOperationCompleted;

        private System.Threading.SendOrPostCallback GetPromotionsForClients2OperationCompleted;

        private System.Threading.SendOrPostCallback GetPromotionDiscountsOperationCompleted;

        private System.Threading.SendOrPostCallback GetPromotionDiscounts2OperationCompleted;

        private System.Threading.SendOrPostCallback GetPromotionsDiscountOverridesForClientsOperationCompleted;

        private System.Threading.SendOrPostCallback GetPromotionsDiscountOverridesForClients2OperationCompleted;

        private System.Threading.SendOrPostCallback GetDiscountsOperationCompleted;

        private System.Threading.SendOrPostCallback GetDiscounts2OperationCompleted;

        private System.Threading.SendOrPostCallback GetUserDiscountsOperationCompleted;

        private System.Threading.SendOrPostCallback GetUserDiscounts2OperationCompleted;

        private System.Threading.SendOrPostCallback GetUserGroupsOperationCompleted;

        private System.Threading.SendOrPostCallback AuthenticateUserSimpleOperationCompleted;

        private System.Threading.SendOrPostCallback AuthenticateUserAppOperationCompleted;

        private System.Threading.SendOrPostCallback AuthenticateUserOperationCompleted;

        private System.Threading.SendOrPostCallback AcquireCacheManagerLockOperationCompleted;
        
        private bool useDefaultCredentialsSetExplicitly;

        public event SaveTouchTimeInfoForQuoteCompletedEventHandler SaveTouchTimeInfoForQuoteCompleted;

        public event SaveUnavailableDatesForResourceGroupCompletedEventHandler SaveUnavailableDatesForResourceGroupCompleted;

        public event SaveUnavailableDatesForUserCompletedEventHandler SaveUnavailableDatesForUserCompleted;

        public event SaveUserContactTypeCompletedEventHandler SaveUserContactTypeCompleted;

        public event SaveUsersCompletedEventHandler SaveUsersCompleted;

        public event UpdateLineItemDescriptionsCompletedEventHandler UpdateLineItemDescriptionsCompleted;

        public event UpdatePlannedShipDatesCompletedEventHandler UpdatePlannedShipDatesCompleted;

        public event UpdatePlannedShipDates1CompletedEventHandler UpdatePlannedShipDates1Completed;

        public event UpdateQuoteToScheduledStatusCompletedEventHandler UpdateQuoteToScheduledStatusCompleted;

        public event GetLineItemInstallationChargesForQuoteCompletedEventHandler GetLineItemInstallationChargesForQuoteCompleted;

        public event GetLineItemInstallationChargesForQuoteVersionedCompletedEventHandler GetLineItemInstallationChargesForQuoteVersionedCompleted;

        public event GetSchedulableHeldItemsForQuoteCompletedEventHandler GetSchedulableHeldItemsForQuoteCompleted;

        public event UpdateSchedulableHeldItemsForQuoteCompletedEventHandler UpdateSchedulableHeldItemsForQuoteCompleted;

        public event CompleteAppointmentCompletedEventHandler CompleteAppointmentCompleted;

        public event CancelAppointmentCompletedEventHandler CancelAppointmentCompleted;

        public event GetTouchTimeCompletedEventHandler GetTouchTimeCompleted;

        public event GetAllTouchTimesCompletedEventHandler GetAllTouchTimesCompleted;

        public event GetAllBraberenViewsCompletedEventHandler GetAllBraberenViewsCompleted;

        public event UpdateTouchTimeCompletedEventHandler UpdateTouchTimeCompleted;

        public event DeleteTouchTimeCompletedEventHandler DeleteTouchTimeCompleted;

        public event GetTouchTimeDataCompletedEventHandler GetTouchTimeDataCompleted;

        public event GetAllTouchTimeDataCompletedEventHandler GetAllTouchTimeDataCompleted;

        public event UpdateTouchTimeDataCompletedEventHandler UpdateTouchTimeDataCompleted;

        public event TouchTimeInUseCompletedEventHandler TouchTimeInUseCompleted;

        public event TouchTimeDataInUseCompletedEventHandler TouchTimeDataInUseCompleted;

        public event GetTouchTimeRelationshipsCompletedEventHandler GetTouchTimeRelationshipsCompleted;

        public event UpdateTouchTimeRelationshipCompletedEventHandler UpdateTouchTimeRelationshipCompleted;

        public event DeleteTouchTimeRelationshipsCompletedEventHandler DeleteTouchTimeRelationshipsCompleted;

        public event GetTouchTimePricingCompletedEventHandler GetTouchTimePricingCompleted;

        public event UpdateTouchTimePricingCompletedEventHandler UpdateTouchTimePricingCompleted;

        public event DeleteTouchTimePricingCompletedEventHandler DeleteTouchTimePricingCompleted;

        public event GetAllTouchTimeRelationshipsCompletedEventHandler GetAllTouchTimeRelationshipsCompleted;

        public event GetTemplateInfoCompletedEventHandler GetTemplateInfoCompleted;

        public event GetDataForLocalSyncCompletedEventHandler GetDataForLocalSyncCompleted;

        public event GetQBMSConnectionTicketForClientCompletedEventHandler GetQBMSConnectionTicketForClientCompleted;

        public event HasTemplatesCompletedEventHandler HasTemplatesCompleted;

        public event GetLoginSynchronizationCategoriesCompletedEventHandler GetLoginSynchronizationCategoriesCompleted;

        public event GetLoginSynchronizationCategories2CompletedEventHandler GetLoginSynchronizationCategories2Completed;

        public event ResetPasswordCompletedEventHandler ResetPasswordCompleted;

        public event GetSystemMarginSettingsCompletedEventHandler GetSystemMarginSettingsCompleted;

        public event SaveClientCompletedEventHandler SaveClientCompleted;

        public event GetClientListForContactInfoCompletedEventHandler GetClientListForContactInfoCompleted;

        public event GetLocalizationsCompletedEventHandler GetLocalizationsCompleted;

        public event QuoteTaskHasAppointmentsCompletedEventHandler QuoteTaskHasAppointmentsCompleted;

        public event SaveClientToSalesRepCompletedEventHandler SaveClientToSalesRepCompleted;

        public event SumOfLineItemsCompletedEventHandler SumOfLineItemsCompleted;

        public event GetClientsForScheduledQuoteTasksCompletedEventHandler GetClientsForScheduledQuoteTasksCompleted;

        public event GetQuoteTaskSearchResultsCompletedEventHandler GetQuoteTaskSearchResultsCompleted;

        public event GetScheduledTaskQuoteDetailsCompletedEventHandler GetScheduledTaskQuoteDetailsCompleted;

        public event GetMiscDataCompletedEventHandler GetMiscDataCompleted;

        public event GetTrainingDataCompletedEventHandler GetTrainingDataCompleted;

        public event NeedAUsernameCompletedEventHandler NeedAUsernameCompleted;

        public event GetAttributeSignOffDisclaimerCompletedEventHandler GetAttributeSignOffDisclaimerCompleted;

        public event SaveAttributeSignOffDisclaimerCompletedEventHandler SaveAttributeSignOffDisclaimerCompleted;

        public event DeleteAttributeSignOffDisclaimerCompletedEventHandler DeleteAttributeSignOffDisclaimerCompleted;

        public event GetSalesTerritoriesForUserCompletedEventHandler GetSalesTerritoriesForUserCompleted;

        public event GetAllCustomerPriceItemsCompletedEventHandler GetAllCustomerPriceItemsCompleted;

        public event GetMachineNameCompletedEventHandler GetMachineNameCompleted;

        public event GetClientNameCompletedEventHandler GetClientNameCompleted;

        public event GetShippingMethodNameCompletedEventHandler GetShippingMethodNameCompleted;

        public event GetShippingZoneNameCompletedEventHandler GetShippingZoneNameCompleted;

        public event GetTwoStepCompanyNameCompletedEventHandler GetTwoStepCompanyNameCompleted;

        public event InitializeVersioningCompletedEventHandler InitializeVersioningCompleted;

        public event GetTranslatedPrefsGlobalChangesCompletedEventHandler GetTranslatedPrefsGlobalChangesCompleted;

        public event GetBrandVersionFilteringRulesCompletedEventHandler GetBrandVersionFilteringRulesCompleted;

        public event GetCentralizedProductFilterRuleVersionsCompletedEventHandler GetCentralizedProductFilterRuleVersionsCompleted;

        public event GetUserQuotePrintHeaderLastUpdateCompletedEventHandler GetUserQuotePrintHeaderLastUpdateCompleted;

        public event GetQuotePrintHeadersCompletedEventHandler GetQuotePrintHeadersCompleted;

        public event GetGlobalSettingsCompletedEventHandler GetGlobalSettingsCompleted;

        public event ReleaseCacheManagerLockCompletedEventHandler ReleaseCacheManagerLockCompleted;

        public event IsAliveCompletedEventHandler IsAliveCompleted;

        public event GetClientsForUserCompletedEventHandler GetClientsForUserCompleted;

        public event GetClientsForUser2CompletedEventHandler GetClientsForUser2Completed;

        public event GetUserClientNameCompletedEventHandler GetUserClientNameCompleted;

        public event SetUserPasswordCompletedEventHandler SetUserPasswordCompleted;

        public event GetBraberenDBPasswordCompletedEventHandler GetBraberenDBPasswordCompleted;

        public event GetClientsCompletedEventHandler GetClientsCompleted;

        public event GetUserMgtDataCompletedEventHandler GetUserMgtDataCompleted;

        public event GetUserSecurityXMLCompletedEventHandler GetUserSecurityXMLCompleted;

        public event SetUserSecurityXMLCompletedEventHandler SetUserSecurityXMLCompleted;

        public event RemoveUserCompletedEventHandler RemoveUserCompleted;

        public event RemoveUserToClientCompletedEventHandler RemoveUserToClientCompleted;

        public event CreateUserCompletedEventHandler CreateUserCompleted;

        public event CreateUserClientCompletedEventHandler CreateUserClientCompleted;

        public event GetUserMinMaxMarginsCompletedEventHandler GetUserMinMaxMarginsCompleted;

        public event GetAllMessageOfTheDayCompletedEventHandler GetAllMessageOfTheDayCompleted;

        public event GetMessageOfTheDayToApplicationsCompletedEventHandler GetMessageOfTheDayToApplicationsCompleted;

        public event GetServerCultureCompletedEventHandler GetServerCultureCompleted;

        public event GetLastMsgOfTheDayUpdatedCompletedEventHandler GetLastMsgOfTheDayUpdatedCompleted;

        public event GetClientNotesCompletedEventHandler GetClientNotesCompleted;

        public event GetClientNoteTypesCompletedEventHandler GetClientNoteTypesCompleted;

        public event GetPayTermsCompletedEventHandler GetPayTermsCompleted;

        public event GetClientsPayTermsCompletedEventHandler GetClientsPayTermsCompleted;

        public event GetSalesRepCompletedEventHandler GetSalesRepCompleted;

        public event GetClientsSalesRepCompletedEventHandler GetClientsSalesRepCompleted;

        public event GetShippingBranchesCompletedEventHandler GetShippingBranchesCompleted;

        public event GetClientExternalClientSearchUpdateTimeStampCompletedEventHandler GetClientExternalClientSearchUpdateTimeStampCompleted;

        public event GetClientExternalClientSearchUpdateTimeStamp2CompletedEventHandler GetClientExternalClientSearchUpdateTimeStamp2Completed;

        public event GetShippingMethodsCompletedEventHandler GetShippingMethodsCompleted;

        public event GetTwoStepCompaniesForClientsCompletedEventHandler GetTwoStepCompaniesForClientsCompleted;

        public event GetShippingZonesCompletedEventHandler GetShippingZonesCompleted;

        public event GetBusinessSegmentsCompletedEventHandler GetBusinessSegmentsCompleted;

        public event GetUserBusinessSegmentsCompletedEventHandler GetUserBusinessSegmentsCompleted;

        public event GetOrderTypesCompletedEventHandler GetOrderTypesCompleted;

        public event GetSecuritySettingsCompletedEventHandler GetSecuritySettingsCompleted;

        public event GetSecuritySettings2CompletedEventHandler GetSecuritySettings2Completed;

        public event GetCustomLineTypesCompletedEventHandler GetCustomLineTypesCompleted;

        public event GetTaxCodeForBillingCompletedEventHandler GetTaxCodeForBillingCompleted;

        public event GetTaxCodeForBillingByDateCompletedEventHandler GetTaxCodeForBillingByDateCompleted;

        public event GetTaxCodeForBillingListCompletedEventHandler GetTaxCodeForBillingListCompleted;

        public event GetTaxCodeForBillingListByDateCompletedEventHandler GetTaxCodeForBillingListByDateCompleted;

        public event GetTaxCodeGroupsCompletedEventHandler GetTaxCodeGroupsCompleted;

        public event GetTaxCodeGroupsByDateCompletedEventHandler GetTaxCodeGroupsByDateCompleted;

        public event GetTaxCodeGroupsByDateObjCompletedEventHandler GetTaxCodeGroupsByDateObjCompleted;

        public event GetTaxCodeScheduleCompletedEventHandler GetTaxCodeScheduleCompleted;

        public event GetTaxCodeScheduleByDateCompletedEventHandler GetTaxCodeScheduleByDateCompleted;

        public event GetTaxCodeScheduleByDateObjCompletedEventHandler GetTaxCodeScheduleByDateObjCompleted;

        public event GetReasonCodesCompletedEventHandler GetReasonCodesCompleted;

        public event GetResponsibilityCodesCompletedEventHandler GetResponsibilityCodesCompleted;

        public event GetClientInstallersCompletedEventHandler GetClientInstallersCompleted;

        public event GetAccessoryManagementCompletedEventHandler GetAccessoryManagementCompleted;

        public event GetCustomSetupChargesCompletedEventHandler GetCustomSetupChargesCompleted;

        public event GetUserCacheOptionsCompletedEventHandler GetUserCacheOptionsCompleted;

        public event GetFaxDataTypeCompletedEventHandler GetFaxDataTypeCompleted;

        public event GetAllWarrantiesCompletedEventHandler GetAllWarrantiesCompleted;

        public event GetAllWarrantyLengthsCompletedEventHandler GetAllWarrantyLengthsCompleted;

        public event GetDataSetFromLicensedProcedureCompletedEventHandler GetDataSetFromLicensedProcedureCompleted;

        public event GetClientDisclaimersForUserCompletedEventHandler GetClientDisclaimersForUserCompleted;

        public event AddToEmailQueueCompletedEventHandler AddToEmailQueueCompleted;

        public event CheckUserAccessToResourceSchedulesCompletedEventHandler CheckUserAccessToResourceSchedulesCompleted;

        public event CheckUserAvailabilityCompletedEventHandler CheckUserAvailabilityCompleted;

        public event DeleteAppointmentCompletedEventHandler DeleteAppointmentCompleted;

        public event DeleteResourceGroupCompletedEventHandler DeleteResourceGroupCompleted;

        public event FillHistoricalServiceTableCompletedEventHandler FillHistoricalServiceTableCompleted;

        public event GetAllUsersCompletedEventHandler GetAllUsersCompleted;

        public event GetAppointmentCancellationReasonsCompletedEventHandler GetAppointmentCancellationReasonsCompleted;

        public event GetAvailableSchedulePercentagesCompletedEventHandler GetAvailableSchedulePercentagesCompleted;

        public event GetClientInformationCompletedEventHandler GetClientInformationCompleted;

        public event GetContactsForResourceGroupCompletedEventHandler GetContactsForResourceGroupCompleted;

        public event GetHistoricalServiceTableCompletedEventHandler GetHistoricalServiceTableCompleted;

        public event GetLineItemsForQuoteCompletedEventHandler GetLineItemsForQuoteCompleted;

        public event GetTouchTimeDataSetCompletedEventHandler GetTouchTimeDataSetCompleted;

        public event GetTouchTimeInfoForQuoteCompletedEventHandler GetTouchTimeInfoForQuoteCompleted;

        public event GetScheduleInfoForGroupByDateCompletedEventHandler GetScheduleInfoForGroupByDateCompleted;

        public event GetSchedulableUsersCompletedEventHandler GetSchedulableUsersCompleted;

        public event GetServiceInfoForAppointmentCompletedEventHandler GetServiceInfoForAppointmentCompleted;

        public event GetServiceInfoForQuoteCompletedEventHandler GetServiceInfoForQuoteCompleted;

        public event GetServiceQuoteSearchResultsCompletedEventHandler GetServiceQuoteSearchResultsCompleted;

        public event GetUnavailableDatesForResourceGroupCompletedEventHandler GetUnavailableDatesForResourceGroupCompleted;

        public event GetUnavailableDatesForUserCompletedEventHandler GetUnavailableDatesForUserCompleted;

        public event LoadAppointmentsForContactsCompletedEventHandler LoadAppointmentsForContactsCompleted;

        public event LoadResourceGroupsCompletedEventHandler LoadResourceGroupsCompleted;

        public event SaveAppointmentCompletedEventHandler SaveAppointmentCompleted;

        public event SaveAppointmentCancellationReasonsCompletedEventHandler SaveAppointmentCancellationReasonsCompleted;

        public event SaveResourceGroupCompletedEventHandler SaveResourceGroupCompleted;

        public event GetUserCompletedEventHandler GetUserCompleted;

        public event GetUserLastUpdateCompletedEventHandler GetUserLastUpdateCompleted;

        public event GetUserEmailCompletedEventHandler GetUserEmailCompleted;

        public event GetDealerVendorsCompletedEventHandler GetDealerVendorsCompleted;

        public event GetPKVendorsCompletedEventHandler GetPKVendorsCompleted;

        public event LoadWorkflowStatusCompletedEventHandler LoadWorkflowStatusCompleted;

        public event LoadWorkflowGroupCompletedEventHandler LoadWorkflowGroupCompleted;

        public event LoadEnvironmentInfoCompletedEventHandler LoadEnvironmentInfoCompleted;

        public event GetAllWorkflowsCompletedEventHandler GetAllWorkflowsCompleted;

        public event SaveWorkflowCompletedEventHandler SaveWorkflowCompleted;

        public event DeleteWorkflowCompletedEventHandler DeleteWorkflowCompleted;

        public event GetAllTasksCompletedEventHandler GetAllTasksCompleted;

        public event SaveTaskCompletedEventHandler SaveTaskCompleted;

        public event GetAllWorkflowGroupsCompletedEventHandler GetAllWorkflowGroupsCompleted;

        public event GetWorkflowGroupCompletedEventHandler GetWorkflowGroupCompleted;

        public event SaveWorkflowGroupCompletedEventHandler SaveWorkflowGroupCompleted;

        public event GetCountTasksWithWorkflowGroupCompletedEventHandler GetCountTasksWithWorkflowGroupCompleted;

        public event GetCountTasksWithTaskIDCompletedEventHandler GetCountTasksWithTaskIDCompleted;

        public event DeleteWorkflowGroupCompletedEventHandler DeleteWorkflowGroupCompleted;

        public event DeleteTaskCompletedEventHandler DeleteTaskCompleted;

        public event FindWorkflowCompletedEventHandler FindWorkflowCompleted;

        public event SaveQuoteWFInfoCompletedEventHandler SaveQuoteWFInfoCompleted;

        public event DeleteQuoteWFInfoCompletedEventHandler DeleteQuoteWFInfoCompleted;

        public event GetAllQuoteWFInfosCompletedEventHandler GetAllQuoteWFInfosCompleted;

        public event GetQuoteWFInfosForUserCompletedEventHandler GetQuoteWFInfosForUserCompleted;

        public event GetQuoteTasksForUserCompletedEventHandler GetQuoteTasksForUserCompleted;

        public event GetCustomProcessQuoteTasksForUserCompletedEventHandler GetCustomProcessQuoteTasksForUserCompleted;

        public event GetCustomProcessTasksForUserCompletedEventHandler GetCustomProcessTasksForUserCompleted;

        public event GetLineItemInfoCompletedEventHandler GetLineItemInfoCompleted;

        public event GetLineItemInfoVersionedCompletedEventHandler GetLineItemInfoVersionedCompleted;

        public event GetNotificationsForUserCompletedEventHandler GetNotificationsForUserCompleted;

        public event GetQuoteWFInfoCompletedEventHandler GetQuoteWFInfoCompleted;

        public event SaveWorkflowUnavailableDatesCompletedEventHandler SaveWorkflowUnavailableDatesCompleted;

        public event GetWorkflowUnavailableDatesCompletedEventHandler GetWorkflowUnavailableDatesCompleted;

        public event GetLicenseIDsForUserCompletedEventHandler GetLicenseIDsForUserCompleted;

        public event GetLicenseIDForClientCompletedEventHandler GetLicenseIDForClientCompleted;

        public event GetLicensedApplicationsCompletedEventHandler GetLicensedApplicationsCompleted;

        public event GetLicensesCompletedEventHandler GetLicensesCompleted;

        public event GetClientsToLicensesCompletedEventHandler GetClientsToLicensesCompleted;

        public event DealerCallBackNeedsQuestionCompletedEventHandler DealerCallBackNeedsQuestionCompleted;

        public event DealerCallBackSaveResponseCompletedEventHandler DealerCallBackSaveResponseCompleted;

        public event GetInstallationChargesAllCompletedEventHandler GetInstallationChargesAllCompleted;

        public event GetInstallationChargesAllVersionedCompletedEventHandler GetInstallationChargesAllVersionedCompleted;

        public event GetInstallationCategoriesCompletedEventHandler GetInstallationCategoriesCompleted;

        public event GetInstallationCategoriesVersionedCompletedEventHandler GetInstallationCategoriesVersionedCompleted;

        public event InstallationCategoriesDeleteCompletedEventHandler InstallationCategoriesDeleteCompleted;

        public event SaveInstallationCategoryListCompletedEventHandler SaveInstallationCategoryListCompleted;

        public event DeleteInstallationChargesCompletedEventHandler DeleteInstallationChargesCompleted;

        public event SaveInstallationChargesCompletedEventHandler SaveInstallationChargesCompleted;

        public event AuthenticateMachineIDCompletedEventHandler AuthenticateMachineIDCompleted;

        public event GetClientsToReportsAssociationSettingCompletedEventHandler GetClientsToReportsAssociationSettingCompleted;

        public event GetClientTaxCodesCompletedEventHandler GetClientTaxCodesCompleted;

        public event GetPriceBooksCompletedEventHandler GetPriceBooksCompleted;

        public event GetQuoteHeaderExpandableFieldsCompletedEventHandler GetQuoteHeaderExpandableFieldsCompleted;

        public event GetQuoteTemplatesCompletedEventHandler GetQuoteTemplatesCompleted;

        public event GetDealerCustomerPaymentTermsCompletedEventHandler GetDealerCustomerPaymentTermsCompleted;

        public event GetDealerCustomerPaymentTermsListCompletedEventHandler GetDealerCustomerPaymentTermsListCompleted;

        public event GetExcludeDaysCompletedEventHandler GetExcludeDaysCompleted;

        public event GetDiscountCodesCompletedEventHandler GetDiscountCodesCompleted;

        public event GetPreferencesGlobalChangesCompletedEventHandler GetPreferencesGlobalChangesCompleted;

        public event GetPreferencesGlobalChanges2CompletedEventHandler GetPreferencesGlobalChanges2Completed;

        public event GetPreferencesGlobalChangesTranslationsCompletedEventHandler GetPreferencesGlobalChangesTranslationsCompleted;

        public event GetServerTimeStampCompletedEventHandler GetServerTimeStampCompleted;

        public event FillUserDataCompletedEventHandler FillUserDataCompleted;

        public event GetAllReportsCompletedEventHandler GetAllReportsCompleted;

        public event GetClientsToReportsCompletedEventHandler GetClientsToReportsCompleted;

        public event GetPromotionsCompletedEventHandler GetPromotionsCompleted;

        public event GetPromotions2CompletedEventHandler GetPromotions2Completed;

        public event GetPromotionsForClientsCompletedEventHandler GetPromotionsForClientsCompleted;

        public event GetPromotionsForClients2CompletedEventHandler GetPromotionsForClients2Completed;

        public event GetPromotionDiscountsCompletedEventHandler GetPromotionDiscountsCompleted;

        public event GetPromotionDiscounts2CompletedEventHandler GetPromotionDiscounts2Completed;

        public event GetPromotionsDiscountOverridesForClientsCompletedEventHandler GetPromotionsDiscountOverridesForClientsCompleted;

        public event GetPromotionsDiscountOverridesForClients2CompletedEventHandler GetPromotionsDiscountOverridesForClients2Completed;

        public event GetDiscountsCompletedEventHandler GetDiscountsCompleted;

        public event GetDiscounts2CompletedEventHandler GetDiscounts2Completed;

        public event GetUserDiscountsCompletedEventHandler GetUserDiscountsCompleted;

        public event GetUserDiscounts2CompletedEventHandler GetUserDiscounts2Completed;

        public event GetUserGroupsCompletedEventHandler GetUserGroupsCompleted;

        public event AuthenticateUserSimpleCompletedEventHandler AuthenticateUserSimpleCompleted;

        public event AuthenticateUserAppCompletedEventHandler AuthenticateUserAppCompleted;

        public event AuthenticateUserCompletedEventHandler AuthenticateUserCompleted;

        public event AcquireCacheManagerLockCompletedEventHandler AcquireCacheManagerLockCompleted;
    }
}
