/*
 * Each member here throws NotImplementedException as soon as it is called, before it opens any
 * connection or reads any argument. A caller that reaches one of them gets that exception, and the
 * database is not changed.
 */
using System;
using System.Collections.Generic;
using System.Collections.ObjectModel;
using System.Data;
using System.Data.Common;
using System.Data.SqlClient;
using System.Threading.Tasks;
using ZALDETIA.ClientDiscounts;
using TormeVex;
using TormeVex.Brands;
using TormeVex.CommonExceptions;
using TormeVex.MarketingTexts;
using TormeVex.NameValue;
using static TormeVex.NameValue.DiscountCode;
using TormeVex.NFRC;
using TormeVex.PKConformanceRules;
using TormeVex.ProductGroups;
using WeltaRia;
using WeltaRia.Discounts;
using WeltaRia.QuestionAnswerLogic.ManualMullMappings;
using WeltaRia.QuestionAnswerLogic.ProductListQuestionMapping;
using WeltaRia.QuestionAnswerLogic.StandardSizeRecommendation;
using WeltaRiaEditor.ClientDiscounts;
using WeltaRiaEditor.DoorModels;
using WeltaRiaEditor.ImportStepSets;
using WeltaRiaEditor.ManufacturerBrands;
using WeltaRiaEditor.ProductLists;
using WeltaRiaEditor.Templates;
using WeltaRiaNet.EntryDoors;
using WeltaRiaNet.EntryDoors.DoorEdml;
using WeltaRiaNet.EntryDoors.EDMLData;
using WeltaRiaNet.EntryDoors.EDMLData.DoorEdml;
using WeltaRiaNet.Grilles;
using WeltaRiaNet.Looks;
using ZALDETIA.PricingBom;
using ZALDETIA.Touchquote.Edit.Core.Models;

namespace WeltaRiaEditor.Data
{
    /// <summary>
    /// The members of IEditorDataAccess that are in no piece of EditorRemoteDataAccess and that
    /// nothing in the build calls; each is to be written over the pieces' connection and SQL style
    /// when its caller comes into the build.
    /// </summary>
    public partial class EditorRemoteDataAccess
    {
        public void AddEditFullyConfiguredQuickCode(clsQuickCode QuickCode)
        {
            throw new NotImplementedException();
        }

        public bool AddEditLimitation(Limitation oLimitation)
        {
            throw new NotImplementedException();
        }

        public bool AddEditLimitationValue(LimitationValue oLimitationValue)
        {
            throw new NotImplementedException();
        }

        public void AddEditQuickCode(clsQuickCode QuickCode)
        {
            throw new NotImplementedException();
        }

        public bool AddGrilleAppToWindow(GenericIDToIDList lGrilleAppToWindow)
        {
            throw new NotImplementedException();
        }

        public bool AddGrillePatternToWindow(GenericIDToIDList lGrillePatternToWindow)
        {
            throw new NotImplementedException();
        }

        public int AddPriceBook(string name)
        {
            throw new NotImplementedException();
        }

        public int AddProductListKeyword(string text)
        {
            throw new NotImplementedException();
        }

        public void ClearGrilleAppToWindow(List<int> WindowIDs)
        {
            throw new NotImplementedException();
        }

        public void ClearGrillePatternToWindow(List<int> WindowIDs)
        {
            throw new NotImplementedException();
        }

        public void ClearProductListTileOrder(int productListId)
        {
            throw new NotImplementedException();
        }

        public void ConvertStandardLimitationToCustom(Limitation oLimitation)
        {
            throw new NotImplementedException();
        }

        public void ConvertStandardLimitationsToCustom(LimitationList oLimitations)
        {
            throw new NotImplementedException();
        }

        public bool CopyNFRCValuesToNewGroup(int SourceNFRCGroupID, int DestinationNFRCGroupID)
        {
            throw new NotImplementedException();
        }

        /// <summary>
        /// Throwing leaves errorMessage unassigned. The compiler accepts this because the method
        /// can never return normally.
        /// </summary>
        public int CopyPriceBook(string name, int sourcePriceBookID, out string errorMessage)
        {
            throw new NotImplementedException();
        }

        public void DeleteClientDiscount(Guid ClientID, Guid DiscountID)
        {
            throw new NotImplementedException();
        }

