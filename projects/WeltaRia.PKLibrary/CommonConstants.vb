' Holds the library's shared names, feature switches and nested enums, loads an encrypted settings
' file into a shared dictionary, and builds process-wide SQL connections from it. On first use of
' the type, MilenixPKSettings is filled before the connection fields, since each connection string
' is read through GetMilenixPKSetting; connections start unopened until
' MilenixSQLConnection_OpenIfClosed opens them. The other shared functions are separate helpers:
' bay and bow angles, question back-end values with answer repair, late-bound calls into a library
' class, fraction text conversion, a per-window attribute cache and recursive sub-unit search.
Imports System.Data.SqlClient
Imports System.Drawing
Imports TormeVex.Security
Imports ZALDETIA.Controls.RenderControl
''' <summary>
''' Every member is Const, Shared or a nested type, so the class is used through its name and never
''' needs an instance. Because it inherits NonCS_CommonConstants, that base's shared members are
''' also reachable through CommonConstants.
''' </summary>
Public Class CommonConstants
    Inherits NonCS_CommonConstants

#Region "Questions"

#Region "PK Control"
    Public Const AfterConfigurationLoadedHasRun As String = "AfterConfigurationLoadedHasRun"
#End Region

#Region "Radius DLO change"
    ''' <summary>
    ''' The key text is RadiusDLODimensionChangedList, not the constant's own name, so a search for
    ''' only one of the two will not find every place this key is used.
    ''' </summary>
    Public Const RadiusDLODimensionChangeKey As String = "RadiusDLODimensionChangedList"
    Public Const RadiusDLODropDimensionName As String = "Drop"
    Public Const RadiusDLOCustomDropDimensionName As String = "Custom Drop"
    Public Const RadiusDLOWidthDimensionName As String = "DLO Width"
    Public Const RadiusDLOHeightDimensionName As String = "DLO Height"
    Public Const RadiusDLOShortSideDimensionName As String = "DLO Short Side"
    Public Const RadiusDLORadiusDimensionName As String = "DLO Radius"
    Public Const RadiusDLOShapeDimensionName As String = "DLO Shape"
    Public Const RadiusDLOGlassShapeDimensionName As String = "Glass Shape"
    Public Const RadiusDLORadiusTypeDimensionName As String = "Radius Type"
    Public Const RadiusDLOFacingDimensionName As String = "DLO Radius Facing"
    Public Const RadiusDLOXAxisDimensionName As String = "DLO X-Axis"
    Public Const RadiusDLOYAxisDimensionName As String = "DLO Y-Axis"
    Public Const RadiusDLOInRectangleQuestionName As String = "Radius In Rectangle"
    Public Const RadiusDLODrawRadiusQuestionName As String = "Draw Simulated Arch"
    ''' <summary>
    ''' Each Overall name is the matching name above with Overall put in front: DLO Short Side, DLO
    ''' Radius, Radius Type and DLO Radius Facing.
    ''' </summary>
    Public Const RadiusDLOOverallShortSideDimensionName As String = "Overall DLO Short Side"
    Public Const RadiusDLOOverallRadiusDimensionName As String = "Overall DLO Radius"
    Public Const RadiusDLOOverallRadiusTypeDimensionName As String = "Overall Radius Type"
    Public Const RadiusDLOOverallFacingDimensionName As String = "Overall DLO Radius Facing"
#End Region

#Region "Description"
    ''' <summary>
    ''' These switches are Const, so their values are compiled into every caller that reads them. An
    ''' assembly built against an old value keeps that value until it is rebuilt.
    ''' </summary>
    Public Const SubUnitBreakoutsEnabled As Boolean = True
    Public Const BreakoutGlassSubUnits As Boolean = True
    Public Const BreakoutSashSubUnits As Boolean = False
    Public Const BreakoutSlabSubUnits As Boolean = False
    ''' <summary>
    ''' EnableLogging is False, so branches that test it cannot run until the constant is changed
    ''' and the code reading it is rebuilt.
    ''' </summary>
    Public Const EnableLogging As Boolean = False
    Public Const RemoveEmptyWindowBOMNodes As Boolean = False
    ''' <summary>
    ''' RemoveEmptyWindowBOMNodes and its _Custom twin hold opposite values. The two switches are
    ''' therefore not interchangeable, so check which one a caller reads before changing either.
    ''' </summary>
    Public Const RemoveEmptyWindowBOMNodes_Custom As Boolean = True
    Public Const UseStandardStopTypeLogic As Boolean = True
    ''' <summary>
    ''' The three attribute table IDs are held as strings rather than numbers. They compare as text
    ''' and need converting before any numeric use.
    ''' </summary>
    Public Const Description_AttrTableID_OverallSettings As String = "7"
    Public Const Description_AttrTableID_GroupSettings As String = "8"
    Public Const Description_AttrTableID_OptionSettings As String = "9"
    Public Const TipToTipMeasurementsAvailable As Boolean = True
    Public Const MiteredUnitDimensionName As String = "Corner Connection Type"

#End Region

#Region "Rating"
    Public Const UseStandardUnitRatingFunctionality As Boolean = True
    ''' <summary>
    ''' The trailing " - Hidden" is part of the question's name text and has to match the question
    ''' as written.
    ''' </summary>
    Public Const RatingRequiredQuestionName As String = "DP Rating Required - Hidden"
    Public Const RatingQuestionGroupName As String = "Performance"
    Public Const PositiveRatingQuestionName As String = "Desired Positive DP Rating"
    Public Const NegativeRatingQuestionName As String = "Desired Negative DP Rating"
    Public Const CalculatedOverallRatingQuestionName As String = "Current Calculated PG Rating"
    Public Const CalculatedPositiveRatingQuestionName As String = "Current Calculated Positive DP Rating"
    Public Const CalculatedNegativeRatingQuestionName As String = "Current Calculated Negative DP Rating"
    Public Const RatingValidationType As Integer = 5
    Public Const RatingDescriptionTextQuestionName As String = "Rating and Certification Info"
    Public Const RatingRequirementGroupID As String = "Rating Requirement Group ID"
#End Region

#Region "Line Object Tolerance and Precision"
    'determines if two points are close enough to be considered the same
    Public Const GenericLineTolerance = 0.0000125       '0.0000125 
    'determines if two points are distinct from each other
    Public Const GenericLinePrecision = 0.0000125       '0.0000125 
#End Region


#End Region

#Region "RestraintBarChange"
    ''' <summary>
    ''' Held as a unit count, in the same terms as the NumberWide property that BB_GetEdgeAngle
    ''' reads from a windowset.
    ''' </summary>
    Public Const MinNumberWide_BowConfiguration As Integer = 3
#End Region

#Region "Both Through Mulls"
    Public Const DefaultMullActionIfBothThrough As MullIntersectionActions = MullIntersectionActions.Pic_6f
#End Region

#Region "NFRC Calculation"
    Public Const NFRC_Calculated_Enabled As Boolean = True
    ''' <summary>
    ''' This is the same group text as RatingQuestionGroupName, so the rating questions and the
    ''' calculated NFRC questions share the group named Performance.
    ''' </summary>
    Public Const NFRC_Calculated_QuestionGroupName As String = "Performance"
    ''' <summary>
    ''' The calculated NFRC question names are short codes. Each one must match its question's name
    ''' exactly for a lookup by name to find it.
    ''' </summary>
    Public Const NFRC_UFactor_Calculated_QuestionName As String = "U-Value"
    Public Const NFRC_CondensationResistance_Calculated_QuestionName As String = "CR"
    Public Const NFRC_SolarHeatGainCoefficient_Calculated_QuestionName As String = "SHGC"
    Public Const NFRC_VisibleTransmittance_Calculated_QuestionName As String = "VT"
    Public Const NFRC_AirLeakage_Calculated_QuestionName As String = "AL"
#End Region

#Region "Triggers Migrated To CommonConstants"
    Public Const DimensionGroupName As String = "Dimensions"
    Public Const DisableStandardDimensionAnswerResetVisible As Boolean = True
    Public Const AlwaysSetCommonLockedToCheckWindowQuestions As Boolean = False
#End Region

#Region "Custom Angle Of Deflection"
    ''' <summary>
    ''' BB_GetAngleofDeflection reads this dimension only when the Angle Of Deflection dimension
    ''' gives a negative value.
    ''' </summary>
    Public Const CustomAngleOfDeflectionDimensionName As String = "Custom Angle of Deflection"
#End Region

#Region "Bay/Bow Offsets"

#Region "Layer Group IDs"
    Public Const BayBowOffsetsGroupID As Integer = 126
#End Region

#Region "Dimensional Entry Mode Names"
    Public Const FlankerAndCenterWidth_Angle As String = "Flanker and Center Width, Angle"
    Public Const Flanker_Center_OverallWidth As String = "Flanker, Center, Overall Width"
    Public Const OverallWidth_CenterWidth_Angle As String = "Overall Width, Center Width, Angle"
    Public Const OverallWidth_FlankerWidth_Angle As String = "Overall Width, Flanker Width, Angle"
    Public Const OverallWidth_Projection_Angle As String = "Overall Width, Projection, Angle"
    Public Const Overall_FlankerWidth_Projection As String = "Overall, Flanker Width, Projection"
    Public Const IndividualWidth_Angle As String = "Individual Width, Angle"
    Public Const Individual_OverallWidth As String = "Individual, Overall Width"
    Public Const OverallWidth_Angle As String = "Overall Width, Angle"
#End Region

    Public Const DimensionalEntryTypeDimensionName As String = "Dimensional Entry Type"
    Public Const IndividualFrameWidthDimensionName As String = "Individual Frame Width"
    Public Const FlankerFrameWidthDimensionName As String = "Flanker Frame Width"
    Public Const CenterFrameWidthDimensionName As String = "Center Frame Width"

    Public Const BayBowRoundingNumber As Integer = 5
    Public Const BayBowTipToTipUsesAngle As Boolean = False

    ''' <summary>
    ''' Most offset names come with UsedVertically and UsedHorizontally switches. Jamb Depth has
    ''' only the vertical one, and Mull Offset and the head and seat names have neither.
    ''' </summary>
    Public Const BayBow_FrameDepth As String = "Frame Depth"
    Public Const BayBow_FrameDepthUsedVertically As Boolean = True
    Public Const BayBow_FrameDepthUsedHorizontally As Boolean = True

    Public Const BayBow_BrickmouldDepth As String = "Brickmould Depth"
    Public Const BayBow_BrickmouldDepthUsedVertically As Boolean = True
    Public Const BayBow_BrickmouldDepthUsedHorizontally As Boolean = True

    Public Const BayBow_BrickmouldOverhang As String = "Brickmould Overhang"
    Public Const BayBow_BrickmouldOverhangUsedVertically As Boolean = True
    Public Const BayBow_BrickmouldOverhangUsedHorizontally As Boolean = True

    Public Const BayBow_BrickmouldOffset As String = "Brickmould Offset"
    Public Const BayBow_BrickmouldOffsetUsedVertically As Boolean = True
    Public Const BayBow_BrickmouldOffsetUsedHorizontally As Boolean = True

    Public Const BayBow_JambDepth As String = "Jamb Depth"
    Public Const BayBow_JambDepthUsedVertically As Boolean = True

    Public Const BayBow_JambOffset As String = "Jamb Offset"
    Public Const BayBow_JambOffsetUsedVertically As Boolean = True
    Public Const BayBow_JambOffsetUsedHorizontally As Boolean = True
    ''' <summary>
    ''' Only the jamb and mull offsets have an orientation name.
    ''' </summary>
    Public Const BayBow_JambOffsetOrientation As String = "Jamb Offset Orientation"

    Public Const BayBow_MullOffset As String = "Mull Offset"
    Public Const BayBow_MullOffsetOrientation As String = "Mull Offset Orientation"

    ''' <summary>
    ''' The combined Head And Seat Offset name is separate from the Head Offset and Seat Offset
    ''' names, so the three are distinct texts.
    ''' </summary>
    Public Const BayBow_HeadAndSeatOffset As String = "Head And Seat Offset"
    Public Const BayBow_HeadOffset As String = "Head Offset"
    Public Const BayBow_SeatOffset As String = "Seat Offset"


    Public Const BayBowWrappingQuestionGroupName As String = "Angle Bay Bow Accessory Options"
    ''' <summary>
    ''' HeadAndSeatQuestionName and JambOffsetQuestionName both hold Bay/Bow Type, so both refer to
    ''' one question. Renaming that question means changing both constants.
    ''' </summary>
    Public Const HeadAndSeatQuestionName As String = "Bay/Bow Type"

    Public Const JambOffsetQuestionName As String = "Bay/Bow Type"

    Public Const JambCustomDepthQuestionName As String = ""
    Public Const JambDepthQuestionName As String = ""
    Public Const BrickmouldDepthQuestionName As String = ""

    ''' <summary>
    ''' This is Public Shared, not Const: one mutable flag for the whole process that starts False.
    ''' Any caller can set it, and every later reader sees the new value.
    ''' </summary>
    Public Shared _IgnoreUserDimEntry As Boolean

