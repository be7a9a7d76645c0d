' Holds the command words, table and section names, item keys, display texts and grille, mull and
' size strings that this description class works with, plus its shared fields and the routine that
' builds descriptions from a common object. GenerateDescriptionsFromCommon runs a fixed sequence:
' it sets performance ratings on the common, wraps the common in a DescriptionSource, lets
' ModifyDescriptionSource adjust that source, and passes the source and a PKDataAccess built from
' the common's library object to GenerateDescriptionsFromSource. It then copies every generated
' description back onto the common as extra fields, sets the short description from any line item
' description, and ends with GenerateEDI.
#Region " Imports "

Imports WeltaRia
Imports TormeVex
Imports TormeVex.NameValue
Imports System.Text.RegularExpressions
Imports System.Data.SqlClient
Imports System.Drawing.Color
Imports ZALDETIA.Common.PKLibrary
Imports ZALDETIA.Common.PKLibrary.Configuration
Imports ZALDETIA.PK30

Imports ZALDETIA.PK30.Objects
Imports ZALDETIA.PK30.Meta

#End Region

''' <summary>
''' Non-CPQ Native Description logic.
''' </summary>
Partial Public Class NonCS_Description : Inherits VSAPKLibrary

#Region " Constants "

    ''' <summary>
    ''' A full description uses four attribute tables, so the four index constants below run from 0
    ''' to 3 and each one pairs with the table name constant of the same role.
    ''' </summary>
    Protected Const NUM_ATTR_TABLES_FOR_FULL_DESCRIPTION As Integer = 4
    ''' <summary>
    ''' Index 0 and the name OVERALL go together, matching the order of the table names listed after
    ''' these indices.
    ''' </summary>
    Protected Const FULL_DESC_OVERALL_TABLE_INDEX As Integer = 0
    ''' <summary>
    ''' Index 1 pairs with the name GROUP, not SECTION, so a lookup by name must use the GROUP
    ''' string even though the constant says section.
    ''' </summary>
    Protected Const FULL_DESC_SECTION_TABLE_INDEX As Integer = 1
    ''' <summary>
    ''' Index 2 pairs with the name OPTION, so item rows are found under OPTION rather than ITEM.
    ''' </summary>
    Protected Const FULL_DESC_ITEM_TABLE_INDEX As Integer = 2
    ''' <summary>
    ''' Index 3 is the last valid index, one less than the count of four declared above.
    ''' </summary>
    Protected Const FULL_DESC_CONDITION_TABLE_INDEX As Integer = 3

    ''' <summary>
    ''' Table name for index 0 of a full description.
    ''' </summary>
    Protected Const FULL_DESC_OVERALL_TABLE_NAME As String = "OVERALL"
    ''' <summary>
    ''' Table name for index 1 of a full description; its text is GROUP although the constant and
    ''' index call it the section table.
    ''' </summary>
    Protected Const FULL_DESC_SECTION_TABLE_NAME As String = "GROUP"
    ''' <summary>
    ''' Table name for index 2 of a full description; its text is OPTION although the constant and
    ''' index call it the item table.
    ''' </summary>
    Protected Const FULL_DESC_ITEM_TABLE_NAME As String = "OPTION"
    ''' <summary>
    ''' Table name for index 3, the last of the four full description tables.
    ''' </summary>
    Protected Const FULL_DESC_CONDITION_TABLE_NAME As String = "CONDITION"

    ''' <summary>
    ''' A partial description uses only two tables, so its indices are 0 and 1 and it has no section
    ''' or item table.
    ''' </summary>
    Protected Const NUM_ATTR_TABLES_FOR_PARTIAL_DESCRIPTION As Integer = 2
    ''' <summary>
    ''' Index 0 holds the overall table in both the full and the partial layouts.
    ''' </summary>
    Protected Const PARTIAL_DESC_OVERALL_TABLE_INDEX As Integer = 0
    ''' <summary>
    ''' The condition table sits at index 1 here but at index 3 in the full layout, so the two index
    ''' sets cannot be mixed.
    ''' </summary>
    Protected Const PARTIAL_DESC_CONDITION_TABLE_INDEX As Integer = 1

    'Constants for the table overall commands.
    Protected Const TABLE_OVERALL_COMMAND_COPY_DESC_TO As String = "COPYDESCTO"
    ''' <summary>
    ''' Overall command strings are bare upper case words with no spaces or separators, so any value
    ''' compared against them has to use the same form.
    ''' </summary>
    Protected Const TABLE_OVERALL_COMMAND_SHOW_HEADER_NAMES As String = "SHOWHEADERNAMES"
    ''' <summary>
    ''' The command text says HEADERACCENTCHARACTERS, which differs from the constant name, so a
    ''' search for HEADERCHARACTERS will not find it.
    ''' </summary>
    Protected Const TABLE_OVERALL_COMMAND_HEADER_CHARACTERS As String = "HEADERACCENTCHARACTERS"
    ''' <summary>
    ''' Same string as the section command TABLE_SECTION_COMMAND_SHOW_PREFIX_ON_SINGLE_SEGMENT, so
    ''' the text alone cannot tell an overall row from a section row; the table it came from
    ''' decides.
    ''' </summary>
    Protected Const TABLE_OVERALL_COMMAND_SHOW_PREFIX_ON_SINGLE_SEGMENT As String = "SHOWPREFIXONSINGLEENTRY"
    ''' <summary>
    ''' Overall command word LINEFEEDCOUNT.
    ''' </summary>
    Protected Const TABLE_OVERALL_COMMAND_LINE_FEED_COUNT As String = "LINEFEEDCOUNT"
    ''' <summary>
    ''' Same text as the partial description setting ALLENDLINES, so both tables share one command
    ''' word.
    ''' </summary>
    Protected Const TABLE_OVERALL_COMMAND_ALL_END_LINES As String = "ALLENDLINES"
    ''' <summary>
    ''' The word DELIMITER is shared with the item command, the partial description setting and the
    ''' action DELIMITER, so which one applies depends on the table being read, not on the string.
    ''' </summary>
    Protected Const TABLE_OVERALL_COMMAND_SECTION_DELIMITER As String = "DELIMITER"

    'Constants for the AttributeValue on a OVERALLcommand
    'to specify to not show a header.
    Protected Const TABLE_OVERALL_COMMAND_NO_HEADER_CHARACTERS As String = "NONE"

    'Constants for the table COOP commands.
    Protected Const TABLE_SECTION_COMMAND_SHOW_SECTION As String = "SHOWDESCGROUP"
    ''' <summary>
    ''' The command text is REMOVEDUPLICATES while the constant says combine duplicates; the partial
    ''' description setting uses the same REMOVEDUPLICATES word.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_COMBINE_DUPLICATES As String = "REMOVEDUPLICATES"
    ''' <summary>
    ''' Singular SHOWHEADERNAME for a section, as opposed to the overall command SHOWHEADERNAMES,
    ''' which ends in S.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_SHOW_SECTION_HEADER As String = "SHOWHEADERNAME"
    ''' <summary>
    ''' Section command word HEADERDISPLAYNAME.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_SECTION_HEADER_DISPLAY As String = "HEADERDISPLAYNAME"

    ''' <summary>
    ''' Section command word SHOWLOCATIONPREFIX.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_SHOW_LOCATION_PREFIX As String = "SHOWLOCATIONPREFIX"
    ''' <summary>
    ''' Identical in value to the overall command of the same purpose, SHOWPREFIXONSINGLEENTRY.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_SHOW_PREFIX_ON_SINGLE_SEGMENT As String = "SHOWPREFIXONSINGLEENTRY"
    ''' <summary>
    ''' The command text is LOCATIONPREFIX, matching the partial description setting of the same
    ''' word, while the constant calls it the segment prefix.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_SEGMENT_PREFIX As String = "LOCATIONPREFIX"
    ''' <summary>
    ''' ROUNDVALUES is also the item command and the action word, so the same text can appear at
    ''' section and item level.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_ROUND_VALUES As String = "ROUNDVALUES"
    ''' <summary>
    ''' Same ROUNDINGTOLERANCE text as the item and action constants.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_ROUNDING_TOLERANCE As String = "ROUNDINGTOLERANCE"
    ''' <summary>
    ''' Same REPORTASDECIMAL text as the item and action constants.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_REPORT_AS_DECIMAL As String = "REPORTASDECIMAL"
    ''' <summary>
    ''' The value SPACE, declared below, is the one named word given for this delimiter;
    ''' ITEM_DELIMITER_DEFAULT holds a comma.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_ITEM_DELIMITER As String = "ITEMDELIMITER"
    ''' <summary>
    ''' ORDER is also the text of TABLE_ACTION_ORDER, while the item level uses the separate word
    ''' ITEMORDER.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_ORDER As String = "ORDER"

    'Constants for the item delimiter values
    Protected Const TABLE_SECTION_VALUE_ITEM_DELIMITER_SPACE As String = "SPACE"

    'Constants for the table GROUP command
    Protected Const TABLE_SECTION_COMMAND_INCLUDE_SERIES As String = "INCLUDESERIES"
    ''' <summary>
    ''' The INCLUDE commands below come one per product item, matching the item keys Series,
    ''' ProductType, Shape, OverallSize, Operation, Facing, UnitType and ProductConfiguration.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_INCLUDE_PRODUCT_TYPE As String = "INCLUDEPRODUCTTYPE"
    ''' <summary>
    ''' Include command word for the shape item.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_INCLUDE_SHAPE As String = "INCLUDESHAPE"
    ''' <summary>
    ''' The OA in the command text stands alongside the OverallSize item key and section.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_INCLUDE_OA_SIZE As String = "INCLUDEOASIZE"
    ''' <summary>
    ''' Include command word for the operation item.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_INCLUDE_OPERATION As String = "INCLUDEOPERATION"
    ''' <summary>
    ''' Include command word for the facing item.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_INCLUDE_FACING As String = "INCLUDEFACING"
    ''' <summary>
    ''' Include command word for the unit type item.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_INCLUDE_UNIT_TYPE As String = "INCLUDEUNITTYPE"
    ''' <summary>
    ''' Include command word for the product configuration item, spelled out in full as
    ''' PRODUCTCONFIGURATION.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_INCLUDE_PRODUCT_CONFIG As String = "INCLUDEPRODUCTCONFIGURATION"
    ''' <summary>
    ''' The DISPLAY commands pair with the INCLUDE commands above: series, shape, product type,
    ''' facing, unit type, product configuration and operation each have one.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_SERIES_DISPLAY As String = "SERIESDISPLAY"
    ''' <summary>
    ''' Display command word for the shape item.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_SHAPE_DISPLAY As String = "SHAPEDISPLAY"
    ''' <summary>
    ''' Display command word for the product type item.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_PRODUCT_TYPE_DISPLAY As String = "PRODUCTTYPEDISPLAY"
    ''' <summary>
    ''' Display command word for the facing item.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_FACING_DISPLAY As String = "FACINGDISPLAY"
    ''' <summary>
    ''' Display command word for the unit type item.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_UNIT_TYPE_DISPLAY As String = "UNITTYPEDISPLAY"
    ''' <summary>
    ''' Display command word for the product configuration item.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_PRODUCT_CONFIG_DISPLAY As String = "PRODUCTCONFIGURATIONDISPLAY"
    ''' <summary>
    ''' The command text is USEFIRSTPRODUCTTYPEALWAYS, longer than the constant name suggests.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_ALWAYS_USE_PRODUCT_TYPE As String = "USEFIRSTPRODUCTTYPEALWAYS"
    ''' <summary>
    ''' Command word USEPRODUCTTYPEONEWIDE.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_USE_PRODUCT_TYPE_ON_ONE_WIDE As String = "USEPRODUCTTYPEONEWIDE"
    ''' <summary>
    ''' Display command word for the operation item.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_OPERATION_DISPLAY As String = "OPERATIONDISPLAY"
    ''' <summary>
    ''' OPERATION_DELIMITER_TOKEN and OPERATION_DELIMITER_DEFAULT, further down, carry the token and
    ''' the default text for this delimiter.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_OPERATION_DELIMITER As String = "OPERATIONDELIMITER"
    ''' <summary>
    ''' The command text is DIMENSIONSEPARATOR, while the related token and default further down are
    ''' named overall size delimiter.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_OVERALL_SIZE_DELIMITER As String = "DIMENSIONSEPARATOR"

    ''' <summary>
    ''' Command text is MULLVALUETYPE, which differs from the constant's MULL_VALUE_DISPLAY wording.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_MULL_VALUE_DISPLAY As String = "MULLVALUETYPE"
    ''' <summary>
    ''' Mull section command word MULLANSWER.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_VALUE_MULL_ANSWER As String = "MULLANSWER"


    'Constants for the table MULLS commands
    Protected Const TABLE_SECTION_COMMAND_INCLUDE_MULL_OPTION As String = "INCLUDEMULLOPTION"
    ''' <summary>
    ''' One INCLUDE command per mull item: option, orientation, size and type, matching the Mull
    ''' item keys below.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_INCLUDE_MULL_ORIENTATION As String = "INCLUDEMULLORIENTATION"
    ''' <summary>
    ''' Include command word for the mull size item.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_INCLUDE_MULL_SIZE As String = "INCLUDEMULLSIZE"
    ''' <summary>
    ''' Include command word for the mull type item.
    ''' </summary>
    Protected Const TABLE_SECTION_COMMAND_INCLUDE_MULL_TYPE As String = "INCLUDEMULLTYPE"

    'Constants for the table GROUP item commands
    Protected Const TABLE_ITEM_COMMAND_DISPLAY_FORMAT As String = "DISPLAYFORMAT"
    ''' <summary>
    ''' Dimension commands come in three forms: the dimension name, how its answer is shown, and the
    ''' answer name.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_DIMENSION_NAME As String = "DIMENSIONNAME"
    ''' <summary>
    ''' Shares its text with the partial description setting DIMENSIONANSWERDISPLAY.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_DIMENSION_ANSWER_DISPLAY As String = "DIMENSIONANSWERDISPLAY"
    ''' <summary>
    ''' Shares its text with the partial description setting DIMENSIONANSWERNAME.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_DIMENSION_ANSWER_NAME As String = "DIMENSIONANSWERNAME"
    ''' <summary>
    ''' Question commands mirror the dimension ones, with added prefix and suffix words for both the
    ''' question and its answer.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_QUESTION_NAME As String = "QUESTIONNAME"
    ''' <summary>
    ''' Shares its text with the partial description setting QUESTIONANSWERNAME.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_QUESTION_ANSWER_NAME As String = "QUESTIONANSWERNAME"
    ''' <summary>
    ''' Written without underscores, unlike the partial description setting QUESTION_ANSWER_DISPLAY,
    ''' so the two strings are not equal.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_QUESTION_ANSWER_DISPLAY As String = "QUESTIONANSWERDISPLAY"
    ''' <summary>
    ''' Question prefix and suffix commands come in pairs for the question and for its answer.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_QUESTION_PREFIX As String = "QUESTIONPREFIX"
    ''' <summary>
    ''' Prefix command for the answer side.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_QUESTION_ANSWER_PREFIX As String = "QUESTIONANSWERPREFIX"
    ''' <summary>
    ''' Suffix command for the question side.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_QUESTION_SUFFIX As String = "QUESTIONSUFFIX"
    ''' <summary>
    ''' Suffix command for the answer side.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_QUESTION_ANSWER_SUFFIX As String = "QUESTIONANSWERSUFFIX"
    ''' <summary>
    ''' Item command word IGNOREBLANKANSWERS.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_IGNORE_BLANK_ANSWERS As String = "IGNOREBLANKANSWERS"
    ''' <summary>
    ''' Item command word IGNOREQUESTIONVISIBILITY.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_IGNORE_QUESTION_VISIBILITY As String = "IGNOREQUESTIONVISIBILITY"
    ''' <summary>
    ''' ENDSLINE is also the partial description setting END_LINE, while the action word is
    ''' ENDOFLINE.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_ENDS_LINE As String = "ENDSLINE"
    ''' <summary>
    ''' The three numeric commands ROUNDVALUES, REPORTASDECIMAL and ROUNDINGTOLERANCE repeat the
    ''' section level words.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_ROUND_VALUES As String = "ROUNDVALUES"
    ''' <summary>
    ''' Same REPORTASDECIMAL text as the section and action constants.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_REPORT_AS_DECIMAL As String = "REPORTASDECIMAL"
    ''' <summary>
    ''' Same ROUNDINGTOLERANCE text as the section and action constants.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_ROUNDING_TOLERANCE As String = "ROUNDINGTOLERANCE"
    ''' <summary>
    ''' Grille item command naming the grille app.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_GRILLE_APP_NAME As String = "GRILLEAPPNAME"
    ''' <summary>
    ''' Grille item command naming the grille pattern.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_GRILLE_PATTERN_NAME As String = "GRILLEPATTERNNAME"

    ''' <summary>
    ''' Command text is plural MULLTYPES, unlike the singular MULLTYPE condition check.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_MULL_TYPES As String = "MULLTYPES"
    ''' <summary>
    ''' Mull item command word MULLANSWERNAME.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_MULL_ANSWER_NAME As String = "MULLANSWERNAME"

    'ITEM COMMANDS USED FOR PARTIAL DESCRIPTION
    Protected Const TABLE_ITEM_COMMAND_MULL_OPTION_DISPLAY As String = "MULLOPTIONDISPLAY"
    ''' <summary>
    ''' Each ITEM command here has a TABLE_ACTION counterpart without the ITEM word, for example
    ''' ITEMKEYDISPLAY and KEYDISPLAY.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_ITEM_KEY_DISPLAY As String = "ITEMKEYDISPLAY"
    ''' <summary>
    ''' Action counterpart is VISIBLE.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_ITEM_VISIBLE As String = "ITEMVISIBLE"
    ''' <summary>
    ''' Action counterpart is VALUEDISPLAY.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_ITEM_VALUE_DISPLAY As String = "ITEMVALUEDISPLAY"
    ''' <summary>
    ''' Action counterpart is KEYVALUEDISPLAY.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_ITEM_KEY_AND_VALUE_DISPLAY As String = "ITEMKEYVALUEDISPLAY"
    ''' <summary>
    ''' Action counterpart is KEYPREFIX.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_ITEM_KEY_PREFIX As String = "ITEMKEYPREFIX"
    ''' <summary>
    ''' Action counterpart is KEYSUFFIX.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_ITEM_KEY_SUFFIX As String = "ITEMKEYSUFFIX"
    ''' <summary>
    ''' Action counterpart is VALUEPREFIX.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_ITEM_VALUE_PREFIX As String = "ITEMVALUEPREFIX"
    ''' <summary>
    ''' Action counterpart is VALUESUFFIX.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_ITEM_VALUE_SUFFIX As String = "ITEMVALUESUFFIX"
    ''' <summary>
    ''' Here the command and the action share the same text, ITEMPREFIX.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_ITEM_PREFIX As String = "ITEMPREFIX"
    ''' <summary>
    ''' Command and action share the same text, ITEMSUFFIX.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_ITEM_SUFFIX As String = "ITEMSUFFIX"
    ''' <summary>
    ''' The fourth constant in this file whose text is DELIMITER.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_DELIMITER As String = "DELIMITER"


    ''' <summary>
    ''' ITEMORDER keeps the ITEM word, while the action and section forms are plain ORDER.
    ''' </summary>
    Protected Const TABLE_ITEM_COMMAND_ITEM_ORDER As String = "ITEMORDER"

    'Constants for the FULL_DESCRIPTION static text section
    Protected Const FULL_DESCRIPTION_STATIC_TEXT_COMMAND As String = "STATICTEXT"

    'Constants for the table FULL_DESCRIPTION/section item commands.
    Protected Const TABLE_PARTIAL_DESCRIPTION_SETTING_DELIMITER As String = "DELIMITER"
    ''' <summary>
    ''' The partial description settings reuse the overall and item command words, apart from
    ''' LINELIMIT and the underscored QUESTION_ANSWER_DISPLAY.
    ''' </summary>
    Protected Const TABLE_PARTIAL_DESCRIPTION_SETTING_ALL_END_LINES As String = "ALLENDLINES"
    ''' <summary>
    ''' LINELIMIT appears only as a partial description setting in this file.
    ''' </summary>
    Protected Const TABLE_PARTIAL_DESCRIPTION_SETTING_LINE_LIMIT As String = "LINELIMIT"
    ''' <summary>
    ''' Same text as the section command LOCATIONPREFIX.
    ''' </summary>
    Protected Const TABLE_PARTIAL_DESCRIPTION_SETTING_LOCATION_PREFIX As String = "LOCATIONPREFIX"
    ''' <summary>
    ''' Same text as the section command REMOVEDUPLICATES.
    ''' </summary>
    Protected Const TABLE_PARTIAL_DESCRIPTION_SETTING_COMBINE_DUPLICATES As String = "REMOVEDUPLICATES"
    ''' <summary>
    ''' Same text as the item command DISPLAYFORMAT; the format values are the three DISPLAY_FORMAT
    ''' strings below.
    ''' </summary>
    Protected Const TABLE_PARTIAL_DESCRIPTION_SETTING_DISPLAY_FORMAT As String = "DISPLAYFORMAT"
    ''' <summary>
    ''' Same text as the item command DIMENSIONANSWERDISPLAY.
    ''' </summary>
    Protected Const TABLE_PARTIAL_DESCRIPTION_SETTING_DIMENSION_ANSWER_DISPLAY As String = "DIMENSIONANSWERDISPLAY"
    ''' <summary>
    ''' Same text as the item command DIMENSIONNAME.
    ''' </summary>
    Protected Const TABLE_PARTIAL_DESCRIPTION_SETTING_DIMENSION_NAME As String = "DIMENSIONNAME"
    ''' <summary>
    ''' Same text as the item command DIMENSIONANSWERNAME.
    ''' </summary>
    Protected Const TABLE_PARTIAL_DESCRIPTION_SETTING_DIMENSION_ANSWER_NAME As String = "DIMENSIONANSWERNAME"
    ''' <summary>
    ''' The only command word in this file written with underscores; it does not equal the item
    ''' command QUESTIONANSWERDISPLAY.
    ''' </summary>
    Protected Const TABLE_PARTIAL_DESCRIPTION_SETTING_QUESTION_ANSWER_DISPLAY As String = "QUESTION_ANSWER_DISPLAY"
    ''' <summary>
    ''' Same text as the item command QUESTIONNAME.
    ''' </summary>
    Protected Const TABLE_PARTIAL_DESCRIPTION_SETTING_QUESTION_NAME As String = "QUESTIONNAME"
    ''' <summary>
    ''' Same text as the item command QUESTIONANSWERNAME.
    ''' </summary>
    Protected Const TABLE_PARTIAL_DESCRIPTION_SETTING_QUESTION_ANSWER_NAME As String = "QUESTIONANSWERNAME"
    ''' <summary>
    ''' Same text as the item command ENDSLINE.
    ''' </summary>
    Protected Const TABLE_PARTIAL_DESCRIPTION_SETTING_END_LINE As String = "ENDSLINE"

    'Constants for the table PARTIAL_DESC item description settings.
    Protected Const PARTIAL_DESCRIPTION_COMMAND_NEW_LINE As String = "NEWLINE"
    ''' <summary>
    ''' The command word is HEADER, and PARTIAL_DESCRIPTION_STATIC_TEXT_SECTION_PREFIX below begins
    ''' with the same word followed by a dash.
    ''' </summary>
    Protected Const PARTIAL_DESCRIPTION_STATIC_TEXT_COMMAND As String = "HEADER"

    'Constants for use in calling UpdateDescriptions.
    Protected Const TABLE_ACTION_VISIBLE As String = "VISIBLE"
    ''' <summary>
    ''' The action words drop the ITEM prefix used by the matching item commands.
    ''' </summary>
    Protected Const TABLE_ACTION_KEY_DISPLAY As String = "KEYDISPLAY"
    ''' <summary>
    ''' Action word VALUEDISPLAY.
    ''' </summary>
    Protected Const TABLE_ACTION_VALUE_DISPLAY As String = "VALUEDISPLAY"
    ''' <summary>
    ''' Action word KEYVALUEDISPLAY.
    ''' </summary>
    Protected Const TABLE_ACTION_KEY_VALUE_DISPLAY As String = "KEYVALUEDISPLAY"
    ''' <summary>
    ''' Same ORDER text as the section command.
    ''' </summary>
    Protected Const TABLE_ACTION_ORDER As String = "ORDER"
    ''' <summary>
    ''' Action word KEYPREFIX.
    ''' </summary>
    Protected Const TABLE_ACTION_KEY_PREFIX As String = "KEYPREFIX"
    ''' <summary>
    ''' Action word KEYSUFFIX.
    ''' </summary>
    Protected Const TABLE_ACTION_KEY_SUFFIX As String = "KEYSUFFIX"
    ''' <summary>
    ''' Action word VALUEPREFIX.
    ''' </summary>
    Protected Const TABLE_ACTION_VALUE_PREFIX As String = "VALUEPREFIX"
    ''' <summary>
    ''' Action word VALUESUFFIX.
    ''' </summary>
    Protected Const TABLE_ACTION_VALUE_SUFFIX As String = "VALUESUFFIX"
    ''' <summary>
    ''' Action word ITEMPREFIX.
    ''' </summary>
    Protected Const TABLE_ACTION_ITEM_PREFIX As String = "ITEMPREFIX"
    ''' <summary>
    ''' Action word ITEMSUFFIX.
    ''' </summary>
    Protected Const TABLE_ACTION_ITEM_SUFFIX As String = "ITEMSUFFIX"
    ''' <summary>
    ''' Action word DISPLAYTYPE.
    ''' </summary>
    Protected Const TABLE_ACTION_DISPLAY_TYPE As String = "DISPLAYTYPE"
    ''' <summary>
    ''' Action word CUSTOMACTION.
    ''' </summary>
    Protected Const TABLE_ACTION_CUSTOM_ACTION As String = "CUSTOMACTION"
    ''' <summary>
    ''' Action word HEADERVISIBLE.
    ''' </summary>
    Protected Const TABLE_ACTION_HEADER_VISIBLE As String = "HEADERVISIBLE"
    ''' <summary>
    ''' Action word HEADERTEXT.
    ''' </summary>
    Protected Const TABLE_ACTION_HEADER_TEXT As String = "HEADERTEXT"
    ''' <summary>
    ''' Action text HEADERCHARACTERS, without the ACCENT found in the overall command.
    ''' </summary>
    Protected Const TABLE_ACTION_HEADER_CHARACTERS As String = "HEADERCHARACTERS"
    ''' <summary>
    ''' Action text COMBINEDUPLICATESEGMENTS, unlike the REMOVEDUPLICATES command text.
    ''' </summary>
    Protected Const TABLE_ACTION_COMBINE_DUPLICATE_SEGMENTS As String = "COMBINEDUPLICATESEGMENTS"
    ''' <summary>
    ''' Action text ends in SEGMENT while both command constants end in ENTRY, so the two strings
    ''' differ.
    ''' </summary>
    Protected Const TABLE_ACTION_SHOW_PREFIX_ON_SINGLE_SEGMENT As String = "SHOWPREFIXONSINGLESEGMENT"
    ''' <summary>
    ''' Action word LINEFEEDSBETWEENSEGMENTS.
    ''' </summary>
    Protected Const TABLE_ACTION_LINE_FEEDS_BETWEEN_SEGMENTS As String = "LINEFEEDSBETWEENSEGMENTS"
    ''' <summary>
    ''' Action word SEGMENTPREFIX.
    ''' </summary>
    Protected Const TABLE_ACTION_SEGMENT_PREFIX As String = "SEGMENTPREFIX"
    ''' <summary>
    ''' Action word TOKENREPLACEMENT.
    ''' </summary>
    Protected Const TABLE_ACTION_TOKEN_REPLACEMENT As String = "TOKENREPLACEMENT"
    ''' <summary>
    ''' Action word DELIMITER.
    ''' </summary>
    Protected Const TABLE_ACTION_DELIMITER As String = "DELIMITER"
    ''' <summary>
    ''' Action text ENDOFLINE, which differs from the ENDSLINE command text.
    ''' </summary>
    Protected Const TABLE_ACTION_END_OF_LINE As String = "ENDOFLINE"
    ''' <summary>
    ''' Action word SHOWBLANKVALUE.
    ''' </summary>
    Protected Const TABLE_ACTION_SHOW_BLANK_VALUE As String = "SHOWBLANKVALUE"
    ''' <summary>
    ''' Action word REPORTASDECIMAL.
    ''' </summary>
    Protected Const TABLE_ACTION_REPORT_AS_DECIMAL As String = "REPORTASDECIMAL"
    ''' <summary>
    ''' Action word ROUNDVALUES.
    ''' </summary>
    Protected Const TABLE_ACTION_ROUND_VALUES As String = "ROUNDVALUES"
    ''' <summary>
    ''' Action word ROUNDINGTOLERANCE.
    ''' </summary>
    Protected Const TABLE_ACTION_ROUNDING_TOLERANCE As String = "ROUNDINGTOLERANCE"
    ''' <summary>
    ''' Action word CONVERTPARSABLEITEMTOFRACTION.
    ''' </summary>
    Protected Const TABLE_ACTION_CONVERT_PARSABLE_TO_FRACTION As String = "CONVERTPARSABLEITEMTOFRACTION"

    'Constants for different display formats.
    Protected Const DISPLAY_FORMAT_KEY_AND_VALUE As String = "NAME AND ANSWER"
    ''' <summary>
    ''' Unlike the command words, the format values contain spaces, so they must be compared with
    ''' the spaces in place.
    ''' </summary>
    Protected Const DISPLAY_FORMAT_KEY_ONLY As String = "NAME ONLY"
    ''' <summary>
    ''' The format value ANSWER ONLY.
    ''' </summary>
    Protected Const DISPLAY_FORMAT_VALUE_ONLY As String = "ANSWER ONLY"

    'Constants for condition type commands.
    Protected Const TABLE_CONDITION_TYPE_WINDOW_PRODUCT_INFO As String = "WINDOWPRODUCTINFO"
    ''' <summary>
    ''' Condition types name what a condition row checks against, at window, window set, wrapping,
    ''' grille and mull level, plus a custom type.
    ''' </summary>
    Protected Const TABLE_CONDITION_TYPE_WINDOW_QUESTION_INFO As String = "WINDOWQUESTIONINFO"
    ''' <summary>
    ''' Condition type for window dimension info.
    ''' </summary>
    Protected Const TABLE_CONDITION_TYPE_WINDOW_DIMENSION_INFO As String = "WINDOWDIMENSIONINFO"
    ''' <summary>
    ''' Condition type for grille info.
    ''' </summary>
    Protected Const TABLE_CONDITION_TYPE_GRILLE_INFO As String = "GRILLEINFO"
    ''' <summary>
    ''' Condition type for window set product info.
    ''' </summary>
    Protected Const TABLE_CONDITION_TYPE_WINDOWSET_PRODUCT_INFO As String = "WINDOWSETPRODUCTINFO"
    ''' <summary>
    ''' Condition type for window set dimension info.
    ''' </summary>
    Protected Const TABLE_CONDITION_TYPE_WINDOWSET_DIMENSION_INFO As String = "WINDOWSETDIMENSIONINFO"
    ''' <summary>
    ''' Condition type for wrapping question info.
    ''' </summary>
    Protected Const TABLE_CONDITION_TYPE_WRAPPING_QUESTION_INFO As String = "WRAPPINGQUESTIONINFO"
    ''' <summary>
    ''' Condition type for grille question.
    ''' </summary>
    Protected Const TABLE_CONDITION_TYPE_GRILLE_QUESTION As String = "GRILLEQUESTION"
    ''' <summary>
    ''' Condition type for mull info.
    ''' </summary>
    Protected Const TABLE_CONDITION_TYPE_MULL_INFO As String = "MULLINFO"
    ''' <summary>
    ''' Condition type for a custom condition.
    ''' </summary>
    Protected Const TABLE_CONDITION_TYPE_CUSTOM_CONDITION As String = "CUSTOMCONDITION"

    ''' <summary>
    ''' Check types refine a condition within the grille and mull groups.
    ''' </summary>
    Protected Const TABLE_CONDITION_CHECK_TYPE_GRILLE_APP As String = "GRILLEAPP"
    ''' <summary>
    ''' Grille check type GRILLEPATTERN.
    ''' </summary>
    Protected Const TABLE_CONDITION_CHECK_TYPE_GRILLE_PATTERN As String = "GRILLEPATTERN"
    ''' <summary>
    ''' Grille check type GRILLEAPPQUESTION.
    ''' </summary>
    Protected Const TABLE_CONDITION_CHECK_TYPE_GRILLE_APP_QUESTION As String = "GRILLEAPPQUESTION"
    ''' <summary>
    ''' Singular MULLTYPE, unlike the item command MULLTYPES.
    ''' </summary>
    Protected Const TABLE_CONDITION_CHECK_TYPE_MULL_TYPE As String = "MULLTYPE"
    ''' <summary>
    ''' Mull check type MULLOPTION.
    ''' </summary>
    Protected Const TABLE_CONDITION_CHECK_TYPE_MULL_OPTION As String = "MULLOPTION"
    ''' <summary>
    ''' Mull check type MULLVALUE.
    ''' </summary>
    Protected Const TABLE_CONDITION_CHECK_TYPE_MULL_VALUE As String = "MULLVALUE"
    ''' <summary>
    ''' Mull check type MULLQUESTION.
    ''' </summary>
    Protected Const TABLE_CONDITION_CHECK_TYPE_MULL_QUESTION As String = "MULLQUESTION"
    ''' <summary>
    ''' Mull check type MULLORIENTATION.
    ''' </summary>
    Protected Const TABLE_CONDITION_CHECK_TYPE_MULL_ORIENTATION As String = "MULLORIENTATION"
    ''' <summary>
    ''' A default of three asterisks.
    ''' </summary>
    Protected Const SECTION_HEADER_CHARS_DEFAULT As String = "***"

    ''' <summary>
    ''' The trailing space is part of the prefix, so appending a name gives text such as "Wrapping -
    ''' Name" with no extra space needed.
    ''' </summary>
    Protected Const WRAPPING_SECTION_NAME_PREFIX As String = "Wrapping - " 'Wrapping Questions Info
#End Region

#Region " Constants - Table Names "

    'Constants for section names.
    Protected Const PRODUCT_SECTION_INCLUDE_COMMAND As String = "Include" 'Product Info
    ''' <summary>
    ''' Like the wrapping prefix, this keeps a trailing space, so "Header - " plus a name reads as
    ''' one spaced label.
    ''' </summary>
    Protected Const PARTIAL_DESCRIPTION_STATIC_TEXT_SECTION_PREFIX As String = "Header - " 'Static PARTIAL_DESC Text
    ''' <summary>
    ''' The section names below are the base names that the partial description section names are
    ''' built on.
    ''' </summary>
    Protected Const PRODUCT_SECTION_NAME As String = "Product"
    ''' <summary>
    ''' Section name WindowGroup Dimensions.
    ''' </summary>
    Protected Const WINDOWGROUP_DIMENSIONS_SECTION_NAME As String = "WindowGroup Dimensions" 'WindowGroup Dimensions Info
    ''' <summary>
    ''' Section name Windowset Dimensions.
    ''' </summary>
    Protected Const WINDOWSET_DIMENSIONS_SECTION_NAME As String = "Windowset Dimensions" 'Windowset Dimensions Info
    ''' <summary>
    ''' Section name Dimensions.
    ''' </summary>
    Protected Const WINDOW_DIMENSIONS_SECTION_NAME As String = "Dimensions"
    ''' <summary>
    ''' "Mulls" is the first part of every mull partial section name below.
    ''' </summary>
    Protected Const MULL_SECTION_NAME As String = "Mulls"
    ''' <summary>
    ''' "Grilles" is the first part of every grille partial section name below.
    ''' </summary>
    Protected Const GRILLE_SECTION_NAME As String = "Grilles"

    'Constants for PARTIAL_DESC sections.
    'Constants for Product Section.
    Protected Const PARTIAL_DESC_PRODUCT_SERIES_SECTION_NAME As String = "Product - Series"
    ''' <summary>
    ''' Each partial section name equals a section name, " - ", and an item key: "Product" &amp; " -
    ''' " &amp; "ProductType" gives "Product - ProductType".
    ''' </summary>
    Protected Const PARTIAL_DESC_PRODUCT_PRODUCT_TYPE_SECTION_NAME As String = "Product - ProductType"
    ''' <summary>
    ''' Product partial section for BaseType.
    ''' </summary>
    Protected Const PARTIAL_DESC_PRODUCT_BASE_TYPE_SECTION_NAME As String = "Product - BaseType"
    ''' <summary>
    ''' Product partial section for Shape.
    ''' </summary>
    Protected Const PARTIAL_DESC_PRODUCT_SHAPE_SECTION_NAME As String = "Product - Shape"
    ''' <summary>
    ''' Product partial section for UnitType.
    ''' </summary>
    Protected Const PARTIAL_DESC_PRODUCT_UNIT_TYPE_SECTION_NAME As String = "Product - UnitType"
    ''' <summary>
    ''' Product partial section for Operation.
    ''' </summary>
    Protected Const PARTIAL_DESC_PRODUCT_OPERATION_SECTION_NAME As String = "Product - Operation"
    ''' <summary>
    ''' Product partial section for OverallSize.
    ''' </summary>
    Protected Const PARTIAL_DESC_PRODUCT_OVERALL_SIZE_SECTION_NAME As String = "Product - OverallSize"
    ''' <summary>
    ''' Product partial section for Facing.
    ''' </summary>
    Protected Const PARTIAL_DESC_PRODUCT_FACING_SECTION_NAME As String = "Product - Facing"
    ''' <summary>
    ''' Product partial section for ProductConfiguration.
    ''' </summary>
    Protected Const PARTIAL_DESC_PRODUCT_PRODUCT_CONFIG_SECTION_NAME As String = "Product - ProductConfiguration"

    'Constants for Mulls Section.
    Protected Const PARTIAL_DESC_MULLS_MULL_TYPE_SECTION_NAME As String = "Mulls - MullType"
    ''' <summary>
    ''' Built the same way from MULL_SECTION_NAME and ITEM_KEY_MULL_ORIENTATION: "Mulls" &amp; " - "
    ''' &amp; "MullOrientation".
    ''' </summary>
    Protected Const PARTIAL_DESC_MULLS_MULL_ORIENTATION_SECTION_NAME As String = "Mulls - MullOrientation"
    ''' <summary>
    ''' Mulls partial section for MullOption.
    ''' </summary>
    Protected Const PARTIAL_DESC_MULLS_MULL_OPTION_SECTION_NAME As String = "Mulls - MullOption"
    ''' <summary>
    ''' Mulls partial section for MullValue.
    ''' </summary>
    Protected Const PARTIAL_DESC_MULLS_MULL_VALUE_SECTION_NAME As String = "Mulls - MullValue"
    ''' <summary>
    ''' Mulls partial section for MullSize.
    ''' </summary>
    Protected Const PARTIAL_DESC_MULLS_MULL_SIZE_SECTION_NAME As String = "Mulls - MullSize"

    'Constants for Grilles Section.
    Protected Const PARTIAL_DESC_GRILLES_GRILLE_APP_SECTION_NAME As String = "Grilles - GrilleApp"
    ''' <summary>
    ''' "Grilles" &amp; " - " &amp; "GrillePattern", matching GRILLE_SECTION_NAME and
    ''' ITEM_KEY_GRILLE_PATTERN.
    ''' </summary>
    Protected Const PARTIAL_DESC_GRILLES_GRILLE_PATTERN_SECTION_NAME As String = "Grilles - GrillePattern"
    ''' <summary>
    ''' Grilles partial section for GrilleLayout.
    ''' </summary>
    Protected Const PARTIAL_DESC_GRILLES_GRILLE_LAYOUT_SECTION_NAME As String = "Grilles - GrilleLayout"
#End Region

#Region " Constants - General "

    'Constants for segment prefixes.
    Protected Const SEGMENT_PREFIX_DEFAULT As String = "Unit"
    ''' <summary>
    ''' Segment prefix Glass.
    ''' </summary>
    Protected Const SEGMENT_PREFIX_GLASS As String = "Glass"
    ''' <summary>
    ''' Segment prefix Windowset.
    ''' </summary>
    Protected Const SEGMENT_PREFIX_WINDOWSET As String = "Windowset"
    ''' <summary>
    ''' Same word as the start of WRAPPING_SECTION_NAME_PREFIX, without the dash.
    ''' </summary>
    Protected Const SEGMENT_PREFIX_WRAPPING As String = "Wrapping"
    ''' <summary>
    ''' Same text as MULL_TYPE_REMOVE_STRING further down.
    ''' </summary>
    Protected Const SEGMENT_PREFIX_MULL As String = "Mull"

    'Constants for the item delimiters
    Protected Const ITEM_DELIMITER_DEFAULT As String = "," 'Default item delimiter

    'Constants for section item key names.
    'NOTE: these should be identical to the ItemKey variables used
    '      in COOP.CFG
    Protected Const ITEM_KEY_SERIES As String = "Series"
    ''' <summary>
    ''' Item keys are single words in camel case; the display strings below hold the spaced forms.
    ''' </summary>
    Protected Const ITEM_KEY_PRODUCT_TYPE As String = "ProductType"
    ''' <summary>
    ''' Item key Shape.
    ''' </summary>
    Protected Const ITEM_KEY_SHAPE As String = "Shape"
    ''' <summary>
    ''' Item key BaseType.
    ''' </summary>
    Protected Const ITEM_KEY_BASE_TYPE As String = "BaseType"
    ''' <summary>
    ''' Item key UnitType.
    ''' </summary>
    Protected Const ITEM_KEY_UNIT_TYPE As String = "UnitType"
    ''' <summary>
    ''' Item key Operation.
    ''' </summary>
    Protected Const ITEM_KEY_OPERATION As String = "Operation"
    ''' <summary>
    ''' Item key OverallSize.
    ''' </summary>
    Protected Const ITEM_KEY_OVERALL_SIZE As String = "OverallSize"
    ''' <summary>
    ''' Item key Facing.
    ''' </summary>
    Protected Const ITEM_KEY_FACING As String = "Facing"
    ''' <summary>
    ''' Item key ProductConfiguration.
    ''' </summary>
    Protected Const ITEM_KEY_PRODUCT_CONFIG As String = "ProductConfiguration"
    ''' <summary>
    ''' Mull keys all start with "Mull", as do the mull partial section suffixes.
    ''' </summary>
    Protected Const ITEM_KEY_MULL_TYPE As String = "MullType"
    ''' <summary>
    ''' Mull item key MullOrientation.
    ''' </summary>
    Protected Const ITEM_KEY_MULL_ORIENTATION As String = "MullOrientation"
    ''' <summary>
    ''' Mull item key MullOption.
    ''' </summary>
    Protected Const ITEM_KEY_MULL_OPTION As String = "MullOption"
    ''' <summary>
    ''' Mull item key MullValue.
    ''' </summary>
    Protected Const ITEM_KEY_MULL_VALUE As String = "MullValue"
    ''' <summary>
    ''' Mull item key MullSize.
    ''' </summary>
    Protected Const ITEM_KEY_MULL_SIZE As String = "MullSize"
    ''' <summary>
    ''' The private GrilleInfoAppKey holds the same text, GrilleApp.
    ''' </summary>
    Protected Const ITEM_KEY_GRILLE_APP As String = "GrilleApp"
    ''' <summary>
    ''' The private GrilleInfoPatternKey holds the same text, GrillePattern.
    ''' </summary>
    Protected Const ITEM_KEY_GRILLE_PATTERN As String = "GrillePattern"
    ''' <summary>
    ''' The private GrilleInfoLayoutKey holds the same text, GrilleLayout.
    ''' </summary>
    Protected Const ITEM_KEY_GRILLE_LAYOUT As String = "GrilleLayout"

    'Constants for section item key displays.
    Protected Const ITEM_DISPLAY_SERIES As String = "Series"
    ''' <summary>
    ''' Display texts insert a space between words; for one-word keys such as Series, Shape,
    ''' Operation and Facing the display equals the key.
    ''' </summary>
    Protected Const ITEM_DISPLAY_PRODUCT_TYPE As String = "Product Type"
    ''' <summary>
    ''' Display text Shape.
    ''' </summary>
    Protected Const ITEM_DISPLAY_SHAPE As String = "Shape"
    ''' <summary>
    ''' Display text Base Type.
    ''' </summary>
    Protected Const ITEM_DISPLAY_BASE_TYPE As String = "Base Type"
    ''' <summary>
    ''' Display text Unit Type.
    ''' </summary>
    Protected Const ITEM_DISPLAY_UNIT_TYPE As String = "Unit Type"
    ''' <summary>
    ''' Display text Operation.
    ''' </summary>
    Protected Const ITEM_DISPLAY_OPERATION As String = "Operation"
    ''' <summary>
    ''' Display text Overall Size.
    ''' </summary>
    Protected Const ITEM_DISPLAY_OVERALL_SIZE As String = "Overall Size"
    ''' <summary>
    ''' Display text Facing.
    ''' </summary>
    Protected Const ITEM_DISPLAY_FACING As String = "Facing"
    ''' <summary>
    ''' Display text Product Configuration.
    ''' </summary>
    Protected Const ITEM_DISPLAY_PRODUCT_CONFIG As String = "Product Configuration"
    ''' <summary>
    ''' Display text Mull Type.
    ''' </summary>
    Protected Const ITEM_DISPLAY_MULL_TYPE As String = "Mull Type"
    ''' <summary>
    ''' Display text Mull Orientation.
    ''' </summary>
    Protected Const ITEM_DISPLAY_MULL_ORIENTATION As String = "Mull Orientation"
    ''' <summary>
    ''' Display text Mull Option.
    ''' </summary>
    Protected Const ITEM_DISPLAY_MULL_OPTION As String = "Mull Option"
    ''' <summary>
    ''' Display text Mull Value.
    ''' </summary>
    Protected Const ITEM_DISPLAY_MULL_VALUE As String = "Mull Value"
    ''' <summary>
    ''' Display text Mull Size.
    ''' </summary>
    Protected Const ITEM_DISPLAY_MULL_SIZE As String = "Mull Size"
    ''' <summary>
    ''' Display text Grille App.
    ''' </summary>
    Protected Const ITEM_DISPLAY_GRILLE_APP As String = "Grille App"
    ''' <summary>
    ''' Display text Grille Pattern.
    ''' </summary>
    Protected Const ITEM_DISPLAY_GRILLE_PATTERN As String = "Grille Pattern"
    ''' <summary>
    ''' Display text Grille Layout.
    ''' </summary>
    Protected Const ITEM_DISPLAY_GRILLE_LAYOUT As String = "Grille Layout"

    'Constants for unit type answers to exclude from the description when the FULL_DESC
    'description is displayed.  
    Protected Const FULL_DESC_UNIT_TYPE_ANSWER_TO_EXCLUDE As String = "Complete"

    'Constants for string items.
    Protected Const KEY_VALUE_DELIMITER As String = " = "
    ''' <summary>
    ''' Same text as GRILLE_DIVISION_TYPE_NONE_ANSWER, though the two serve different items.
    ''' </summary>
    Protected Const NO_FACING_TEXT As String = "None"

    'Constants for default rounding tolerance
    Protected Const ROUNDING_TOLERANCE_DEFAULT As Single = 0.0001


#End Region

#Region " Constants - Grilles "
    'Constants for the grille division type question.
    Protected Const GRILLE_DIVISION_TYPE_QUESTION_NAME As String = "Grille Division Type"

    'Constants for the grille division type answer.
    Protected Const GRILLE_DIVISION_TYPE_NONE_ANSWER As String = "None"

    'Constants for getting the INFO question names, as they would
    'appear on their respective sheets.
    Protected Const GRILLE_QUESTION_NUMBER_WIDE As String = "Number Wide"
    ''' <summary>
    ''' Question name as it appears on its sheet.
    ''' </summary>
    Protected Const GRILLE_QUESTION_NUMBER_HIGH As String = "Number High"

    ''' <summary>
    ''' The bar questions come in a vertical and a horizontal pair, each split below into side and
    ''' center parts.
    ''' </summary>
    Protected Const GRILLE_QUESTION_VERTICAL_BARS As String = "Vertical Bars"
    ''' <summary>
    ''' Horizontal bars question name.
    ''' </summary>
    Protected Const GRILLE_QUESTION_HORIZONTAL_BARS As String = "Horizontal Bars"

    ''' <summary>
    ''' Vertical bar positions are Left, Right and Center.
    ''' </summary>
    Protected Const GRILLE_QUESTION_VERT_BARS_LEFT_BARS As String = "Left"
    ''' <summary>
    ''' Right position of the vertical bars.
    ''' </summary>
    Protected Const GRILLE_QUESTION_VERT_BARS_RIGHT_BARS As String = "Right"
    ''' <summary>
    ''' "Center" is shared by the vertical and horizontal constants, so the bars question, not this
    ''' word, tells them apart.
    ''' </summary>
    Protected Const GRILLE_QUESTION_VERT_BARS_CENTER_BARS As String = "Center"

    ''' <summary>
    ''' Horizontal bar positions are Top, Bottom and Center.
    ''' </summary>
    Protected Const GRILLE_QUESTION_HORZ_BARS_TOP_BARS As String = "Top"
    ''' <summary>
    ''' Bottom position of the horizontal bars.
    ''' </summary>
    Protected Const GRILLE_QUESTION_HORZ_BARS_BOTTOM_BARS As String = "Bottom"
    ''' <summary>
    ''' Center position of the horizontal bars.
    ''' </summary>
    Protected Const GRILLE_QUESTION_HORZ_BARS_CENTER_BARS As String = "Center"

    ''' <summary>
    ''' Radius bars question name.
    ''' </summary>
    Protected Const GRILLE_QUESTION_NUMBER_OF_RADIUS_BARS As String = "Number of Radius Bars"
    ''' <summary>
    ''' The hub type answer is joined to other text with GRILLE_HUB_TYPE_CONJUNCTION, which carries
    ''' its own spaces.
    ''' </summary>
    Protected Const GRILLE_QUESTION_HUB_TYPE As String = "Hub Type"
    ''' <summary>
    ''' Spoke count question name.
    ''' </summary>
    Protected Const GRILLE_QUESTION_NUMBER_OF_SPOKES As String = "Number of Spokes"
    ''' <summary>
    ''' GRILLE_NORMAL_SPOKE_CONFIG_NAME below holds the answer Normal for this question.
    ''' </summary>
    Protected Const GRILLE_QUESTION_SPOKE_CONFIGURATION As String = "Spoke Configuration"

    'Constants for grille layout.
    Protected Const GRILLE_LAYOUT_WIDE As String = "W"
    ''' <summary>
    ''' Layout letters are one character each; W and H pair with Number Wide and Number High.
    ''' </summary>
    Protected Const GRILLE_LAYOUT_HIGH As String = "H"
    ''' <summary>
    ''' L, R and C match the Left, Right and Center vertical bar positions.
    ''' </summary>
    Protected Const GRILLE_LAYOUT_LEFT As String = "L"
    ''' <summary>
    ''' Right uses R, the same letter as GRILLE_LAYOUT_RADIUS, so the letter alone does not show
    ''' which of the two it came from.
    ''' </summary>
    Protected Const GRILLE_LAYOUT_RIGHT As String = "R"
    ''' <summary>
    ''' Center letter C.
    ''' </summary>
    Protected Const GRILLE_LAYOUT_CENTER As String = "C"
    ''' <summary>
    ''' T and B match the Top and Bottom horizontal bar positions.
    ''' </summary>
    Protected Const GRILLE_LAYOUT_TOP As String = "T"
    ''' <summary>
    ''' Bottom letter B.
    ''' </summary>
    Protected Const GRILLE_LAYOUT_BOTTOM As String = "B"
    ''' <summary>
    ''' Same value R as GRILLE_LAYOUT_RIGHT.
    ''' </summary>
    Protected Const GRILLE_LAYOUT_RADIUS As String = "R"
    ''' <summary>
    ''' S goes with the spoke questions.
    ''' </summary>
    Protected Const GRILLE_LAYOUT_SPOKES As String = "S"

    'Grille Pattern constants.
    Protected Const GRILLE_SUNBURST_PATTERN_NAME As String = "Sunburst"
    ''' <summary>
    ''' Name of the Double Sunburst pattern, which contains the plain Sunburst name as its last
    ''' word.
    ''' </summary>
    Protected Const GRILLE_DOUBLE_SUNBURST_PATTERN_NAME As String = "Double Sunburst"

    'Used to get around the fact that we insert 2 for the radius bars also.
    Protected Const GRILLE_DOUBLE_SUNBURST_RADIUS_BAR_COUNT As Single = 2

    'Grille hub type constants.
    Protected Const GRILLE_HUB_TYPE_CONJUNCTION As String = " with "
    ''' <summary>
    ''' The spoke configuration answer Normal.
    ''' </summary>
    Protected Const GRILLE_NORMAL_SPOKE_CONFIG_NAME As String = "Normal"

#End Region

#Region " Constants - Mulls "


    ''' <summary>
    ''' The word Mull, as in every mull item key and in SEGMENT_PREFIX_MULL.
    ''' </summary>
    Protected Const MULL_TYPE_REMOVE_STRING As String = "Mull"