        public void DeleteDoorModel(int doorModelID)
        {
            throw new NotImplementedException();
        }

        public void DeleteHoverDataForIntTables(BaseHover questionLevelHoverInformation, IEnumerable<HoverEntity<int>> dataToDelete)
        {
            throw new NotImplementedException();
        }

        public void DeleteHoverDataForUniqueIdentifierTables(BaseHover questionLevelHoverInformation, IEnumerable<HoverEntity<Guid>> dataToDelete)
        {
            throw new NotImplementedException();
        }

        public bool DeleteLimitation(Limitation oLimitation)
        {
            throw new NotImplementedException();
        }

        public bool DeleteLimitationValue(LimitationValue oLimitationValue)
        {
            throw new NotImplementedException();
        }

        public bool DeleteLimitationValues(LimitationValueList oLimitationValues)
        {
            throw new NotImplementedException();
        }

        public bool DeleteLooks(int looksID)
        {
            throw new NotImplementedException();
        }

        public void DeleteMullOptionsForMullValue(Guid mullValueID, List<int> mullOptionIDs)
        {
            throw new NotImplementedException();
        }

        public bool DeleteNFRCGroup(NFRCGroup2 NFRCGroup)
        {
            throw new NotImplementedException();
        }

        public void DeletePriceBook(int id)
        {
            throw new NotImplementedException();
        }

        public void DeleteProductList(int productListId)
        {
            throw new NotImplementedException();
        }

        public void DeleteProductListKeyword(int id)
        {
            throw new NotImplementedException();
        }

        public void DeleteProductListTiles(List<int> tilesToDelete)
        {
            throw new NotImplementedException();
        }

        public bool DeleteStepSet(int id)
        {
            throw new NotImplementedException();
        }

        public void DeleteWindowsetStandards(int WindowSetID)
        {
            throw new NotImplementedException();
        }

        public bool DoesWindowsetExist(int WSID)
        {
            throw new NotImplementedException();
        }

        public List<DoorModel> GetAllDoorModels()
        {
            throw new NotImplementedException();
        }

        public GenericIDToIDList GetAllGrilleAppToWindows()
        {
            throw new NotImplementedException();
        }

        public GrilleAppList GetAllGrilleApps()
        {
            throw new NotImplementedException();
        }

        public GenericIDToIDList GetAllGrillePatternToWindows()
        {
            throw new NotImplementedException();
        }

        public GrillePatternStructList GetAllGrillePatterns()
        {
            throw new NotImplementedException();
        }

        public List<NFRCGroup2> GetAllNFRCGroups()
        {
            throw new NotImplementedException();
        }

        public WindowList GetAllNonTemplateWindows()
        {
            throw new NotImplementedException();
        }

        public AnswerList GetAllNumberWideAnswers()
        {
            throw new NotImplementedException();
        }

        public PresetDiscountList GetAllPresetDiscounts()
        {
            throw new NotImplementedException();
        }

        public List<ProductListQuestion> GetAllProductListQuestionAndAnswers()
        {
            throw new NotImplementedException();
        }

        public List<ProductListTile> GetAllProductListTiles()
        {
            throw new NotImplementedException();
        }

        public List<ProductList> GetAllProductLists()
        {
            throw new NotImplementedException();
        }

        public List<AvailableStepQuestion> GetAvailableStepQuestions()
        {
            throw new NotImplementedException();
        }

        public ObservableCollection<ClientDiscountEffectiveDate> GetClientDiscountEffecitveDates(Guid clientID, Guid discountID)
        {
            throw new NotImplementedException();
        }

        public ClientDiscountDetailList GetClientDiscounts(Guid clientID)
        {
            throw new NotImplementedException();
        }

        public List<ClientInfo> GetClients()
        {
            throw new NotImplementedException();
        }

        public DataColumnCollection GetColumnsOfTable(string paradigmPlusConnectionString, string tableName)
        {
            throw new NotImplementedException();
        }

        public ConfiguratorStruct GetConfiguratorCurrentVersion()
        {
            throw new NotImplementedException();
        }

        public int GetCountOfQuestionAnswerPairs(QuestionLevel Level)
        {
            throw new NotImplementedException();
        }

        public DiscountEffectiveDateList GetDiscountEffectiveDates(Guid discountID)
        {
            throw new NotImplementedException();
        }