#End Region

#Region "Extrusion Question Groups"
    ''' <summary>
    ''' Members from ContainsKey on have no explicit value, so they continue from Full_Defined =
    ''' 340: ContainsKey is 341 and YES_AtAllAvailableLocations is 367. Inserting a member into that
    ''' run renumbers every member after it, so an integer stored before the change would then name
    ''' a different member.
    ''' </summary>
    Public Enum MilenixInteriorMullCasingInfo
        Undefined = 0
        NA = 1
        ''' <summary>
        ''' The explicit values are grouped in bands. Undefined and NA are 0 and 1, Basic members
        ''' sit in the 100s, Standard in the 200s and Full in the 300s, stepping by 10 inside each
        ''' band.
        ''' </summary>
        Basic_Undefined = 100
        Basic_516Min = 110
        Basic_916Min = 120
        Basic_1316Min = 130
        Basic_1_316Min = 140
        Basic_1_1116Min = 150
        Basic_Defined = 160
        Standard_Undefined = 200
        Standard_Defined = 210
        Full_Undefined = 300
        Full_516 = 310
        Full_Flush = 320
        Full_FlushOr516 = 330
        Full_Defined = 340
        ContainsKey
        Extended1316
        Extended1_1116
        Extended1_316
        Flush
        Full
        FullJamb
        FullJambFlush
        FullJambToFullDepth
        FullJambUndetermined
        FullJambUpperHorizOnly
        MullJamb
        MullSpacerExteriorResponsibility
        MullSpecialtyExteriorResponsibility
        NoCasing
        NoCasingComplementary
        NoCasingTopOnly
        None
        NotApplicable
        Reveal516
        Reveal516Wide
        Standard1316
        Standard916
        StandardJamb
        StandardJambMatched
        SteelKneeWallResponsibility
        YES_AtAllAvailableLocations
    End Enum

#End Region

#Region "Milenix PK Settings from MilenixSettings.config.enc"
    ''' <summary>
    ''' Shared fields are initialized in declaration order when the type is first used. This
    ''' dictionary must stay above the connection fields below, because they read it through
    ''' GetMilenixPKSetting. If the settings file is missing, or reading it throws at any step,
    ''' this field is Nothing and every setting lookup returns Nothing.
    ''' </summary>
    Protected Shared MilenixPKSettings As Dictionary(Of String, String) = MilenixPKSettings_Initialize()
    ''' <summary>
    ''' Each connection is one instance shared by the whole process, created here without being
    ''' opened; MilenixSQLConnection_OpenIfClosed opens it. A connection whose setting is
    ''' missing is still created.
    ''' </summary>
    Public Shared MilenixSqlConnection_SharePoint As SqlConnection = SqlConnectionInitialize(CommonConstants.MilenixPKSetting.LocalConnectionString_SharePoint)
    ''' <summary>
    ''' The field names do not repeat the settings keys. This one reads the entry built from the
    ''' Current_Milenix connection setting, the _FENMERO fields read the matching _FENMERO settings,
    ''' and the Test_ and Live_ fields read the Test_ and Live_ settings.
    ''' </summary>
    Public Shared MilenixSqlConnection_ProQuote As SqlConnection = SqlConnectionInitialize(CommonConstants.MilenixPKSetting.LocalConnectionString_ProQuote)
    Public Shared MilenixSqlConnection_ProQuote_FENMERO As SqlConnection = SqlConnectionInitialize(CommonConstants.MilenixPKSetting.LocalConnectionString_ProQuote_FENMERO)
    Public Shared MilenixSqlConnection_Test_ProQuote As SqlConnection = SqlConnectionInitialize(CommonConstants.MilenixPKSetting.LocalConnectionString_Test_ProQuote)
    Public Shared MilenixSqlConnection_Test_ProQuote_FENMERO As SqlConnection = SqlConnectionInitialize(CommonConstants.MilenixPKSetting.LocalConnectionString_Test_ProQuote_FENMERO)
    Public Shared MilenixSqlConnection_Live_ProQuote As SqlConnection = SqlConnectionInitialize(CommonConstants.MilenixPKSetting.LocalConnectionString_Live_ProQuote)
    Public Shared MilenixSqlConnection_Live_ProQuote_FENMERO As SqlConnection = SqlConnectionInitialize(CommonConstants.MilenixPKSetting.LocalConnectionString_Live_ProQuote_FENMERO)

    ''' <summary>
    ''' PK settings from Configuration (MilenixSettings.config.enc file)
    ''' </summary>
    Public Enum MilenixPKSetting
        ''' <summary>
        ''' Dictionary keys come from ToString on these members, so every member needs a
        ''' distinct value; two members sharing a value would make ToString give one name for
        ''' both. Members without an explicit value continue from the one before.
        ''' SharePointWebservice_UserID is 11 and CutstockTemplateInstructions_ViewName is 43,
        ''' which leaves 44 to 49 free before API_FENMEROWebCP_URL.
        ''' </summary>
        SystemName = 0
        ''' <summary>
        ''' Values 3, 6 and 9 are not used. CType(3, MilenixPKSetting) is therefore not a defined
        ''' member, and GetMilenixPKSetting returns Nothing for it through its IsDefined check.
        ''' </summary>
        LocalConnectionString_SharePoint = 1
        LocalConnectionString_ProQuote = 2
        LocalConnectionString_ProQuote_FENMERO = 4
        LocalConnectionString_Test_ProQuote = 5
        LocalConnectionString_Test_ProQuote_FENMERO = 7
        LocalConnectionString_Live_ProQuote = 8
        LocalConnectionString_Live_ProQuote_FENMERO = 10
        ''' <summary>
        ''' This member and the Password and Domain members after it are filled from the Credential
        ''' element named by the SharePointPK application's CredentialKey.
        ''' </summary>
        SharePointWebservice_UserID
        SharePointWebservice_Password
        SharePointWebservice_Domain
        ''' <summary>
        ''' Each list has three members in the order SiteURL, ListName, ViewName, and
        ''' MilenixPKSettings_Initialize fills all three from one List block.
        ''' </summary>
        FinishedPartTemplates_SiteURL
        FinishedPartTemplates_ListName
        FinishedPartTemplates_ViewName
        SpecialOrderHardware_SiteURL
        SpecialOrderHardware_ListName
        SpecialOrderHardware_ViewName
        CutstockTemplateParts_SiteURL
        CutstockTemplateParts_ListName
        CutstockTemplateParts_ViewName
        MilenixExtrusionTemplates_SiteURL
        MilenixExtrusionTemplates_ListName
        MilenixExtrusionTemplates_ViewName
        MilenixExtrusionMillParts_SiteURL
        MilenixExtrusionMillParts_ListName
        MilenixExtrusionMillParts_ViewName
        WoodPartsProfiles_SiteURL
        WoodPartsProfiles_ListName
        WoodPartsProfiles_ViewName
        WarehousePicklistProfiles_SiteURL
        WarehousePicklistProfiles_ListName
        WarehousePicklistProfiles_ViewName
        WoodPartsProfilesJointedToSize_SiteURL
        WoodPartsProfilesJointedToSize_ListName
        WoodPartsProfilesJointedToSize_ViewName
        WoodPartsRadiusTemplates_SiteURL
        WoodPartsRadiusTemplates_ListName
        WoodPartsRadiusTemplates_ViewName
        CutstockTemplateInstructions_SiteURL
        CutstockTemplateInstructions_ListName
        CutstockTemplateInstructions_ViewName
        ''' <summary>
        ''' Numbering restarts at 50. TokenURL through Environment take 51 to 56, which leaves 57 to
        ''' 59 free before the Custom block at 60.
        ''' </summary>
        API_FENMEROWebCP_URL = 50
        API_FENMEROWebCP_TokenURL
        API_FENMEROWebCP_SystemKey
        API_FENMEROWebCP_GrantType
        API_FENMEROWebCP_UserID
        API_FENMEROWebCP_Password
        API_FENMEROWebCP_Environment
        ''' <summary>
        ''' The Custom members run from 60 to 66, which leaves 67 to 69 free before 70.
        ''' </summary>
        API_FENMEROWebCP_Custom_URL = 60
        API_FENMEROWebCP_Custom_TokenURL
        API_FENMEROWebCP_Custom_SystemKey
        API_FENMEROWebCP_Custom_GrantType
        API_FENMEROWebCP_Custom_UserID
        API_FENMEROWebCP_Custom_Password
        API_FENMEROWebCP_Custom_Environment
        ''' <summary>
        ''' The WCFService members take 70 to 76, which leaves 77 to 79 free.
        ''' </summary>
        API_MilenixWCFService_URL = 70
        API_MilenixWCFService_TokenURL
        API_MilenixWCFService_SystemKey
        API_MilenixWCFService_GrantType
        API_MilenixWCFService_UserID
        API_MilenixWCFService_Password
        API_MilenixWCFService_Environment
        ''' <summary>
        ''' The ReportsWCF members take 80 to 86, and 87 to 99 are free before InfoLinkURL.
        ''' </summary>
        API_MilenixReportsWCF_URL = 80
        API_MilenixReportsWCF_TokenURL
        API_MilenixReportsWCF_SystemKey
        API_MilenixReportsWCF_GrantType
        API_MilenixReportsWCF_UserID
        API_MilenixReportsWCF_Password
        API_MilenixReportsWCF_Environment
        ''' <summary>
        ''' Members after InfoLinkURL count up from 101, so ActivePKVersionSetting is 101 and
        ''' CompanyName is 102. Inserting a member anywhere in this run shifts every later value by
        ''' one.
        ''' </summary>
        InfoLinkURL = 100
        ActivePKVersionSetting
        CompanyName
        Milenix_SP_Inventory_WarehousePicklist_List
        Milenix_SP_Inventory_WarehousePicklist_Tbl
        Milenix_SP_Inventory_WarehousePicklist_View
        Milenix_SP_WoodParts_Profiles_List
        Milenix_SP_WoodParts_Profiles_Tbl
        Milenix_SP_WoodParts_Profiles_View
        Milenix_SP_WoodParts_ProfilesJTS_List
        Milenix_SP_WoodParts_ProfilesJTS_Tbl
        Milenix_SP_WoodParts_ProfilesJTS_View
        Milenix_SP_WoodParts_RadiusTemp_List
        Milenix_SP_WoodParts_RadiusTemp_Tbl
        Milenix_SP_WoodParts_RadiusTemp_View
        MilenixAPIBaseURL_FENMEROWebCP
        MilenixAPIBaseURL_FENMEROWebCP_Custom
        MilenixAPIBaseURL_MilenixReportsWCF
        MilenixAPIBaseURL_MilenixWCFService
        MilenixAPIEnvironment_FENMEROWebCP
        MilenixAPIEnvironment_FENMEROWebCP_Custom
        MilenixAPIEnvironment_MilenixReportsWCF
        MilenixAPIEnvironment_MilenixWCFService
        MilenixAPIGrantType_FENMEROWebCP
        MilenixAPIGrantType_FENMEROWebCP_Custom
        MilenixAPIGrantType_MilenixReportsWCF
        MilenixAPIGrantType_MilenixWCFService
        MilenixAPIPassword_FENMEROWebCP
        MilenixAPIPassword_FENMEROWebCP_Custom
        MilenixAPIPassword_MilenixReportsWCF
        MilenixAPIPassword_MilenixWCFService
        MilenixAPISystemKey_FENMEROWebCP
        MilenixAPISystemKey_FENMEROWebCP_Custom
        MilenixAPISystemKey_MilenixReportsWCF
        MilenixAPISystemKey_MilenixWCFService
        MilenixAPITokenURL_FENMEROWebCP
        MilenixAPITokenURL_FENMEROWebCP_Custom
        MilenixAPITokenURL_MilenixReportsWCF
        MilenixAPITokenURL_MilenixWCFService
        MilenixAPIUserID_FENMEROWebCP
        MilenixAPIUserID_FENMEROWebCP_Custom
        MilenixAPIUserID_MilenixReportsWCF
        MilenixAPIUserID_MilenixWCFService
        MilenixDashboardBaseURL
        MilenixPKMode
        Mode
        PKVersion
        ProductLine
        Server
        SharepointWSDM
        SharepointWSPW
        SharepointWSUN
        VARIANT_PROGRAM
        VSA_VA_CutstockTemplateInstructionsSharePoint
        VSA_VA_CutstockTemplateInstructionsSharePointSite
        VSA_VA_CutstockTemplatePartsSharePoint
        VSA_VA_CutstockTemplatePartsSharePointSite
        VSA_VA_FieldsToIgnoreForCutstockTemplateInstructions
        VSA_VA_FieldsToIgnoreForCutstockTemplateParts
        VSA_VA_FieldsToIgnoreForFinishedPartTemplates
        VSA_VA_FieldsToIgnoreForMilenixExtrusionMillParts
        VSA_VA_FieldsToIgnoreForMilenixExtrusionTemplates
        VSA_VA_FieldsToIgnoreForSpecialOrderHardware
        VSA_VA_FinishedPartTemplatesSharePoint
        VSA_VA_MilenixExtrusionMillPartsSharePoint
        VSA_VA_MilenixExtrusionMillPartsSharePointSite
        VSA_VA_MilenixExtrusionTemplatesSharePoint
        VSA_VA_MilenixExtrusionTemplatesSharePointSite
        VSA_VA_SharePointSite
        VSA_VA_SpecialOrderHardwareSharePoint
        VSA_VA_SpecialOrderHardwareSharePointSite
    End Enum

    ''' <summary>
    ''' Builds the settings dictionary from the encrypted file. Keys are the MilenixPKSetting
    ''' member names and values are strings. The function returns Nothing when the file is
    ''' absent, or when decryption, XML parsing or any Add throws, because the Catch traces and falls
    ''' through to the end of the function without a Return. It returns an empty dictionary when
    ''' the decrypted text is empty. An element or attribute missing from the file leaves out
    ''' only its own key.
    ''' </summary>
    Protected Shared Function MilenixPKSettings_Initialize() As Dictionary(Of String, String)
        ' During the first initialization the field being assigned is still Nothing, so the
        ' settings are built from the file. A later call returns the dictionary already held; if
        ' the first load left Nothing, a later call reads the file again.
        If CommonConstants.MilenixPKSettings Is Nothing Then
            Dim dictMilenixPKSettings As New Dictionary(Of String, String)
            Dim str As String
            Dim index As Integer
            ' The file is looked for above a Configurators folder. For an assembly at
            ' ...\Root\Configurators\Lib\X.dll, the search text is found through ToLower, ignoring
            ' case, and the path becomes ...\Root\MilenixSettings.config.enc.
            str = System.Reflection.Assembly.GetExecutingAssembly().Location
            index = str.ToLower().LastIndexOf("\configurators\")
            ' Without a Configurators folder, the assembly's own folder is used, so ...\Bin\X.dll
            ' gives ...\Bin\MilenixSettings.config.enc. If the location has no backslash at all,
            ' the step below keeps the whole string.
            If index = -1 Then
                index = str.LastIndexOf("\")
            End If
            If index = -1 _
                    Then index = str.Length
            str = str.Substring(0, index)
            str = str & "\MilenixSettings.config.enc"
            If My.Computer.FileSystem.FileExists(str) Then
                Try
                    ' Decrypt is given the file path, and its result is turned into text with
                    ' ToString. An exception thrown while decrypting ends in the Catch below, like
                    ' any later failure.
                    With New CommonLibrary.Security.Encryption
                        Dim configurationData As String = .Decrypt(str).ToString
                        If configurationData.Length > 0 Then
                            Dim xmlDoc As New Xml.XmlDocument
                            Dim xmlNode As Xml.XmlNode = Nothing
                            ' sResult is used only for SystemName; the other blocks pass attribute
                            ' values straight to Add.
                            Dim sResult As String = String.Empty
                            Dim strConString As String = Nothing

                            ' Setting XmlResolver to Nothing stops the parser from resolving
                            ' external resources that the decrypted document might reference.
                            xmlDoc.XmlResolver = Nothing
                            xmlDoc.LoadXml(configurationData)

                            ' An XPath ending in @Name selects the attribute node itself, so its
                            ' Value is the attribute text. SelectSingleNode returns only the first
                            ' match, so duplicate elements in the file are ignored and no key is
                            ' added twice.
                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/GlobalSettings/config/@SystemName")
                            If Not xmlNode Is Nothing Then
                                sResult = xmlNode.Value
                                dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.SystemName.ToString, sResult)
                            End If

                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='GeneralPK']/config/@InfoLinkURL")
                            If Not xmlNode Is Nothing Then
                                dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.InfoLinkURL.ToString, xmlNode.Value)
                            End If

                            ' credKeyString starts empty and is appended to all seven connection
                            ' strings built below. When no usable credential is found, those
                            ' strings carry only the server and the database.
                            Dim credKeyString As String = ""
                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='GeneralPK']/config/@CredentialKey")
                            If Not xmlNode Is Nothing Then
                                ' The application names a credential by key, and that key is put
                                ' into the XPath to find the Credential element. A key with no
                                ' matching element leaves credKeyString empty.
                                xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Credentials/Credential[@Key='" & xmlNode.Value & "']")
                                If Not xmlNode Is Nothing Then
                                    ' TrustedConnection takes precedence over UserID and Password.
                                    ' Any casing of true selects integrated security, and the user
                                    ' and password attributes are then ignored.
                                    If xmlNode.Attributes("TrustedConnection") IsNot Nothing AndAlso xmlNode.Attributes("TrustedConnection").Value.ToLower = "true" Then
                                        credKeyString = ";Integrated Security = True"
                                    Else
                                        If xmlNode.Attributes("UserID") IsNot Nothing AndAlso xmlNode.Attributes("Password") IsNot Nothing Then
                                            ' Both UserID and Password must be present; with only
                                            ' one of them, credKeyString stays empty. For server
                                            ' S, database D, user U and password P, the result is
                                            ' Data Source=S;Initial Catalog=D;uid=U;password=P.
                                            credKeyString = ";uid=" & xmlNode.Attributes("UserID").Value & ";password=" & xmlNode.Attributes("Password").Value
                                        End If
                                    End If
                                End If
                            End If

                            ' Each ConnectionSetting key fills one enum member.
                            ' Current_SharePoint, Current_Milenix and Current_FENMERO fill the
                            ' SharePoint, ProQuote and ProQuote_FENMERO strings, and the Test_ and
                            ' Live_ keys fill the matching Test_ and Live_ members. Server and
                            ' Database must both be present, or the entry is left out.
                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Current_SharePoint']")
                            If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Server") IsNot Nothing AndAlso xmlNode.Attributes("Database") IsNot Nothing Then
                                strConString = "Data Source=" & xmlNode.Attributes("Server").Value & ";Initial Catalog=" & xmlNode.Attributes("Database").Value & credKeyString
                                dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.LocalConnectionString_SharePoint.ToString, strConString)
                            End If

                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Current_Milenix']")
                            If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Server") IsNot Nothing AndAlso xmlNode.Attributes("Database") IsNot Nothing Then
                                strConString = "Data Source=" & xmlNode.Attributes("Server").Value & ";Initial Catalog=" & xmlNode.Attributes("Database").Value & credKeyString
                                dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.LocalConnectionString_ProQuote.ToString, strConString)
                            End If

                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Current_FENMERO']")
                            If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Server") IsNot Nothing AndAlso xmlNode.Attributes("Database") IsNot Nothing Then
                                strConString = "Data Source=" & xmlNode.Attributes("Server").Value & ";Initial Catalog=" & xmlNode.Attributes("Database").Value & credKeyString
                                dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.LocalConnectionString_ProQuote_FENMERO.ToString, strConString)
                            End If

                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Test_Milenix']")
                            If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Server") IsNot Nothing AndAlso xmlNode.Attributes("Database") IsNot Nothing Then
                                strConString = "Data Source=" & xmlNode.Attributes("Server").Value & ";Initial Catalog=" & xmlNode.Attributes("Database").Value & credKeyString
                                dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.LocalConnectionString_Test_ProQuote.ToString, strConString)
                            End If

                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Test_FENMERO']")
                            If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Server") IsNot Nothing AndAlso xmlNode.Attributes("Database") IsNot Nothing Then
                                strConString = "Data Source=" & xmlNode.Attributes("Server").Value & ";Initial Catalog=" & xmlNode.Attributes("Database").Value & credKeyString
                                dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.LocalConnectionString_Test_ProQuote_FENMERO.ToString, strConString)
                            End If

                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Live_Milenix']")
                            If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Server") IsNot Nothing AndAlso xmlNode.Attributes("Database") IsNot Nothing Then
                                strConString = "Data Source=" & xmlNode.Attributes("Server").Value & ";Initial Catalog=" & xmlNode.Attributes("Database").Value & credKeyString
                                dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.LocalConnectionString_Live_ProQuote.ToString, strConString)
                            End If

                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/ConnectionSettings/ConnectionSetting[@Key='Live_FENMERO']")
                            If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Server") IsNot Nothing AndAlso xmlNode.Attributes("Database") IsNot Nothing Then
                                strConString = "Data Source=" & xmlNode.Attributes("Server").Value & ";Initial Catalog=" & xmlNode.Attributes("Database").Value & credKeyString
                                dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.LocalConnectionString_Live_ProQuote_FENMERO.ToString, strConString)
                            End If

                            ' Password is added only when UserID is present, while Domain is read
                            ' on its own. A credential can therefore produce a Domain entry with
                            ' no user or password.
                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/config/@CredentialKey")
                            If Not xmlNode Is Nothing Then
                                xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Credentials/Credential[@Key='" & xmlNode.Value & "']")
                                If Not xmlNode Is Nothing Then
                                    If xmlNode.Attributes("UserID") IsNot Nothing Then
                                        dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.SharePointWebservice_UserID.ToString, xmlNode.Attributes("UserID").Value)
                                        If xmlNode.Attributes("Password") IsNot Nothing Then
                                            dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.SharePointWebservice_Password.ToString, xmlNode.Attributes("Password").Value)
                                        End If
                                    End If
                                    If xmlNode.Attributes("Domain") IsNot Nothing Then
                                        dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.SharePointWebservice_Domain.ToString, xmlNode.Attributes("Domain").Value)
                                    End If
                                End If
                            End If

                            Dim xmlListNode As Xml.XmlNode
                            ' Each list block walks four levels. The application's List element
                            ' supplies SiteKey, ListKey and ViewKey; the matching Site gives Url,
                            ' its Lists/List gives Name, and that list's Views/View gives ID. A
                            ' level is read only when the one above it was found, so a missing
                            ' site leaves out all three keys and a missing view leaves only
                            ' SiteURL and ListName.
                            xmlListNode = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='FinishedPartTemplates']")
                            If Not xmlListNode Is Nothing AndAlso xmlListNode.Attributes("SiteKey") IsNot Nothing AndAlso xmlListNode.Attributes("ListKey") IsNot Nothing AndAlso xmlListNode.Attributes("ViewKey") IsNot Nothing Then
                                xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlListNode.Attributes("SiteKey").Value & "']")
                                If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.FinishedPartTemplates_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                                    ' The List and View searches start from the node just found,
                                    ' so a list is looked up only inside its own site and a view
                                    ' only inside its own list.
                                    xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlListNode.Attributes("ListKey").Value & "']")
                                    If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                        dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.FinishedPartTemplates_ListName.ToString, xmlNode.Attributes("Name").Value)
                                        xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlListNode.Attributes("ViewKey").Value & "']")
                                        If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                            dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.FinishedPartTemplates_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                        End If
                                    End If
                                End If
                            End If

                            xmlListNode = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='SpecialOrderHardware']")
                            If Not xmlListNode Is Nothing AndAlso xmlListNode.Attributes("SiteKey") IsNot Nothing AndAlso xmlListNode.Attributes("ListKey") IsNot Nothing AndAlso xmlListNode.Attributes("ViewKey") IsNot Nothing Then
                                xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlListNode.Attributes("SiteKey").Value & "']")
                                If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.SpecialOrderHardware_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                                    xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlListNode.Attributes("ListKey").Value & "']")
                                    If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                        dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.SpecialOrderHardware_ListName.ToString, xmlNode.Attributes("Name").Value)
                                        xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlListNode.Attributes("ViewKey").Value & "']")
                                        If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                            dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.SpecialOrderHardware_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                        End If
                                    End If
                                End If
                            End If

                            xmlListNode = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='CutstockTemplateParts']")
                            If Not xmlListNode Is Nothing AndAlso xmlListNode.Attributes("SiteKey") IsNot Nothing AndAlso xmlListNode.Attributes("ListKey") IsNot Nothing AndAlso xmlListNode.Attributes("ViewKey") IsNot Nothing Then
                                xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlListNode.Attributes("SiteKey").Value & "']")
                                If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.CutstockTemplateParts_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                                    xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlListNode.Attributes("ListKey").Value & "']")
                                    If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                        dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.CutstockTemplateParts_ListName.ToString, xmlNode.Attributes("Name").Value)
                                        xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlListNode.Attributes("ViewKey").Value & "']")
                                        If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                            dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.CutstockTemplateParts_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                        End If
                                    End If
                                End If
                            End If

                            xmlListNode = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='CutstockTemplateInstructions']")
                            If Not xmlListNode Is Nothing AndAlso xmlListNode.Attributes("SiteKey") IsNot Nothing AndAlso xmlListNode.Attributes("ListKey") IsNot Nothing AndAlso xmlListNode.Attributes("ViewKey") IsNot Nothing Then
                                xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlListNode.Attributes("SiteKey").Value & "']")
                                If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.CutstockTemplateInstructions_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                                    xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlListNode.Attributes("ListKey").Value & "']")
                                    If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                        dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.CutstockTemplateInstructions_ListName.ToString, xmlNode.Attributes("Name").Value)
                                        xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlListNode.Attributes("ViewKey").Value & "']")
                                        If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                            dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.CutstockTemplateInstructions_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                        End If
                                    End If
                                End If
                            End If

                            xmlListNode = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='MilenixExtrusionTemplates']")
                            If Not xmlListNode Is Nothing AndAlso xmlListNode.Attributes("SiteKey") IsNot Nothing AndAlso xmlListNode.Attributes("ListKey") IsNot Nothing AndAlso xmlListNode.Attributes("ViewKey") IsNot Nothing Then
                                xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlListNode.Attributes("SiteKey").Value & "']")
                                If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.MilenixExtrusionTemplates_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                                    xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlListNode.Attributes("ListKey").Value & "']")
                                    If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                        dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.MilenixExtrusionTemplates_ListName.ToString, xmlNode.Attributes("Name").Value)
                                        xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlListNode.Attributes("ViewKey").Value & "']")
                                        If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                            dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.MilenixExtrusionTemplates_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                        End If
                                    End If
                                End If
                            End If

                            xmlListNode = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='MilenixExtrusionMillParts']")
                            If Not xmlListNode Is Nothing AndAlso xmlListNode.Attributes("SiteKey") IsNot Nothing AndAlso xmlListNode.Attributes("ListKey") IsNot Nothing AndAlso xmlListNode.Attributes("ViewKey") IsNot Nothing Then
                                xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlListNode.Attributes("SiteKey").Value & "']")
                                If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.MilenixExtrusionMillParts_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                                    xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlListNode.Attributes("ListKey").Value & "']")
                                    If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                        dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.MilenixExtrusionMillParts_ListName.ToString, xmlNode.Attributes("Name").Value)
                                        xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlListNode.Attributes("ViewKey").Value & "']")
                                        If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                            dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.MilenixExtrusionMillParts_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                        End If
                                    End If
                                End If
                            End If

                            xmlListNode = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='WoodPartsProfiles']")
                            If Not xmlListNode Is Nothing AndAlso xmlListNode.Attributes("SiteKey") IsNot Nothing AndAlso xmlListNode.Attributes("ListKey") IsNot Nothing AndAlso xmlListNode.Attributes("ViewKey") IsNot Nothing Then
                                xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlListNode.Attributes("SiteKey").Value & "']")
                                If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.WoodPartsProfiles_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                                    xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlListNode.Attributes("ListKey").Value & "']")
                                    If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                        dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.WoodPartsProfiles_ListName.ToString, xmlNode.Attributes("Name").Value)
                                        xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlListNode.Attributes("ViewKey").Value & "']")
                                        If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                            dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.WoodPartsProfiles_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                        End If
                                    End If
                                End If
                            End If

                            xmlListNode = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='WarehousePicklistProfiles']")
                            If Not xmlListNode Is Nothing AndAlso xmlListNode.Attributes("SiteKey") IsNot Nothing AndAlso xmlListNode.Attributes("ListKey") IsNot Nothing AndAlso xmlListNode.Attributes("ViewKey") IsNot Nothing Then
                                xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlListNode.Attributes("SiteKey").Value & "']")
                                If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.WarehousePicklistProfiles_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                                    xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlListNode.Attributes("ListKey").Value & "']")
                                    If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                        dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.WarehousePicklistProfiles_ListName.ToString, xmlNode.Attributes("Name").Value)
                                        xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlListNode.Attributes("ViewKey").Value & "']")
                                        If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                            dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.WarehousePicklistProfiles_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                        End If
                                    End If
                                End If
                            End If

                            xmlListNode = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='WoodPartsProfilesJointedToSize']")
                            If Not xmlListNode Is Nothing AndAlso xmlListNode.Attributes("SiteKey") IsNot Nothing AndAlso xmlListNode.Attributes("ListKey") IsNot Nothing AndAlso xmlListNode.Attributes("ViewKey") IsNot Nothing Then
                                xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlListNode.Attributes("SiteKey").Value & "']")
                                If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.WoodPartsProfilesJointedToSize_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                                    xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlListNode.Attributes("ListKey").Value & "']")
                                    If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                        dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.WoodPartsProfilesJointedToSize_ListName.ToString, xmlNode.Attributes("Name").Value)
                                        xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlListNode.Attributes("ViewKey").Value & "']")
                                        If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                            dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.WoodPartsProfilesJointedToSize_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                        End If
                                    End If
                                End If
                            End If

                            xmlListNode = xmlDoc.SelectSingleNode("CONFIGURATION/Applications/Application[@Key='SharePointPK']/Lists/List[@Key='WoodPartsRadiusTemplates']")
                            If Not xmlListNode Is Nothing AndAlso xmlListNode.Attributes("SiteKey") IsNot Nothing AndAlso xmlListNode.Attributes("ListKey") IsNot Nothing AndAlso xmlListNode.Attributes("ViewKey") IsNot Nothing Then
                                xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/SharePointSites/Site[@Key='" & xmlListNode.Attributes("SiteKey").Value & "']")
                                If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Url") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.WoodPartsRadiusTemplates_SiteURL.ToString, xmlNode.Attributes("Url").Value)
                                    xmlNode = xmlNode.SelectSingleNode("Lists/List[@Key='" & xmlListNode.Attributes("ListKey").Value & "']")
                                    If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("Name") IsNot Nothing Then
                                        dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.WoodPartsRadiusTemplates_ListName.ToString, xmlNode.Attributes("Name").Value)
                                        xmlNode = xmlNode.SelectSingleNode("Views/View[@Key='" & xmlListNode.Attributes("ViewKey").Value & "']")
                                        If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("ID") IsNot Nothing Then
                                            dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.WoodPartsRadiusTemplates_ViewName.ToString, xmlNode.Attributes("ID").Value)
                                        End If
                                    End If
                                End If
                            End If

                            ' Each API block adds Url, TokenUrl, SystemKey, GrantType and
                            ' Environment independently of each other. The CredentialKey step must
                            ' stay last because it reassigns xmlNode to the Credential element, so
                            ' any attribute read after it would come from the credential rather
                            ' than the API setting.
                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/APISettings/APISetting[@Key='API_FENMEROWebCP']")
                            If Not xmlNode Is Nothing Then
                                If xmlNode.Attributes("Url") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_FENMEROWebCP_URL.ToString, xmlNode.Attributes("Url").Value)
                                End If
                                If xmlNode.Attributes("TokenUrl") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_FENMEROWebCP_TokenURL.ToString, xmlNode.Attributes("TokenUrl").Value)
                                End If
                                If xmlNode.Attributes("SystemKey") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_FENMEROWebCP_SystemKey.ToString, xmlNode.Attributes("SystemKey").Value)
                                End If
                                If xmlNode.Attributes("GrantType") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_FENMEROWebCP_GrantType.ToString, xmlNode.Attributes("GrantType").Value)
                                End If
                                If xmlNode.Attributes("Environment") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_FENMEROWebCP_Environment.ToString, xmlNode.Attributes("Environment").Value)
                                End If
                                If xmlNode.Attributes("CredentialKey") IsNot Nothing Then
                                    xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Credentials/Credential[@Key='" & xmlNode.Attributes("CredentialKey").Value & "']")
                                    ' As with the SharePointPK credential, Password is kept only
                                    ' when UserID is present.
                                    If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("UserID") IsNot Nothing Then
                                        dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_FENMEROWebCP_UserID.ToString, xmlNode.Attributes("UserID").Value)
                                        If xmlNode.Attributes("Password") IsNot Nothing Then
                                            dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_FENMEROWebCP_Password.ToString, xmlNode.Attributes("Password").Value)
                                        End If
                                    End If
                                End If
                            End If

                            ' This block repeats the API_FENMEROWebCP pattern, filling the _Custom
                            ' members; the two blocks after it do the same for the WCFService and
                            ' ReportsWCF members.
                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/APISettings/APISetting[@Key='API_FENMEROWebCP_Custom']")
                            If Not xmlNode Is Nothing Then
                                If xmlNode.Attributes("Url") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_FENMEROWebCP_Custom_URL.ToString, xmlNode.Attributes("Url").Value)
                                End If
                                If xmlNode.Attributes("TokenUrl") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_FENMEROWebCP_Custom_TokenURL.ToString, xmlNode.Attributes("TokenUrl").Value)
                                End If
                                If xmlNode.Attributes("SystemKey") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_FENMEROWebCP_Custom_SystemKey.ToString, xmlNode.Attributes("SystemKey").Value)
                                End If
                                If xmlNode.Attributes("GrantType") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_FENMEROWebCP_Custom_GrantType.ToString, xmlNode.Attributes("GrantType").Value)
                                End If
                                If xmlNode.Attributes("Environment") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_FENMEROWebCP_Custom_Environment.ToString, xmlNode.Attributes("Environment").Value)
                                End If
                                If xmlNode.Attributes("CredentialKey") IsNot Nothing Then
                                    xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Credentials/Credential[@Key='" & xmlNode.Attributes("CredentialKey").Value & "']")
                                    If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("UserID") IsNot Nothing Then
                                        dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_FENMEROWebCP_Custom_UserID.ToString, xmlNode.Attributes("UserID").Value)
                                        If xmlNode.Attributes("Password") IsNot Nothing Then
                                            dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_FENMEROWebCP_Custom_Password.ToString, xmlNode.Attributes("Password").Value)
                                        End If
                                    End If
                                End If
                            End If

                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/APISettings/APISetting[@Key='API_MilenixWCFService']")
                            If Not xmlNode Is Nothing Then
                                If xmlNode.Attributes("Url") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_MilenixWCFService_URL.ToString, xmlNode.Attributes("Url").Value)
                                End If
                                If xmlNode.Attributes("TokenUrl") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_MilenixWCFService_TokenURL.ToString, xmlNode.Attributes("TokenUrl").Value)
                                End If
                                If xmlNode.Attributes("SystemKey") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_MilenixWCFService_SystemKey.ToString, xmlNode.Attributes("SystemKey").Value)
                                End If
                                If xmlNode.Attributes("GrantType") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_MilenixWCFService_GrantType.ToString, xmlNode.Attributes("GrantType").Value)
                                End If
                                If xmlNode.Attributes("Environment") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_MilenixWCFService_Environment.ToString, xmlNode.Attributes("Environment").Value)
                                End If
                                If xmlNode.Attributes("CredentialKey") IsNot Nothing Then
                                    xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Credentials/Credential[@Key='" & xmlNode.Attributes("CredentialKey").Value & "']")
                                    If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("UserID") IsNot Nothing Then
                                        dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_MilenixWCFService_UserID.ToString, xmlNode.Attributes("UserID").Value)
                                        If xmlNode.Attributes("Password") IsNot Nothing Then
                                            dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_MilenixWCFService_Password.ToString, xmlNode.Attributes("Password").Value)
                                        End If
                                    End If
                                End If
                            End If

                            xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/APISettings/APISetting[@Key='API_MilenixReportsWCF']")
                            If Not xmlNode Is Nothing Then
                                If xmlNode.Attributes("Url") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_MilenixReportsWCF_URL.ToString, xmlNode.Attributes("Url").Value)
                                End If
                                If xmlNode.Attributes("TokenUrl") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_MilenixReportsWCF_TokenURL.ToString, xmlNode.Attributes("TokenUrl").Value)
                                End If
                                If xmlNode.Attributes("SystemKey") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_MilenixReportsWCF_SystemKey.ToString, xmlNode.Attributes("SystemKey").Value)
                                End If
                                If xmlNode.Attributes("GrantType") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_MilenixReportsWCF_GrantType.ToString, xmlNode.Attributes("GrantType").Value)
                                End If
                                If xmlNode.Attributes("Environment") IsNot Nothing Then
                                    dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_MilenixReportsWCF_Environment.ToString, xmlNode.Attributes("Environment").Value)
                                End If
                                If xmlNode.Attributes("CredentialKey") IsNot Nothing Then
                                    xmlNode = xmlDoc.SelectSingleNode("CONFIGURATION/Credentials/Credential[@Key='" & xmlNode.Attributes("CredentialKey").Value & "']")
                                    If Not xmlNode Is Nothing AndAlso xmlNode.Attributes("UserID") IsNot Nothing Then
                                        dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_MilenixReportsWCF_UserID.ToString, xmlNode.Attributes("UserID").Value)
                                        If xmlNode.Attributes("Password") IsNot Nothing Then
                                            dictMilenixPKSettings.Add(CommonConstants.MilenixPKSetting.API_MilenixReportsWCF_Password.ToString, xmlNode.Attributes("Password").Value)
                                        End If
                                    End If
                                End If
                            End If

                        End If
                        ' The Return sits inside the Try, so a dictionary is handed back only when
                        ' every step above has finished without an exception.
                        Return dictMilenixPKSettings
                    End With
                Catch ex As Exception
                    ' TraceError writes the full exception text to the process's trace listeners;
                    ' the exception is not rethrown.
                    System.Diagnostics.Trace.TraceError("MilenixSettings.config.enc could not be loaded: " & ex.ToString())
                End Try
            End If
        Else
            Return MilenixPKSettings
        End If
    End Function

    Public Shared Function GetMilenixPKSetting(ByVal oMilenixPKSetting As CommonConstants.MilenixPKSetting) As String
        ' Nothing comes back in three cases: the settings failed to load, the value is not a
        ' defined member (such as 3), or the file had no entry for it. Keys are member names, so
        ' for a defined value ToString gives the same text that MilenixPKSettings_Initialize used
        ' when adding it.
        If MilenixPKSettings Is Nothing OrElse Not [Enum].IsDefined(GetType(CommonConstants.MilenixPKSetting), oMilenixPKSetting) OrElse Not MilenixPKSettings.ContainsKey(oMilenixPKSetting.ToString) Then Return Nothing

        ' Item would throw for a missing key; the check above returns before reaching this line in
        ' that case.
        Return MilenixPKSettings.Item(oMilenixPKSetting.ToString)
    End Function

    Private Shared Function SqlConnectionInitialize(ByVal MilenixPKSetting As CommonConstants.MilenixPKSetting) As SqlConnection
        Dim oSqlConnection As New SqlConnection
        ' The setting's text is joined with an Application Name entry, which SQL Server reports
        ' for the session, so these connections can be told apart on the server. A missing setting
        ' is Nothing, which joins as empty text, leaving only the Application Name part.
        oSqlConnection.ConnectionString = CommonConstants.GetMilenixPKSetting(MilenixPKSetting) & ";Application Name = PK2.SqlConnectionInitialize"
        Return oSqlConnection
    End Function

    ''' <summary>
    ''' Opens the connection when it is Closed or Broken. On every call, it then stores
    ''' strContextInfo as the session's CONTEXT_INFO, so code running on the server can read which
    ''' caller is using the shared connection. A connection in any other state, such as Open, is
    ''' used as it is.
    ''' </summary>
    Public Shared Sub MilenixSQLConnection_OpenIfClosed(ByRef oSQLCon As SqlConnection, ByVal strContextInfo As String)
        If Not oSQLCon Is Nothing Then
            ' Opening the connection and setting the context share one Try whose Catch does
            ' nothing. A failed open therefore returns quietly, and callers must check State
            ' themselves before relying on the connection.
            Try
                If oSQLCon.State = System.Data.ConnectionState.Broken Or oSQLCon.State = System.Data.ConnectionState.Closed Then oSQLCon.Open()
                ' A new command is built on every call and runs on the connection just checked. If
                ' Open failed, ExecuteNonQuery throws into the same Catch.
                Dim objSqlCommand As New SqlCommand
                objSqlCommand.Connection = oSQLCon
                ' The text goes in as a varchar(128) parameter and is cast to varbinary(128),
                ' which is the size CONTEXT_INFO holds.
                objSqlCommand.CommandText = "DECLARE @bContext VARBINARY(128) = CAST(@ContextInfo AS VARBINARY(128)); SET CONTEXT_INFO @bContext"
                ' A Nothing argument becomes an empty string, so the parameter always has a value.
                objSqlCommand.Parameters.Add("@ContextInfo", SqlDbType.VarChar, 128).Value = If(strContextInfo, "")
                objSqlCommand.ExecuteNonQuery()
            Catch exc As Exception
                'WE DON'T NEED TO DO ANYTHING IF THIS FAILS
            End Try
        End If
    End Sub

#End Region


#Region "Global SubUnitOnly Questions (AF Reports History)"
    Public Shared bMeIsnothing As Boolean = False
    Public Shared bDataAccessIsnothing As Boolean = False
    Public Shared bSourceWindowIsnothing As Boolean = False
#End Region

#Region "Casing Bays"
    Public Shared CASING_COLOR As Color = Color.Blue
    Public Shared CASING_QUESTIONGROUP_NAME As String = "Backend Questions"
    Public Shared CASING_MAX_DISTANCE As Single = 0.009
#End Region

    Public Shared bResetGlassSize As Boolean = True

#Region "BayBow Mitered Unit"
    ''' <summary>
    ''' Bow configurations return the angle of deflection unchanged, and any configuration other
    ''' than bow or bay returns 0. ConvertToRadian is passed through, so the result is in radians
    ''' when it is True.
    ''' </summary>
    Public Shared Function BB_GetEdgeAngle(ByRef windowset As Windowset, ByRef ConvertToRadian As Boolean) As Single
        Dim iNumWide As Integer = windowset.NumberWide
        Dim sResult As Single = BB_GetAngleofDeflection(windowset, ConvertToRadian)
        Select Case windowset.ProductConfiguration
            Case ProductConfigurations.BowConfiguration
                Return sResult
            Case ProductConfigurations.BayConfiguration
                ' A bay spreads the deflection across its units. With NumberWide 4 and a
                ' deflection of 10, the result is 10 * 3 / 2 = 15; with NumberWide 3, the factor
                ' is 1 and the result equals the deflection; with NumberWide 1, the result is 0.
                Return (sResult * (iNumWide - 1)) / 2
            Case Else
                Return 0
        End Select
    End Function
    ''' <summary>
    ''' Degree form of the overload above.
    ''' </summary>
    Public Shared Function BB_GetEdgeAngle(ByRef windowset As Windowset) As Single
        Return BB_GetEdgeAngle(windowset, False)
    End Function

    ''' <summary>
    ''' Reads the Angle Of Deflection dimension. A drop list takes its current answer's FloatValue,
    ''' a value question takes its Value, and any other question type leaves 0. Only a result above
    ''' 0 is returned, so a zero, negative or missing angle comes back as 0.
    ''' </summary>
    Public Shared Function BB_GetAngleofDeflection(ByVal windowset As AWindowset, ByVal ConvertToRadian As Boolean) As Single
        ' Assigning Nothing to a Single gives 0, which is the value returned when no angle is
        ' found.
        Dim sResult As Single = Nothing
        Dim oTempDimension As Dimension = Nothing

        If Not IsNothing(windowset) Then
            oTempDimension = windowset.Dimensions("Angle Of Deflection")

            If Not IsNothing(oTempDimension) Then
                Select Case oTempDimension.QuestionType
                    Case QuestionTypes.DropList
                        If Not oTempDimension.CurrentAnswer Is Nothing Then
                            sResult = oTempDimension.CurrentAnswer.FloatValue
                        End If
                    Case QuestionTypes.Value
                        sResult = oTempDimension.Value
                End Select
            End If
        End If

        ' The angle can be specified as custom. If we are going for that we need to
        ' look at a specific dimension
        If sResult < 0 Then
            ' A negative angle switches to the Custom Angle of Deflection dimension. This step has
            ' no check for a Nothing windowset, but it is reached only after a value was read, and
            ' reading one needs a windowset.
            oTempDimension = windowset.Dimensions.Item(CustomAngleOfDeflectionDimensionName)

            If Not IsNothing(oTempDimension) Then
                sResult = oTempDimension.Value
            End If
        End If

        ' As above, Nothing gives 0, so angles of 0 or below return 0 whether or not
        ' ConvertToRadian is set.
        Dim sResultRadian As Single = Nothing
        If sResult > 0 Then
            sResultRadian = sResult
            If ConvertToRadian Then
                ' 0.017453292519943295 is pi divided by 180, so 30 degrees becomes about 0.5236
                ' radians.
                sResultRadian = sResult * 0.017453292519943295
            End If
        End If

        Return sResultRadian
    End Function

    Public Shared Function BB_GetAngleofDeflection(ByVal windowset As AWindowset) As Single
        Return BB_GetAngleofDeflection(windowset, False)
    End Function