#End Region

#Region " Constants - Sizes "

    'Tokens and Defaults
    Protected Const OVERALL_SIZE_DELIMITER_TOKEN As String = "[OASIZE_DELIM]"
    ''' <summary>
    ''' Tokens are bracketed in upper case, like the size token above, so they stand apart from
    ''' ordinary text.
    ''' </summary>
    Protected Const OPERATION_DELIMITER_TOKEN As String = "[OP_DELIM]"
    ''' <summary>
    ''' The letter x, with no spaces on either side.
    ''' </summary>
    Protected Const OVERALL_SIZE_DELIMITER_DEFAULT As String = "x"
    ''' <summary>
    ''' A slash with no spaces on either side.
    ''' </summary>
    Protected Const OPERATION_DELIMITER_DEFAULT As String = "/"

#End Region

#Region " Constants - Table "

    'Account for the fact that the SDF for this table has it backwards
    Protected Const ORDER_INCREMENT As Integer = 100
    ''' <summary>
    ''' 50 is half of ORDER_INCREMENT, so an order of 100 plus 50 gives 150, which lands midway
    ''' before the next step at 200.
    ''' </summary>
    Protected Const ORDER_INSERT_OFFSET As Integer = 50

    ''' <summary>
    ''' Row key Do Not Use, with spaces and mixed case, unlike the command words.
    ''' </summary>
    Protected Const ATTR_TABLE_UNUSED_ROW_KEY As String = "Do Not Use" 'Unused table rows

    ''' <summary>
    ''' Same text as the ShortDescription property that GenerateDescriptionsFromCommon sets on the
    ''' common.
    ''' </summary>
    Protected Const LINE_ITEM_DESCRIPTION_FIELD_NAME As String = "ShortDescription"
    ''' <summary>
    ''' Field name StandardDescription.
    ''' </summary>
    Protected Const STANDARD_DESCRIPTION_NAME As String = "StandardDescription"
    ''' <summary>
    ''' The field names built in GenerateDescriptionsFromCommon start with this prefix followed by
    ''' an underscore.
    ''' </summary>
    Protected Const EXTRA_FIELD_PREFIX As String = "Description" 'Extra common field prefix

