''' <summary>
''' This class is a non configuration specific list of constants.
''' </summary>
Public Class NonCS_CommonConstants

    '***********************************************************************************************
    '* These are non Car Seal or other constant values.
    '***********************************************************************************************
    Public Const GenericLineTolerance As Double = 0.001
    ''' <summary>
    ''' At 0.0001, the angle tolerance is ten times tighter than the 0.001 line tolerance above it.
    ''' Being Public Const, both values are copied into any referencing assembly when it compiles,
    ''' so a change here only reaches that assembly once it is rebuilt.
    ''' </summary>
    Public Const GenericAngleTolerance As Double = 0.0001
    ''' <summary>
    ''' The remaining strings in this block are question and answer names held as fixed text, so
    ''' each must match its counterpart character for character, including case and spacing such as
    ''' "Number of Spokes".
    ''' </summary>
    Public Const UnansweredAnswerName As String = "Unanswered"
    Public Const GrilleDivisionTypeQuestionName As String = "Grille Division Type"
    Public Const NumberWideQuestionName As String = "Number Wide"
    Public Const NumberHighQuestionName As String = "Number High"
    Public Const NumberOfRadiusBarsQuestionName As String = "Number Of Radius Bars"
    Public Const NumberOfSpokesQuestionName As String = "Number of Spokes"
    Public Const HubTypeQuestionName As String = "Hub Type"
    Public Const CustomSpecifyTypeQuestionName As String = "Custom Specify Type"
    Public Const BringVerticalBarsThroughQuestionName As String = "Bring Vertical Bars Through"
    Public Const BringHorizontalBarsThroughQuestionName As String = "Bring Horizontal Bars Through"
    Public Const NumberOfLitesQuestionName As String = "Number of Lites"
    Public Const NumberOfRectangleLitesQuestionName As String = "Number of Rectangle Lites"
    Public Const NumberOfRadiusLitesQuestionName As String = "Number of Radius Lites"
    Public Const GlassIsStandardQuestionName As String = "Standard"
    Public Const PatternLimitationsQuestionName As String = "Pattern Limitations"

    ''' <summary>
    ''' Each value in this group is a question name with "Standard Grille" put in front of it, for
    ''' example "Number High" becomes "Standard Grille Number High".
    ''' </summary>
    Public Const StandardGrilleNumberWideQuestionName As String = "Standard Grille Number Wide"
    Public Const StandardGrilleNumberHighQuestionName As String = "Standard Grille Number High"
    Public Const StandardGrilleNumberOfRadiusBars As String = "Standard Grille Number of Radius Bars"
    Public Const StandardGrilleNumberOfSpokes As String = "Standard Grille Number of Spokes"
    Public Const StandardGrilleHubType As String = "Standard Grille Hub Type"
    Public Const StandardGrilleSpokeConfig As String = "Standard Grille Spoke Configuration"
    Public Const StandardGrilleBarSpacing As String = "Standard Grille Bar Spacing"
    Public Const StandardGrilleBarToBarSpacing As String = "Standard Grille Bar to Bar Spacing"
    Public Const StandardGrilleHorizontalBars As String = "Standard Grille Horizontal Bars"
    Public Const StandardGrilleVerticalBars As String = "Standard Grille Vertical Bars"
    Public Const StandardGrillePatternConfig As String = "Standard Grille Pattern Config"

    Public Const GlassValidForGrilleQuestionName As String = "Valid For Grilles"

    ''' <summary>
    ''' The layer name is kept as a single constant so that every use of it refers to the same
    ''' "GrilleImage" text.
    ''' </summary>
    Public Const ImageLayerName As String = "GrilleImage"


    ''' <summary>
    ''' A Visual Basic Const can only hold a primitive or enumeration value, so DB.AnsweredBy must
    ''' be an enumeration, and the default is its Imported member.
    ''' </summary>
    Public Const PKLib_DefaultAnsweredBy As DB.AnsweredBy = DB.AnsweredBy.Imported

End Class