#End Region

#Region "Limited Global Functions"
    ''' <summary>
    ''' Returns the first LayerContainer in oLayers whose sLayerName equals the given name, skipping
    ''' entries of other types. A Nothing list, or no match, gives Nothing.
    ''' </summary>
    Public Shared Function GetLayerByName(ByRef oLayers As ArrayList, ByRef sLayerName As String) As Primes.LayerContainer
        If Not oLayers Is Nothing Then
            For i As Integer = 0 To oLayers.Count - 1
                If TypeOf oLayers(i) Is Primes.LayerContainer Then
                    If DirectCast(oLayers(i), Primes.LayerContainer).sLayerName = sLayerName Then
                        Return oLayers(i)
                    End If
                End If
            Next
        End If
        Return Nothing
    End Function
#End Region

#Region "Jitterbug Issue 509 "
    ''' <summary>
    ''' Finds the question by group name and question name on the window and hands it to the
    ''' Question overload. A missing window or group gives an empty string, and if Item yields
    ''' Nothing for the question, the Question overload returns an empty string too.
    ''' </summary>
    Public Shared Function GetQuestionCurrentBackEndValue(ByVal oW As AWindow, ByVal strQG As String, ByVal strQ As String, Optional ByVal bCheckVisiblity As Boolean = False, _
    Optional ByRef strStringValue As String = "") As String
        If Not oW Is Nothing Then
            Dim oQuestionGroup As QuestionGroup = oW.QuestionGroups.Item(strQG)
            If Not oQuestionGroup Is Nothing Then
                Dim oQ As Question = oQuestionGroup.Questions.Item(strQ)
                Return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, strStringValue)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Same lookup as the window overload, reading the question groups of a VSAWrapping instead.
    ''' </summary>
    Public Shared Function GetQuestionCurrentBackEndValue(ByVal oWrap As VSAWrapping, ByVal strQG As String, ByVal strQ As String, Optional ByVal bCheckVisiblity As Boolean = False, _
    Optional ByRef strStringValue As String = "") As String

        If Not oWrap Is Nothing Then
            Dim oQuestionGroup As QuestionGroup = oWrap.QuestionGroups.Item(strQG)
            If Not oQuestionGroup Is Nothing Then
                Dim oQ As Question = oQuestionGroup.Questions.Item(strQ)
                Return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, strStringValue)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' A grille app holds its questions directly, without groups. An empty Questions collection
    ''' returns an empty string before any lookup by name.
    ''' </summary>
    Public Shared Function GetQuestionCurrentBackEndValue(ByVal oGrilleApp As AGrilleApp, ByVal strQ As String, Optional ByVal bCheckVisiblity As Boolean = False, _
    Optional ByRef strStringValue As String = "") As String

        If Not oGrilleApp Is Nothing AndAlso oGrilleApp.Questions.Count > 0 Then
            Dim oQ As Question = oGrilleApp.Questions.Item(strQ)
            Return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, strStringValue)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Repairs the current answer through ValidateCurrentAnswer first, so reading a value can
    ''' change which answer the question holds. strStringValue receives the back-end name even when
    ''' the visibility check then returns an empty string, so the ByRef value and the return value
    ''' can differ.
    ''' </summary>
    Public Shared Function GetQuestionCurrentBackEndValue(ByVal oQ As Question, Optional ByVal bCheckVisiblity As Boolean = False, _
    Optional ByRef strStringValue As String = "") As String

        If Not oQ Is Nothing Then
            ValidateCurrentAnswer(oQ)
            ' CurrentAnswerBackendName is read after the repair, so it reflects the repaired
            ' answer. If it is Nothing, the function returns an empty string and strStringValue is
            ' left as Nothing.
            strStringValue = oQ.CurrentAnswerBackendName
            If Not strStringValue Is Nothing Then
                If bCheckVisiblity Then
                    ' When bCheckVisiblity is set, a hidden question still returns its value if
                    ' its CommonLogicValue is IsLineItem; any other hidden question returns an
                    ' empty string.
                    If oQ.Visible = True Or oQ.CommonLogicValue = CommonLogicValues.IsLineItem Then
                        Return strStringValue
                    End If
                Else
                    Return strStringValue
                End If
            End If
        End If
        Return ""
    End Function


    ''' <summary>
    ''' Calls CustomCondition on the CSSharedFunctions class through the window's library object,
    ''' using task ID 200 and passing the function name and the window. The returned object is
    ''' converted to Boolean on return. oWindow must not be Nothing, because LibraryObject is called
    ''' on it first.
    ''' </summary>
    Public Shared Function CallCustomConditionLibrary(ByVal FunctionName As String, ByVal oWindow As Window) As Boolean
        ' With evaluates LibraryObject once and makes the call below on that object.
        With oWindow.LibraryObject()
            Dim nTaskID As Int32 = 200
            Dim strClassName As String = "CSSharedFunctions"
            Dim strMethodName As String = "CustomCondition"

            ' Dim args(1) gives two slots, 0 and 1, which are filled in the order the named
            ' method's parameters take them.
            Dim args(1) As Object
            args(0) = FunctionName
            args(1) = oWindow

            Return .RunPKLibraryClassFunction(nTaskID, strClassName, strMethodName, args)
        End With
    End Function

    ''' <summary>
    ''' Takes the same route as CallCustomConditionLibrary but calls CustomValue with the function
    ''' name, the common object and the window, in that order. The result is converted to Single.
    ''' </summary>
    Public Shared Function CallCustomValueLibrary(ByVal FunctionName As String, ByVal oCommon As VSACommon, ByVal oWindow As Window) As Single
        With oWindow.LibraryObject()
            Dim nTaskID As Int32 = 200
            Dim strClassName As String = "CSSharedFunctions"
            Dim strMethodName As String = "CustomValue"

            ' Dim args(2) gives three slots: function name, common object, window.
            Dim args(2) As Object
            args(0) = FunctionName
            args(1) = oCommon
            args(2) = oWindow

            Return .RunPKLibraryClassFunction(nTaskID, strClassName, strMethodName, args)
        End With
    End Function

    ''' <summary>
    ''' String variant: calls CustomString with the same three arguments as CallCustomValueLibrary
    ''' and converts the result to String.
    ''' </summary>
    Public Shared Function CallCustomStringLibrary(ByVal FunctionName As String, ByVal oCommon As VSACommon, ByVal oWindow As Window) As String
        With oWindow.LibraryObject()
            Dim nTaskID As Int32 = 200
            Dim strClassName As String = "CSSharedFunctions"
            Dim strMethodName As String = "CustomString"

            Dim args(2) As Object
            args(0) = FunctionName
            args(1) = oCommon
            args(2) = oWindow

            Return .RunPKLibraryClassFunction(nTaskID, strClassName, strMethodName, args)
        End With
    End Function

    ''' <summary>
    ''' Makes sure the question's current answer is a visible one. With no current answer, the first
    ''' visible answer in list order becomes current; if none is visible, the current answer stays
    ''' Nothing.
    ''' </summary>
    Public Shared Sub ValidateCurrentAnswer(ByVal oQ As Question)
        If oQ.CurrentAnswer Is Nothing Then
            For Each oAnswer As Answer In oQ.Answers
                If oAnswer.Visible Then
                    oQ.CurrentAnswer = oAnswer
                    Exit For
                End If
            Next
        Else
            ' Matching is by StringValue, not by object identity, and if no answer matches the
            ' current string nothing changes. For example, a current value B with answers A
            ' (visible), B (hidden) and C (visible) ends with A as the current answer.
            For Each oAnswer As Answer In oQ.Answers
                If oQ.CurrentStringValue = oAnswer.StringValue Then
                    If Not oAnswer.Visible Then
                        For Each oNewAnswer As Answer In oQ.Answers
                            If oNewAnswer.Visible Then
                                oQ.CurrentAnswer = oNewAnswer
                                Exit For
                            End If
                        Next
                    End If
                    ' The loop stops at the first match whether or not that answer was replaced,
                    ' so later answers with the same StringValue are never examined.
                    Exit For
                End If
            Next
        End If
    End Sub

    ''' <summary>
    ''' Only the five GAI codes listed produce a name. Any other code, or a missing grille app,
    ''' returns an empty string rather than Nothing.
    ''' </summary>
    Public Shared Function GetGrilleAppBackEndValue(ByVal oGrilleApp As AGrilleApp) As String
        If Not oGrilleApp Is Nothing Then
            Select Case oGrilleApp.GAI
                Case 0
                    Return "None"
                Case 5
                    Return "Wood Removable"
                Case 10
                    Return "Grids In Airspace"
                Case 15
                    Return "Performance Divided Lites"
                Case 20
                    Return "True Divided Lites"

            End Select
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Shortcut for a window. A window with no grille app also returns an empty string.
    ''' </summary>
    Public Shared Function GetGrilleAppBackEndValue(ByVal oWindow As Window) As String
        If Not oWindow Is Nothing AndAlso Not oWindow.Grilleapp Is Nothing Then
            Return GetGrilleAppBackEndValue(oWindow.Grilleapp)
        End If
        Return ""
    End Function

