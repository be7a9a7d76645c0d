' Configures a sunburst grille pattern for the window shapes listed in its Select Case blocks. It
' seeds default answers per glass shape, hides and locks answers by GAI and product conditions,
' and fills the joinery info used to build the grille. It also decides when a standard fixed
' pattern or a standard hub layout applies. SetJoineryTypeForPattern is the main path: after the
' base class runs, it sets bar and spoke flags, then calls the springline, solid hub, radius/spoke
' offset, spoke angle and standard hub helpers in that order, each writing into the same joinery
' object. Most helpers resolve an effective shape through GetFENMEROGlassShape, which folds st
' shapes into their plain forms when the glass answers "No" to Lower Rectangle Pattern. The
' HubSettings structure carries one glass's answers through UseStandardHub, SetStandardHubSettings
' and StandardHubDivisionCalculations, which turn table-looked-up hub sizes into Custom Specify
' question values.
Imports WeltaRia.PatternLibrary
Imports WeltaRia.BasePatternLibrary
Imports WeltaRia.SunburstBasePattern
''' <summary>
''' Each override calls the matching MyBase method first (GrillePatternQuestionFiltering calls it
''' midway) and then adjusts or replaces what the base set.
''' </summary>
Public Class GP1310
    Inherits SunburstBasePattern
    ''' <summary>
    ''' Numeric hub dimensions filled from the standard hub table. LookupStandardHubSettings writes
    ''' only CenterToCenterHubWidth, HubHeight, MinorRadius and MajorRadius, each left at 0 when the
    ''' table gives no positive number. StandardHubDivisionCalculations treats a height or radius of
    ''' 0 as not supplied.
    ''' </summary>
    Private Structure HubValues
        Public MinorRadius As Single
        Public MajorRadius As Single
        Public MinorRadiusBrabeRenYOffset As Single
        Public InsideRadius As Single
        Public CenterToCenterHubWidth As Single
        Public HubHeight As Single
    End Structure
    ''' <summary>
    ''' Per-glass state for the standard hub path. Being a Structure, it is passed ByRef from
    ''' StandardHubSettings through UseStandardHub, SetStandardHubSettings and
    ''' StandardHubDivisionCalculations, so each step sees the values the previous one stored;
    ''' passing it ByVal would hand the callee a copy and lose those writes.
    ''' </summary>
    Private Structure HubSettings
        Public Hub1Width As Single
        ''' <summary>
        ''' GDT, NumberOfSpokes, HubType, NumberOfRadius and RadiusBarType are copied from the
        ''' glass's current answers by UseStandardHub (back-end names for the strings); a missing
        ''' question or answer leaves Nothing or 0.
        ''' </summary>
        Public GDT As String
        Public NumberOfSpokes As Single
        Public HubType As String
        Public NumberOfRadius As Single
        Public RadiusBarType As String
        Public _ValidStandardHub As Boolean
        Public _HubShape As WindowTypes
        ''' <summary>
        ''' Only SetStandardHubSettings sets this, and only for GAI 5 and 20 half and quarter
        ''' rounds; Len of an unset value is 0, so it then adds nothing to the lookup context.
        ''' </summary>
        Public ExtraLookupParam As String
        ''' <summary>
        ''' window and oGlass are set by UseStandardHub and supply both the lookup context and the
        ''' questions that the later steps read and write.
        ''' </summary>
        Public window As AWindow
        Public oGlass As Glass
        ''' <summary>
        ''' A stored value of 0 counts as unset: the getter then copies the glass shape into the
        ''' backing field, so later reads return that shape. SetStandardHubSettings assigns the
        ''' shape before the lookup, so the fallback matters only when nothing was assigned.
        ''' </summary>
        Public Property HubShape() As WindowTypes
            Get
                If _HubShape = 0 AndAlso Not oGlass Is Nothing Then
                    _HubShape = oGlass.GlassShape
                End If
                Return _HubShape
            End Get
            Set(ByVal Value As WindowTypes)
                _HubShape = Value
            End Set
        End Property
        ''' <summary>
        ''' Starts False in a new structure and becomes True as soon as any one looked-up setting is
        ''' a positive number; StandardHubDivisionCalculations does nothing unless it is True.
        ''' </summary>
        Public Property ValidStandardHub() As Boolean
            Get
                Return _ValidStandardHub
            End Get
            Set(ByVal Value As Boolean)
                _ValidStandardHub = Value
            End Set
        End Property
        Private _HubValues As HubValues
        ''' <summary>
        ''' The getter returns a copy of the structure, so code that must change one value writes
        ''' the _HubValues field directly, as LookupStandardHubSettings does.
        ''' </summary>
        Public Property HubValues() As HubValues
            Get
                Return _HubValues
            End Get
            Set(ByVal value As HubValues)
                _HubValues = value
            End Set
        End Property
        Private _HubSizes As List(Of Single)
        ''' <summary>
        ''' A value of 0 means not yet measured; StandardHubDivisionCalculations then fills
        ''' DivStartX and DivWidth through GetDOWidth, and DivStartY and DivHeight through
        ''' GetDOHeight.
        ''' </summary>
        Public DivWidth As Single
        Public DivStartX As Single
        Public DivStartY As Single
        Public DivHeight As Single
#Region " Hub Setting Lookup Functions "
        ''' <summary>
        ''' Builds the lookup key from the hub state. For example, with GAI 5, a half round
        ''' HubShape, ExtraLookupParam "HubRange &lt;24" and a 0.625 bar, the context is "GAI 5, "
        ''' plus the shape's enum name plus ", HubRange &lt;24", the attribute is "0.625 Bar
        ''' Thickness", and the entity is the setting name, such as "StandardHubWidth". Returns an
        ''' empty string when window or Grilleapp is missing or the table has no entry.
        ''' </summary>
        Private Function LookupStandardHubSetting(ByVal HubSetting As String) As String
            'Default Lookup Settings
            Const TableIdentifier As String = "252"
            Dim EntityName As String = HubSetting
            Dim ContextName As String = "-"
            Dim AttributeName As String = "-"
            Dim LookupValue As String = ""

            'Call paradigm to get the attribute
            If Not window Is Nothing AndAlso Not window.Grilleapp Is Nothing Then
                ContextName = "GAI " & CStr(window.Grilleapp.GAI) & ", " & HubShape.ToString()
                If Len(ExtraLookupParam) > 0 Then
                    ContextName = ContextName & ", " & ExtraLookupParam
                End If
                AttributeName = window.Grilleapp.BarThickness.ToString() & " Bar Thickness"

                LookupValue = window.DataAccess.LookupAttribute(EntityName, ContextName, AttributeName, TableIdentifier)
            End If

            'Make sure we got a looked up value and if so, return it
            If Len(LookupValue) > 0 Then Return LookupValue

            Return ""
        End Function
        ''' <summary>
        ''' Picks which settings to fetch from HubShape: plain and quarter eyebrows and ovals get
        ''' width and height, segments add minor and major radius, and every other shape gets width
        ''' only. Values that are empty, non-numeric or not above 0 are skipped, leaving that member
        ''' at its earlier value, 0 for a new structure. For example, "12.5" for StandardHubWidth
        ''' sets CenterToCenterHubWidth to 12.5 and marks the hub valid, while "0" changes nothing.
        ''' </summary>
        Sub LookupStandardHubSettings()
            Dim Settings As New List(Of String)
            Dim Setting As String
            Dim SettingValue As String
            Select Case HubShape
                Case WindowTypes.Forgent_Eyebrow, WindowTypes.Forgent_Quarter_Eyebrow
                    Settings.Add("StandardHubWidth")
                    Settings.Add("StandardHubHeight")
                Case WindowTypes.Forgent_Segment, WindowTypes.Forgent_Quarter_Segment
                    Settings.Add("StandardHubWidth")
                    Settings.Add("StandardHubMnrRadius")
                    Settings.Add("StandardHubMjrRadius")
                    Settings.Add("StandardHubHeight")
                Case WindowTypes.Forgent_Oval
                    Settings.Add("StandardHubWidth")
                    Settings.Add("StandardHubHeight")
                Case Else
                    Settings.Add("StandardHubWidth")
            End Select

            For Each Setting In Settings
                SettingValue = LookupStandardHubSetting(Setting)

                ' AndAlso short-circuits, so CSng only ever sees text that is non-empty and
                ' numeric; the same CSng result is then stored by the matching case.
                If Len(SettingValue) > 0 AndAlso IsNumeric(SettingValue) AndAlso CSng(SettingValue) > 0 Then
                    Select Case Setting
                        Case "StandardHubSize", "StandardHubWidth" : _HubValues.CenterToCenterHubWidth = CSng(SettingValue) : ValidStandardHub = True
                        Case "StandardHubHeight" : _HubValues.HubHeight = CSng(SettingValue) : ValidStandardHub = True
                        Case "StandardHubMnrRadius" : _HubValues.MinorRadius = CSng(SettingValue) : ValidStandardHub = True
                        Case "StandardHubMjrRadius" : _HubValues.MajorRadius = CSng(SettingValue) : ValidStandardHub = True
                    End Select
                End If
            Next

        End Sub
#End Region

    End Structure
#Region " Pattern Initialization "
    ''' <summary>
    ''' For every glass, makes Open Hub selectable and preselects the first visible answer of each
    ''' vertical division question. It then sets shape-based defaults for radius bars, spokes,
    ''' number wide and high, and the lower rectangle. Answers are found by key string, so CStr(2)
    ''' looks up the answer keyed "2".
    ''' </summary>
    Public Overrides Sub InitializeForPattern()
        MyBase.InitializeForPattern()

        Dim oGlass As Glass
        For Each oGlass In glass
            oGlass.Questions("Hub Type").Answers("Open Hub").Visible = True

            'Setting Default vertical bar division 
            Dim vert_ques As Question
            Dim i As Integer
            ' For each Yes/No or with-text vertical division question, the first visible answer by
            ' index becomes current; a question with no visible answer keeps its current answer.
            For Each vert_ques In oGlass.Questions
                If vert_ques.QuestionType = QuestionTypes.Vert_Division_YN Or vert_ques.QuestionType = QuestionTypes.Vert_Division_With_Text Then
                    For i = 0 To vert_ques.Answers.Count - 1
                        If vert_ques.Answers(i).Visible = True Then
                            vert_ques.CurrentAnswer = vert_ques.Answers(i)
                            Exit For
                        End If
                    Next
                End If
            Next
            ' Plain half round, eyebrow, segment and radius get 1 radius bar and 3 spokes, and
            ' their st forms add a lower grid of 3 or 4 wide by 2 high. Circle and oval get 0 bars
            ' and 4 spokes, quarter shapes get 1 bar and 1 spoke, and st quarter shapes add 2 by
            ' 2. Square 2x2 only gets 2 by 2, and unlisted shapes keep their answers.
            Select Case oGlass.GlassShape
                Case WindowTypes.Forgent_Square_2x2
                    oGlass.Questions("Number Wide").CurrentAnswer = oGlass.Questions("Number Wide").Answers(CStr(2))
                    oGlass.Questions("Number High").CurrentAnswer = oGlass.Questions("Number High").Answers(CStr(2))
                Case WindowTypes.Forgent_Half_Round, WindowTypes.Forgent_Eyebrow, WindowTypes.Forgent_Segment, WindowTypes.Forgent_Radius
                    oGlass.Questions("Number of Radius Bars").CurrentAnswer = oGlass.Questions("Number of Radius Bars").Answers(CStr(1))
                    oGlass.Questions("Number of Spokes").CurrentAnswer = oGlass.Questions("Number of Spokes").Answers(CStr(3))
                Case WindowTypes.Forgent_stHalf_Round
                    oGlass.Questions("Number of Radius Bars").CurrentAnswer = oGlass.Questions("Number of Radius Bars").Answers(CStr(1))
                    oGlass.Questions("Number of Spokes").CurrentAnswer = oGlass.Questions("Number of Spokes").Answers(CStr(3))
                    oGlass.Questions("Number Wide").CurrentAnswer = oGlass.Questions("Number Wide").Answers(CStr(3))
                    oGlass.Questions("Number High").CurrentAnswer = oGlass.Questions("Number High").Answers(CStr(2))
                Case WindowTypes.Forgent_stEyebrow, WindowTypes.Forgent_stSegment, WindowTypes.Forgent_stRadius
                    oGlass.Questions("Number of Radius Bars").CurrentAnswer = oGlass.Questions("Number of Radius Bars").Answers(CStr(1))
                    oGlass.Questions("Number of Spokes").CurrentAnswer = oGlass.Questions("Number of Spokes").Answers(CStr(3))
                    oGlass.Questions("Number Wide").CurrentAnswer = oGlass.Questions("Number Wide").Answers(CStr(4))
                    oGlass.Questions("Number High").CurrentAnswer = oGlass.Questions("Number High").Answers(CStr(2))
                Case WindowTypes.Forgent_Circle, WindowTypes.Forgent_Oval
                    oGlass.Questions("Number of Radius Bars").CurrentAnswer = oGlass.Questions("Number of Radius Bars").Answers(CStr(0))
                    oGlass.Questions("Number of Spokes").CurrentAnswer = oGlass.Questions("Number of Spokes").Answers(CStr(4))
                Case WindowTypes.Forgent_Quarter_Round, WindowTypes.Forgent_Quarter_Eyebrow, WindowTypes.Forgent_Quarter_Segment
                    oGlass.Questions("Number of Radius Bars").CurrentAnswer = oGlass.Questions("Number of Radius Bars").Answers(CStr(1))
                    oGlass.Questions("Number of Spokes").CurrentAnswer = oGlass.Questions("Number of Spokes").Answers(CStr(1))
                Case WindowTypes.Forgent_stQuarter_Round, WindowTypes.Forgent_stQuarter_Eyebrow, WindowTypes.Forgent_stQuarter_Segment
                    oGlass.Questions("Number of Radius Bars").CurrentAnswer = oGlass.Questions("Number of Radius Bars").Answers(CStr(1))
                    oGlass.Questions("Number of Spokes").CurrentAnswer = oGlass.Questions("Number of Spokes").Answers(CStr(1))
                    oGlass.Questions("Number Wide").CurrentAnswer = oGlass.Questions("Number Wide").Answers(CStr(2))
                    oGlass.Questions("Number High").CurrentAnswer = oGlass.Questions("Number High").Answers(CStr(2))
            End Select

            ' Plain shapes answer "No" and st shapes "Yes"; GetFENMEROGlassShape later reads this
            ' answer to decide whether an st shape is folded to its plain form.
            Select Case oGlass.GlassShape
                Case WindowTypes.Forgent_Half_Round, WindowTypes.Forgent_Quarter_Round, _
                    WindowTypes.Forgent_Eyebrow, WindowTypes.Forgent_Quarter_Eyebrow, _
                    WindowTypes.Forgent_Circle, WindowTypes.Forgent_Segment, _
                    WindowTypes.Forgent_Quarter_Segment, WindowTypes.Forgent_Oval, _
                    WindowTypes.Forgent_Radius
                    oGlass.Questions("Lower Rectangle Pattern").CurrentAnswer = oGlass.Questions("Lower Rectangle Pattern").Answers("No")
                Case WindowTypes.Forgent_stHalf_Round, WindowTypes.Forgent_stQuarter_Round, _
                    WindowTypes.Forgent_stEyebrow, WindowTypes.Forgent_stQuarter_Eyebrow, _
                    WindowTypes.Forgent_stSegment, WindowTypes.Forgent_stQuarter_Segment, WindowTypes.Forgent_stRadius
                    oGlass.Questions("Lower Rectangle Pattern").CurrentAnswer = oGlass.Questions("Lower Rectangle Pattern").Answers("Yes")
            End Select
        Next

    End Sub
#End Region
#Region " Pattern Question Filtering "
    ''' <summary>
    ''' Applies the same hide-and-lock rules before and after MyBase.GrillePatternQuestionFiltering,
    ''' and only the first pass validates current answers. It then hides the Closed Hub and Split
    ''' Hub answers for every glass, and for GAI 10 also Solid Hub unless the series and bar size
    ''' test passes.
    ''' </summary>
    Public Overrides Sub GrillePatternQuestionFiltering(ByVal SourceGlass As Glass)
        ' IsForgent receives the result of the "IsUltra" condition and GAI5 the result of the
        ' "IsForgent" condition; the branches below test these variables as stored.
        Dim IsForgent As Boolean = PatternLibrary.CallCustomConditionLibrary("IsUltra", window)
        Dim GAI5 As Boolean = PatternLibrary.CallCustomConditionLibrary("IsForgent", window)
        Dim IsFSCEntranceDoor As Boolean = PatternLibrary.CallCustomConditionLibrary("IsFSCExteriorDoor", window)
        Dim IsFSCSwingingDoorTransom As Boolean = PatternLibrary.CallCustomConditionLibrary("IsFSCSwingingDoorTransom", window)
        Dim IsFSCSlidingDoor As Boolean = PatternLibrary.CallCustomConditionLibrary("IsFSCSlidingDoor", window)
        Dim IsFSCSlidingDoorTransom As Boolean = PatternLibrary.CallCustomConditionLibrary("IsFSCSlidingDoorTransom", window)


        ' First rule: the IsForgent flag plus any of the four door conditions, with GAI 10 or 15.
        ' It hides the Typical and Custom Specify division answers and locks division type, radius
        ' bars, spokes, hub type and the bring-through question without changing which spoke or
        ' bar answers are visible. When both rules could match, ElseIf applies only this one.
        If IsForgent And (IsFSCEntranceDoor Or IsFSCSwingingDoorTransom Or IsFSCSlidingDoor Or IsFSCSlidingDoorTransom) _
            And (Grilleapp.GAI = 10 Or Grilleapp.GAI = 15) Then
            'Do not show Typical or Custom Specify division if UNOF w/ FSC classification
            SourceGlass.Questions("Grille Division Type").Answers("Typical").Visible = False
            SourceGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = False
            SourceGlass.Questions("Grille Division Type").Locked = True
            'Lock number of radius bars per CR109 task item
            SourceGlass.Questions("Number of Radius Bars").Locked = True
            SourceGlass.Questions("Number of Spokes").Locked = True
            SourceGlass.Questions("Hub Type").Locked = True
            'Hide and Lock Through Question
            SourceGlass.Questions("Bring Vertical Bars Through").Answers("Yes").Visible = False
            SourceGlass.Questions("Bring Vertical Bars Through").Locked = True
            GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Grille Division Type"))
        ElseIf GAI5 And Grilleapp.GAI = 15 Then
            'Do not show Typical or Custom Specify division if UNOF w/ FSC classification
            SourceGlass.Questions("Grille Division Type").Answers("Typical").Visible = False
            SourceGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = False
            SourceGlass.Questions("Grille Division Type").Locked = True
            'Lock number of radius bars and spokes to 1 and 3
            SourceGlass.Questions("Number of Radius Bars").HideAllAnswers()
            SourceGlass.Questions("Number of Radius Bars").Answers("1").Visible = True
            SourceGlass.Questions("Number of Radius Bars").Locked = True
            SourceGlass.Questions("Number of Spokes").HideAllAnswers()
            If SourceGlass.GlassShape = WindowTypes.Forgent_Half_Round Or SourceGlass.GlassShape = WindowTypes.Forgent_Eyebrow _
                Or SourceGlass.GlassShape = WindowTypes.Forgent_stHalf_Round Or SourceGlass.GlassShape = WindowTypes.Forgent_stEyebrow Then
                SourceGlass.Questions("Number of Spokes").Answers("3").Visible = True
            Else
                SourceGlass.Questions("Number of Spokes").Answers("1").Visible = True
            End If
            SourceGlass.Questions("Number of Spokes").Locked = True
            'Hide Solid Hub for GAI 5/Forgent 15 and lock answer
            SourceGlass.Questions("Hub Type").Answers("Solid Hub").Visible = False
            SourceGlass.Questions("Hub Type").Locked = True
            'Hide and Lock Through Question
            SourceGlass.Questions("Bring Vertical Bars Through").Answers("Yes").Visible = False
            SourceGlass.Questions("Bring Vertical Bars Through").Locked = True
            ' The first branch validates only Division Type here. Number of Spokes is validated
            ' only in this branch.
            GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Grille Division Type"))
            GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Number of Radius Bars"))
            GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Number of Spokes"))
            GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Hub Type"))
            GrillePatternHelperFunctions.ValidateCurrentAnswer(SourceGlass.Questions("Bring Vertical Bars Through"))
        End If

        MyBase.GrillePatternQuestionFiltering(SourceGlass)

        'Moving here after the base class, since base class will unlock answer
        If IsForgent And (IsFSCEntranceDoor Or IsFSCSwingingDoorTransom Or IsFSCSlidingDoor Or IsFSCSlidingDoorTransom) _
            And (Grilleapp.GAI = 10 Or Grilleapp.GAI = 15) Then
            'Do not show Typical or Custom Specify division if UNOF w/ FSC classification
            SourceGlass.Questions("Grille Division Type").Answers("Typical").Visible = False
            SourceGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = False
            SourceGlass.Questions("Grille Division Type").Locked = True
            'Lock number of radius bars per CR109 task item
            SourceGlass.Questions("Number of Radius Bars").Locked = True
            SourceGlass.Questions("Number of Spokes").Locked = True
            SourceGlass.Questions("Hub Type").Locked = True
            'Hide and Lock Through Question
            SourceGlass.Questions("Bring Vertical Bars Through").Answers("Yes").Visible = False
            SourceGlass.Questions("Bring Vertical Bars Through").Locked = True
        ElseIf GAI5 And Grilleapp.GAI = 15 Then
            'Do not show Typical or Custom Specify division if UNOF w/ FSC classification
            SourceGlass.Questions("Grille Division Type").Answers("Typical").Visible = False
            SourceGlass.Questions("Grille Division Type").Answers("Custom Specify").Visible = False
            SourceGlass.Questions("Grille Division Type").Locked = True
            'Lock number of radius bars and spokes to 1 and 3
            SourceGlass.Questions("Number of Radius Bars").HideAllAnswers()
            SourceGlass.Questions("Number of Radius Bars").Answers("1").Visible = True
            SourceGlass.Questions("Number of Radius Bars").Locked = True
            SourceGlass.Questions("Number of Spokes").HideAllAnswers()
            If SourceGlass.GlassShape = WindowTypes.Forgent_Half_Round Or SourceGlass.GlassShape = WindowTypes.Forgent_Eyebrow _
                Or SourceGlass.GlassShape = WindowTypes.Forgent_stHalf_Round Or SourceGlass.GlassShape = WindowTypes.Forgent_stEyebrow Then
                SourceGlass.Questions("Number of Spokes").Answers("3").Visible = True
            Else
                SourceGlass.Questions("Number of Spokes").Answers("1").Visible = True
            End If
            SourceGlass.Questions("Number of Spokes").Locked = True
            'Hide Solid Hub for GAI 5/Forgent 15 and lock answer
            SourceGlass.Questions("Hub Type").Answers("Solid Hub").Visible = False
            SourceGlass.Questions("Hub Type").Locked = True
            'Hide and Lock Through Question
            SourceGlass.Questions("Bring Vertical Bars Through").Answers("Yes").Visible = False
            SourceGlass.Questions("Bring Vertical Bars Through").Locked = True
        End If

        'PTS 226990: For GAI 10 and 15 with latitude or windquest series, if Solid Hub is selected in Company Defaults, then the Solid Hub question is minimized and not enabled.
        'If the bar size is 5/8 flat or 3/4 profile, the solid hub question is minimized.
        Dim BarSizeQuestion As Question = Grilleapp.Questions("Bar Size")
        Dim SpecifiedOnly As Boolean = True
        Dim PreviousAPOAnswer As String = ""
        ' Reads the current back-end value of the grille application's Bar Size question; it is
        ' compared below against the exact strings for the 5/8" flat and 3/4" profile bars.
        Dim CurrentSelectedBarSize As String = GetQuestionCurrentBackEndValue(BarSizeQuestion, SpecifiedOnly, PreviousAPOAnswer)
        ' These two hub answers are hidden for every glass and GAI, after both lock passes, and no
        ' ValidateCurrentAnswer follows in this method.
        SourceGlass.Questions("Hub Type").Answers("Closed Hub").Visible = False
        SourceGlass.Questions("Hub Type").Answers("Split Hub").Visible = False
        ' For GAI 10, Solid Hub stays visible only when the series name contains either of the two
        ' tested words or equals the exact series name, and the bar size is exactly one of the two
        ' strings. For example, a matching series with a 3/4" profile bar keeps Solid Hub, while
        ' the same series with a 1" profile bar hides it. Other GAI values skip the check, and
        ' SetSolidHubSettings applies the same test to SolidHubValid.
        If Grilleapp.GAI = 10 AndAlso Not ((window.SeriesName.Contains("Latitude") Or window.SeriesName.Contains("Windquest") Or window.SeriesName = "Forgent Series") _
            And (CurrentSelectedBarSize = "5/8"" Flat" Or CurrentSelectedBarSize = "3/4"" Profile")) Then
            SourceGlass.Questions("Hub Type").Answers("Solid Hub").Visible = False
        End If
        'END PTS 226990

    End Sub
#End Region
#Region " Join Types "
    ''' <summary>
    ''' Pattern specific settings for the join types
    ''' </summary>
    ''' <param name="SourceGlass"></param>
    ''' <param name="JoineryI">Contains all joinery information</param>
    ''' <remarks></remarks>
    Public Overrides Sub SetJoineryTypeForPattern(ByVal SourceWindow As AWindow, ByVal SourceGlass As Glass, ByRef JoineryI As JoineryInfo)
        ' After the base settings, fixes spoke angle type, notch joinery, elliptical bar and lower
        ' rectangle validity, then calls the helpers in a set order. SetRadiusSpokeSettings reads
        ' SpokeAngleType, so it must run before StandardSpokeAngles, which can switch the type to
        ' AlwaysStatic. The rounding and eyebrow settings at the end repeat what
        ' StandardHubSettings may set, so the st quarter eyebrow's Height override is the value
        ' that remains.
        MyBase.SetJoineryTypeForPattern(SourceWindow, SourceGlass, JoineryI)
        Dim BarSize As String
        Dim ExistingJI As JoineryInfoSunburst = JoineryI

        ExistingJI.SpokeAngleType = SpokeAngleType.Fixed
        Dim BarSizeQuestion As Question = Grilleapp.Questions("Bar Size")
        Dim SpecifiedOnly As Boolean = True
        Dim PreviousAPOAnswer As String = ""
        BarSize = GetQuestionCurrentBackEndValue(BarSizeQuestion, SpecifiedOnly, PreviousAPOAnswer)

        'double check glass shape
        Dim GShape As WindowTypes = GetFENMEROGlassShape(SourceGlass, window)

        ' Segments and the oval allow elliptical bars unless the bar size contains the 1" profile,
        ' 3/4" profile or 5/8" flat text; for example "3/4" Profile" leaves EllipticalBarValid
        ' False. Contains is a substring test, unlike the exact equality used in question
        ' filtering.
        Select Case GShape
            Case WindowTypes.Forgent_Segment, WindowTypes.Forgent_stSegment, _
                    WindowTypes.Forgent_Quarter_Segment, WindowTypes.Forgent_stQuarter_Segment, _
                    WindowTypes.Forgent_Oval

                ExistingJI.EllipticalBarValid = True
                If BarSize.Contains("1"" Profile") Or BarSize.Contains("3/4"" Profile") Then
                    ExistingJI.EllipticalBarValid = False
                ElseIf BarSize.Contains("5/8"" Flat") Then
                    ExistingJI.EllipticalBarValid = False
                End If
        End Select

        ' GShape is the folded shape, so an st segment whose lower rectangle answer is No also
        ' gets Random spoke angles; every other shape keeps Fixed.
        If GShape = WindowTypes.Forgent_Segment Then
            ExistingJI.SpokeAngleType = SpokeAngleType.Random
        End If

        ExistingJI.SpokeJoinery = SpokeJoinery.Notch

        ' This uses the window type rather than the folded shape, so an st window keeps the lower
        ' rectangle valid even when its glass answers No; other window types keep what the base
        ' set.
        Select Case window.WindowType
            Case WindowTypes.Forgent_stHalf_Round, WindowTypes.Forgent_stQuarter_Round, _
                WindowTypes.Forgent_stEyebrow, WindowTypes.Forgent_stQuarter_Eyebrow, _
                WindowTypes.Forgent_stSegment, WindowTypes.Forgent_stQuarter_Segment, _
                WindowTypes.Forgent_stRadius
                ExistingJI.LowerRectangleYes_NoValid = True
        End Select
        ' SetSpringlineBarSettings, called a few lines below, replaces this value with 6.
        ExistingJI.LowerRectangleMinimumDLOLegHeight = ExistingJI.MinDLODistance

        ExistingJI.CustomSpecifyValid = True

        ' SetSolidHubSettings, SetRadiusSpokeSettings, StandardSpokeAngles and the standard hub
        ' path each work out the folded shape again, while SetSpringlineBarSettings uses the raw
        ' glass shape.
        SetSpringlineBarSettings(ExistingJI, SourceGlass, window)
        SetSolidHubSettings(SourceGlass, ExistingJI)
        SetRadiusSpokeSettings(ExistingJI, SourceGlass, window)
        StandardSpokeAngles(SourceGlass, window, ExistingJI)
        StandardHubSettings(ExistingJI, SourceGlass, window)

        ExistingJI.CustomSpecifyRounding = RoundEnum.Tenth

        ExistingJI.EllipticalCalculationMethod = EllipticalCalculationOptions.OSDisplayName
        ExistingJI.EyebrowRadiusDivisionType = RadiusDivisionType.Width
        ExistingJI.EyebrowMultiplier = 1

        ' Only the st quarter eyebrow divides its eyebrow radius by height; setting it after
        ' StandardHubSettings, which sets Width, keeps this override in force.
        Select Case GShape
            Case WindowTypes.Forgent_stQuarter_Eyebrow
                ExistingJI.EyebrowRadiusDivisionType = RadiusDivisionType.Height
        End Select
    End Sub

#End Region
#Region " Standard Pattern "
    ''' <summary>
    ''' Sets the correct properties if the product is able to come back from WorkItems in a standard fixed grille pattern
    ''' </summary>
    ''' <param name="SourceGlass">Glass that is attached to the grille pattern</param>
    ''' <param name="oStandardProperties">Standard Properties to determine if the pattern has a standard fixed grille.</param>
    ''' <remarks>If UseStandardPattern is set to True, all properties in this procedure MUST be set.</remarks>
    Public Overrides Sub GetStandardPatternProperties(ByVal SourceGlass As Glass, ByRef oStandardProperties As StandardsProperties)
        'Call base class to set additional variables
        MyBase.GetStandardPatternProperties(SourceGlass, oStandardProperties)

        'Begin Setting Additional Variables
        Dim TempStandard As StandardsPropertiesSunburst = oStandardProperties
        ' UseStandardPattern starts True, and each shape branch either fills spokes, radius bars
        ' and hub type or turns the standard pattern off; unlisted shapes turn it off. Window
        ' sizes are compared with exact Single equality, so a size off by any fraction fails its
        ' test.
        Dim WindowWidth0 As Single = window.Width
        Dim WindowHeight0 As Single = window.Height

        Dim ShapeName As WindowTypes = window.WindowType

        'Set method to get the DO Width from measurement
        TempStandard.UseStandardPattern = True

        ' Length holds the display name of the Call Height dimension and Width that of Call Width,
        ' each empty when the dimension or its answer is missing; only the oval branch compares
        ' them, against strings such as "2-0" and "3-0".
        Dim Length As String = ""
        If Not window.Dimensions("Call Height") Is Nothing Then
            If Not window.Dimensions("Call Height").CurrentAnswer Is Nothing Then
                Length = window.Dimensions("Call Height").CurrentAnswer.DisplayName
            End If
        End If
        Dim Width As String = ""
        If Not window.Dimensions("Call Width") Is Nothing Then
            If Not window.Dimensions("Call Width").CurrentAnswer Is Nothing Then
                Width = window.Dimensions("Call Width").CurrentAnswer.DisplayName
            End If
        End If
        Dim IsVinyl As Boolean = PatternLibrary.CallCustomConditionLibrary("IsVinyl", window)

        ' The defaults are a solid hub and 0 radius bars.
        Dim HubType As HubTypes = HubTypes.Solid
        Dim RadiusBars As Integer = 0
        If window.Grilleapp.GAI = 5 And _
           (Not ShapeName = WindowTypes.Forgent_Circle And _
            Not ShapeName = WindowTypes.Forgent_Oval) Then
            HubType = HubTypes.Solid
            RadiusBars = 0
        End If
        ' GAI 10 on a non-vinyl window switches every shape below to an open hub with one radius
        ' bar.
        If window.Grilleapp.GAI = 10 And Not IsVinyl Then
            HubType = HubTypes.Open
            RadiusBars = 1
        End If

        Select Case ShapeName
            Case WindowTypes.Forgent_Quarter_Round
                TempStandard.NumberOfSpokes = 2
                TempStandard.NumberOfRadiusBars = RadiusBars
                TempStandard.HubType = HubType

            Case WindowTypes.Forgent_stQuarter_Round
                ' Standard only on a non-vinyl window whose height is exactly 3 more than its
                ' width, for example 27 high by 24 wide.
                If WindowHeight0 - 3 = WindowWidth0 And Not IsVinyl Then
                    TempStandard.NumberOfSpokes = 2
                    TempStandard.NumberOfRadiusBars = RadiusBars
                    TempStandard.HubType = HubType
                    TempStandard.NumberWide = 0
                    TempStandard.NumberHigh = 0
                Else
                    TempStandard.UseStandardPattern = False
                End If

            Case WindowTypes.Forgent_stSegment
                ' Any st segment up to 18 high qualifies, vinyl or not, with 5 spokes.
                If WindowHeight0 <= 18 Then
                    TempStandard.NumberOfSpokes = 5
                    TempStandard.NumberOfRadiusBars = RadiusBars
                    TempStandard.HubType = HubType
                    TempStandard.NumberWide = 0
                    TempStandard.NumberHigh = 0
                Else
                    TempStandard.UseStandardPattern = False
                End If

            Case WindowTypes.Forgent_Circle
                If IsVinyl Then
                    TempStandard.UseStandardPattern = False
                Else
                    TempStandard.NumberOfSpokes = 8
                    TempStandard.NumberOfRadiusBars = RadiusBars
                    TempStandard.HubType = HubType
                End If
            Case WindowTypes.Forgent_Half_Round

                TempStandard.NumberOfSpokes = 3
                TempStandard.NumberOfRadiusBars = RadiusBars
                TempStandard.HubType = HubType
            Case WindowTypes.Forgent_stHalf_Round
                'Window (2x1.5x3 Square)(1 Bar, 0 W x 0 H)
                If (WindowHeight0 - 3) * 2 = WindowWidth0 And Not IsVinyl Then
                    TempStandard.NumberOfSpokes = 3
                    TempStandard.NumberOfRadiusBars = RadiusBars
                    TempStandard.HubType = HubType
                    TempStandard.NumberWide = 0
                    TempStandard.NumberHigh = 0
                    If SourceGlass.Questions("Grille Division Type").CurrentAnswerBackendName = "Typical" Then
                        SourceGlass.Questions("Lower Rectangle Pattern").CurrentAnswer = SourceGlass.Questions("Lower Rectangle Pattern").Answers("No")
                    End If
                Else
                    'will default to standard pattern and additional quantities
                    If SourceGlass.Questions("Grille Division Type").CurrentAnswerBackendName = "Typical" Then
                        SourceGlass.Questions("Lower Rectangle Pattern").CurrentAnswer = SourceGlass.Questions("Lower Rectangle Pattern").Answers("Yes")
                    End If
                    TempStandard.UseStandardPattern = False
                End If
            Case WindowTypes.Forgent_Eyebrow
                If IsVinyl Then
                    'Window(8.25x2.75)(1 Bar, 3 Spokes, 0 W x 2 H)
                    If (WindowHeight0 * 2 + 0.5 = WindowWidth0) Or (WindowHeight0 * 2 = WindowWidth0) Then
                        TempStandard.NumberOfSpokes = 3
                        TempStandard.NumberOfRadiusBars = RadiusBars
                        TempStandard.HubType = HubType
                    Else

                        TempStandard.UseStandardPattern = False
                    End If
                Else
                    TempStandard.NumberOfSpokes = 3
                    TempStandard.NumberOfRadiusBars = RadiusBars
                    TempStandard.HubType = HubType
                End If

            Case WindowTypes.Forgent_stEyebrow
                ' Only a vinyl st eyebrow exactly 17.5 high is standard; every non-vinyl st
                ' eyebrow has the standard pattern turned off.
                If IsVinyl And WindowHeight0 = 17.5 Then
                    TempStandard.NumberOfSpokes = 5
                    TempStandard.NumberOfRadiusBars = RadiusBars
                    TempStandard.HubType = HubType
                Else
                    TempStandard.UseStandardPattern = False
                End If
            Case WindowTypes.Forgent_Oval
                ' Non-vinyl ovals are always standard, and the call size chooses the counts. For
                ' example, "3-0" wide by "4-6" high gives 8 spokes and one radius bar more than
                ' the default, so 2 for GAI 10; "1-8" by "2-6" gives 4 spokes; every other size
                ' gives 8.
                If IsVinyl Then
                    TempStandard.UseStandardPattern = False
                ElseIf Width = "1-8" And Length = "2-6" Then
                    TempStandard.NumberOfSpokes = 4
                    TempStandard.NumberOfRadiusBars = RadiusBars
                    TempStandard.HubType = HubType
                    TempStandard.RadiusBarType = RadiusBarTypes.RadialHorizontal
                ElseIf Width = "2-0" And Length = "3-0" Then
                    TempStandard.NumberOfSpokes = 8
                    TempStandard.NumberOfRadiusBars = RadiusBars
                    TempStandard.HubType = HubType
                    TempStandard.RadiusBarType = RadiusBarTypes.RadialHorizontal
                ElseIf Width = "3-0" And Length = "4-6" Then
                    TempStandard.NumberOfSpokes = 8
                    TempStandard.NumberOfRadiusBars = RadiusBars + 1
                    TempStandard.HubType = HubType
                    TempStandard.RadiusBarType = RadiusBarTypes.RadialHorizontal
                Else
                    TempStandard.NumberOfSpokes = 8
                    TempStandard.NumberOfRadiusBars = RadiusBars
                    TempStandard.HubType = HubType
                    TempStandard.RadiusBarType = RadiusBarTypes.RadialHorizontal
                End If
            Case Else

                TempStandard.UseStandardPattern = False
        End Select

    End Sub

#End Region
#Region " Company Maximums "
    ''' <summary>
    ''' Set the Company Maximum Values for the Product
    ''' </summary>
    ''' <param name="oGlass">Company Maximums are dependent on the Glass Shape</param>
    ''' <param name="NumberWide">Value From Table for Number Wide when a Custom Specify Selected</param>
    ''' <param name="NumberHigh">Value From Table for Number High when a Custom Specify Selected</param>
    ''' <param name="NumberOfRadiusBars">Value From Table for Number of Radius Bars</param>
    ''' <remarks></remarks>
    Public Overrides Sub GetCompanyMaximums(ByVal oGlass As Glass, ByRef NumberWide As Integer, ByRef NumberHigh As Integer, ByRef NumberOfRadiusBars As Integer)
        ' The base maximums are always replaced with 10 wide, 10 high and 4 radius bars. The spoke
        ' question is narrowed only when visible: every answer is hidden, answers whose FloatValue
        ' is in the shape's allowed list are shown, and ValidateCurrentAnswer runs. A shape with
        ' no case here, such as square 2x2, ends with every spoke answer hidden.
        MyBase.GetCompanyMaximums(oGlass, NumberWide, NumberHigh, NumberOfRadiusBars)

        NumberWide = 10
        NumberHigh = 10
        NumberOfRadiusBars = 4

        'Beginning Setting the Question Answers Based on User Selected Dimensions
        Dim q As Question = oGlass.Questions("Number of Spokes")
        Dim Ans As Answer
        If q.Visible = True Then
            q.HideAllAnswers()
            Select Case oGlass.GlassShape
                Case WindowTypes.Forgent_Segment, WindowTypes.Forgent_stSegment
                    For Each Ans In q.Answers
                        Select Case Ans.FloatValue
                            Case 1, 2, 3, 4, 5, 6, 7, 8 : Ans.Visible = True
                        End Select
                    Next
                Case WindowTypes.Forgent_stEyebrow, WindowTypes.Forgent_Eyebrow
                    For Each Ans In q.Answers
                        Select Case Ans.FloatValue
                            Case 1, 2, 3, 4, 5, 6, 7, 8 : Ans.Visible = True
                        End Select
                    Next
                ' Circles and ovals allow 4, 6, 8 or 12 spokes, plus 16 for any GAI other than 10;
                ' answers with other values stay hidden.
                Case WindowTypes.Forgent_Circle
                    For Each Ans In q.Answers
                        Select Case Ans.FloatValue
                            Case 4, 6, 8, 12 : Ans.Visible = True
                            Case 16 ' hidden by ConfigRegion.SpecialFilter.DeleteAnswerNotInCollection()
                                If Grilleapp.GAI <> 10 Then
                                    Ans.Visible = True
                                End If
                            Case Else
                                'don't add it
                        End Select
                    Next
                Case WindowTypes.Forgent_Oval
                    For Each Ans In q.Answers
                        Select Case Ans.FloatValue
                            Case 4, 6, 8, 12 : Ans.Visible = True
                            Case 16    'Hidden in ConfigRegion.SpecialFilter.DeleteAnswerNotInCollection()
                                If Grilleapp.GAI <> 10 Then
                                    Ans.Visible = True
                                End If
                            Case Else
                                'don't add it
                        End Select
                    Next
                Case WindowTypes.Forgent_Radius, WindowTypes.Forgent_stRadius
                    For Each Ans In q.Answers
                        Select Case Ans.FloatValue
                            Case 1, 2, 3, 4, 5, 6, 7, 8 : Ans.Visible = True
                        End Select
                    Next
                Case WindowTypes.Forgent_Half_Round, WindowTypes.Forgent_stHalf_Round
                    For Each Ans In q.Answers
                        Select Case Ans.FloatValue
                            Case 1, 2, 3, 4, 5, 6, 7, 8 : Ans.Visible = True
                        End Select
                    Next
                ' Plain quarter round allows 1 to 4 spokes, as do the other quarter shapes below,
                ' while half rounds, eyebrows, segments and radius shapes allow 1 to 8.
                Case WindowTypes.Forgent_Quarter_Round
                    For Each Ans In q.Answers
                        Select Case Ans.FloatValue
                            Case 1, 2, 3, 4 : Ans.Visible = True
                        End Select
                    Next
                Case WindowTypes.Forgent_stQuarter_Round, WindowTypes.Forgent_stQuarter_Eyebrow, _
                        WindowTypes.Forgent_Quarter_Eyebrow, WindowTypes.Forgent_Quarter_Segment, _
                        WindowTypes.Forgent_stQuarter_Segment
                    For Each Ans In q.Answers
                        Select Case Ans.FloatValue
                            'One Spoke attached to the Number of Radius Bars
                            Case 1, 2, 3, 4 : Ans.Visible = True
                        End Select
                    Next
            End Select
            q.ValidateCurrentAnswer()
        End If

    End Sub
#End Region

#Region " Helper Functions "
    ''' <summary>
    ''' Determine the FENMERO Glass Shape if there is a Custom Specify
    ''' </summary>
    ''' <param name="oGlass"></param>
    ''' <param name="window"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFENMEROGlassShape(ByVal oGlass As Glass, ByVal window As AWindow) As WindowTypes
        ' Without a glass, the window shape is returned unchanged. With a glass, its shape is
        ' used, an st shape is folded to plain when Lower Rectangle Pattern is exactly "No", and
        ' two window-level overrides then replace the result when they apply. Example: an eyebrow
        ' window 48 wide and 24.2 high is 0.2 from half its width, within 0.25, so half round is
        ' returned; at 24.3 high the glass shape stands.
        Dim GlassShape As WindowTypes = window.Shape
        Dim LowerRectangle As Question
        'first set glass shape from the glass object (as it could hold an etal shape number
        'rather than the base window shape number, depending if this is during price calc run or from being set from glass / window values)
        If Not oGlass Is Nothing Then
            GlassShape = oGlass.GlassShape
            'now convert to normal FENMERO forgent shape value (no value if this is not a forgent ultra shape).
            LowerRectangle = oGlass.Questions("Lower Rectangle Pattern")
            If Not LowerRectangle Is Nothing Then
                ' Any other answer, or a missing question, keeps the st shape as it is.
                If LowerRectangle.CurrentStringValue = "No" Then
                    Select Case GlassShape
                        Case WindowTypes.Forgent_stSegment
                            GlassShape = WindowTypes.Forgent_Segment
                        Case WindowTypes.Forgent_stEyebrow
                            GlassShape = WindowTypes.Forgent_Eyebrow
                        Case WindowTypes.Forgent_stRadius
                            GlassShape = WindowTypes.Forgent_Radius
                        Case WindowTypes.Forgent_stHalf_Round
                            GlassShape = WindowTypes.Forgent_Half_Round
                        Case WindowTypes.Forgent_stQuarter_Segment
                            GlassShape = WindowTypes.Forgent_Quarter_Segment
                        Case WindowTypes.Forgent_stQuarter_Eyebrow
                            GlassShape = WindowTypes.Forgent_Quarter_Eyebrow
                        Case WindowTypes.Forgent_stQuarter_Round
                            GlassShape = WindowTypes.Forgent_Quarter_Round
                    End Select
                End If
            End If
            '++++++++++++++++++++++++++++++++++++++++++++
            '326983-Eyebrow and half round design are being rendered with 4 spokes along with radius bars in A11.
            '329346-Half round result in "multiple RB location types not set for same scenario"
            Select Case window.Shape
                Case WindowTypes.Forgent_Eyebrow
                    Const CHEIGHTDIFF As Single = 0.25
                    If Math.Abs(window.Width / 2 - window.Height) <= CHEIGHTDIFF Then
                        GlassShape = WindowTypes.Forgent_Half_Round
                    End If
                ' For an st quarter round window, the plain quarter round is returned only when
                ' GPI is 1311 and the Frame Short Side dimension exists with a value of 2 or less.
                Case WindowTypes.Forgent_stQuarter_Round
                    Dim Const_Framewidth As Single = 2
                    If GPI = 1311 AndAlso Not window.Dimensions("Frame Short Side") Is Nothing Then
                        If window.Dimensions("Frame Short Side").Value <= Const_Framewidth Then
                            GlassShape = WindowTypes.Forgent_Quarter_Round
                        End If
                    End If
            End Select
            '++++++++++++++++++++++++++++++++++++++++++++
        End If
        Return GlassShape
    End Function

    ''' <summary>
    ''' Uses the raw glass shape. Every shape except the st quarter eyebrow gets a springline offset
    ''' of minus half the bar thickness, e.g. −0.3125 for a 0.625 bar; the st quarter eyebrow keeps
    ''' whatever offset it had. The minimum DLO leg height is always set to 6.
    ''' </summary>
    Private Sub SetSpringlineBarSettings(ByRef TempJI As JoineryInfoSunburst, ByVal oGlass As Glass, ByVal window As AWindow)
        Dim GShape As WindowTypes = oGlass.GlassShape

        Select Case GShape
            Case WindowTypes.Forgent_stQuarter_Eyebrow
            Case Else
                TempJI.SpringlineBarOffset = -(window.Grilleapp.BarThickness / 2)
        End Select
        TempJI.LowerRectangleMinimumDLOLegHeight = 6
    End Sub

    ''' <summary>
    ''' Sets SPO, SPOx and the radius centre point offsets by GAI, folded shape and hub type. For
    ''' plain shapes the base is DO height less StartY less RPO, e.g. 30 − 2 − 4 = 24. Left facing
    ''' replaces it with window width less (DO width plus frame width), and right facing with DO
    ''' width less StartX. For st shapes the base is half the bar thickness. GAI values other than
    ''' 5, 10, 15 and 20 get only the final SPOx step.
    ''' </summary>
    Private Sub SetRadiusSpokeSettings(ByRef TempJI As JoineryInfoSunburst, ByVal oGlass As Glass, ByVal oWindow As AWindow)
        Dim BarThickness As Single = Grilleapp.BarThickness
        Dim DO_Height As Single = 0
        Dim DO_Width As Single = 0
        Dim Frame_Height As Single = 0
        Dim Frame_Width As Single = 0

        Dim NumberOfSpokes As Integer
        Dim Q As Question
        Dim HubType As HubTypes
        Dim FacingType As FacingTypes
        Dim ShapeName As WindowTypes
        Dim CurrentHubType As String

        ' RPO comes from GetRPO; for a half round window it is always height less half the width.
        Dim RPO As Single = GetRPO()

        GetDOHeight(oGlass, oWindow, DO_Height, Frame_Height, TempJI)
        GetDOWidth(oGlass, oWindow, DO_Width, Frame_Width, TempJI)
        GetGlassShape(oGlass, ShapeName, FacingType)

        ' The shape used for every branch below is the FENMERO shape, replacing the one just written
        ' by GetGlassShape.
        ShapeName = GetFENMEROGlassShape(oGlass, oWindow)

        'Getting the Hub Type
        Q = oGlass.Questions("Hub Type")
        ' A missing Hub Type question leaves HubType at the enum's default value; a present
        ' question with any text not listed, including "Solid Hub", maps to Solid.
        If Not Q Is Nothing Then
            CurrentHubType = Q.CurrentStringValue
            Select Case CurrentHubType
                Case "Open Hub"
                    HubType = HubTypes.Open
                Case "Split Hub"
                    HubType = HubTypes.Split
                Case "Closed Hub"
                    HubType = HubTypes.Closed
                Case "Solid Split Hub"
                    HubType = HubTypes.SolidWSplit
                Case "Small Open Hub"
                    HubType = HubTypes.SmallOpen
                Case Else
                    HubType = HubTypes.Solid
            End Select
        End If

        'Getting the Number of Spokes
        Q = oGlass.Questions("Number of Spokes")
        ' NumberOfSpokes stays 0 without an answer; it is only read by the GAI 10 closed hub
        ' branches, which look for 3 or 5 spokes.
        If Not Q Is Nothing AndAlso Not Q.CurrentAnswer Is Nothing Then
            NumberOfSpokes = Q.CurrentAnswer.FloatValue
        End If

        Select Case Grilleapp.GAI
            Case 5
                Select Case ShapeName
                    Case WindowTypes.Forgent_Half_Round, WindowTypes.Forgent_Quarter_Round, _
                        WindowTypes.Forgent_Eyebrow, WindowTypes.Forgent_Quarter_Eyebrow, _
                        WindowTypes.Forgent_Segment, WindowTypes.Forgent_Quarter_Segment, _
                        WindowTypes.Forgent_Radius
                        'Pattern type is Special/Standard Non-HP
                        Select Case HubType
                            ' GAI 5 plain shapes: closed, open and solid hubs use the base SPO
                            ' with the facing overrides, and other hub types leave SPO as it came
                            ' in. The st quarter eyebrow test reads the raw glass shape, which
                            ' reaches this plain branch only when its lower rectangle answer is
                            ' No.
                            Case HubTypes.Closed, HubTypes.Open, HubTypes.Solid
                                TempJI.SPO = DO_Height - window.StartY - RPO
                                TempJI.SPOx = TempJI.SPO
                                Select Case oGlass.GlassFacing
                                    Case FacingTypes.Left
                                        TempJI.SPO = window.Width - (DO_Width + Frame_Width)
                                        TempJI.SPOx = TempJI.SPO
                                    Case FacingTypes.Right
                                        TempJI.SPO = DO_Width - window.StartX
                                        TempJI.SPOx = TempJI.SPO
                                End Select
                                Select Case oGlass.GlassShape
                                    Case WindowTypes.Forgent_stQuarter_Eyebrow
                                        'PTS 130569- Updating code to reset the SPO value
                                        TempJI.SPO = 0
                                        TempJI.SPOx = TempJI.SPO
                                End Select
                        End Select
                        'GAI 5 does not include spoke offsets.
                        TempJI.Radius_Center_Point_Offset = DO_Height - window.StartY - RPO
                        ' The radius centre offset uses the same formula as SPO and is set for
                        ' every hub type, with Y equal to X in each facing case.
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.Radius_Center_Point_Offset = window.Width - (DO_Width + Frame_Width)
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                            Case FacingTypes.Right
                                TempJI.Radius_Center_Point_Offset = DO_Width - window.StartX
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        End Select
                    Case WindowTypes.Forgent_stHalf_Round, WindowTypes.Forgent_stQuarter_Round, _
                        WindowTypes.Forgent_stEyebrow, WindowTypes.Forgent_stQuarter_Eyebrow, _
                        WindowTypes.Forgent_stSegment, WindowTypes.Forgent_stQuarter_Segment, _
                        WindowTypes.Forgent_stRadius
                        ' GAI 5 st shapes: a closed hub gets half the bar thickness less 0.25
                        ' (0.0625 for a 0.625 bar), an open hub gets half the bar thickness, and a
                        ' solid hub leaves SPO unchanged. Only SPOx takes the facing value, and
                        ' without a side facing SPOx is not set here.
                        Select Case HubType
                            Case HubTypes.Closed
                                TempJI.SPO = BarThickness / 2 - 0.25 '3750596 - [GP1310]SPO calculated incorrectly
                            Case HubTypes.Open
                                TempJI.SPO = BarThickness / 2
                        End Select
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left : TempJI.SPOx = window.Width - (DO_Width + Frame_Width)
                            Case FacingTypes.Right : TempJI.SPOx = DO_Width - window.StartX
                        End Select

                        'GAI 5 does not include spoke offsets.
                        TempJI.Radius_Center_Point_Offset = BarThickness / 2
                        TempJI.Radius_Center_Point_Offset_Y = BarThickness / 2
                        ' For a side facing only the X radius offset moves to the facing value;
                        ' the Y offset stays at half the bar thickness.
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left : TempJI.Radius_Center_Point_Offset = window.Width - (DO_Width + Frame_Width)
                            Case FacingTypes.Right : TempJI.Radius_Center_Point_Offset = DO_Width - window.StartX

                        End Select
                    Case Else
                        'Nothing Defined for this Forgent Shape
                End Select
            Case 10
                Dim SpacerQuestion As Question
                Dim Internal_Spacers As Boolean = True

                ' Internal spacers count as present unless the application's Internal Spacers
                ' answer has back-end name "None"; with spacers the solid hub SPO is pulled in by
                ' a further 0.25.
                SpacerQuestion = Grilleapp.Questions("Internal Spacers")
                If Not SpacerQuestion Is Nothing AndAlso SpacerQuestion.CurrentAnswer IsNot Nothing Then
                    Dim AnswerString As String = SpacerQuestion.CurrentAnswer.BackendName
                    Select Case AnswerString
                        Case "None" : Internal_Spacers = False
                    End Select
                End If
                Select Case ShapeName
                    Case WindowTypes.Forgent_Half_Round, WindowTypes.Forgent_Quarter_Round, _
                        WindowTypes.Forgent_Eyebrow, WindowTypes.Forgent_Quarter_Eyebrow, _
                        WindowTypes.Forgent_Segment, WindowTypes.Forgent_Quarter_Segment, _
                        WindowTypes.Forgent_Radius
                        Select Case HubType
                            Case HubTypes.Solid

                                ' Example: DO height 30, StartY 2 and RPO 4 give 23.75 with
                                ' spacers and 24 without. An st quarter eyebrow glass is pinned to
                                ' −0.25 or 0 whatever its facing.
                                If Internal_Spacers Then
                                    TempJI.SPO = DO_Height - window.StartY - RPO - 0.25
                                    TempJI.SPOx = TempJI.SPO
                                    Select Case oGlass.GlassFacing
                                        Case FacingTypes.Left
                                            TempJI.SPO = window.Width - (DO_Width + Frame_Width) - 0.25
                                            TempJI.SPOx = TempJI.SPO
                                        Case FacingTypes.Right
                                            TempJI.SPO = DO_Width - window.StartX - 0.25
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                    Select Case oGlass.GlassShape
                                        Case WindowTypes.Forgent_stQuarter_Eyebrow
                                            TempJI.SPO = -0.25 ' conform to drawing specs for this specific glass shape
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                Else

                                    TempJI.SPO = DO_Height - window.StartY - RPO
                                    TempJI.SPOx = TempJI.SPO
                                    Select Case oGlass.GlassFacing
                                        Case FacingTypes.Left
                                            TempJI.SPO = window.Width - (DO_Width + Frame_Width)
                                            TempJI.SPOx = TempJI.SPO
                                        Case FacingTypes.Right
                                            TempJI.SPO = DO_Width - window.StartX
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                    Select Case oGlass.GlassShape
                                        Case WindowTypes.Forgent_stQuarter_Eyebrow
                                            TempJI.SPO = 0 ' conform to drawing specs for this specific glass shape
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                End If

                            Case HubTypes.Closed
                                ' A GAI 10 closed hub on a plain shape drops spoke joinery and
                                ' sets the fixed APO values. Its SPO is set only for a half round
                                ' with 3 spokes and a bar thickness of 0.709 or 0.984, which also
                                ' restores notch joinery; other closed-hub shapes keep SPO as it
                                ' came in.
                                TempJI.SpokeJoinery = SpokeJoinery.None
                                TempJI.APO = 0.140625
                                TempJI.APOx = 0.140625
                                Select Case ShapeName
                                    Case WindowTypes.Forgent_Half_Round
                                        Select Case NumberOfSpokes
                                            Case 3, 5
                                                ' An elliptical closed hub is chosen for a half
                                                ' round with 3 or 5 spokes, a 5/8 bar and one of the
                                                ' four listed airspace bar colours; any other
                                                ' colour, or a missing colour question, leaves
                                                ' ClosedHubType unchanged.
                                                Select Case BarThickness
                                                    Case 5 / 8
                                                        Dim ClrStr As String = ""
                                                        Q = window.QuestionGroups.FindQuestion("Grids in Airspace Bar Color")
                                                        If Not Q Is Nothing Then
                                                            If Not Q.CurrentAnswer Is Nothing Then
                                                                ClrStr = Q.CurrentAnswer.BackendName
                                                            End If
                                                        End If

                                                        Select Case ClrStr
                                                            Case "White", "Beige", "Sand", "Rustic"
                                                                TempJI.ClosedHubType = ClosedHubTypes.Elliptical
                                                        End Select
                                                End Select
                                        End Select

                                        Select Case NumberOfSpokes
                                            Case 3
                                                Select Case BarThickness
                                                    Case 0.709F, 0.984F
                                                        TempJI.SpokeJoinery = SpokeJoinery.Notch
                                                        TempJI.SPO = DO_Height - window.StartY - RPO
                                                        TempJI.SPOx = TempJI.SPO
                                                End Select
                                        End Select
                                End Select

                            Case Else
                                ' Open, split and other hub types get the base SPO, the facing
                                ' override, and 0 for an st quarter eyebrow glass; the zero is
                                ' applied both before and after the facing step, so it wins in
                                ' every facing.
                                TempJI.SPO = DO_Height - window.StartY - RPO
                                Select Case oGlass.GlassShape
                                    Case WindowTypes.Forgent_stQuarter_Eyebrow
                                        TempJI.SPO = 0 ' conform to drawing specs for this specific glass shape
                                End Select
                                TempJI.SPOx = TempJI.SPO
                                Select Case oGlass.GlassFacing
                                    Case FacingTypes.Left
                                        TempJI.SPO = window.Width - (DO_Width + Frame_Width)
                                        TempJI.SPOx = TempJI.SPO
                                    Case FacingTypes.Right
                                        TempJI.SPO = DO_Width - window.StartX
                                        TempJI.SPOx = TempJI.SPO
                                End Select
                                Select Case oGlass.GlassShape
                                    Case WindowTypes.Forgent_stQuarter_Eyebrow
                                        TempJI.SPO = 0
                                        TempJI.SPOx = TempJI.SPO
                                End Select
                        End Select

                        ' Set for every hub type of the plain shapes, including closed hubs whose
                        ' SPO was left alone above.
                        TempJI.Radius_Center_Point_Offset = DO_Height - window.StartY - RPO
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.Radius_Center_Point_Offset = window.Width - (DO_Width + Frame_Width)
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset

                            Case FacingTypes.Right
                                TempJI.Radius_Center_Point_Offset = DO_Width - window.StartX
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        End Select
                    Case WindowTypes.Forgent_stHalf_Round, WindowTypes.Forgent_stQuarter_Round, _
                        WindowTypes.Forgent_stEyebrow, WindowTypes.Forgent_stQuarter_Eyebrow, _
                        WindowTypes.Forgent_stSegment, WindowTypes.Forgent_stQuarter_Segment, _
                        WindowTypes.Forgent_stRadius
                        ' GAI 10 st shapes use half the bar thickness, less 0.25 for a solid hub
                        ' with spacers. Closed hubs follow the same APO and elliptical hub rules
                        ' as the plain half round, but for any st shape. SPOx is never set in this
                        ' branch except in the 3-spoke 0.709/0.984 case.
                        Select Case HubType
                            Case HubTypes.Solid
                                If Internal_Spacers Then
                                    TempJI.SPO = BarThickness / 2 - 0.25
                                Else
                                    TempJI.SPO = BarThickness / 2
                                End If
                            Case HubTypes.Closed

                                TempJI.SpokeJoinery = SpokeJoinery.None
                                TempJI.APO = 0.140625
                                TempJI.APOx = 0.140625
                                Select Case NumberOfSpokes
                                    Case 3, 5
                                        If BarThickness = 0.625 Then
                                            Dim ClrStr As String = ""
                                            Q = window.QuestionGroups.FindQuestion("Grids in Airspace Bar Color")
                                            If Not Q Is Nothing Then
                                                If Not Q.CurrentAnswer Is Nothing Then
                                                    ClrStr = Q.CurrentAnswer.BackendName
                                                End If
                                            End If

                                            Select Case ClrStr
                                                Case "White", "Beige", "Sand", "Rustic"
                                                    TempJI.ClosedHubType = ClosedHubTypes.Elliptical
                                            End Select
                                        End If
                                End Select
                                Select Case NumberOfSpokes
                                    Case 3
                                        Select Case BarThickness
                                            Case 0.709F, 0.984F '319029 - Full View with Liberty hub

                                                ' This reads SpokeAngleType, which
                                                ' SetJoineryTypeForPattern sets before calling this
                                                ' method.
                                                Dim UseSpokeOffsetAdjustmentForAllSPORelatedAngles As Boolean = False
                                                Select Case TempJI.SpokeAngleType
                                                    Case SpokeAngleType.Fixed
                                                        UseSpokeOffsetAdjustmentForAllSPORelatedAngles = True
                                                End Select
                                                If UseSpokeOffsetAdjustmentForAllSPORelatedAngles Then
                                                    TempJI.SpokeJoinery = SpokeJoinery.Notch
                                                    TempJI.SPO = BarThickness / 2
                                                    TempJI.SPOx = TempJI.SPO
                                                End If
                                        End Select
                                End Select

                            Case Else
                                TempJI.SPO = BarThickness / 2
                        End Select


                        ' The facing overrides below change only the X radius offset; Y stays at
                        ' half the bar thickness.
                        TempJI.Radius_Center_Point_Offset = BarThickness / 2
                        TempJI.Radius_Center_Point_Offset_Y = BarThickness / 2

                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.Radius_Center_Point_Offset = window.Width - (DO_Width + Frame_Width)

                            Case FacingTypes.Right

                                TempJI.Radius_Center_Point_Offset = DO_Width - window.StartX
                        End Select

                    Case Else
                        'No Other Forgent Shapes Defined
                End Select

            Case 15
                Dim SpacerQuestion As Question
                Dim Internal_Spacers As Boolean = True

                ' Same spacer test as GAI 10: only a back-end name of "None" turns the spacer
                ' adjustment off.
                SpacerQuestion = Grilleapp.Questions("Internal Spacers")
                If Not SpacerQuestion Is Nothing AndAlso SpacerQuestion.CurrentAnswer IsNot Nothing Then
                    Dim AnswerString As String = SpacerQuestion.CurrentAnswer.BackendName
                    Select Case AnswerString
                        Case "None" : Internal_Spacers = False
                    End Select
                End If
                Select Case ShapeName
                    Case WindowTypes.Forgent_Half_Round, WindowTypes.Forgent_Quarter_Round, _
                        WindowTypes.Forgent_Eyebrow, WindowTypes.Forgent_Quarter_Eyebrow, _
                        WindowTypes.Forgent_Segment, WindowTypes.Forgent_Quarter_Segment, _
                        WindowTypes.Forgent_Radius
                        ' GAI 15 plain shapes: solid and closed hubs both take the base SPO less
                        ' 0.25 with spacers (the facing values also less 0.25) and the plain value
                        ' without, and an st quarter eyebrow glass is pinned to −0.25 or 0. Unlike
                        ' GAI 10, closed hubs keep their spoke joinery and APO.
                        Select Case HubType
                            Case HubTypes.Solid

                                If Internal_Spacers Then
                                    TempJI.SPO = DO_Height - window.StartY - RPO - 0.25
                                    TempJI.SPOx = TempJI.SPO
                                    Select Case oGlass.GlassFacing
                                        Case FacingTypes.Left
                                            TempJI.SPO = window.Width - (DO_Width + Frame_Width) - 0.25
                                            TempJI.SPOx = TempJI.SPO
                                        Case FacingTypes.Right
                                            TempJI.SPO = DO_Width - window.StartX - 0.25
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                    Select Case oGlass.GlassShape
                                        Case WindowTypes.Forgent_stQuarter_Eyebrow
                                            TempJI.SPO = -0.25 ' conform to drawing specs for glass case
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                Else

                                    TempJI.SPO = DO_Height - window.StartY - RPO
                                    TempJI.SPOx = TempJI.SPO
                                    Select Case oGlass.GlassFacing
                                        Case FacingTypes.Left
                                            TempJI.SPO = window.Width - (DO_Width + Frame_Width)
                                            TempJI.SPOx = TempJI.SPO
                                        Case FacingTypes.Right
                                            TempJI.SPO = DO_Width - window.StartX
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                    Select Case oGlass.GlassShape
                                        Case WindowTypes.Forgent_stQuarter_Eyebrow
                                            TempJI.SPO = 0 ' conform to drawing specs for this specific glass shape
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                End If

                            Case HubTypes.Closed
                                If Internal_Spacers Then
                                    TempJI.SPO = DO_Height - window.StartY - RPO - 0.25
                                    TempJI.SPOx = TempJI.SPO
                                    Select Case oGlass.GlassFacing
                                        Case FacingTypes.Left
                                            TempJI.SPO = window.Width - (DO_Width + Frame_Width) - 0.25
                                            TempJI.SPOx = TempJI.SPO
                                        Case FacingTypes.Right
                                            TempJI.SPO = DO_Width - window.StartX - 0.25
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                    Select Case oGlass.GlassShape
                                        Case WindowTypes.Forgent_stQuarter_Eyebrow
                                            TempJI.SPO = -0.25 ' conform to drawings which are proveing to be inaccurate, but will for now make them X
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                Else

                                    ' Without spacers the facing adjustment has no spacer offset.
                                    TempJI.SPO = DO_Height - window.StartY - RPO
                                    TempJI.SPOx = TempJI.SPO
                                    Select Case oGlass.GlassFacing
                                        Case FacingTypes.Left
                                            TempJI.SPO = window.Width - (DO_Width + Frame_Width)
                                            TempJI.SPOx = TempJI.SPO
                                        Case FacingTypes.Right
                                            TempJI.SPO = DO_Width - window.StartX
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                    Select Case oGlass.GlassShape
                                        Case WindowTypes.Forgent_stQuarter_Eyebrow
                                            TempJI.SPO = 0 ' conform to drawing specs for this specific glass shape
                                            TempJI.SPOx = TempJI.SPO
                                    End Select
                                End If

                            Case Else

                                TempJI.SPO = DO_Height - window.StartY - RPO
                                TempJI.SPOx = TempJI.SPO
                                Select Case oGlass.GlassFacing
                                    Case FacingTypes.Left
                                        TempJI.SPO = window.Width - (DO_Width + Frame_Width)
                                        TempJI.SPOx = TempJI.SPO
                                    Case FacingTypes.Right
                                        TempJI.SPO = DO_Width - window.StartX
                                        TempJI.SPOx = TempJI.SPO
                                End Select
                                Select Case oGlass.GlassShape
                                    Case WindowTypes.Forgent_stQuarter_Eyebrow
                                        TempJI.SPO = 0 ' conform to drawing specs for this specific glass shape
                                        TempJI.SPOx = TempJI.SPO
                                End Select
                        End Select
                        TempJI.Radius_Center_Point_Offset = DO_Height - window.StartY - RPO
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.Radius_Center_Point_Offset = window.Width - (DO_Width + Frame_Width)
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                            Case FacingTypes.Right
                                TempJI.Radius_Center_Point_Offset = DO_Width - window.StartX
                                TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        End Select
                    Case WindowTypes.Forgent_stHalf_Round, WindowTypes.Forgent_stQuarter_Round, _
                        WindowTypes.Forgent_stEyebrow, WindowTypes.Forgent_stQuarter_Eyebrow, _
                        WindowTypes.Forgent_stSegment, WindowTypes.Forgent_stQuarter_Segment, _
                        WindowTypes.Forgent_stRadius
                        ' GAI 15 st shapes: solid and closed hubs both subtract 0.25 when spacers
                        ' are present, e.g. 0.3125 − 0.25 = 0.0625 for a 0.625 bar; SPOx is not
                        ' set in this branch.
                        Select Case HubType
                            Case HubTypes.Solid
                                If Internal_Spacers Then
                                    TempJI.SPO = BarThickness / 2 - 0.25
                                Else
                                    TempJI.SPO = BarThickness / 2
                                End If
                            Case HubTypes.Closed
                                If Internal_Spacers Then
                                    TempJI.SPO = BarThickness / 2 - 0.25
                                Else
                                    TempJI.SPO = BarThickness / 2
                                End If
                            Case Else
                                TempJI.SPO = BarThickness / 2
                        End Select


                        TempJI.Radius_Center_Point_Offset = BarThickness / 2
                        TempJI.Radius_Center_Point_Offset_Y = BarThickness / 2

                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.Radius_Center_Point_Offset = window.Width - (DO_Width + Frame_Width)

                            Case FacingTypes.Right

                                TempJI.Radius_Center_Point_Offset = DO_Width - window.StartX
                        End Select

                    Case Else
                        'No Other Forgent Shapes Defined
                End Select

            Case 20
                Select Case ShapeName
                    Case WindowTypes.Forgent_Half_Round, WindowTypes.Forgent_Quarter_Round, _
                        WindowTypes.Forgent_Eyebrow, WindowTypes.Forgent_Quarter_Eyebrow, _
                        WindowTypes.Forgent_Segment, WindowTypes.Forgent_Quarter_Segment, _
                        WindowTypes.Forgent_Radius
                        ' GAI 20 ignores hub type: plain shapes get the base SPO with facing
                        ' overrides, and st shapes only get radius offsets, keeping SPO as it came
                        ' in.
                        TempJI.SPO = DO_Height - window.StartY - RPO
                        TempJI.SPOx = TempJI.SPO
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.SPO = window.Width - (DO_Width + Frame_Width)
                                TempJI.SPOx = TempJI.SPO
                            Case FacingTypes.Right
                                TempJI.SPO = DO_Width - window.StartX
                                TempJI.SPOx = TempJI.SPO
                        End Select
                        Select Case oGlass.GlassShape
                            Case WindowTypes.Forgent_stQuarter_Eyebrow
                                TempJI.SPO = 0
                                TempJI.SPOx = TempJI.SPO
                        End Select

                        'Setting Distance SPOS from Center Line (with existing or commonly used spokes)
                        TempJI.Radius_Center_Point_Offset = DO_Height - window.StartY - RPO
                        TempJI.Radius_Center_Point_Offset_Y = TempJI.Radius_Center_Point_Offset
                        ' Unlike GAI 10 and 15, the facing cases here move only the X offset; Y
                        ' keeps the DO-based value.
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.Radius_Center_Point_Offset = window.Width - (DO_Width + Frame_Width)
                            Case FacingTypes.Right
                                TempJI.Radius_Center_Point_Offset = DO_Width - window.StartX
                        End Select
                    Case WindowTypes.Forgent_stHalf_Round, WindowTypes.Forgent_stQuarter_Round, _
                        WindowTypes.Forgent_stEyebrow, WindowTypes.Forgent_stQuarter_Eyebrow, _
                        WindowTypes.Forgent_stSegment, WindowTypes.Forgent_stQuarter_Segment, _
                        WindowTypes.Forgent_stRadius
                        TempJI.Radius_Center_Point_Offset = BarThickness / 2
                        TempJI.Radius_Center_Point_Offset_Y = BarThickness / 2
                        Select Case oGlass.GlassFacing
                            Case FacingTypes.Left
                                TempJI.Radius_Center_Point_Offset = window.Width - (DO_Width + Frame_Width)
                            Case FacingTypes.Right
                                TempJI.Radius_Center_Point_Offset = DO_Width - window.StartX
                        End Select
                    Case Else
                        'No Other Forgent Shapes Defined
                End Select

            Case Else
                'Other Grille Application Types Not Yet Defined.
        End Select
        ' Runs after every GAI branch: for st quarter shapes SPOx is reduced by
        ' LightSpeedWidthOffset. ShapeName is the folded shape, so a quarter glass whose lower
        ' rectangle answer is No has become a plain quarter shape and skips this step.
        Select Case ShapeName
            Case WindowTypes.Forgent_stQuarter_Round, WindowTypes.Forgent_stQuarter_Eyebrow, WindowTypes.Forgent_stQuarter_Segment
                TempJI.SPOx = TempJI.SPOx - TempJI.LightSpeedWidthOffset
        End Select
    End Sub

    ''' <summary>
    ''' Looks up a "::"-separated angle list for the spoke count and shape, mirrors each angle for
    ''' left-facing glass as 180 minus the angle, and stores the list as StaticSpokeAngles. A
    ''' non-empty list switches the spoke angle type to AlwaysStatic. Example: "40::90::140" on a
    ''' left-facing glass becomes 140, 90, 40. Empty or non-numeric pieces are skipped, and an empty
    ''' lookup leaves an empty array with the angle type unchanged.
    ''' </summary>
    Private Sub StandardSpokeAngles(ByVal oGlass As Glass, ByVal window As AWindow, ByRef TempJI As JoineryInfoSunburst)
        Dim GShape As WindowTypes = GetFENMEROGlassShape(oGlass, window)
        'convert generic string to single
        Dim dlistsunburst As New List(Of Double)

        Dim lNumberOfSpokes As Integer
        Dim Q As Question = oGlass.Questions("Number of Spokes")
        ' Without a spoke answer the count stays 0, and the lookup context becomes "0 Spokes".
        If Not Q Is Nothing AndAlso Q.CurrentAnswer IsNot Nothing Then lNumberOfSpokes = CInt(Q.CurrentAnswer.FloatValue)

        'Query for spoke angles
        Dim sSpokeAngles As String
        Dim fSpokeAngle As Single
        Dim sSpokeAngle As String

        Select Case oGlass.GlassShape
            ' For an stHalf_Round glass the lookup keeps the glass shape even when a "No" lower
            ' rectangle made GetFENMEROGlassShape return the half round.
            Case WindowTypes.Forgent_stHalf_Round : GShape = oGlass.GlassShape
            Case Else
                'do nothing
        End Select
        sSpokeAngles = LookupStandardSpokeAngles(lNumberOfSpokes, window, oGlass, GShape)

        If Len(sSpokeAngles) > 0 Then
            'Split the string into individual angles

            Dim saSpokeAngles() As String = Split(sSpokeAngles, "::")
            'Convert to Singles
            For Each sSpokeAngle In saSpokeAngles
                If Len(sSpokeAngle) > 0 AndAlso IsNumeric(sSpokeAngle) Then
                    fSpokeAngle = CSng(sSpokeAngle)
                    Select Case oGlass.GlassFacing

                        Case FacingTypes.Left
                            'Modify the angle for now
                            fSpokeAngle = 180 - fSpokeAngle
                    End Select
                    dlistsunburst.Add(fSpokeAngle)
                End If
            Next
        End If

        ReDim TempJI.StaticSpokeAngles(lNumberOfSpokes)
        TempJI.StaticSpokeAngles = dlistsunburst.ToArray

        If TempJI.StaticSpokeAngles.Length > 0 Then TempJI.SpokeAngleType = SpokeAngleType.AlwaysStatic
    End Sub

    ''' <summary>
    ''' The key is entity StandardSpokeAngles, context "&lt;n&gt; Spokes" and attribute the shape's
    ''' enum name, e.g. context "3 Spokes". A half round window whose glass is at least 44.3125 wide
    ''' has the table's "40::90::140" replaced by "45::90::135"; any other looked-up text is
    ''' returned as is.
    ''' </summary>
    Private Function LookupStandardSpokeAngles(ByVal NumSpokes As Integer, ByVal Currentwindow As AWindow, ByVal CurrentGlass As Glass, ByVal oGlassShape As WindowTypes) As String
        Const TableIdentifier As String = "251"
        Const EntityName As String = "StandardSpokeAngles"

        Dim ContextName As String = CStr(NumSpokes) & " Spokes"
        Dim AttributeName As String = oGlassShape.ToString()
        Dim LookupValue As String = ""

        'Call paradigm to get the attribute
        If Not Currentwindow Is Nothing Then
            LookupValue = window.DataAccess.LookupAttribute(EntityName, ContextName, AttributeName, TableIdentifier)
        End If

        If Currentwindow.Shape = WindowTypes.Forgent_Half_Round And CurrentGlass.Width >= 44.3125 And LookupValue = "40::90::140" Then
            LookupValue = "45::90::135"
        End If

        'Make sure we got a looked up value and if so, return it
        If Len(LookupValue) > 0 Then Return LookupValue

        Return ""
    End Function

    ''' <summary>
    ''' Fills TempJI.SolidhubSettings in three passes: validity by GAI and bar size, dimensions by
    ''' folded shape, then GAI 5 offsets from the surround settings. SolidHubEqualDO is set last for
    ''' every glass.
    ''' </summary>
    Private Sub SetSolidHubSettings(ByVal oGlass As Glass, ByRef TempJI As JoineryInfoSunburst)
        Dim GShape As WindowTypes
        If Not oGlass Is Nothing Then GShape = GetFENMEROGlassShape(oGlass, window)
        With TempJI.SolidhubSettings
            Dim Q As Question
            .SolidHubOffsetFromDO = 0
            ' For GAI 10 the solid hub starts valid and is withdrawn by the series and bar size
            ' test below; every other GAI keeps it valid, and GAI 15 also sets NoInternalSolidHub.
            Select Case Grilleapp.GAI
                Case 10
                    .SolidHubValid = True ' solid hub radio button is visible
                    Dim BarSizeQ As Question
                    Dim BarSize As String
                    Dim SpecifiedOnly As Boolean = True
                    Dim PreviousAPOAnswer As String = ""

                    BarSizeQ = Grilleapp.Questions("Bar Size")
                    BarSize = GetQuestionCurrentBackEndValue(BarSizeQ, SpecifiedOnly, PreviousAPOAnswer)

                    If Grilleapp.GAI = 10 Then
                        ' This series test matches the one in the question filtering, which
                        ' also accepts an exact series name.
                        If Not ((window.SeriesName.Contains("Latitude") Or window.SeriesName.Contains("Windquest") Or window.SeriesName = "Forgent Series") _
                            And (BarSize = "5/8"" Flat" Or BarSize = "3/4"" Profile")) Then
                            .SolidHubValid = False 'remove solid hub radio button from composition
                        End If
                    End If
                Case Else
                    .SolidHubValid = True ' solid hub radio button is visible
            End Select
            Select Case Grilleapp.GAI
                Case 15
                    .NoInternalSolidHub = True
            End Select

            ' Round shapes get a radius: 1.5 for GAI 10, otherwise by window width, e.g. 20 wide
            ' gives 2, 36 gives 3, and 90 or more gives 4.5.
            Select Case GShape
                Case WindowTypes.Forgent_Half_Round, WindowTypes.Forgent_Quarter_Round, _
                WindowTypes.Forgent_stHalf_Round, WindowTypes.Forgent_stQuarter_Round, _
                WindowTypes.Forgent_Circle
                    If Grilleapp.GAI = 10 Then
                        .SolidHubRadius = 1.5
                    Else
                        Select Case window.Width
                            Case Is < 24
                                .SolidHubRadius = 2
                            Case Is < 90
                                .SolidHubRadius = 3
                            Case Else
                                .SolidHubRadius = 4.5
                        End Select
                    End If

                Case WindowTypes.Forgent_stEyebrow, WindowTypes.Forgent_Eyebrow
                    .SolidHubHeight = 3
                    .SolidHubWidth = 10
                    .SolidHubRadius = 5.6666665
                    ' The offset is sqrt(radius² − (width / 2)²) = sqrt(32.11 − 25), about 2.667,
                    ' for this eyebrow hub.
                    .SolidHubOffsetFromDO = Math.Sqrt((.SolidHubRadius ^ 2) - (.SolidHubWidth / 2) ^ 2)
                Case WindowTypes.Forgent_stQuarter_Eyebrow, WindowTypes.Forgent_Quarter_Eyebrow
                    .SolidHubHeight = 3
                    .SolidHubWidth = 5
                    .SolidHubRadius = 5.6666665
                    ' The quarter eyebrow uses its full width of 5 where the eyebrow uses half of
                    ' 10, so its offset comes out the same, about 2.667.
                    .SolidHubOffsetFromDO = Math.Sqrt((.SolidHubRadius ^ 2) - (.SolidHubWidth) ^ 2)

                Case WindowTypes.Forgent_Segment, WindowTypes.Forgent_stSegment
                    .SolidHubWidth = 10
                    .SolidHubHeight = 2.515625
                    .SolidHubMnrRadius = 1.5
                    .SolidHubMjrRadius = 8
                    .SolidHubType = SolidHubTypes.Elliptical

                Case WindowTypes.Forgent_Oval
                    .MultiRadiusValid = True
                    .SolidHubHeight = 6
                    .SolidHubWidth = 3
            End Select
            Select Case Grilleapp.GAI
                Case 5
                    'Adjust solid hub in DO if lower rectangle exists.
                    Q = oGlass.Questions("Lower Rectangle Pattern")
                    ' GAI 5: when the lower rectangle back-end name contains "No"
                    ' (case-insensitive), the Y offset is reduced by the surround sill offset; for
                    ' left or right facing the X offset is reduced by the surround side offset.
                    ' Both subtract from the values already set above.
                    If Not Q Is Nothing AndAlso Not Q.CurrentAnswer Is Nothing AndAlso InStr(Q.CurrentAnswer.BackendName, "No", vbTextCompare) > 0 Then
                        With TempJI
                            .SolidhubSettings.SolidHubOffsetFromDO += -.InteriorGrilles.SurroundSettings.SurroundSillOffsetfromDLO
                        End With
                    End If
                    Select Case oGlass.GlassFacing
                        Case FacingTypes.Left, FacingTypes.Right
                            With TempJI
                                'PTS 111138
                                .SolidhubSettings.SolidHubXOffsetFromDO += -.InteriorGrilles.SurroundSettings.SurroundSideOffsetfromDLO
                            End With
                    End Select
            End Select

            'Update after CR-69 got approved
            .SolidHubEqualDO = True ' this enables the max dimensions to 0 so that the solid hub offset does not exceed the DO size.
        End With

    End Sub

    ''' <summary>
    ''' A new HubSettings starts with every value zero and ValidStandardHub False. UseStandardHub
    ''' loads the glass answers and decides eligibility, SetStandardHubSettings fetches the hub
    ''' sizes, and the division calculations act only if that lookup marked the hub valid.
    ''' </summary>
    Private Sub StandardHubSettings(ByRef TempJI As BasePatternLibrary.JoineryInfo, ByVal oGlass As Glass, ByVal window As AWindow)
        Dim Settings As New HubSettings
        If UseStandardHub(oGlass, window, Settings, False) Then
            SetStandardHubSettings(TempJI, Settings)
            Call StandardHubDivisionCalculations(TempJI, Settings)
        End If

    End Sub

    ''' <summary>
    ''' Copies the window, glass and answer values into the settings, then returns True only when
    ''' the division type is not "Custom Specify", there is at least one radius bar and the hub type
    ''' is not "Solid Hub". Example: Typical division, 2 radius bars and Open Hub give True; 0
    ''' radius bars or a missing glass or window give False. The settings are filled even when the
    ''' result is False.
    ''' </summary>
    Private Function UseStandardHub(ByVal oGlass As Glass, ByVal oWindow As AWindow, ByRef oHubSettings As HubSettings, ByVal CheckForAllow As Boolean) As Boolean
        If Not oGlass Is Nothing AndAlso Not oWindow Is Nothing Then
            oHubSettings.window = oWindow
            oHubSettings.oGlass = oGlass

            Dim Q As Question = oGlass.Questions("Number of Spokes")
            If Not Q Is Nothing AndAlso Not Q.CurrentAnswer Is Nothing Then
                oHubSettings.NumberOfSpokes = Q.CurrentAnswer.FloatValue
            End If
            Q = oGlass.Questions("Grille Division Type")
            If Not Q Is Nothing AndAlso Not Q.CurrentAnswer Is Nothing Then
                oHubSettings.GDT = Q.CurrentAnswer.BackendName
            End If
            Q = oGlass.Questions("Number of Radius Bars")
            If Not Q Is Nothing AndAlso Not Q.CurrentAnswer Is Nothing Then
                oHubSettings.NumberOfRadius = Q.CurrentAnswer.FloatValue
            End If
            Q = oGlass.Questions("Hub Type")
            If Not Q Is Nothing AndAlso Not Q.CurrentAnswer Is Nothing Then
                oHubSettings.HubType = Q.CurrentAnswer.BackendName
            End If
            Q = oGlass.Questions("Radius Bar Type")
            If Not Q Is Nothing AndAlso Not Q.CurrentAnswer Is Nothing Then
                oHubSettings.RadiusBarType = Q.CurrentAnswer.BackendName
            End If

            Select Case oHubSettings.GDT
                Case "Custom Specify"
                    Return False
            End Select

            If oHubSettings.NumberOfRadius >= 1 Then
                Select Case oHubSettings.HubType
                    Case "Solid Hub"
                        Return False
                End Select
                Return True
            End If
        End If

        Return False
    End Function

    ''' <summary>
    ''' Sets HubShape to the folded shape, except that segment shapes with a "Normal" radius bar
    ''' type are looked up as a plain eyebrow. It then adds an optional width band and runs the
    ''' table lookup, which fills HubValues and ValidStandardHub.
    ''' </summary>
    Private Sub SetStandardHubSettings(ByRef tempJI As BasePatternLibrary.JoineryInfo, ByRef oHubSettings As HubSettings, Optional ByVal PreviousVerticalBars As GrilleBarList = Nothing)
        oHubSettings.HubShape = GetFENMEROGlassShape(oHubSettings.oGlass, oHubSettings.window)
        Select Case oHubSettings.HubShape
            Case WindowTypes.Forgent_Segment, WindowTypes.Forgent_stSegment, _
                WindowTypes.Forgent_Quarter_Segment, WindowTypes.Forgent_stQuarter_Segment
                Dim Q As Question
                Q = oHubSettings.oGlass.Questions("Radius Bar Type")
                If Not Q Is Nothing Then
                    If Not Q.CurrentAnswer Is Nothing AndAlso Q.CurrentAnswer.BackendName = "Normal" Then oHubSettings.HubShape = WindowTypes.Forgent_Eyebrow
                End If
        End Select

        ' GAI 5 and 20 half and quarter rounds add a width band taken from the window width: under
        ' 24, under 90, or 90 and over; e.g. 60 wide gives "HubRange <90".
        Select Case oHubSettings.window.Grilleapp.GAI
            Case 5, 20
                Select Case oHubSettings.HubShape
                    Case WindowTypes.Forgent_Half_Round, WindowTypes.Forgent_Quarter_Round
                        Dim DoWidth As Single = window.Width
                        Select Case DoWidth
                            Case Is < 24 : oHubSettings.ExtraLookupParam = "HubRange <24"
                            Case Is < 90 : oHubSettings.ExtraLookupParam = "HubRange <90"
                            Case Else : oHubSettings.ExtraLookupParam = "HubRange >=90"
                        End Select

                End Select
        End Select

        oHubSettings.LookupStandardHubSettings()

    End Sub

    ''' <summary>
    ''' Converts the looked-up hub width, and the height if any, into Custom Specify answers. It
    ''' selects the Daylight Opening type, clears all Vertical and Horizontal Specify questions,
    ''' writes the hub size into the centre position and an even bar spacing into the rest, and
    ''' flags the first NumberOfRadius positions as changed. It runs only when a glass is set and
    ''' the lookup found a valid hub.
    ''' </summary>
    Private Sub StandardHubDivisionCalculations(ByRef TempJI As SunburstBasePattern.JoineryInfoSunburst, ByRef oHubSettings As HubSettings)
        'begin calculatons
        Dim NumberOfRemainingHubs As Integer = 0 'number of remaining hubs per GPs
        Dim NumVisCSWide As Integer
        Dim NumVisCSHigh As Integer
        Dim i As Integer
        Dim BarThickness As Single = 0
        Dim SPO As Single = Single.MaxValue
        Dim HubsPerCenterLine As Integer
        Dim CurrentCenterToCenter As New List(Of Single)
        Dim LastCenterToCenter As Single = 0
        Dim BarWidth As Single = 0
        Dim OverrideSettings As EllipticalBarOverrideSettings

        If Not oHubSettings.oGlass Is Nothing AndAlso oHubSettings.ValidStandardHub Then

            ' GetDOWidth fills DivStartX from its third argument slot and DivWidth from its
            ' fourth; SetRadiusSpokeSettings receives the same two slots as DO_Width and
            ' Frame_Width.
            If oHubSettings.DivWidth = 0 Then
                GetDOWidth(oHubSettings.oGlass, window, oHubSettings.DivStartX, oHubSettings.DivWidth, TempJI)
            End If

            'Calculate number of hubs total
            HubsPerCenterLine = (oHubSettings.NumberOfRadius * 2) + 1
            'Calculate number of vertical lite divisions
            GetNumberLitesWideHigh(oHubSettings.oGlass, HubsPerCenterLine, NumberOfRemainingHubs, TempJI)

            ' HubsPerCenterLine starts at twice the radius bars plus one (5 for 2 bars).
            ' GetNumberLitesWideHigh takes it ByRef as the lites-wide count and replaces it
            ' whenever the shape has a case there, e.g. 6 for a closed-hub half round with 2 bars.
            ' NumberOfRemainingHubs receives the lites-high count.
            BarThickness = oHubSettings.window.Grilleapp.BarThickness

            'Begin calculation of BarWidth
            BarWidth = oHubSettings.HubValues.CenterToCenterHubWidth
            ' The spacing is the division width less the hub width and the bars between, shared
            ' over HubsPerCenterLine − 1 gaps. Example: width 60, hub 10, bar 0.625 and 5 per line
            ' give (60 − 10 − 1.875) / 4 = 12.03125; a side facing also takes off half a bar,
            ' giving 11.953125. With HubsPerCenterLine of 1 the divisor is 0, and Single division
            ' then gives infinity or NaN rather than an error.
            BarWidth = (oHubSettings.DivWidth - oHubSettings.HubValues.CenterToCenterHubWidth - BarThickness * (HubsPerCenterLine - 2)) / (HubsPerCenterLine - 1)
            Select Case oHubSettings.oGlass.GlassFacing
                Case FacingTypes.Left, FacingTypes.Right
                    BarWidth = (oHubSettings.DivWidth - oHubSettings.HubValues.CenterToCenterHubWidth - BarThickness / 2 - BarThickness * (HubsPerCenterLine - 2)) / (HubsPerCenterLine - 1)
            End Select

            'begin calculation of center widths for hubs that are next to right or left side vertical surround
            CurrentCenterToCenter.Add(oHubSettings.HubValues.CenterToCenterHubWidth)
            LastCenterToCenter = oHubSettings.HubValues.CenterToCenterHubWidth + BarThickness
            Select Case oHubSettings.oGlass.GlassFacing
                Case FacingTypes.Left, FacingTypes.Right
                    LastCenterToCenter = oHubSettings.HubValues.CenterToCenterHubWidth + BarThickness / 2
            End Select

            Dim sCurrentCenterToCenter As Single

            For i = 1 To (oHubSettings.NumberOfRadius - 1)
                'No matter which case, adjust CurrentCenterToCenter
                sCurrentCenterToCenter = BarWidth * 2 + LastCenterToCenter + BarThickness
                Select Case oHubSettings.oGlass.GlassFacing
                    Case FacingTypes.Left, FacingTypes.Right
                        sCurrentCenterToCenter = BarWidth + LastCenterToCenter + BarThickness / 2
                End Select
                CurrentCenterToCenter.Add(sCurrentCenterToCenter)
                'Update LastCenterToCenter
                LastCenterToCenter = sCurrentCenterToCenter + BarThickness
                Select Case oHubSettings.oGlass.GlassFacing
                    Case FacingTypes.Left, FacingTypes.Right
                        LastCenterToCenter = sCurrentCenterToCenter + BarThickness / 2
                End Select
            Next

            Dim ObjQ As Question
            ' The Custom Specify Type moves to its Daylight Opening answer when one exists, so the
            ' visible-count call below counts positions for that type.
            TempJI.AlwaysUseCustomSpecify = True
            ObjQ = oHubSettings.oGlass.Questions("Custom Specify Type")
            If Not ObjQ Is Nothing Then
                Dim DOAnswer As Answer = ObjQ.Answers("Daylight Opening")
                Select Case oHubSettings.HubShape
                    Case WindowTypes.Forgent_Quarter_Round, WindowTypes.Forgent_Quarter_Eyebrow, WindowTypes.Forgent_Quarter_Segment
                        DOAnswer = ObjQ.Answers("Daylight Opening")
                End Select
                If Not DOAnswer Is Nothing Then
                    ObjQ.CurrentAnswer = DOAnswer
                End If
            End If

            GetNumberCSQuestionsVisibleWideHigh(oHubSettings.oGlass, NumVisCSWide, NumVisCSHigh, TempJI, False)
            'Figure out in which hub is at the centerline.
            Dim HubPerBrabeRen As Integer = CInt(TormeVex.GeneralMath.Round(CSng(NumVisCSWide / 2), 0, TormeVex.GeneralMath.RoundDirection.Down) + NumVisCSWide Mod 2)
            ' HubPerBrabeRen is floor(n / 2) + n Mod 2, the middle position counted from 1. For
            ' example, 5 visible questions give 3 and 4 give 2. On quarter shapes the centre hub
            ' sits at the end against the centre line: the last position when facing left, the
            ' first when facing right.
            Select Case oHubSettings.HubShape
                Case WindowTypes.Forgent_Quarter_Round, WindowTypes.Forgent_Quarter_Eyebrow, WindowTypes.Forgent_Quarter_Segment
                    Select Case oHubSettings.oGlass.GlassFacing
                        Case FacingTypes.Left
                            HubPerBrabeRen = NumVisCSWide
                        Case FacingTypes.Right
                            HubPerBrabeRen = 1
                    End Select
            End Select

            Dim BarWidthOffset As Single = 0
            ' Clearing first means positions beyond NumVisCSWide, and every horizontal position
            ' when there is no hub height, end at 0 and unflagged.
            ResetCSQuestions(oHubSettings.oGlass)

            Dim DistanceFromRPO As Single = 0
            Dim QCenterY As Question
            Dim QCenterYChange As Question
            ' Example with 5 visible positions and 2 radius bars: position 3 gets the hub width
            ' (less half a bar when facing right), positions 1, 2, 4 and 5 get BarWidth, and
            ' positions 1 and 2 are flagged changed.
            For i = 1 To NumVisCSWide
                DistanceFromRPO = 0

                Select Case i
                    Case HubPerBrabeRen
                        DistanceFromRPO += oHubSettings.HubValues.CenterToCenterHubWidth

                        Select Case oHubSettings.oGlass.GlassFacing
                            Case FacingTypes.Right : DistanceFromRPO -= BarThickness / 2
                        End Select
                    Case Else
                        DistanceFromRPO += BarWidth
                End Select

                QCenterY = oHubSettings.oGlass.Questions("Vertical Specify " & CStr(i))
                If Not QCenterY Is Nothing Then
                    QCenterY.CurrentFloatValue = DistanceFromRPO + BarWidthOffset

                    QCenterYChange = oHubSettings.oGlass.Questions("Vertical Changed " & CStr(i))
                    If Not QCenterYChange Is Nothing Then
                        QCenterYChange.CurrentStringValue = "False"
                        If i <= oHubSettings.NumberOfRadius Then
                            QCenterYChange.CurrentStringValue = "True"
                        End If
                    End If
                End If
            Next

            'horizontal... now on to vertical
            If oHubSettings.HubValues.HubHeight > 0 Then
                If oHubSettings.DivHeight = 0 Then
                    GetDOHeight(oHubSettings.oGlass, window, oHubSettings.DivStartY, oHubSettings.DivHeight, TempJI)
                End If
                ' Vertical spacing uses the hub height plus half a bar and the lites-high count.
                ' Example: height 30, hub 6, bar 0.625 and 3 high give (30 − 6.3125 − 0.625) / 2 =
                ' 11.53125; position 1 holds the hub at 6 − 0.3125 = 5.6875, and the rest hold the
                ' spacing.
                BarWidth = oHubSettings.HubValues.HubHeight
                BarWidth = (oHubSettings.DivHeight - (oHubSettings.HubValues.HubHeight + BarThickness / 2) - BarThickness * (NumberOfRemainingHubs - 2)) / (NumberOfRemainingHubs - 1)
                HubPerBrabeRen = 1
                Dim QCenterX As Question
                Dim QCenterXChange As Question
                For i = 1 To NumVisCSHigh
                    DistanceFromRPO = 0
                    Select Case i
                        Case HubPerBrabeRen
                            DistanceFromRPO += oHubSettings.HubValues.HubHeight - BarThickness / 2
                        Case Else
                            DistanceFromRPO += BarWidth
                    End Select


                    QCenterX = oHubSettings.oGlass.Questions("Horizontal Specify " & CStr(i))
                    If Not QCenterX Is Nothing Then
                        QCenterX.CurrentFloatValue = DistanceFromRPO + BarWidthOffset

                        QCenterXChange = oHubSettings.oGlass.Questions("Horizontal Changed " & CStr(i))
                        If Not QCenterXChange Is Nothing Then
                            QCenterXChange.CurrentStringValue = "False"
                            If i <= oHubSettings.NumberOfRadius Then
                                QCenterXChange.CurrentStringValue = "True"
                            End If
                        End If
                    End If
                Next
            End If

            'Set radius of eyebrow.
            If oHubSettings.HubValues.MinorRadius > 0 Then
                ' Segment lookups can supply radii; when either is positive they are added to
                ' EllipseBarOverrideSettings with the radius bar count as key, e.g. key 1 for one
                ' radius bar.
                OverrideSettings.StaticMinorRadius = oHubSettings.HubValues.MinorRadius
            End If
            If oHubSettings.HubValues.MajorRadius > 0 Then
                OverrideSettings.StaticMajorRadius = oHubSettings.HubValues.MajorRadius
            End If
            If OverrideSettings.StaticMajorRadius > 0 Or OverrideSettings.StaticMinorRadius > 0 Then
                TempJI.EllipseBarOverrideSettings.Add(CInt(oHubSettings.NumberOfRadius), OverrideSettings)
            End If
            ' SetJoineryTypeForPattern sets these same three values again after this returns and
            ' may then switch the eyebrow division type to Height.
            TempJI.CustomSpecifyRounding = RoundEnum.Tenth
            TempJI.EllipticalCalculationMethod = EllipticalCalculationOptions.OSDisplayName
            TempJI.EyebrowRadiusDivisionType = SunburstBasePattern.RadiusDivisionType.Width

        End If
    End Sub
    ''' <summary>
    ''' Walks Vertical Specify 1, 2, and so on until the first missing number, zeroing each value
    ''' and setting its Changed partner to "False", then does the same for Horizontal. A gap stops
    ''' the walk, so with no "Vertical Specify 3" any higher number is left untouched.
    ''' </summary>
    Private Sub ResetCSQuestions(ByVal oGlass As Glass)

        If Not oGlass Is Nothing Then
            ' CS VERT ; THIS SHOULD RESET QUESTIONS.
            Dim Q As Question
            Dim i As Integer = 1

            Q = oGlass.Questions("Vertical Specify " & CStr(i))
            While Not Q Is Nothing
                Q.CurrentFloatValue = 0
                Q = oGlass.Questions("Vertical Changed " & CStr(i))
                If Not Q Is Nothing Then
                    Q.CurrentStringValue = "False"
                End If
                i += 1
                Q = oGlass.Questions("Vertical Specify " & CStr(i))
            End While

            i = 1
            Q = oGlass.Questions("Horizontal Specify " & CStr(i))
            While Not Q Is Nothing
                Q.CurrentFloatValue = 0
                Q = oGlass.Questions("Horizontal Changed " & CStr(i))
                If Not Q Is Nothing Then
                    Q.CurrentStringValue = "False"
                End If
                i += 1
                Q = oGlass.Questions("Horizontal Specify " & CStr(i))
            End While
        End If
    End Sub

    ''' <summary>
    ''' Takes the RPO dimension if present, else the leg height for a half or quarter round window.
    ''' A half round window then always uses height less half the width, e.g. 30 high by 48 wide
    ''' gives 6, whatever the dimensions say; with none of these, RPO is 0.
    ''' </summary>
    Private Function GetRPO() As Single
        Dim RPO As Single
        If Not window.Dimensions.FindByType(MeasurementTypes.RPO) Is Nothing Then
            RPO = window.Dimensions.FindByType(MeasurementTypes.RPO).Value
        ElseIf (window.WindowType = WindowTypes.Forgent_Half_Round Or window.WindowType = WindowTypes.Forgent_Quarter_Round) _
            AndAlso Not window.Dimensions.FindByType(MeasurementTypes.Leg_Height) Is Nothing Then
            RPO = window.Dimensions.FindByType(MeasurementTypes.Leg_Height).Value
        End If
        If window.WindowType = WindowTypes.Forgent_Half_Round Then
            RPO = window.Height - window.Width / 2
        End If
        Return RPO
    End Function

    ''' <summary>
    ''' Get Number of Custom Specifies that are Visible.
    ''' </summary>
    ''' <param name="oGlass">Check Number of Custom Specifies visible on this glass.</param>
    ''' <param name="NumVisQWide">Populates value holding number of custom specifies wide that are visible.</param>
    ''' <param name="NumVisQHigh">Populates value holding number of custom specifies high that are visible.</param>
    ''' <remarks></remarks>
    Private Sub GetNumberCSQuestionsVisibleWideHigh(ByVal oGlass As Glass, ByRef NumVisQWide As Integer, ByRef NumVisQHigh As Integer, ByVal JoineryI As BasePatternLibrary.JoineryInfo, Optional ByRef ShouldBeVisble As Boolean = False)
        'Description/Instructions: The purpose of this function is to get the number of visible custom specifies WIDE and HIGH on the grid
        ' Task 16697
        ' PTS 89772 - Changed the way Wide, High are gotten to get apparent wide, high as stored on the screen (version of glass data at GWT screen or window build screen).
        GetNumberLitesWideHigh(oGlass, NumVisQWide, NumVisQHigh, JoineryI)

        ' Starts from the lite counts and reduces them to the number of Custom Specify questions
        ' shown for the current type. Baseline and OS Unit coordinates drop one each way.
        ' Continuous and daylight types keep the counts, except that one wide position on the
        ' listed full shapes becomes 0. Hub width types keep about half the wide count on full
        ' shapes, one less on quarter shapes, and no high questions except on elliptical circles
        ' and ovals. Example: 5 or 6 wide under Hub(s) Width both give 2.
        Dim CSQ As Question = oGlass.Questions("Custom Specify Type")
        Dim QuestionString As String
        QuestionString = CSQ.CurrentStringValue
        ' ShouldBeVisble reports whether the Custom Specify Type question itself is visible and
        ' reaches the caller through ByRef.
        If oGlass.Questions("Custom Specify Type").Visible = True Then ShouldBeVisble = True Else ShouldBeVisble = False
        Select Case QuestionString
            Case "CL Coordinates from OS Glass (Baseline)", "CL Coordinates from OS Unit" : NumVisQWide = NumVisQWide - 1
            Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)", "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"
                Select Case oGlass.GlassShape
                    Case WindowTypes.Forgent_Half_Round, WindowTypes.Forgent_stHalf_Round, WindowTypes.Forgent_stEyebrow, _
                        WindowTypes.Forgent_Eyebrow, WindowTypes.Forgent_Circle, WindowTypes.Forgent_Segment, _
                        WindowTypes.Forgent_stSegment, WindowTypes.Forgent_Oval, WindowTypes.Forgent_Radius, _
                        WindowTypes.Forgent_stRadius

                        If NumVisQWide = 1 Then NumVisQWide = 0
                End Select

            Case "Hub(s) Width", "Outside to Outside"
                Select Case oGlass.GlassShape
                    Case WindowTypes.Forgent_Quarter_Round, WindowTypes.Forgent_stQuarter_Round, _
                        WindowTypes.Forgent_stQuarter_Eyebrow, WindowTypes.Forgent_Quarter_Eyebrow, _
                        WindowTypes.Forgent_Quarter_Segment, WindowTypes.Forgent_stQuarter_Segment, _
                        WindowTypes.Forgent_Quarter_Round_Free_Form, WindowTypes.Forgent_stQuarter_Round_Free_Form
                        NumVisQWide = NumVisQWide - 1
                    Case Else
                        If NumVisQWide Mod 2 = 1 Then
                            NumVisQWide = (NumVisQWide - 1) / 2
                        Else
                            NumVisQWide = (NumVisQWide / 2) - 1
                        End If
                End Select
        End Select

        ' With a lower rectangle answered Yes and a hub width type, the high count follows the
        ' Lower Rectangle Specify Type answer instead, when that question exists.
        If Not oGlass.Questions("Lower Rectangle Specify Type") Is Nothing AndAlso (QuestionString = "Hub(s) Width" Or QuestionString = "Outside to Outside") And oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
            QuestionString = oGlass.Questions("Lower Rectangle Specify Type").CurrentStringValue
        End If

        'Vertical...
        Select Case QuestionString
            Case "CL Coordinates from OS Glass (Baseline)", "CL Coordinates from OS Unit"
                NumVisQHigh = NumVisQHigh - 1
            Case "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)", "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)"

            ' For elliptical circles and ovals, the high count copies the wide count after its
            ' halving above; every other shape shows no high questions for hub width types.
            Case "Hub(s) Width", "Outside to Outside"
                NumVisQHigh = 0
                Select Case oGlass.GlassShape
                    Case WindowTypes.Forgent_Circle, WindowTypes.Forgent_Oval
                        If oGlass.Questions("Radius Bar Type").CurrentStringValue = "Elliptical" Then
                            NumVisQHigh = NumVisQWide
                        End If
                End Select

        End Select

        ' For a square 2x2 window with a visible Additional Rectangle Options answer containing
        ' "Perim" (case-sensitive) and a lower rectangle of Yes, two more wide positions are
        ' counted.
        If Me.window.WindowType = WindowTypes.Forgent_Square_2x2 Then
            If Not oGlass.Questions("Additional Rectangle Options") Is Nothing AndAlso oGlass.Questions("Additional Rectangle Options").Visible Then
                If InStr(oGlass.Questions("Additional Rectangle Options").CurrentStringValue, "Perim", CompareMethod.Binary) > 0 Then
                    If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then NumVisQWide += 2
                End If
            End If

        End If
    End Sub
    ''' <summary>
    ''' Counts lites from the raw glass shape, not the folded one. With n radius bars, full plain
    ''' shapes have 2n+1 wide for an open hub and 2n+2 otherwise, e.g. 5 or 6 for n = 2; plain
    ''' quarter shapes have n+1 both ways. A count that a case does not assign keeps its passed-in
    ''' value, such as the high count of a half round, circle or radius shape, and both counts for
    ''' unlisted shapes.
    ''' </summary>
    Private Sub GetNumberLitesWideHigh(ByVal oGlass As Glass, ByRef NumLitesWide As Integer, ByRef NumLitesHigh As Integer, ByRef JoineryT As JoineryInfoSunburst)
        Dim Shape As WindowTypes
        GetGlassShape(oGlass, Shape)

        Select Case Shape
            Case WindowTypes.Forgent_Ellipse, WindowTypes.Forgent_Half_Round, WindowTypes.Forgent_Eyebrow, _
                    WindowTypes.Forgent_Circle, WindowTypes.Forgent_Segment, WindowTypes.Forgent_Oval, _
                    WindowTypes.Forgent_Radius
                Select Case oGlass.Questions("Hub Type").CurrentStringValue
                    Case "Open Hub"
                        NumLitesWide = CSng(oGlass.Questions("Number of Radius Bars").CurrentFloatValue * 2 + 1)
                    Case "Closed Hub"
                        NumLitesWide = CSng(oGlass.Questions("Number of Radius Bars").CurrentFloatValue * 2 + 2)
                    Case Else

                        NumLitesWide = CSng(oGlass.Questions("Number of Radius Bars").CurrentFloatValue * 2 + 2)

                End Select
                If Shape = WindowTypes.Forgent_Oval Or Shape = WindowTypes.Forgent_Ellipse Then
                    If Not oGlass.Questions("Radius Bar Type") Is Nothing AndAlso oGlass.Questions("Radius Bar Type").CurrentStringValue = "Elliptical" Then
                        NumLitesHigh = NumLitesWide
                    End If

                ElseIf Shape = WindowTypes.Forgent_Segment Or Shape = WindowTypes.Forgent_Eyebrow Then
                    NumLitesHigh = CSng(oGlass.Questions("Number of Radius Bars").CurrentFloatValue + 1)
                End If

            Case WindowTypes.Forgent_stHalf_Round, WindowTypes.Forgent_stEyebrow, _
                    WindowTypes.Forgent_stSegment, WindowTypes.Forgent_stRadius
                ' For st full shapes, the OSOFromLowerRectangleSelectionIsNo pattern type without
                ' "Bottom" in the horizontal bar answer gives 3 wide. Otherwise a lower rectangle
                ' of Yes takes Number Wide, plus one when counting hubs and unchanged for any
                ' other reference. With no lower rectangle, the radius bar rule applies only when
                ' there is at least one bar.
                If JoineryT.PatternTypeInfo = SunburstBasePattern.PatternType.OSOFromLowerRectangleSelectionIsNo And InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") = 0 Then
                    NumLitesWide = 3
                ElseIf oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                    If JoineryT.WideHighReference = BasePatternLibrary.WideHighReference.Lites Then
                        NumLitesWide = CInt(oGlass.Questions("Number Wide").CurrentFloatValue)
                    ElseIf JoineryT.WideHighReference = BasePatternLibrary.WideHighReference.Hubs Then
                        NumLitesWide = CInt(oGlass.Questions("Number Wide").CurrentFloatValue) + 1
                    End If

                Else
                    If oGlass.Questions("Number of Radius Bars").CurrentFloatValue > 0 Then
                        Select Case oGlass.Questions("Hub Type").CurrentStringValue
                            Case "Open Hub"

                                NumLitesWide = CSng(oGlass.Questions("Number of Radius Bars").CurrentFloatValue * 2 + 1)
                            Case Else

                                NumLitesWide = CSng(oGlass.Questions("Number of Radius Bars").CurrentFloatValue * 2 + 2)

                        End Select
                    End If
                End If
                ' The high count is Number High plus n+1 for st eyebrow and segment, or plus 1 for
                ' st half round, e.g. 2 high with 1 bar on an st eyebrow gives 4; st radius adds
                ' nothing, and with no lower rectangle the count is 0.
                If oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                    NumLitesHigh = CInt(oGlass.Questions("Number High").CurrentFloatValue)
                    Select Case Shape
                        Case WindowTypes.Forgent_stEyebrow, WindowTypes.Forgent_stSegment
                            'PTS 109384. Updating code for eyebrow to get radius bars.
                            NumLitesHigh += CInt(oGlass.Questions("Number of Radius Bars").CurrentFloatValue + 1)
                        Case WindowTypes.Forgent_stHalf_Round
                            NumLitesHigh += 1
                    End Select
                Else
                    NumLitesHigh = 0
                End If

            Case WindowTypes.Forgent_Quarter_Round, WindowTypes.Forgent_Quarter_Eyebrow, WindowTypes.Forgent_Quarter_Segment
                NumLitesWide = CSng(oGlass.Questions("Number of Radius Bars").CurrentFloatValue + 1)
                NumLitesHigh = CSng(oGlass.Questions("Number of Radius Bars").CurrentFloatValue + 1)


            Case WindowTypes.Forgent_stQuarter_Round, WindowTypes.Forgent_stQuarter_Eyebrow, WindowTypes.Forgent_stQuarter_Segment
                ' St quarter shapes in the OSOFromLowerRectangleSelectionIsNo case count 2 wide
                ' and Number High plus n+1 high. With a lower rectangle, the wide count follows
                ' Number Wide as above with the same high count; otherwise both counts are n+1.
                If JoineryT.PatternTypeInfo = SunburstBasePattern.PatternType.OSOFromLowerRectangleSelectionIsNo And InStr(oGlass.Questions("Horizontal Bars").CurrentStringValue, "Bottom") = 0 Then
                    NumLitesWide = 2
                    NumLitesHigh = CInt(oGlass.Questions("Number High").CurrentFloatValue)
                    NumLitesHigh += CInt(oGlass.Questions("Number of Radius Bars").CurrentFloatValue + 1)
                ElseIf oGlass.Questions("Lower Rectangle Pattern").CurrentStringValue = "Yes" Then
                    If JoineryT.WideHighReference = BasePatternLibrary.WideHighReference.Lites Then
                        NumLitesWide = CInt(oGlass.Questions("Number Wide").CurrentFloatValue)
                    ElseIf JoineryT.WideHighReference = BasePatternLibrary.WideHighReference.Hubs Then
                        NumLitesWide = CInt(oGlass.Questions("Number Wide").CurrentFloatValue) + 1
                    End If

                    NumLitesHigh = CInt(oGlass.Questions("Number High").CurrentFloatValue)
                    NumLitesHigh += CInt(oGlass.Questions("Number of Radius Bars").CurrentFloatValue + 1)
                Else
                    NumLitesWide = CSng(oGlass.Questions("Number of Radius Bars").CurrentFloatValue + 1)
                    NumLitesHigh = NumLitesWide
                End If
        End Select

    End Sub

#End Region

End Class