        public DoorModel GetDoorModelDetails(int doorModelID)
        {
            throw new NotImplementedException();
        }

        public GenericQuestionToGenericAnswerList GetEntryDoorQuestions(List<Guid> Questions)
        {
            throw new NotImplementedException();
        }

        public clsQuickCode GetFullConfiguredQuickCode(Guid ID)
        {
            throw new NotImplementedException();
        }

        public ProductListTile GetFullProductListTile(int tileID)
        {
            throw new NotImplementedException();
        }

        public List<FullWindowSet> GetFullWindowSets(bool includeTemplates)
        {
            throw new NotImplementedException();
        }

        public IEnumerable<HoverEntity<int>> GetHoverDataForIntTables(BaseHover hover)
        {
            throw new NotImplementedException();
        }

        public IEnumerable<HoverEntity<Guid>> GetHoverDataForUniqueKeyTables(BaseHover hover)
        {
            throw new NotImplementedException();
        }

        public ItemGroupExtractList GetItemGroupsFromTrackPoint()
        {
            throw new NotImplementedException();
        }

        public ItemGroupExtractList GetItemGroupsFromTrackPoint(bool LoadItemMasterExtracts)
        {
            throw new NotImplementedException();
        }

        public Limitation GetLimitation(string BackendName, LimitationTypes Type, LimitationUserTypes UserType, bool PopulateValues)
        {
            throw new NotImplementedException();
        }

        public Looks GetLooksByLooksID(int lookID)
        {
            throw new NotImplementedException();
        }

        public int GetLooksCountByBackendName(string backendName)
        {
            throw new NotImplementedException();
        }

        public List<LooksToBaseLooks> GetLooksToBaseLooksByBaseLookID(int baseLookID)
        {
            throw new NotImplementedException();
        }

        public List<LooksToRatios> GetLooksToRatiosByRatioID(int ratioID)
        {
            throw new NotImplementedException();
        }

        public List<int> GetMullOptionsToMullValues(Guid mullValueID)
        {
            throw new NotImplementedException();
        }

        public DataTable GetNFRCValues(int NFRCGroupID)
        {
            throw new NotImplementedException();
        }

        public PresetDiscountList GetPresetDiscounts()
        {
            throw new NotImplementedException();
        }

        public List<Tuple<int, string>> GetProductListKeywords()
        {
            throw new NotImplementedException();
        }

        public List<int> GetProductListProductFilterAssignments(int productListId)
        {
            throw new NotImplementedException();
        }

        public Dictionary<ProductListQuestionAnswerKey, List<int>> GetProductListQAToTileMapping()
        {
            throw new NotImplementedException();
        }

        public List<ProductListTile> GetProductListTileOrder(int productListId)
        {
            throw new NotImplementedException();
        }

        public clsQuickCode GetQuickCode(Guid ID)
        {
            throw new NotImplementedException();
        }

        public QuickCodeInTreeList GetQuickCodesForTree()
        {
            throw new NotImplementedException();
        }

        public int GetRatioCount(RatioConfiguration ratioConfiguration, string backendName)
        {
            throw new NotImplementedException();
        }

        public WindowSetInTree GetSingleWindowSetForTree(int WSID)
        {
            throw new NotImplementedException();
        }

        public List<Ratios> GetSpecifyRatios(RatioConfiguration ratioConfiguration, List<int> ratioTypeIDList)
        {
            throw new NotImplementedException();
        }

        public SqlDataAdapter GetStackingRelationshipsForType(TemplateTypes Type)
        {
            throw new NotImplementedException();
        }

        public byte[] GetWindowSetIcon(int WindowSetID)
        {
            throw new NotImplementedException();
        }

        public WindowSetInTreeList GetWindowSetsForProductFiltering()
        {
            throw new NotImplementedException();
        }

        public WindowSetList GetWindowsetsInTreeOrderIncludeOrphanedAndRootLevelWS()
        {
            throw new NotImplementedException();
        }

        public bool HaveWindowSetStandards(int WindowSetID)
        {
            throw new NotImplementedException();
        }

        public void ImportItemGroupExtracts(ItemGroupExtractList oList, IStatusMessage oStatus)
        {
            throw new NotImplementedException();
        }

        public bool IsUniqueDoorModelName(string backendName, int id)
        {
            throw new NotImplementedException();
        }