#End Region

#Region "Frac2Num - PK Attribute Lookups"
    ''' <summary>
    ''' Parses text such as 3/8, 1 3/4 or 5 into a number. Val reads leading digits and stops at the
    ''' first character it cannot use, so 1 3/4 gives whole part 1, numerator 3 and denominator 4,
    ''' for a result of 1.75. Text without a slash is read whole by Val, so 2.5 gives 2.5.
    ''' </summary>
    Public Shared Function Frac2Num(ByVal Fraction As String) As Double
        Dim sDenominator, sNumerator, sFraction As Double
        Dim iPos, iPos2 As Integer
        Fraction = Trim(Fraction)

        iPos = InStr(Fraction, "/")
        If iPos = 0 Then 'Kludge for "5" entered as "5/1"
            sFraction = Val(Fraction)
        Else
            sDenominator = Val(Mid(Fraction, iPos + 1))
            ' A zero or unreadable denominator raises run-time error 11 through the Error
            ' statement instead of dividing, so 3/0 and 3/x both throw.
            If sDenominator = 0 Then
                Error 11
            End If
            ' Only the text before the slash is kept for the whole and numerator parts. Trim drops
            ' any space before the slash, so 1 3 / 4 still reads as 1 3.
            Fraction = Trim(Left(Fraction, iPos - 1))
            iPos2 = InStr(Fraction, " ")
            ' With no space before the slash, that part is all numerator, so 3/8 gives 0 + 3 / 8 =
            ' 0.375.
            If iPos2 = 0 Then
                sNumerator = Val(Fraction)
            Else
                ' With a space, the text after the first space is the numerator and the text
                ' before it the whole part, so 2 1/8 gives 2 + 1 / 8 = 2.125.
                sNumerator = Val(Mid(Fraction, iPos2 + 1))
                sFraction = Val(Left(Fraction, iPos2 - 1))
            End If
        End If
        ' Text without a slash leaves sDenominator at 0, so the Val result is returned as read.
        If sDenominator <> 0 Then sFraction = sFraction + (sNumerator / sDenominator)

        Frac2Num = sFraction
    End Function

    ''' <summary>
    ''' Writes a number as a whole part and a reduced fraction, such as 2 3/4, using the decimal
    ''' digits of the fractional part to form the denominator. Zero returns 0, and a number with no
    ''' fractional part returns only its whole part.
    ''' </summary>
    Public Shared Function Num2Frac(ByVal Num As Double) As String
        Dim sNum, sDen, sTemp, sDenominator, sNumerator, sFractionalPart As Double
        Dim iWholeNumber As Integer = 0
        Dim strReturnString As String = ""


        Try
            If Num = 0 Then
                Return "0"
            End If

            ' Fix truncates toward zero and the result goes into an Integer. A magnitude beyond
            ' Integer range therefore throws, and the Catch returns the number's own text.
            iWholeNumber = Fix(Num)
            sFractionalPart = Math.Abs(Num - Fix(Num))
            ' The digit count comes from the text of the fractional part. 0.75 is 4 characters,
            ' and removing the leading 0. leaves 2 digits, so the numerator is 75 and the
            ' denominator is 100.
            sNumerator = Math.Round(sFractionalPart * (10 ^ (Len(CStr(sFractionalPart)) - 2)))
            sDenominator = (10 ^ (Len(CStr(sFractionalPart)) - 2))

            ' A whole number such as 3 has a fractional part of 0 and returns 3 with no fraction;
            ' a negative whole number keeps its sign through CStr.
            If sNumerator = 0 Then
                strReturnString = CStr(iWholeNumber)
            Else
                sNum = sNumerator
                sDen = sDenominator
                sTemp = 0

                ' Euclid's algorithm. For 75 and 100 the pairs go (75,100), (100,75), (75,25),
                ' (25,0), leaving the greatest common divisor 25 in sNum, so 75/100 reduces to
                ' 3/4.
                While sDen <> 0
                    sTemp = sDen
                    sDen = sNum Mod sDen
                    sNum = sTemp

                End While

                ' When there is a whole part, the sign comes from it, as in -2 3/4. With no whole
                ' part, the minus is added here, so -0.5 gives -1/2.
                If iWholeNumber = 0 Then
                    strReturnString = If(Num < 0, "-", "") & CStr((sNumerator / sNum)) & "/" & CStr((sDenominator / sNum))
                Else
                    strReturnString = CStr(iWholeNumber) & " " & CStr((sNumerator / sNum)) & "/" & CStr((sDenominator / sNum))
                End If

            End If
        Catch exc As System.Exception 'If fraction is having issue converting... just return the original number
            strReturnString = Num.ToString
        End Try

        Return strReturnString
    End Function
    ''' <summary>
    ''' A value type, so For Each hands back copies. A record can be read inside the loop, but
    ''' changing one would mean replacing it in the list. Group is stored even though each list
    ''' already belongs to a single group.
    ''' </summary>
    Private Structure LimitationLookups
        Public Group, Attr1, Attr2, Attr3 As String
        Public Value As String
    End Structure
    ''' <summary>
    ''' Caches LookupAttribute results per window. The window's PropertyBag entry CS_LookupAttribute
    ''' holds a dictionary from group to a list of earlier lookups and is created on first use. A
    ''' hit on all three attributes returns the stored value; a miss calls oWindow.LookupAttribute
    ''' once and appends the result. Nothing here clears the cache, so stored values are reused for
    ''' as long as that PropertyBag entry lasts.
    ''' </summary>
    Public Shared Function PK_LookupAttribute(ByVal oWindow As AWindow, ByVal Group As String, ByVal Attr1 As String, Optional ByVal Attr2 As String = "", Optional ByVal Attr3 As String = "") As String
        Dim oDictionary As Dictionary(Of String, List(Of LimitationLookups))
        ' The PropertyBag value is converted to the dictionary type on assignment, so that key
        ' must hold only this cache.
        oDictionary = oWindow.PropertyBag.Item("CS_LookupAttribute")
        If oDictionary Is Nothing Then
            oDictionary = New Dictionary(Of String, List(Of LimitationLookups))
            oWindow.PropertyBag.Item("CS_LookupAttribute") = oDictionary
        End If

        Dim oList As List(Of LimitationLookups) = Nothing
        ' TryGetValue leaves oList as Nothing for a new group. The list is then created and
        ' registered before the search, which finds nothing on that first pass.
        oDictionary.TryGetValue(Group, oList)
        If oList Is Nothing Then
            oList = New List(Of LimitationLookups)
            oDictionary.Item(Group) = oList
        End If

        For Each irec As LimitationLookups In oList
            ' Visual Basic's string = treats Nothing and an empty string as equal, so omitted
            ' optional attributes, which default to empty, match stored Nothing values and the
            ' other way round.
            If irec.Attr1 = Attr1 AndAlso irec.Attr2 = Attr2 AndAlso irec.Attr3 = Attr3 Then Return irec.Value
        Next

        Dim r As New LimitationLookups
        r.Group = Group
        r.Attr1 = Attr1
        r.Attr2 = Attr2
        r.Attr3 = Attr3
        ' The result is stored even when it is empty or Nothing, so a lookup that found nothing is
        ' not repeated for the same attributes either.
        r.Value = oWindow.LookupAttribute(Group, Attr1, Attr2, Attr3)
        oList.Add(r)

        Return r.Value
    End Function
