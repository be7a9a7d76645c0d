Imports System.Math
Imports TormeVex
Imports ZALDETIA.Interface
Partial Public Class GP25
    Inherits clsGrillePattern

    Public JoineryI As JoineryInfo

#Region "User Defined Types"
    Public Enum PatternTypes
        Rectangle = 0     'Rectangular Pattern
        Diamond = 1       'Diamond
        Cross = 2         'Crosses
        PrairieSDH = 3    'Shifted Divisions:
        PerimeterSDH = 4  'Shifted Divisions: Perimeter
    End Enum

    Public Enum WideHighReference
        Daylight_Opening = 0
        Number_Of_Bars = 1
        DiamondNumberOfTouches = 2
    End Enum

    Public Enum DivisionType
        Equal_Daylights = 0
        Equal_CenterLines = 1
    End Enum

    Public Enum MatchSides
        No = 0                  'No
        YesAlwaysSide = 5
        YesOptional = 15
    End Enum

    Public Enum MatchHeadSill
        No = 0
        YesAlwaysHead = 5
        YesAlwaysSill = 10
        YesOptional = 15
    End Enum

    Public Enum VerticalAlignmentOptions
        Standard_True_Alignment = 0
        Adjusted_Alignment_For_Non_Symmetrical_Alignment = 5
    End Enum

    Public Enum BringThroughOptions
        MustMatch
        HorizontalVaries
        VerticalVaries
    End Enum
    Public Enum BringThroughValidationOptions
        CheckAllMinDistance
        CheckHorzMinDistance = 5
        CheckVertMinDistance = 10
        CheckNoMinDistance = 15
    End Enum
    Public Enum CheckRailSetups
        Vertical
        Horizontal
        VerticalAndHorizontal
        SelectperBar
    End Enum
    Public Enum CustomSpecifyDirections
        LeftToRight_BottomToTop_Only = 0
        LeftToRight_TopToBottom_Only = 1
        All = 2
    End Enum

    Public Enum OctagonDivisionType
        FollowDivisionType = 0
        ThreeDivsionToCorners = 1
        DivisionFromCorners = 2
    End Enum

    Public Enum DivisionStartPointEnum
        Daylight_Opening = 0
        Glass = 1
    End Enum
    Public Enum InternalStartPointEnum
        Daylight_Opening = 5
        Glass = 0
    End Enum

    Public Enum ConstructionType
        Miter
        LapSillThrough
        LapHeadThrough
        LapSideThrough
    End Enum

    Public Enum CSOrientation
        None = 0
        Sill = 1
        LeftSide = 2
        Head = 3
        RightSide = 4
        LeftStepHead = 5
        RightStepHead = 6
        OctagonHead = 7
    End Enum

    Public Structure AnswerStructure
        Dim Name As String
        Dim Visible As Boolean
        Dim FloatValue As Single
    End Structure

    Public Structure QuestionStructure
        Dim Name As String
        Dim QuestionType As QuestionTypes
        Dim Visible As Boolean
        Dim Answers As ArrayList
    End Structure

    Public Structure QtsQuestionList
        Dim alQTS As ArrayList
    End Structure

    Public Structure RadiusBox
        Dim StartPoint As Point
        Dim EndPoint As Point
    End Structure

    Public Structure CompSegment
        Dim SegList As SegmentList
        Dim Seg As ISegment
        Dim Orientation As CSOrientation
        Dim LineSeg As LineSegment
        Dim RadSeg As RadiusSegment
        Dim JoineryStartAngle As Double
        Dim JoineryEndAngle As Double
        Dim StartCutAngle As Double
        Dim EndCutAngle As Double
        Dim StartPoint As Point
        Dim EndPoint As Point
        Dim CompLength As Double
        Dim OSRadius As Single
        Dim ISRadius As Single
        Dim RadiusStartAngle As Double
        Dim RadiusEndAngle As Double
        Dim RadiusSweepAngle As Double
        Dim OAWidth As Single
        Dim OAHeight As Single
        Dim OAStartX As Single
        Dim OAStartY As Single
        Dim RadiusBox As RadiusBox
    End Structure

    Public Structure CompSettings
        Dim SillO As Single
        Dim SideO As Single
        Dim LeftSideO As Single
        Dim RightSideO As Single
        Dim HeadO As Single
        Dim SillT As Single
        Dim SideT As Single
        Dim LeftSideT As Single
        Dim RightSideT As Single
        Dim HeadT As Single
        Dim RectSill As ConstructionType
        Dim RectHead As ConstructionType
        Dim PolyPointHead As ConstructionType
        Dim PolyPointSill As ConstructionType
        Dim PolyTrapSSide As ConstructionType
        Dim PolyTrapTSide As ConstructionType
        Dim PolyClipHead As ConstructionType
        Dim PolyParaSill As ConstructionType
        Dim PolyParaHead As ConstructionType
        Dim RadSill As ConstructionType
        Dim RadEyeSill As ConstructionType
        Dim RadQEyeTSide As ConstructionType
        Dim RadExtEyeSide As ConstructionType
        Dim RadGothicHead As ConstructionType
    End Structure

    Public Structure JoineryInfo

        Dim AllDOsSame As Boolean           ' Are all the daylights the same?  If yes, return true
        Dim DivisionType As DivisionType
        Dim DivisionStartPoint As DivisionStartPointEnum
        'Octagon Division settings
        Dim OctagonDivision As OctagonDivisionType
        Dim OctagonOffsetFromCorner As Single
        'Match Head and Sill Daylights
        Dim MatchHeadSillValid As MatchHeadSill
        'match Side Daylights
        Dim MatchSidesValid As MatchSides
        Dim MatchHeadSillOffset As Single
        Dim VerticalAlignment As VerticalAlignmentOptions

        Dim InternalBarThickness As Single
        Dim InternalDrawn2InsideSpacer As Boolean
        Dim InternalInsideSpacerOffset As Single
        Dim InternalSpacerOffsetPoint As InternalStartPointEnum

        Dim ExteriorGrilles As baseGrilleStructure
        Dim InteriorGrilles As baseGrilleStructure
        Dim InternalGrilles As baseGrilleStructure

        'CheckRails
        Dim CheckrailThickness As Single
        Dim CheckrailSetup As CheckRailSetups  'Vertical, Horizontal, V & H
        Dim HasCheckrail As Boolean
        Dim InternalBarThickness_Checkrail As Single
        Dim CheckRailThickness_ForDivision As Single
        Dim DiamondMinAngle As Single

        Dim WideHighReference As WideHighReference
        Dim PatternType As PatternTypes

        Dim LightSpeedHeightOffset As Single
        Dim LightSpeedWidthOffset As Single
        Dim LightSpeedHeightOffset_ForAnswerVis As Single
        Dim LightSpeedWidthOffset_ForAnswerVis As Single

        Dim LightSpeed_SillOffset As Single
        Dim LightSpeed_HeadOffset As Single

        Dim SurroundSettings As SurroundSettings

        'Custom Specifying
        Dim CustomSpecifyValid As Boolean
        Dim CustomSpecifyRounding As RoundEnum
        Dim AlwaysUseCustomSpecify As Boolean
        Dim CustomSpecifyDirectionApplicable As CustomSpecifyDirections
        Dim ReorderGlass As Boolean
        Dim LockMultiDLODivisionType As Boolean

        'This option is for customers who have old hardware where the division machine allows
        'bars to be cut in fractional amounts.  Some machines allow increments of
        'less than 1/16" to be used, so bars may be placed closer together.
        Dim RoundBarXLocationsfromGlass As Boolean
        Dim RoundBarYLocationsfromGlass As Boolean
        Dim RoundBarLocationsTolerance As Single

        Dim BringThroughOption As BringThroughOptions
        Dim MatchTopEdgeDLO As Boolean
        Dim MatchDLOOffset As Single  'Offset from the top edge dimension
        Dim Filltype As GrilleBarFillType

        ' This was used for Diamond Patterns to let them know if their actual design is an X pattern.
        Dim XPatternValid As Boolean
        Dim SkipDiamondCornerBars As Boolean
        Dim LiteCounterSettings As LiteCountSettings
        Dim TDLSettings As TDLSettingsStructure
        Dim BringThroughValidation As BringThroughValidationOptions

        Dim Standard_Cross_Size As Single
        Dim MinDLODistance As Single
        Dim MinDLODistance_First As Single
        Dim MaxDLODistance As Single

        Dim PrairieSize_Horz As Single
        Dim PrairieSize_Vert As Single
        Dim UseSingleVerticalCut As Boolean
    End Structure
    Public Structure TDLSettingsStructure
        Dim HasTDLGlass As Boolean
        Dim TDLGlassOffsetfromGlass As Single
        Dim TDLGlassOffsetfromCLGrille As Single
    End Structure
    ' Counts for the different lite types.  This will be used for the
    ' custom labelling.
    Public Structure LiteCountSettings
        Dim CountTDLLites As Boolean
    End Structure
    Private Structure LiteCounts
        Dim RectLites As Integer
        Dim RadLites As Integer
        Dim TotalLites As Integer
        Dim GothicLites As Integer
        Dim ScallopLites As Integer
    End Structure
    Public Structure baseGrilleStructure
        Dim DrawGrilleBars As Boolean
        Dim BarThickness As Single

        Dim CheckRailBarThickness As Single


        Dim DrawToCutLength As Boolean
        Dim CopingOffset As Single
        Dim CopingOffsetSide As Single
        Dim CopingOffsetSill As Single
        Dim CopingOffsetHead As Single

        Dim CopingStartPoint As DivisionStartPointEnum
        Dim Glass As Glass
        Dim GBList As GrilleBarList
        Dim SurroundSettings As SurroundSettings
    End Structure

    Public Structure SurroundSettings
        Dim HasSurround As Boolean
        Dim SurroundSillOffsetfromDLO As Single
        Dim SurroundSideOffsetfromDLO As Single
        Dim SurroundHeadOffsetfromDLO As Single
        Dim SurroundSillWidth As Single
        Dim SurroundSideWidth As Single
        Dim SurroundHeadWidth As Single
    End Structure

    Public Enum RoundEnum
        RoundAllValues = 0
        OnlyRoundUnchangedValues = 1
        NoRound = 2
    End Enum

    Private Function CalcLength(ByVal sx1 As Single, ByVal sy1 As Single, ByVal sx2 As Single, ByVal sy2 As Single) As Single
        ' Pythagoreas theorem: given two points, this function calculates DISTANCE between them
        Return CSng(Sqrt(Pow(sx1 - sx2, 2) + Pow(sy1 - sy2, 2)))

    End Function

    Private Sub Calculate_m_b(ByVal sStartx As Single, ByVal sStarty As Single, ByVal sEndX As Single, ByVal sEndY As Single, ByRef dM As Double, ByRef dB As Double)

        ' Line of the form y=mx + b
        ' Given two points, this function calculates the value of m and b
        ' The line formed, by working from left->right, for m>0 this is the height of a pitched roof, for m<0 is the depth of a pitched roof
        ' CalculateSlope has three purposes:
        '   1) In straight lines, if there is a pitch change, it calculates the pitch arc and length
        '   2) In arc's, if the arc from (start and end), is off centered, it calculates the pitched arc (the dM value is used to calculate the axis
        '           line which is used in calculating off centered arcs
        '   3) When a line has no pitch change, the dM value which is returned (and that is normally 0) is used to calculate if open offsets should be positive or negative


        ' rise/run

        Try
            dM = (sStarty - sEndY) / (sStartx - sEndX)
            ' Find y-intercept
            '
            dB = sStarty - (dM * sStartx)
        Catch ex As Exception
        End Try

    End Sub

    Private Function Calculate_Perpendicular_Distance(ByVal dLineStartX As Double, ByVal dLineStartY As Double, ByVal dLineEndX As Double, ByVal dLineEndY As Double, ByVal sX As Double, ByVal sY As Double) As Double
        Dim dB As Double
        Dim dTheta As Double
        Dim dResults As Double
        If Abs(dLineStartX - dLineEndX) < 0.001 Then
            dResults = Abs(sX - dLineStartX)
        Else
            Call Calculate_m_b(dLineStartX, dLineStartY, dLineEndX, dLineEndY, dTheta, dB)
            dResults = Abs((sY - (dTheta * sX) - dB) / (Sqrt(Pow(dTheta, 2) + 1)))
        End If
        Return dResults
    End Function

#Region "Standard Number of Lites"

    Private Function GetStandardNum(ByVal GlassNum As Integer, ByRef StdNumWide() As Integer, ByRef StdNumHigh() As Integer) As Boolean
        Dim results As Boolean
        Dim valueobject As Object
        results = False
        If Not IsNothing(LibraryObject) Then
            results = LibraryObject.RunFunction("GetGrillePatternStandardNum", Me, GlassNum)
        End If

        If results Then
            ReDim StdNumWide(0)
            ReDim StdNumHigh(0)

            valueobject = GetCustomGrillePatternProperty(Me, "Standard Settings - Number Wide")
            If Not IsNothing(valueobject) Then
                StdNumWide(0) = CInt(valueobject)
            End If
            valueobject = GetCustomGrillePatternProperty(Me, "Standard Settings - Number High")
            If Not IsNothing(valueobject) Then
                StdNumHigh(0) = CInt(valueobject)
            End If
            If StdNumWide(0) < 1 And StdNumHigh(0) < 1 Then
                results = False
            End If
        End If
        Return results
    End Function
#End Region

#End Region 'User Defined Types

#Region "Set Grille Information"
    Private Sub GetJoineryType(ByRef CustomJoinery As JoineryInfo, ByVal oGlassRef As Glass)

        Dim BarSize As String
        Dim LOS_HeadOffset As Single
        Dim LOS_SillOffset As Single
        Dim oGlass As Glass

        BarSize = GetQuestionCurrentBackEndValue(Grilleapp.Questions("Bar Size"), True)

        CustomJoinery.PatternType = PatternTypes.Diamond
        CustomJoinery.AllDOsSame = False
        CustomJoinery.DivisionType = DivisionType.Equal_Daylights
        CustomJoinery.DivisionStartPoint = DivisionStartPointEnum.Daylight_Opening
        CustomJoinery.OctagonDivision = OctagonDivisionType.FollowDivisionType

        CustomJoinery.WideHighReference = GP25.WideHighReference.Daylight_Opening
        CustomJoinery.LightSpeedHeightOffset = Grilleapp.LightSpeedOffsetHead
        CustomJoinery.LightSpeedWidthOffset = Grilleapp.LightSpeedOffsetSide

        If Grilleapp.GAI = 20 Then

            LOS_HeadOffset = 5 / 16
            If BarSize = "7/8""" Then
                LOS_SillOffset = 1 / 4
            Else
                LOS_SillOffset = 1 / 4 + (Grilleapp.BarThickness - 1.125) / 2
                LOS_HeadOffset = 7 / 16
            End If

            CustomJoinery.LightSpeedHeightOffset = -LOS_HeadOffset
            CustomJoinery.LightSpeedWidthOffset = CustomJoinery.LightSpeedHeightOffset
            CustomJoinery.DivisionType = DivisionType.Equal_CenterLines
        End If
        If Grilleapp.GAI = 5 Then
            CustomJoinery.SurroundSettings.HasSurround = True
            CustomJoinery.SurroundSettings.SurroundHeadOffsetfromDLO = 11.0! / 32.0!
            CustomJoinery.SurroundSettings.SurroundSideOffsetfromDLO = CustomJoinery.SurroundSettings.SurroundHeadOffsetfromDLO
            CustomJoinery.SurroundSettings.SurroundSillOffsetfromDLO = CustomJoinery.SurroundSettings.SurroundHeadOffsetfromDLO

            CustomJoinery.SurroundSettings.SurroundHeadWidth = CustomJoinery.SurroundSettings.SurroundHeadOffsetfromDLO
            CustomJoinery.SurroundSettings.SurroundSideWidth = CustomJoinery.SurroundSettings.SurroundHeadOffsetfromDLO
            CustomJoinery.SurroundSettings.SurroundSillWidth = CustomJoinery.SurroundSettings.SurroundHeadOffsetfromDLO
            CustomJoinery.LightSpeedHeightOffset = CustomJoinery.SurroundSettings.SurroundHeadOffsetfromDLO
            CustomJoinery.LightSpeedWidthOffset = CustomJoinery.LightSpeedHeightOffset

        End If

        Dim sAnswer As String
        Dim myquestion As Question


        For Each oGlass In glass
            oGlass.Questions("Grille Division Type").Answers("Custom").DisplayName = "Specify Division"

            ' Debug Changes
            sAnswer = "Debug Only: "
            myquestion = oGlass.Questions("Number of Lites")
            If Not myquestion Is Nothing Then
                If Not myquestion.DisplayName.Contains(sAnswer) Then
                    myquestion.DisplayName = sAnswer + myquestion.DisplayName
                End If
                myquestion.Locked = True
                myquestion.CommonLocked = 2
            End If

            myquestion = oGlass.Questions("Number of Rectangle Lites")
            If Not myquestion Is Nothing Then
                If Not myquestion.DisplayName.Contains(sAnswer) Then
                    myquestion.DisplayName = sAnswer + myquestion.DisplayName
                End If
                myquestion.Locked = True
                myquestion.CommonLocked = 2
            End If

            myquestion = oGlass.Questions("Number of Radius Lites")
            If Not myquestion Is Nothing Then
                If Not myquestion.DisplayName.Contains(sAnswer) Then
                    myquestion.DisplayName = sAnswer + myquestion.DisplayName
                End If
                myquestion.Locked = True
                myquestion.CommonLocked = 2
            End If

            myquestion = oGlass.Questions("Number of Spider Lites")
            If Not myquestion Is Nothing Then
                If Not myquestion.DisplayName.Contains(sAnswer) Then
                    myquestion.DisplayName = sAnswer + myquestion.DisplayName
                End If
                myquestion.Locked = True
                myquestion.CommonLocked = 2
            End If
        Next

    End Sub

#End Region

#Region "Business Rules, Pattern Definitions"

    Private Sub ValidateGAIandGlass(ByRef Valid() As Boolean)

    End Sub

#End Region

    Private Sub SetCompanyDefaults(ByVal oGlass As Glass)
        'Set Default NumberWide and High for all glasses on lite device
        oGlass.Questions("Number Wide").CurrentAnswer = oGlass.Questions("Number Wide").Answers("2")
        oGlass.Questions("Number High").CurrentAnswer = oGlass.Questions("Number High").Answers("2")
    End Sub

    Private Function CustomReorderGlass(ByVal window As Window, ByVal CurrentGlassOrder As GlassList)

        Return Nothing

    End Function

    Private Function CustomizePreviousBars(ByVal oglass As Glass, ByVal window As Window, ByVal DefaultPrevGBs As GrilleBarList, ByVal JoineryI As JoineryInfo)
        Return Nothing
    End Function

    ''' <summary>
    ''' Used for any Custom Question(s) User wishes to have certain answers disabled/undesirable based on
    ''' what is chosen for other questions
    ''' </summary>
    Private Function CustomerSpecificQuestionChangeLogic(ByVal changedquestion As Question, ByVal origquestion As Question)
        Return Nothing
    End Function

    Public Shared Function GetCustomGrillePatternProperty(ByVal SourceGrillePattern As AGrillePattern, ByVal PropertyName As String)
        Dim Valueobject As Object
        If Not IsNothing(SourceGrillePattern.PropertyBag) Then
            Valueobject = SourceGrillePattern.PropertyBag(SourceGrillePattern.ID.ToString & "CustomProperty" & PropertyName)
            If Not IsNothing(Valueobject) Then
                Return Valueobject
            End If
        End If
        Return Nothing
    End Function
    ''' <summary>
    ''' Gets the Backend value for the Question being passed (queried directly from DB, not from Question Object.
    ''' use this function to read Value if the value was written directly to the database during the execution of 
    ''' a script, where the Question object is not aware of the changes to the DB.
    ''' Legacy: Called GuessCurrentAnswer - reads question answer value from database, attempts to determine question type
    ''' To be used to get question answer values outside normal question object mechanisms.
    ''' </summary>
    ''' <param name="oW">AWindow object handler</param>
    ''' <param name="strQG">Name of the QuestionGroup</param>
    ''' <param name="strQ">Name of the Question</param>
    ''' <param name="bCheckVisiblity">true/false to check if the qu visible.  Returns blank if not visible</param>
    ''' <param name="strStringValue">If passing text type of QuestionObject and returning the value it contains </param>
    ''' <returns>Backend value for the Question, if found - else returns blank</returns>
    Public Function GetQuestionCurrentBackEndValue(ByVal oW As AWindow, ByVal strQG As String, ByVal strQ As String, Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String
        Dim oQG As QuestionGroup
        Dim oQ As Question
        If Not oW Is Nothing Then
            oQG = oW.QuestionGroups(strQG)
            If Not oQG Is Nothing Then
                oQ = oQG.Questions(strQ)
                Return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, strStringValue)
            End If
        End If
        Return ""
    End Function
    ''' <summary>
    ''' Legacy: Called GuessCurrentAnswer - reads question answer value from database, attempts to determine question type.
    ''' To be used to get question answer values outside normal question object mechanisms.
    ''' Gets the Backend value for the Question being passed (queried directly from DB, not from Question Object.
    ''' use this function to read Value if the value was written directly to the database during the execution of 
    ''' a script, where the Question object is not aware of the changes to the DB.
    ''' </summary>
    ''' <param name="oWrap">VSAWrapping object handler</param>
    ''' <param name="strQG">Name of the QuestionGroup</param>
    ''' <param name="strQ">Name of the Question</param>
    ''' <param name="bCheckVisiblity">true/false to check if the qu visible.  Returns blank if not visible</param>
    ''' <param name="strStringValue">If passing text type of QuestionObject and returning the value it contains </param>
    ''' <returns>Backend value for the Question, if found - else returns blank</returns>
    Public Function GetQuestionCurrentBackEndValue(ByVal oWrap As VSAWrapping, ByVal strQG As String, ByVal strQ As String, Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String
        Dim oQG As QuestionGroup
        Dim oQ As Question
        If Not oWrap Is Nothing Then
            oQG = oWrap.QuestionGroups(strQG)
            If Not oQG Is Nothing Then
                oQ = oQG.Questions(strQ)
                Return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, strStringValue)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Legacy: Called GuessCurrentAnswer - reads question answer value from database, attempts to determine question type.
    ''' To be used to get question answer values outside normal question object mechanisms.
    ''' Gets the Backend value for the Question being passed (queried directly from DB, not from Question Object.
    ''' use this function to read Value if the value was written directly to the database during the execution of 
    ''' a script, where the Question object is not aware of the changes to the DB.
    ''' </summary>
    ''' <param name="oGrilleApp">AGrilleApp object handler</param>
    ''' <param name="strQ">Name of the Question</param>
    ''' <param name="bCheckVisiblity">true/false to check if the qu visible.  Returns blank if not visible</param>
    ''' <param name="strStringValue">If passing text type of QuestionObject and returning the value it contains </param>
    ''' <returns>Backend value for the Question, if found - else returns blank</returns>
    Public Function GetQuestionCurrentBackEndValue(ByVal oGrilleApp As AGrilleApp, ByVal strQ As String, Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String
        Dim oQ As Question
        If Not oGrilleApp Is Nothing AndAlso oGrilleApp.Questions.Count > 0 Then
            oQ = oGrilleApp.Questions(strQ)
            Return GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, strStringValue)
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Legacy: Called GuessCurrentAnswer - reads question answer value from database, attempts to determine question type.
    ''' To be used to get question answer values outside normal question object mechanisms.
    ''' Gets the Backend value for the Question being passed (queried directly from DB, not from Question Object.
    ''' use this function to read Value if the value was written directly to the database during the execution of 
    ''' a script, where the Question object is not aware of the changes to the DB.
    ''' </summary>
    ''' <param name="oQ">Question Object</param>
    ''' <param name="bCheckVisiblity">true/false to check if the qu visible.  Returns blank if not visible</param>
    ''' <param name="strStringValue">If passing Text type and returning value it contains </param>
    ''' <returns>Backend value for the Question, if found - else returns blank</returns>
    Public Function GetQuestionCurrentBackEndValue(ByVal oQ As Question, Optional ByVal bCheckVisiblity As Boolean = False, _
                Optional ByRef strStringValue As String = "") As String
        Dim strValue As String
        If Not oQ Is Nothing Then
            ValidateCurrentAnswer(oQ)

            strValue = CType(oQ.CurrentAnswerBackendName, String)
            strStringValue = strValue

            If bCheckVisiblity Then
                Return IIf(oQ.Visible Or oQ.CommonLogicValue = CommonLogicValues.Unlocked, strStringValue, "")
            Else
                Return strStringValue
            End If
        End If
        Return ""
    End Function
End Class