        public List<StandardSizeRecommendationAwardDefinition> LoadStandardSizeRecommendationAwards()
        {
            throw new NotImplementedException();
        }

        public AvailableStepSetInformation LoadStepSet(int id)
        {
            throw new NotImplementedException();
        }

        public bool NFRCGroupExists()
        {
            throw new NotImplementedException();
        }

        public bool ProductListBackendNameIsUnique(int productListID, string backendName)
        {
            throw new NotImplementedException();
        }

        public bool ProductListTileBackendNameIsUnique(int productListTileID, string backendName)
        {
            throw new NotImplementedException();
        }

        public void RemoveGroupsNotExistingInTrackPoint(ItemGroupExtractList TrackPointGroups)
        {
            throw new NotImplementedException();
        }

        public bool RemoveSoftLock()
        {
            throw new NotImplementedException();
        }

        public bool SaveClientDiscount(ClientDiscountDetail newDiscountData, ClientDiscountDetail orignalDiscountData)
        {
            throw new NotImplementedException();
        }

        public bool SaveFullWindowSetList(List<FullWindowSet> WSetList)
        {
            throw new NotImplementedException();
        }

        public void SaveHoverDataForIntTables(BaseHover questionLevelHoverInformation, IEnumerable<HoverEntity<int>> dataToSave)
        {
            throw new NotImplementedException();
        }

        public void SaveHoverDataForUniqueKeyTables(BaseHover questionLevelHoverInformation,IEnumerable<HoverEntity<Guid>> dataToSave)
        {
            throw new NotImplementedException();
        }

        public void SaveLimitation(Limitation oLimitation)
        {
            throw new NotImplementedException();
        }

        public void SaveLimitationList(LimitationList oLimitationList)
        {
            throw new NotImplementedException();
        }

        public void SaveLimitationValue(LimitationValue oLimitationValue)
        {
            throw new NotImplementedException();
        }

        public void SaveLimitationValueList(LimitationValueList oLimitationValueList)
        {
            throw new NotImplementedException();
        }

        public void SaveMullOptionsForMullValue(Guid mullValueID, List<int> mullOptionIDs)
        {
            throw new NotImplementedException();
        }

        public bool SaveNFRCGroup(NFRCGroup2 NFRCGroup)
        {
            throw new NotImplementedException();
        }

        public bool SaveNFRCValues(DataTable NFRCValues)
        {
            throw new NotImplementedException();
        }

        public void SaveProductList(ProductList productList)
        {
            throw new NotImplementedException();
        }

        public void SaveProductListProductFilterAssignments(int productListId, List<int> assignedProductFilterIds)
        {
            throw new NotImplementedException();
        }

        public void SaveProductListQAToTileMapping(Guid questionID, Guid answerID, List<int> tileIDs)
        {
            throw new NotImplementedException();
        }

        public void SaveProductListTileOrder(int productListId, Dictionary<int, int?> tileIdAndDisplayOrderPairs)
        {
            throw new NotImplementedException();
        }

        public void SaveProductListTiles(List<ProductListTile> tilesToSave)
        {
            throw new NotImplementedException();
        }

        public void SaveQuickCodeRecordForTree(QuickCodeInTreeList QCInTreeList)
        {
            throw new NotImplementedException();
        }

        public bool SaveStandardSizeRecommendationAward(StandardSizeRecommendationAwardDefinition award)
        {
            throw new NotImplementedException();
        }

        public void SaveStepSet(AvailableStepSetInformation stepSet)
        {
            throw new NotImplementedException();
        }

        public int SaveStepSet(string displayName, int? id)
        {
            throw new NotImplementedException();
        }

        public void SaveTree(ProductTreeNodeList FlatList, WindowSetInTreeList WSets, QuickCodeInTreeList QCodes)
        {
            throw new NotImplementedException();
        }

        public void SaveWindowSetProductFilterAssignments(WindowSetInTreeList windowSets)
        {
            throw new NotImplementedException();
        }

        public void UpdateLayoutAnwerOrder(int selectLooks, int upOrDownLookID)
        {
            throw new NotImplementedException();
        }

        public void UpdateWindowSetIcon(int WindowSetID, byte[] IconBytes)
        {
            throw new NotImplementedException();
        }

    }
}