#End Region

#Region "FindSubUnits by Text"
    ''' <summary>
    ''' Collects the window and every sub-unit below it whose SubUnitName contains name, ignoring
    ''' case. An empty name matches every unit, because IndexOf with an empty string returns 0.
    ''' </summary>
    Public Shared Function FindSubUnits(ByVal window As AWindow, ByVal name As String) As List(Of AWindow)
        Dim predicate As SubUnitPredicate = New SubUnitPredicate(name)
        Return CommonConstants.FindSubUnits(window, AddressOf predicate.Match)
    End Function

    ''' <summary>
    ''' Same as the window form, but it starts from each window in the list in turn and gathers all
    ''' results in one list.
    ''' </summary>
    Public Shared Function FindSubUnits(ByVal windows As WindowList, ByVal name As String) As List(Of AWindow)
        Dim predicate As SubUnitPredicate = New SubUnitPredicate(name)
        Return CommonConstants.FindSubUnits(windows, AddressOf predicate.Match)
    End Function


    ''' <summary>
    ''' Holds the search text so that Match can be passed as a Predicate(Of AWindow). The Text
    ''' property and the constructor set the same field, and Match reads it at call time.
    ''' </summary>
    Private Class SubUnitPredicate
        Private m_sText As String
        Public Property Text() As String
            Get
                Return m_sText
            End Get
            Set(ByVal value As String)
                m_sText = value
            End Set
        End Property
        Public Sub New(ByVal sText As String)
            m_sText = sText
        End Sub
        Public Function Match(ByVal subUnit As AWindow) As Boolean
            ' OrdinalIgnoreCase compares characters without culture rules, so a search for mull
            ' matches MULL and also Mullion.
            Return subUnit.SubUnitName.IndexOf(m_sText, System.StringComparison.OrdinalIgnoreCase) >= 0
        End Function
    End Class


    ' Predicate Version of FindSubUnits by Name
    Public Shared Function FindSubUnits(ByVal windows As WindowList, ByVal predicate As Predicate(Of AWindow)) As List(Of AWindow)
        ' Results from all windows go into one list. Each window's matches follow the matches of
        ' the windows before it in the list.
        Dim result As List(Of AWindow) = New List(Of AWindow)
        For Each subUnit As AWindow In windows
            CommonConstants.FindSubUnits(subUnit, predicate, result)
        Next
        Return result
    End Function

    ' Predicate Version of FindSubUnits by Name
    Public Shared Function FindSubUnits(ByVal window As AWindow, ByVal predicate As Predicate(Of AWindow)) As List(Of AWindow)
        Dim result As List(Of AWindow) = New List(Of AWindow)
        CommonConstants.FindSubUnits(window, predicate, result)
        Return result
    End Function

    ' Predicate Version of FindSubUnits by Name
    Public Shared Sub FindSubUnits(ByVal window As AWindow, ByVal predicate As Predicate(Of AWindow), ByVal context As List(Of AWindow))
        ' The window itself is tested before its sub-units, so results come in pre-order and a
        ' parent comes before its own matching children. The recursion follows SubUnits all the
        ' way down with no depth limit.
        If predicate.Invoke(window) Then
            context.Add(window)
        End If
        For Each subUnit As AWindow In window.SubUnits
            CommonConstants.FindSubUnits(subUnit, predicate, context)
        Next
    End Sub