#End Region


#Region " Variables "

    ''' <summary>
    ''' Public field holding description settings.
    ''' </summary>
    Public Description_Settings As Struct_Description_Settings


    ''' <summary>
    ''' Maps each window to a list of strings; declared without New, so it holds Nothing until other
    ''' code assigns a dictionary.
    ''' </summary>
    Public KeysList As Dictionary(Of AWindow, List(Of String))

    ''' <summary>
    ''' Private, so these grille keys are visible only inside this class, across its partial files;
    ''' their values equal the grille item keys.
    ''' </summary>
    Private Const GrilleInfoPatternKey As String = "GrillePattern"
    ''' <summary>
    ''' Private key GrilleApp, equal to ITEM_KEY_GRILLE_APP.
    ''' </summary>
    Private Const GrilleInfoAppKey As String = "GrilleApp"
    ''' <summary>
    ''' Private key GrilleLayout, equal to ITEM_KEY_GRILLE_LAYOUT.
    ''' </summary>
    Private Const GrilleInfoLayoutKey As String = "GrilleLayout"
    ''' <summary>
    ''' GrilleQA has no matching item key, display or section constant in this file.
    ''' </summary>
    Private Const GrilleInfoQAKey As String = "GrilleQA"

    ''' <summary>
    ''' Protected, so derived classes can read and set it; declared with no initializer.
    ''' </summary>
    Protected m_SubUnitInfo As SubUnitInformation

#End Region

#Region " New Description Methodology - Gather info common, then Generate Descriptions from Info "


    ''' <summary>
    ''' Generates the descriptions for the given input.
    ''' </summary>
    ''' <param name="SourceCommon">Common object holding input.</param>
    Protected Overridable Sub GenerateDescriptionsFromCommon(ByVal SourceCommon As AVSACommon)
        'Set the Performance Ratings on the line items.
        SetPerformanceRatings(SourceCommon)

        'Validate Overall Table has all data entered, and toss errors if not
        Dim DescSource As New DescriptionSource(SourceCommon)

        'Accounts for special ordering to DescriptionSource
        ModifyDescriptionSource(DescSource, SourceCommon)

        'Loads attribute data and converts DB formats to constants
        Dim DataAccess As New PKDataAccess(SourceCommon.LibraryObject)
        ' Generation runs only after ModifyDescriptionSource, so any change that step makes to the
        ' source is what GenerateDescriptionsFromSource works from.
        GenerateDescriptionsFromSource(DescSource, DataAccess)

        'now put fields back into the common
        For Each Desc As Description In DescSource.GeneratedDescriptions
            ' Only full descriptions export their sections one by one; other descriptions
            ' contribute just their whole text below.
            If (Desc.IsFullDescription) Then
                ' Section fields are added in the order the description lists its sections.
                For Each DescSection As DescriptionSection In Desc.Sections
                    ' Hidden sections are skipped; a description named Full with a section Mulls
                    ' would add the field Description_Full_Mulls holding that section's text.
                    If DescSection.Visible Then SourceCommon.ExtraFields.Add(New clsNameValue("Description_" & Desc.Name & "_" & DescSection.Name, DescSection.Text))
                Next
            End If

            ' Every generated description, full or not, adds its whole text under its bare name,
            ' after any section fields.
            SourceCommon.ExtraFields.Add(New clsNameValue(Desc.Name, Desc.Text))

            ' Each line item description overwrites ShortDescription, so if more than one is
            ' flagged, the last one in the loop is the one kept.
            If Desc.IsLineItemDescription Then SourceCommon.ShortDescription = Desc.Text
        Next

        'Temp for converting manufacturer ids to description codes
        GenerateEDI(SourceCommon)
    End Sub

#End Region

End Class