#End Region

#Region "SinglesAreEqual"
    ''' <summary>
    ''' Uses an absolute tolerance: 1.00005 and 1 count as equal, while 1.0002 and 1 do not. The
    ''' same 0.0001 gap applies at every magnitude.
    ''' </summary>
    Public Shared Function SinglesAreEqual(ByVal Single1 As Single, ByVal Single2 As Single) As Boolean
        If Math.Abs(Single1 - Single2) < 0.0001 Then
            Return True
        Else
            Return False
        End If
    End Function
#End Region

#Region "API_FENMEROWebCP - Milenix Only"
    Public Enum MilenixLeadTimeTypes
        BaseLeadTime = 1
        OptionLeadTime = 2
        ''' <summary>
        ''' BASETIME, Group and Unit continue from OptionLeadTime = 2, so their values are 3, 4 and
        ''' 5.
        ''' </summary>
        BASETIME
        Group
        Unit
    End Enum
#End Region

    ''' <summary>
    ''' The RD_Code members take 0 to 5. Members after ProductionLine = 15 continue from it, so
    ''' FullCallout is 16 and Type is 23.
    ''' </summary>
    Public Enum MilenixTransomInfo_Code
        RD_Code = 0
        RD_Code_Series = 1
        RD_Code_FrameType = 2
        RD_Code_FrameStyle = 3
        RD_Code_SashType = 4
        RD_Code_RailStile = 5

        Shop_Code = 10
        ProductionLine = 15
        FullCallout
        Material
        SashSize
        Series
        SlidingDoor
        TransomConfigurationType
        TransomType
        Type
    End Enum

    ''' <summary>
    ''' Profile values step by 10 in two bands, 0 to 20 for rail and stile and 200 to 300 for the
    ''' jamb and stop profiles, leaving room to add members without renumbering the others.
    ''' </summary>
    Public Enum MilenixTransomInfo_Part
        RailStile_Profile = 0
        RailStileClad_Profile = 10
        RailStileExtrusion_Profile = 20

        Jamb_Profile = 200
        Jamb2_Profile = 210
        InteriorStop_Profile = 220
        InteriorStop2_Profile = 230
        ExteriorStop_Profile = 240
        ExteriorStopClad_Profile = 250
        TransomAdapter_Profile = 260
        JambClad_Profile = 270
        JambExtrusion_Profile = 280
        JambNosing_Profile = 290
        JambNosingClad_Profile = 300
    End Enum

End Class
