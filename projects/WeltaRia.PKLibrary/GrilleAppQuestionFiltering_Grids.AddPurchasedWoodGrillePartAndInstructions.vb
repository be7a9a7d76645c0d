' Builds one purchased wood grille part for a single glass lite and attaches it, with a long list
' of named instructions, to the supplied grille BOM. It first reads window, glass and grille
' questions to settle the species, finish, bar profile, surround profile and an edge offset. The
' offset and the glass size give the grille and overall sizes, and the grille pattern number plus
' the bar questions give a pattern name and lite counts. Bars from the window's grille pattern
' whose reference point falls inside this lite become padded lists of horizontal and vertical
' dimensions. Price, fastener kit, purchase description and lead time are then derived from those
' same values, so the order of the steps matters.
Option Strict Off
Option Explicit On


Imports WeltaRia
Imports WeltaRia.DataAccess
Imports TormeVex
Imports System.Math
Imports System.Data.OleDb
Imports System.DateTime
Imports System.Object

Partial Public Class GrilleAppQuestionFiltering_Grids
	Inherits VSAPKLibrary


#Region "CSGrids"

    ''' <summary>
    ''' oGlass supplies the size, origin, daylight opening and most pattern questions used below,
    ''' while oWindow supplies the grille pattern, the grille questions and the lookups. Apart from
    ''' the one assembly instruction and the part itself, everything is added to the new child part
    ''' rather than to GrilleBOM.
    ''' </summary>
    Public Sub AddPurchasedWoodGrillePartAndInstructions(ByVal oWindow As Window, ByVal oGlass As Glass, ByVal GrilleBOM As MultilevelBom)

        'This procedure checks for the correct variables and adds wood grilles to the bom

        'Child part 1
        Dim child1 As MultilevelBomPart = New MultilevelBomPart("Grille-FrontLine", 1.0)
        ' The child is created with quantity 1.0, so each call contributes a single grille for the
        ' lite passed in, and it is flagged as a special order.
        child1.Description = "Grilles purchased from FrontLine"
        child1.SpecialOrder = True

        'Add part.ID string to GrilleBOM
        AddNewAssemblyInstruction(GrilleBOM, "Loose Wood Grille", "Yes")

        ' The part is placed in GrilleBOM.Parts before any of its EDI, price or description
        ' instructions exist; every later instruction in this method is added to child1.
        GrilleBOM.Parts.Add(child1)

        ' This vendor and "Grille" pair is the first instruction on the part, ahead of all the EDI
        ' values.
        child1.Instructions.Add(New MultilevelBomInstruction("2162W - FrontLine", "Grille"))

        ' child1inst is only a scratch holder: each New replaces it, and the instructions end up
        ' on the part in the exact order of the Add calls below.
        Dim child1inst As MultilevelBomInstruction = Nothing

        'begin Grille math
        Dim sMove As Single = 0.53125

        'declare the Grille piece variables and intial sizes
        Dim fGrilleWidth As Single, fGrilleHeight As Single
        Dim fGrilleOSMWidth As Single, fGrilleOSMHeight As Single
        ' fBar1Dim is added to each side of the grille size to give the overall OSM size. The
        ' surround check below sets it to 0 for the 5826 and 5806 surrounds, which makes OSM equal
        ' the grille size.
        Dim fBar1Dim As Single = 0.25   '1/4" addition to OSM
        fGrilleWidth = -999 : fGrilleHeight = -999 : fGrilleOSMWidth = -999 : fGrilleOSMHeight = -999

        Dim sBarSize As String, sBarProfile As String
        Dim GrilleSurround As String, sGrilleSurroundProfile As String, sGrilleBarProfile As String

        Dim sSpeciesPD As String
        Dim sColorFinishPD As String
        Dim sGrilleFinishPD As String


        Dim GrilleType As String, sGrillePattern As String, sGrilleVertBar As String, sGrilleHorBar As String, sGrilleCustSpec As String

        Dim WindowRuleName As String
        Dim sWinFrameStyle As String, bIsDoubleHungTransomStudio As Boolean, bIsSingleHungTransomStudio As Boolean
        Dim bIsTripleSlider As Boolean
        Dim bNoGrilleJoinery As Boolean
        Dim bIsBowFlag As Boolean, bIsBayFlag As Boolean, bIsDoubleSlider As Boolean, bIsDoubleHungTransom As Boolean
        Dim bIsSingleHungTransom As Boolean, bIsDoubleSingleHungTransom As Boolean, bIsSingleSlider As Boolean, bIsPictureSlider As Boolean, bIsDoubleSingleHungStudio As Boolean
        Dim sGrilleWidth As String, sGrilleHeight As String, sOSMWidth As String, sOSMHeight As String
        Dim bIsWindquestFlag As Boolean, sDivisionType As String
        Dim bNoGrillePerDWG As Boolean


        'Initialize Variables
        sGrilleWidth = ""
        sGrilleHeight = ""
        sOSMWidth = ""
        sOSMHeight = ""

        bNoGrillePerDWG = False
        bNoGrilleJoinery = False
        bIsWindquestFlag = False

        'Collect the values of the window questions
        bIsBowFlag = CSSharedFunctions.CC_IsDoubleHung(oWindow)
        ' bIsBowFlag comes from CC_IsDoubleHung on the line above and bIsBayFlag from
        ' CC_IsSingleHung here. Every later "bow or bay" test is really a test of these two
        ' results, and it mostly decides how the second lite, oWindow.glass(1), is treated.
        bIsBayFlag = CSSharedFunctions.CC_IsSingleHung(oWindow)

        ' The slider, transom and studio flags choose which branch of the Colonial custom-spec
        ' logic runs. Those branches are tested in a fixed order (studio, transom, bow/bay,
        ' slider), so a window that matches more than one flag only gets the first matching
        ' branch.
        bIsDoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(oWindow)
        bIsSingleSlider = CSSharedFunctions.CC_IsSingleSlider(oWindow)
        bIsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(oWindow)
        bIsPictureSlider = CSSharedFunctions.CC_IsPictureSlider(oWindow)
        bIsDoubleSingleHungTransom = CSSharedFunctions.CC_IsDoubleSingleHungTransom(oWindow)
        bIsDoubleHungTransom = CSSharedFunctions.CC_IsDoubleHungTransom(oWindow)
        bIsSingleHungTransom = CSSharedFunctions.CC_IsSingleHungTransom(oWindow)
        bIsDoubleSingleHungStudio = CSSharedFunctions.CC_IsDoubleSingleHungStudio(oWindow)
        bIsDoubleHungTransomStudio = CSSharedFunctions.CC_IsDoubleHungStudio(oWindow)
        bIsSingleHungTransomStudio = CSSharedFunctions.CC_IsSingleHungStudio(oWindow)
        ' The Windquest flag matters only inside the bow/bay and slider branches, where more than
        ' two lites wide or high marks a custom spec.
        bIsWindquestFlag = CSSharedFunctions.CC_IsWindquest(oWindow)

        'Determine Window Type
        sWinFrameStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
        ' The Frame Type answer read on the line above is later tested for "Direct Set" to choose
        ' the larger edge offset.
        WindowRuleName = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True, "")

        'determine glass type
        Dim GlassType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass", True, "")

        'Collect the answer of other important questions
        sBarSize = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions("Bar Size"), True, "")
        ' Bar size and interior bar profile together pick the bar finish code further down.
        ' sBarSize also keys every price lookup and is written into the purchase description, so
        ' its exact backend text matters.
        sBarProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.Grilleapp.Questions("Bar Profile - Interior"), True, "")

        ' ColorFinish decides the EDI Finish value and whether the primed price additions apply.
        ' Both checks compare it to exactly "Primed Latex".
        sColorFinishPD = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Wood Removable", "Interior", True).ColorFinish

        'Define Actual Species based on Wood Species
        sSpeciesPD = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Wood Removable", "Interior", True).Species
        ' Species names are mapped to the vendor's names before use. For example, "Mixed Grain
        ' Fir" becomes "Douglas Fir" and "Knotty Pine" becomes "Pine", and any name not listed
        ' passes through unchanged. The mapped value feeds EDI Species, the species price
        ' multiplier, the lead time and the description, so mapping to "Pine" also skips the
        ' multiplier.
        Select Case sSpeciesPD
            Case "Vertical Grain Fir", "Mixed Grain Fir", "Fir"
                sSpeciesPD = "Douglas Fir"
            Case "Oak"
                sSpeciesPD = "Red Oak"
            Case "Mahogany (African)"
                sSpeciesPD = "Mahogany"
            Case "Knotty Alder"
                sSpeciesPD = "Alder"
            Case "Knotty Pine"
                sSpeciesPD = "Pine"
            Case "Walnut"
                sSpeciesPD = "Black Walnut"
        End Select

        'Collect Grille Surround / Bar Profiles
        GrilleSurround = "Milenix Profile " & GetGrilleSurroundProfile_WoodProducts(oWindow)
        ' GrilleSurround is a fixed prefix plus the profile returned for this window. Select Case
        ' True takes the first Contains that matches, so 5801 is checked before 5807, and so on.
        ' If nothing matches, the code stays "Unknown Profile" and fBar1Dim stays 0.25. The full
        ' GrilleSurround text is tested again later to choose the fastener kit.
        sGrilleSurroundProfile = "Unknown Profile"
        Select Case True
            Case GrilleSurround.Contains("5801")
                sGrilleSurroundProfile = "SR4008"
            Case GrilleSurround.Contains("5807")
                sGrilleSurroundProfile = "SR4010"
            Case GrilleSurround.Contains("5826")
                sGrilleSurroundProfile = "SR2002"
                ' For this surround, and for 5806 below, zeroing fBar1Dim makes the OSM size equal
                ' the grille size. For example, a 28.9375 grille width stays 28.9375 instead of
                ' becoming 29.4375.
                fBar1Dim = 0
            Case GrilleSurround.Contains("5802")
                sGrilleSurroundProfile = "SR4010"
            Case GrilleSurround.Contains("5806")
                sGrilleSurroundProfile = "SR2002"
                fBar1Dim = 0
        End Select

        sGrilleBarProfile = "Unknown Profile"
        sGrilleFinishPD = "Unknown Profile"

        ' The comparisons include the inch mark, so only the exact answers 7/8" and 1 1/8" with
        ' "Beveled" or "Ovolo" give a finish code. Any other combination leaves "Unknown Profile".
        If sBarSize = "7/8""" Then
            If sBarProfile = "Beveled" Then
                sGrilleBarProfile = "Milenix Profile 5850"
                sGrilleFinishPD = "7/8"" Wood - WD213"
            ElseIf sBarProfile = "Ovolo" Then
                sGrilleBarProfile = "Milenix Profile 5854"
                sGrilleFinishPD = "7/8"" Wood - WD216"
            End If
        ElseIf sBarSize = "1 1/8""" Then
            If sBarProfile = "Beveled" Then
                sGrilleBarProfile = "Milenix Profile 5852"
                sGrilleFinishPD = "1-1/8"" Wood - WD409"
            ElseIf sBarProfile = "Ovolo" Then
                sGrilleBarProfile = "Milenix Profile 5856"
                sGrilleFinishPD = "1-1/8"" Wood - WD408"
            End If
        End If

        'PDA for DIRECT SET SPECIAL
        If sWinFrameStyle.Contains("Direct Set") Then
            ' On direct-set frames, the Profile answer is read only when the Unit group and its
            ' Profile question both exist and the question is visible. Otherwise sProfile stays
            ' empty, which falls into the larger-offset case.
            Dim sProfile As String = ""
            If oWindow.QuestionGroups("Unit") IsNot Nothing Then
                If oWindow.QuestionGroups("Unit").Questions("Profile") IsNot Nothing Then
                    If oWindow.QuestionGroups("Unit").Questions("Profile").Visible Then
                        sProfile = oWindow.QuestionGroups("Unit").Questions("Profile").CurrentStringValue.ToString
                    End If
                End If
            End If
            ' The empty Then branch lets the DHDS and BLDS profiles keep the default 0.53125
            ' offset. Every other direct-set profile, including an empty one, gets 0.65625. For a
            ' 30-inch-wide glass, that gives a grille width of 28.6875 instead of 28.9375.
            If sProfile = "DHDS" Or sProfile = "BLDS" Then
            Else
                sMove = 0.65625
            End If
        End If

        ' Component Type is the first of the EDI instructions and is always "Complete Assembly".
        child1inst = New MultilevelBomInstruction("EDI Component Type", "Complete Assembly")
        child1.Instructions.Add(child1inst)


        'Set OSM Size of the Grille frame
        fGrilleWidth = oGlass.Width - (sMove * 2)
        ' The grille width is the glass width less the offset on both sides, so 30 - 2 × 0.53125 =
        ' 28.9375. The fraction string, rounded to the nearest 1/64, is used only in the purchase
        ' description. The instruction carries the unrounded Single.
        sGrilleWidth = GeneralMath.ConvertDecimalToFraction((fGrilleWidth), 1 / 64, GeneralMath.RoundDirection.Nearest)
        child1inst = New MultilevelBomInstruction("EDI Grille Width", fGrilleWidth)
        child1.Instructions.Add(child1inst)


        ' The height is worked out the same way from the glass height. It is also the size that
        ' the 5807 fastener rule and the push-pin size rules test later.
        fGrilleHeight = oGlass.Height - (sMove * 2)
        sGrilleHeight = GeneralMath.ConvertDecimalToFraction((fGrilleHeight), 1 / 64, GeneralMath.RoundDirection.Nearest)
        child1inst = New MultilevelBomInstruction("EDI Grille Height", fGrilleHeight)
        child1.Instructions.Add(child1inst)


        ' The OSM width adds fBar1Dim to each side: 28.9375 + 2 × 0.25 = 29.4375.
        fGrilleOSMWidth = fGrilleWidth + fBar1Dim * 2
        sOSMWidth = GeneralMath.ConvertDecimalToFraction((fGrilleOSMWidth), 1 / 64, GeneralMath.RoundDirection.Nearest)
        child1inst = New MultilevelBomInstruction("EDI Grille OSM Width", fGrilleOSMWidth)
        child1.Instructions.Add(child1inst)

        fGrilleOSMHeight = fGrilleHeight + fBar1Dim * 2
        sOSMHeight = GeneralMath.ConvertDecimalToFraction((fGrilleOSMHeight), 1 / 64, GeneralMath.RoundDirection.Nearest)
        child1inst = New MultilevelBomInstruction("EDI Grille OSM Height", fGrilleOSMHeight)
        child1.Instructions.Add(child1inst)

        ' The grille type sent over EDI is the constant "Surround". The pattern detail goes in the
        ' separate EDI Grille Pattern instruction.
        child1inst = New MultilevelBomInstruction("EDI Grille Type", "Surround")
        child1.Instructions.Add(child1inst)

        'Declare Grille Variables
        GrilleType = "" : sGrilleVertBar = "" : sGrilleHorBar = "" : sGrillePattern = "" : sGrilleCustSpec = "No" : sDivisionType = ""

        ' sDivisionType uses CurrentAnswer.ToString rather than the backend name. It is consulted
        ' only in the bow/bay and slider branches, and it stays empty when the question or its
        ' answer is missing.
        If oGlass.Questions("Grille Division Type") IsNot Nothing Then
            If oGlass.Questions("Grille Division Type").CurrentAnswer IsNot Nothing Then
                sDivisionType = oGlass.Questions("Grille Division Type").CurrentAnswer.ToString
            End If
        End If

        'Declare Number of Lites Wide and High
        Dim fLitesWide As Single = 0
        ' Both lite counts start at 0. Patterns that never set them, such as Sunburst, Special or
        ' an unrecognised number, keep 0, and the purchase description then leaves out the W×H
        ' part.
        Dim fLitesHigh As Single = 0

        'Begin Grille Pattern Type setting (colonial or prairie)
        'Declare variable for drawing Grille pattern onto Grille surround
        If oWindow.GrillePattern.GPI = 1 Or oWindow.GrillePattern.GPI = 1301 Then
            ' Each pattern number maps to a type name, and most also accept a 13xx counterpart;
            ' Special accepts 20 alone. A number not listed leaves GrilleType empty, which matches
            ' none of the pattern branches below, keeps the pattern text empty and is priced by
            ' the final Else branch.
            GrilleType = "Colonial"
        ElseIf oWindow.GrillePattern.GPI = 2 Or oWindow.GrillePattern.GPI = 1302 Then
            GrilleType = "Marginal"
        ElseIf oWindow.GrillePattern.GPI = 3 Or oWindow.GrillePattern.GPI = 1303 Then
            GrilleType = "Double Marginal"
        ElseIf oWindow.GrillePattern.GPI = 5 Or oWindow.GrillePattern.GPI = 1305 Then
            GrilleType = "Ladder"
        ElseIf oWindow.GrillePattern.GPI = 10 Or oWindow.GrillePattern.GPI = 1310 Then
            GrilleType = "Sunburst"
            ' Here "bIsBowFlag Or bIsBayFlag = True" is true when either flag is set. When that
            ' holds and oGlass is the same object as oWindow.glass(1), this radial pattern is
            ' replaced by Colonial for that lite. That lite then follows the Colonial custom-spec
            ' logic and gets Colonial lite counts and pricing. The same rule repeats for
            ' Starburst, Renaissance, Gothic and Spider.
            If bIsBowFlag Or bIsBayFlag = True Then
                If oGlass Is oWindow.glass(1) Then
                    GrilleType = "Colonial"
                End If
            End If
        ElseIf oWindow.GrillePattern.GPI = 11 Or oWindow.GrillePattern.GPI = 1311 Then
            GrilleType = "Starburst"
            If bIsBowFlag Or bIsBayFlag = True Then
                If oGlass Is oWindow.glass(1) Then
                    GrilleType = "Colonial"
                End If
            End If
        ElseIf oWindow.GrillePattern.GPI = 12 Or oWindow.GrillePattern.GPI = 1312 Then
            GrilleType = "Renaissance"
            If bIsBowFlag Or bIsBayFlag = True Then
                If oGlass Is oWindow.glass(1) Then
                    GrilleType = "Colonial"
                End If
            End If
        ElseIf oWindow.GrillePattern.GPI = 13 Or oWindow.GrillePattern.GPI = 1313 Then
            GrilleType = "Gothic"
            If bIsBowFlag Or bIsBayFlag = True Then
                If oGlass Is oWindow.glass(1) Then
                    GrilleType = "Colonial"
                End If
            End If
        ElseIf oWindow.GrillePattern.GPI = 15 Or oWindow.GrillePattern.GPI = 1315 Then
            GrilleType = "Spider"
            If bIsBowFlag Or bIsBayFlag = True Then
                If oGlass Is oWindow.glass(1) Then
                    GrilleType = "Colonial"
                End If
            End If
        ElseIf oWindow.GrillePattern.GPI = 20 Then
            ' Special has no branch of its own below, so its pattern text stays empty, its lite
            ' counts stay 0 and its price comes from the final Else branch.
            GrilleType = "Special"
        ElseIf oWindow.GrillePattern.GPI = 25 Or oWindow.GrillePattern.GPI = 1325 Then
            GrilleType = "Diamond"
        End If

        If GrilleType = "Colonial" Then
            ' The Colonial branch sets the pattern text and decides sGrilleCustSpec. The Colonial
            ' lite counts themselves are read after all pattern branches, so that converted radial
            ' lites get them too.
            sGrillePattern = "Colonial"
            ' For studio units, a custom spec is marked when Equal Spacing has the backend answer
            ' "FALSE" or when Grille Division Type is "Custom Specify". Either condition alone is
            ' enough.
            If bIsDoubleSingleHungStudio Or bIsDoubleHungTransomStudio Or bIsSingleHungTransomStudio Then

                'Add number wide/high if equal spacing is false and Grille cut is not Per DWG for bow/bay

                If Not oGlass.Questions("Equal Spacing") Is Nothing Then
                    If Not oGlass.Questions("Equal Spacing").CurrentAnswer Is Nothing Then
                        ' The comparison is with the backend name exactly "FALSE", so a missing
                        ' question, a missing answer or any other backend value leaves the spec at
                        ' "No".
                        If oGlass.Questions("Equal Spacing").CurrentAnswerBackendName = "FALSE" Then

                            'add the number wide/high

                            sGrilleCustSpec = "Yes"
                        End If
                    End If
                End If

                If oGlass.Questions("Grille Division Type") IsNot Nothing Then
                    If oGlass.Questions("Grille Division Type").CurrentAnswer IsNot Nothing Then
                        If oGlass.Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            'add the number wide/high
                            sGrilleCustSpec = "Yes"
                        End If
                    End If
                End If


            ElseIf bIsDoubleSingleHungTransom Or bIsDoubleHungTransom Or bIsSingleHungTransom Then
                'Add number wide/high if equal spacing is false
                If Not oGlass.Questions("Equal Spacing") Is Nothing Then
                    If Not oGlass.Questions("Equal Spacing").CurrentAnswer Is Nothing Then
                        If oGlass.Questions("Equal Spacing").CurrentAnswerBackendName = "FALSE" Then
                            'add the number wide/high
                            sGrilleCustSpec = "Yes"
                        End If
                    End If
                End If
                If oGlass.Questions("Grille Division Type") IsNot Nothing Then
                    If oGlass.Questions("Grille Division Type").CurrentAnswer IsNot Nothing Then
                        If oGlass.Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            'add the number wide/high
                            sGrilleCustSpec = "Yes"
                        End If
                    End If
                End If
            ElseIf bIsBowFlag Or bIsBayFlag Then
                ' For bow/bay units, the second lite takes extra checks when Bring Vertical Bars
                ' Through reads "Yes" and its own division type is not custom. The first lite's
                ' division type is then consulted, and "Custom Specify" there marks this lite as
                ' custom too. Otherwise, on Windquest units, more than two lites wide does the
                ' same: 3 wide gives "Yes", 2 does not.
                If oGlass Is oWindow.glass(1) Then
                    If Not oGlass.Questions("Bring Vertical Bars Through") Is Nothing Then
                        If Not oGlass.Questions("Bring Vertical Bars Through").CurrentAnswer Is Nothing Then
                            sGrilleVertBar = oGlass.Questions("Bring Vertical Bars Through").CurrentAnswer.DisplayName
                        End If
                    End If
                    If sGrilleVertBar = "Yes" And Not sDivisionType = "Custom Specify" Then
                        If Not oWindow.glass(0).Questions("Grille Division Type") Is Nothing Then
                            If Not oWindow.glass(0).Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                                If oWindow.glass(0).Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                                    'add the number wide/high
                                    sGrilleCustSpec = "Yes"
                                ElseIf bIsWindquestFlag Then
                                    'Add number Wide/High if number of lites wide
                                    If Not oGlass.Questions("Number Wide") Is Nothing Then
                                        Dim fWidth As Single = oGlass.Questions("Number Wide").CurrentFloatValue
                                        If fWidth > 2 Then
                                            sGrilleCustSpec = "Yes"
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If
                ' This check of the lite's own division type runs for every bow/bay lite, first or
                ' second, whatever the result of the vertical-bar checks above.
                If Not oGlass.Questions("Grille Division Type") Is Nothing Then
                    If Not oGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                        If oGlass.Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            'add the number wide/high
                            sGrilleCustSpec = "Yes"
                        End If
                    End If
                End If
            ElseIf bIsDoubleSlider Or bIsSingleSlider Then
                ' Sliders mirror the bow/bay rule, but use Bring Horizontal Bars Through and
                ' Number High. So a Windquest second lite more than two lites high, for example 3,
                ' is marked custom unless the first lite already decided it.
                If oGlass Is oWindow.glass(1) Then
                    If Not oGlass.Questions("Bring Horizontal Bars Through") Is Nothing Then
                        If Not oGlass.Questions("Bring Horizontal Bars Through").CurrentAnswer Is Nothing Then
                            sGrilleHorBar = oGlass.Questions("Bring Horizontal Bars Through").CurrentAnswer.DisplayName
                        End If
                    End If
                    If sGrilleHorBar = "Yes" And Not sDivisionType = "Custom Specify" Then

                        If Not oWindow.glass(0).Questions("Grille Division Type") Is Nothing Then
                            If Not oWindow.glass(0).Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                                If oWindow.glass(0).Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                                    'add the number wide/high
                                    sGrilleCustSpec = "Yes"
                                ElseIf bIsWindquestFlag Then
                                    'Add number Wide/High if number of lites high
                                    If Not oGlass.Questions("Number High") Is Nothing Then
                                        Dim fHigh As Single = oGlass.Questions("Number High").CurrentFloatValue
                                        If fHigh > 2 Then
                                            sGrilleCustSpec = "Yes"
                                        End If
                                    End If
                                End If
                            End If

                        End If
                    End If
                End If
                If Not oGlass.Questions("Grille Division Type") Is Nothing Then
                    If Not oGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                        If oGlass.Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            'add the number wide/high
                            sGrilleCustSpec = "Yes"
                        End If
                    End If
                End If
                If Not oGlass.Questions("Grille Division Type") Is Nothing Then
                    If Not oGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                        If oGlass.Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            'add the number wide/high
                            sGrilleCustSpec = "Yes"
                        End If
                    End If
                End If
            Else

                'add number of lites wide and high only if dissimilar lites
                If Not oGlass.Questions("Equal Spacing") Is Nothing Then
                    ' Any other unit type is marked custom only through Equal Spacing "FALSE" or a
                    ' "Custom Specify" division type.
                    If Not oGlass.Questions("Equal Spacing").CurrentAnswer Is Nothing Then
                        If oGlass.Questions("Equal Spacing").CurrentAnswerBackendName = "FALSE" Then
                            'add custom spec
                            sGrilleCustSpec = "Yes"
                        End If
                    End If
                End If

                If Not oGlass.Questions("Grille Division Type") Is Nothing Then
                    If Not oGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                        If oGlass.Questions("Grille Division Type").CurrentAnswerBackendName = "Custom Specify" Then
                            'add custom spec
                            sGrilleCustSpec = "Yes"
                        End If
                    End If
                End If
            End If

        ElseIf GrilleType = "Marginal" Then
            ' Marginal patterns become "Prairie". The display names of the Horizontal Bars and
            ' Vertical Bars answers then pick a positional type name and the lite counts. A
            ' missing question leaves an empty string, which ends in PER DWG.
            sGrillePattern = "Prairie"

            'Determine horizontal and vertical positions
            Dim sGrilleHorizBar As String = ""
            Dim sGrilleVerticalBars As String = ""
            If Not oGlass.Questions("Horizontal Bars") Is Nothing Then
                If Not oGlass.Questions("Horizontal Bars").CurrentAnswer Is Nothing Then
                    sGrilleHorizBar = oGlass.Questions("Horizontal Bars").CurrentAnswer.DisplayName.ToString
                End If
            End If
            If Not oGlass.Questions("Vertical Bars") Is Nothing Then
                If Not oGlass.Questions("Vertical Bars").CurrentAnswer Is Nothing Then
                    sGrilleVerticalBars = oGlass.Questions("Vertical Bars").CurrentAnswer.DisplayName.ToString
                End If
            End If


            'marginal determined by position 
            If sGrilleHorizBar = "Top & Bottom" Then
                ' The lite counts are one more than the number of bar sides in that direction. Top
                ' & Bottom with Left & Right gives 3 wide by 3 high, Left Only gives 2 by 3, and
                ' None gives 1 by 3. Every unlisted combination becomes PER DWG and keeps 0 lites.
                If sGrilleVerticalBars = "Left & Right" Then
                    GrilleType = "Marginal"
                    fLitesWide = 3
                    fLitesHigh = 3
                ElseIf sGrilleVerticalBars = "Left Only" Then
                    GrilleType = "Left Marginal"
                    fLitesWide = 2
                    fLitesHigh = 3
                ElseIf sGrilleVerticalBars = "Right Only" Then
                    GrilleType = "Right Marginal"
                    fLitesWide = 2
                    fLitesHigh = 3
                ElseIf sGrilleVerticalBars = "None" Then
                    GrilleType = "Center Marginal"
                    fLitesWide = 1
                    fLitesHigh = 3
                Else
                    GrilleType = "PER DWG"
                    sGrillePattern = "PER DWG"
                End If
            ElseIf sGrilleHorizBar = "Top Only" Then
                If sGrilleVerticalBars = "Left & Right" Then
                    GrilleType = "Top Marginal"
                    fLitesWide = 3
                    fLitesHigh = 2
                ElseIf sGrilleVerticalBars = "Left Only" Then
                    GrilleType = "Top Left Marginal"
                    fLitesWide = 2
                    fLitesHigh = 2
                ElseIf sGrilleVerticalBars = "Right Only" Then
                    GrilleType = "Top Right Marginal"
                    fLitesWide = 2
                    fLitesHigh = 2
                ElseIf sGrilleVerticalBars = "None" Then
                    ' Top Only with no vertical bars reuses the name "Top Marginal" from the Left
                    ' & Right case. Only the counts differ: 1 by 2 here, against 3 by 2 there.
                    GrilleType = "Top Marginal"
                    fLitesWide = 1
                    fLitesHigh = 2
                Else
                    GrilleType = "PER DWG"
                    sGrillePattern = "PER DWG"
                End If
            ElseIf sGrilleHorizBar = "Bottom Only" Then
                If sGrilleVerticalBars = "Left & Right" Then
                    GrilleType = "Bottom Marginal"
                    fLitesWide = 3
                    fLitesHigh = 2
                ElseIf sGrilleVerticalBars = "Left Only" Then
                    GrilleType = "Bottom Left Marginal"
                    fLitesWide = 2
                    fLitesHigh = 2
                ElseIf sGrilleVerticalBars = "Right Only" Then
                    GrilleType = "Bottom Right Marginal"
                    fLitesWide = 2
                    fLitesHigh = 2
                ElseIf sGrilleVerticalBars = "None" Then
                    GrilleType = "Bottom Marginal"
                    fLitesWide = 1
                    fLitesHigh = 2
                Else
                    GrilleType = "PER DWG"
                    sGrillePattern = "PER DWG"
                End If
            ElseIf sGrilleHorizBar = "None" Then
                If sGrilleVerticalBars = "Left & Right" Then
                    ' With no horizontal bars, Left & Right is also called "Center Marginal", the
                    ' same name as Top & Bottom with no vertical bars, but here it is 3 wide by 1
                    ' high. None with None has no bars at all and becomes PER DWG.
                    GrilleType = "Center Marginal"
                    fLitesWide = 3
                    fLitesHigh = 1
                ElseIf sGrilleVerticalBars = "Left Only" Then
                    GrilleType = "Left Marginal"
                    fLitesWide = 2
                    fLitesHigh = 1
                ElseIf sGrilleVerticalBars = "Right Only" Then
                    GrilleType = "Right Marginal"
                    fLitesWide = 2
                    fLitesHigh = 1
                ElseIf sGrilleVerticalBars = "None" Then
                    GrilleType = "PER DWG"
                    sGrillePattern = "PER DWG"
                Else
                    GrilleType = "PER DWG"
                    sGrillePattern = "PER DWG"
                End If
            Else
                GrilleType = "PER DWG"
                sGrillePattern = "PER DWG"
            End If

        ElseIf GrilleType = "Double Marginal" Then
            ' Double Marginal reads no bar questions and is always a 5 by 5 Prairie grid.
            sGrillePattern = "Prairie"
            fLitesWide = 5
            fLitesHigh = 5
        ElseIf GrilleType = "Starburst" Then
            ' A Starburst keeps its name only when all of these hold: the division type is not
            ' "Custom Specify", Bring Vertical Bars Through reads exactly "No", Number of Radius
            ' Bars is exactly "0", and Lower Rectangle Pattern is not "Yes". Missing questions
            ' leave empty strings, and an empty vertical-bar or radius answer already forces PER
            ' DWG. Its pattern text is otherwise "TBD", and its lite counts stay 0.
            sGrillePattern = "TBD"
            Dim sNumRadiusBars As String = ""
            Dim sNumSpokes As String = ""
            Dim sLowerRecBar As String = ""
            Dim sHubType As String = ""
            Dim sGrilleDivisionType As String = ""
            If Not oGlass.Questions("Number of Radius Bars") Is Nothing Then
                If Not oGlass.Questions("Number of Radius Bars").CurrentAnswer Is Nothing Then
                    sNumRadiusBars = oGlass.Questions("Number of Radius Bars").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions("Number of Spokes") Is Nothing Then
                If Not oGlass.Questions("Number of Spokes").CurrentAnswer Is Nothing Then
                    sNumSpokes = oGlass.Questions("Number of Spokes").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions("Hub Type") Is Nothing Then
                If Not oGlass.Questions("Hub Type").CurrentAnswer Is Nothing Then
                    sHubType = oGlass.Questions("Hub Type").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions("Lower Rectangle Pattern") Is Nothing Then
                If Not oGlass.Questions("Lower Rectangle Pattern").CurrentAnswer Is Nothing Then
                    sLowerRecBar = oGlass.Questions("Lower Rectangle Pattern").CurrentAnswerBackendName.ToString
                End If
            End If

            If Not oGlass.Questions("Grille Division Type") Is Nothing Then
                If Not oGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                    sGrilleDivisionType = oGlass.Questions("Grille Division Type").CurrentAnswerBackendName.ToString
                End If
            End If

            If Not oGlass.Questions("Bring Vertical Bars Through") Is Nothing Then
                If Not oGlass.Questions("Bring Vertical Bars Through").CurrentAnswer Is Nothing Then
                    sGrilleVertBar = oGlass.Questions("Bring Vertical Bars Through").CurrentAnswer.DisplayName
                End If
            End If
            ' Each of these three tests can only switch to PER DWG, never back, so any single
            ' failing condition is enough.
            If sGrilleDivisionType = "Custom Specify" Or Not sGrilleVertBar = "No" Then
                GrilleType = "PER DWG" : sGrillePattern = "PER DWG"
            End If
            If Not sNumRadiusBars = "0" Then
                GrilleType = "PER DWG" : sGrillePattern = "PER DWG"
            End If
            If sLowerRecBar = "Yes" Then
                GrilleType = "PER DWG" : sGrillePattern = "PER DWG"
            End If

        ElseIf GrilleType = "Sunburst" Then
            ' A Sunburst uses the same tests as a Starburst, plus one more: Hub Type must be
            ' exactly "Solid Hub", or the grille becomes PER DWG.
            sGrillePattern = "TBD"
            Dim sNumRadiusBars As String = ""
            Dim sNumSpokes As String = ""
            Dim sLowerRecBar As String = ""
            Dim sHubType As String = ""
            Dim sGrilleDivisionType As String = ""
            If Not oGlass.Questions("Number of Radius Bars") Is Nothing Then
                If Not oGlass.Questions("Number of Radius Bars").CurrentAnswer Is Nothing Then
                    sNumRadiusBars = oGlass.Questions("Number of Radius Bars").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions("Number of Spokes") Is Nothing Then
                If Not oGlass.Questions("Number of Spokes").CurrentAnswer Is Nothing Then
                    sNumSpokes = oGlass.Questions("Number of Spokes").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions("Hub Type") Is Nothing Then
                If Not oGlass.Questions("Hub Type").CurrentAnswer Is Nothing Then
                    sHubType = oGlass.Questions("Hub Type").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions("Lower Rectangle Pattern") Is Nothing Then
                If Not oGlass.Questions("Lower Rectangle Pattern").CurrentAnswer Is Nothing Then
                    sLowerRecBar = oGlass.Questions("Lower Rectangle Pattern").CurrentAnswerBackendName.ToString
                End If
            End If
            If Not oGlass.Questions("Grille Division Type") Is Nothing Then
                If Not oGlass.Questions("Grille Division Type").CurrentAnswer Is Nothing Then
                    sGrilleDivisionType = oGlass.Questions("Grille Division Type").CurrentAnswerBackendName.ToString
                End If
            End If

            If Not oGlass.Questions("Bring Vertical Bars Through") Is Nothing Then
                If Not oGlass.Questions("Bring Vertical Bars Through").CurrentAnswer Is Nothing Then
                    sGrilleVertBar = oGlass.Questions("Bring Vertical Bars Through").CurrentAnswer.DisplayName
                End If
            End If
            If sGrilleDivisionType = "Custom Specify" Or Not sGrilleVertBar = "No" Then
                GrilleType = "PER DWG" : sGrillePattern = "PER DWG"
            End If
            If Not sNumRadiusBars = "0" Then
                GrilleType = "PER DWG" : sGrillePattern = "PER DWG"
            End If
            If sLowerRecBar = "Yes" Then
                GrilleType = "PER DWG" : sGrillePattern = "PER DWG"
            End If
            ' The empty Then branch keeps a solid-hub sunburst as it is. Any other hub type,
            ' including a missing answer, falls to the Else branch.
            If sHubType = "Solid Hub" Then
            Else
                GrilleType = "PER DWG" : sGrillePattern = "PER DWG"
            End If

        ElseIf GrilleType = "Ladder" Then

            Dim sGrilleNumVerticalBar As String = ""
            Dim sGrilleNumHorizontalBar As String = ""
            Dim sGrilleVerticalBars As String = ""
            If Not oGlass.Questions("Ladder Count") Is Nothing Then
                If Not oGlass.Questions("Ladder Count").CurrentAnswer Is Nothing Then
                    sGrilleNumVerticalBar = oGlass.Questions("Ladder Count").CurrentAnswer.DisplayName.ToString
                End If
            End If
            If Not oGlass.Questions("Horizontal Bars") Is Nothing Then
                If Not oGlass.Questions("Horizontal Bars").CurrentAnswer Is Nothing Then
                    sGrilleNumHorizontalBar = oGlass.Questions("Horizontal Bars").CurrentAnswer.DisplayName.ToString
                End If
            End If
            If Not oGlass.Questions("Vertical Bars") Is Nothing Then
                If Not oGlass.Questions("Vertical Bars").CurrentAnswer Is Nothing Then
                    sGrilleVerticalBars = oGlass.Questions("Vertical Bars").CurrentAnswer.DisplayName.ToString
                End If
            End If

            ' Ladder grilles are only defined when Ladder Count displays "Single". Any other
            ' answer, including a missing one, becomes PER DWG without reading the bar positions.
            If Not sGrilleNumVerticalBar = "Single" Then
                GrilleType = "PER DWG"
                sGrillePattern = "PER DWG"
            Else
                If sGrilleNumHorizontalBar = "Top & Bottom" Then
                    If sGrilleVerticalBars = "Left & Right" Then
                        'order is Marginal Cluster, Sr Prairie
                        GrilleType = "Ladder"
                        ' In the ladder cases, the counts come straight from the lite's Number
                        ' Wide and Number High questions. Where a direction has no bars, that
                        ' count is fixed instead: Top & Bottom with no vertical bars fixes the
                        ' height at 3, and no horizontal bars fixes the width at 3 or 2.
                        fLitesWide = oGlass.Questions("Number Wide").CurrentFloatValue
                        fLitesHigh = oGlass.Questions("Number High").CurrentFloatValue
                        sGrillePattern = "Craftsman Prairie"

                    ElseIf sGrilleVerticalBars = "Left Only" Then

                        GrilleType = "Left Ladder"
                        fLitesWide = oGlass.Questions("Number Wide").CurrentFloatValue
                        fLitesHigh = oGlass.Questions("Number High").CurrentFloatValue
                        sGrillePattern = "Craftsman Prairie"
                    ElseIf sGrilleVerticalBars = "Right Only" Then

                        GrilleType = "Right Ladder"
                        fLitesWide = oGlass.Questions("Number Wide").CurrentFloatValue
                        fLitesHigh = oGlass.Questions("Number High").CurrentFloatValue
                        sGrillePattern = "Craftsman Prairie"
                    ElseIf sGrilleVerticalBars = "None" Then

                        GrilleType = "Center Ladder"
                        fLitesWide = oGlass.Questions("Number Wide").CurrentFloatValue
                        fLitesHigh = 3
                        sGrillePattern = "Craftsman Prairie"
                    Else
                        GrilleType = "PER DWG"
                        sGrillePattern = "PER DWG"
                    End If

                ElseIf sGrilleNumHorizontalBar = "Top Only" Then

                    If sGrilleVerticalBars = "Left & Right" Then

                        'order is Top Cluster, Sr Prairie
                        GrilleType = "Top Ladder"
                        fLitesWide = oGlass.Questions("Number Wide").CurrentFloatValue
                        fLitesHigh = oGlass.Questions("Number High").CurrentFloatValue
                        sGrillePattern = "Craftsman Prairie"

                    ElseIf sGrilleVerticalBars = "Left Only" Then

                        GrilleType = "Top Left Ladder"
                        fLitesWide = oGlass.Questions("Number Wide").CurrentFloatValue
                        fLitesHigh = oGlass.Questions("Number High").CurrentFloatValue
                        sGrillePattern = "Craftsman Prairie"
                    ElseIf sGrilleVerticalBars = "Right Only" Then

                        GrilleType = "Top Right Ladder"
                        fLitesWide = oGlass.Questions("Number Wide").CurrentFloatValue
                        fLitesHigh = oGlass.Questions("Number High").CurrentFloatValue
                        sGrillePattern = "Craftsman Prairie"

                    ElseIf sGrilleVerticalBars = "None" Then

                        ' Top Only or Bottom Only with no vertical bars gives the plain
                        ' "Craftsman" pattern with a fixed height of 2, while every other ladder
                        ' combination is "Craftsman Prairie".
                        GrilleType = "Top Ladder"
                        fLitesWide = oGlass.Questions("Number Wide").CurrentFloatValue
                        fLitesHigh = 2
                        sGrillePattern = "Craftsman"
                    Else
                        GrilleType = "PER DWG"
                        sGrillePattern = "PER DWG"
                    End If


                ElseIf sGrilleNumHorizontalBar = "Bottom Only" Then

                    If sGrilleVerticalBars = "Left & Right" Then

                        'order is bottom Cluster, Sr Prairie
                        GrilleType = "Bottom Ladder"
                        fLitesWide = oGlass.Questions("Number Wide").CurrentFloatValue
                        fLitesHigh = oGlass.Questions("Number High").CurrentFloatValue
                        sGrillePattern = "Craftsman Prairie"

                    ElseIf sGrilleVerticalBars = "Left Only" Then

                        GrilleType = "Bottom Left Ladder"
                        fLitesWide = oGlass.Questions("Number Wide").CurrentFloatValue
                        fLitesHigh = oGlass.Questions("Number High").CurrentFloatValue
                        sGrillePattern = "Craftsman Prairie"
                    ElseIf sGrilleVerticalBars = "Right Only" Then

                        GrilleType = "Bottom Right Ladder"
                        fLitesWide = oGlass.Questions("Number Wide").CurrentFloatValue
                        fLitesHigh = oGlass.Questions("Number High").CurrentFloatValue
                        sGrillePattern = "Craftsman Prairie"

                    ElseIf sGrilleVerticalBars = "None" Then

                        GrilleType = "Bottom Ladder"
                        fLitesWide = oGlass.Questions("Number Wide").CurrentFloatValue
                        fLitesHigh = 2
                        sGrillePattern = "Craftsman"

                    Else
                        GrilleType = "PER DWG"
                        sGrillePattern = "PER DWG"
                    End If
                ElseIf sGrilleNumHorizontalBar = "None" Then

                    If sGrilleVerticalBars = "Left & Right" Then

                        GrilleType = "Center Ladder"
                        fLitesWide = 3
                        fLitesHigh = oGlass.Questions("Number High").CurrentFloatValue
                        sGrillePattern = "Craftsman Prairie"

                    ElseIf sGrilleVerticalBars = "Left Only" Then

                        GrilleType = "Left Ladder"
                        fLitesWide = 2
                        fLitesHigh = oGlass.Questions("Number High").CurrentFloatValue
                        sGrillePattern = "Craftsman Prairie"

                    ElseIf sGrilleVerticalBars = "Right Only" Then

                        GrilleType = "Right Ladder"
                        fLitesWide = 2
                        fLitesHigh = oGlass.Questions("Number High").CurrentFloatValue
                        sGrillePattern = "Craftsman Prairie"

                    ElseIf sGrilleVerticalBars = "None" Then

                        ' A ladder with neither horizontal nor vertical bars has nothing to
                        ' describe, so it goes to PER DWG like an unrecognised answer.
                        GrilleType = "PER DWG"
                        sGrillePattern = "PER DWG"

                    Else
                        GrilleType = "PER DWG"
                        sGrillePattern = "PER DWG"
                    End If

                Else 'nothing selected... mark for per dwg.
                    GrilleType = "PER DWG"
                    sGrillePattern = "PER DWG"
                End If
            End If
        ElseIf GrilleType = "Diamond" Then

            ' Diamond patterns are always sent as PER DWG with 0 lites, so any diamond grille is
            ' priced by the final Else branch.
            GrilleType = "PER DWG"
            sGrillePattern = "PER DWG"

        End If

        ' Colonial counts are read here, after every pattern branch, so a radial lite converted to
        ' Colonial also gets its counts. A missing Number Wide or Number High question leaves that
        ' count at 0.
        If GrilleType = "Colonial" Then
            If Not oGlass.Questions("Number Wide") Is Nothing Then
                fLitesWide = oGlass.Questions("Number Wide").CurrentFloatValue
            End If
            If Not oGlass.Questions("Number High") Is Nothing Then
                fLitesHigh = oGlass.Questions("Number High").CurrentFloatValue
            End If
        End If

        ' The pattern can end up as "Colonial", "Prairie", "Craftsman Prairie", "Craftsman",
        ' "TBD", "PER DWG" or empty, depending on the branch taken above.
        child1inst = New MultilevelBomInstruction("EDI Grille Pattern", sGrillePattern)
        child1.Instructions.Add(child1inst)

        'Add Number lites wide & high if applicable
        child1inst = New MultilevelBomInstruction("EDI Lites Wide", fLitesWide)
        child1.Instructions.Add(child1inst)

        child1inst = New MultilevelBomInstruction("EDI Lites High", fLitesHigh)
        child1.Instructions.Add(child1inst)

        ' The EDI Bar Profile value is the finish code chosen from the bar size and profile, or
        ' "Unknown Profile".
        child1inst = New MultilevelBomInstruction("EDI Bar Profile", sGrilleFinishPD)
        child1.Instructions.Add(child1inst)

        child1inst = New MultilevelBomInstruction("EDI Surround Profile", sGrilleSurroundProfile)
        child1.Instructions.Add(child1inst)

        'Set Clip Quantity Based on Grille Frame Size
        Dim iClipQty As Single = 5
        ' The defaults are the 5-clip bag. The surround text is then checked in a fixed order:
        ' 5802, then 5807, then 5826 or 5806, then everything else, including an unknown surround.
        ' Only the grille size, not the OSM size, enters the size rules.
        Dim sPushPinName As String = "1203 Concealed Metal Clip - Bag of 5"
        Dim sPushPinPN As String = "UDE500"
        Dim sPushPinInstAssy As String = "UEDB002"
        If GrilleSurround.Contains("5802") Then
            iClipQty = 5
            sPushPinName = "1203 Concealed Metal Clip - Bag of 5"
            sPushPinPN = "UDE500"
            sPushPinInstAssy = "UEDB002"
        ElseIf GrilleSurround.Contains("5807") Then
            ' The 5807 surround looks only at the height: up to 68 gives the 9-clip bag, anything
            ' taller gives the 12-clip bag, whatever the width.
            If fGrilleHeight <= 68 Then
                iClipQty = 9
                sPushPinName = "1203 Concealed Metal Clip - Bag of 9"
                sPushPinPN = "UUEB501"
                sPushPinInstAssy = "UEDB002"
            Else
                iClipQty = 12
                sPushPinName = "1203 Concealed Metal Clip - Bag of 12"
                sPushPinPN = "UDEB502"
                sPushPinInstAssy = "UEDB002"
            End If
        ElseIf GrilleSurround.Contains("5826") Or GrilleSurround.Contains("5806") Then
            iClipQty = 4
            sPushPinName = "LCS021 Push Pin - Bag of 4"
            sPushPinPN = "UEDB515"
            sPushPinInstAssy = "UEDB014"
            ' For push pins, And binds before Or, so this reads as (width ≤ 29 and height > 65) or
            ' (width > 65 and height ≤ 29). For example, 25 by 70 gives the 6-pin bag. A size that
            ' no rule covers, such as 25 by 40, keeps the 4-pin default.
            If fGrilleWidth <= 29 And fGrilleHeight > 65 Or fGrilleWidth > 65 And fGrilleHeight <= 29 Then
                iClipQty = 6
                sPushPinName = "LCS021 Push Pin - Bag of 6"
                sPushPinPN = "UEDB516"
                sPushPinInstAssy = "UEDB014"
            ElseIf fGrilleWidth > 29 And fGrilleWidth <= 65 And fGrilleHeight > 29 And fGrilleHeight <= 65 Then
                iClipQty = 8
                sPushPinName = "LCS021 Push Pin - Bag of 8"
                sPushPinPN = "UEDB517"
                sPushPinInstAssy = "UEDB014"
            ElseIf fGrilleWidth > 29 And fGrilleWidth <= 65 And fGrilleHeight > 65 Or fGrilleWidth > 65 And fGrilleHeight > 29 And fGrilleHeight <= 65 Then
                iClipQty = 10
                sPushPinName = "LCS021 Push Pin - Bag of 10"
                sPushPinPN = "UEDB529"
                sPushPinInstAssy = "UEDB014"
            ElseIf fGrilleWidth > 65 And fGrilleHeight > 65 Then
                iClipQty = 12
                sPushPinName = "LCS021 Push Pin - Bag of 12"
                sPushPinPN = "UEDB530"
                sPushPinInstAssy = "UEDB014"
            End If
        Else
            ' For other surrounds, the 5-clip bag covers grilles no larger than 25 by 53 in either
            ' orientation. For example, 20 by 50 or 50 by 20 gets 5 clips, while 30 by 30 exceeds
            ' 25 on both sides and gets the 9-clip bag.
            If fGrilleWidth <= 25 And fGrilleHeight <= 53 Or fGrilleWidth <= 53 And fGrilleHeight <= 25 Then
                iClipQty = 5
                sPushPinName = "1203 Concealed Metal Clip - Bag of 5"
                sPushPinPN = "UDE500"
                sPushPinInstAssy = "UEDB002"
            Else
                iClipQty = 9
                sPushPinName = "1203 Concealed Metal Clip - Bag of 9"
                sPushPinPN = "UUEB501"
                sPushPinInstAssy = "UEDB002"
            End If
        End If

        ' The fastener quantity, name and part number are written as three separate instructions
        ' from the values chosen above.
        child1inst = New MultilevelBomInstruction("EDI Fastener Quantity", iClipQty)
        child1.Instructions.Add(child1inst)
        'Add Wood / Metal Clip Instructions
        child1inst = New MultilevelBomInstruction("EDI Fastener", sPushPinName)
        child1.Instructions.Add(child1inst)

        child1inst = New MultilevelBomInstruction("EDI Fastener Part Number", sPushPinPN)
        child1.Instructions.Add(child1inst)

        ' Only the exact color/finish "Primed Latex" gives "Primed"; every other value, including
        ' an empty one, is sent as "Natural".
        If sColorFinishPD = "Primed Latex" Then
            child1inst = New MultilevelBomInstruction("EDI Finish", "Primed")
        Else
            child1inst = New MultilevelBomInstruction("EDI Finish", "Natural")
        End If
        child1.Instructions.Add(child1inst)
        child1inst = New MultilevelBomInstruction("EDI Color Quality", "N/A")
        child1.Instructions.Add(child1inst)
        child1inst = New MultilevelBomInstruction("EDI Species", sSpeciesPD)
        child1.Instructions.Add(child1inst)
        ' Color Quality and Endwork are sent as fixed values for every grille.
        child1inst = New MultilevelBomInstruction("EDI Endwork", "EW1")
        child1.Instructions.Add(child1inst)

        '*****Begin Grille Piece Dimensions*****

        Dim iBarCount As Integer = 1
        Dim iBarCount2 As Integer = 1
        ' iMaxBar sets the number of numbered dimension slots in each direction. Both counters
        ' start at 1, so the instruction names run from Dim 1 to Dim 20.
        Dim iMaxBar As Integer = 20
        Dim vValue As New ArrayList()
        Dim hValue As New ArrayList()
        Dim GrilleBarList1 As New GrilleBarList()
        Dim splitVerticalGrilleBarList As New GrilleBarList()

        'Set variables to human determination for starting points.
        'starting points are the assumed sizing distances (surround is sized to glass + gap, + bevel)

        Dim X As Single = oGlass.StartX + sMove
        ' X, on the line above, and Y are the grille frame's origin: the glass start plus the same
        ' edge offset used for the size. So every bar dimension is measured from the grille, not
        ' from the glass. For example, with StartX 10 the origin X is 10.53125, and a vertical bar
        ' at DrawStartX 20.03125 is recorded as 9.5.
        Dim Y As Single = oGlass.StartY + sMove
        Dim Xa As Single = 0
        Dim Ya As Single = 0
        ' With a zero tolerance, a bar is kept only when its reference point lies inside the
        ' daylight opening or exactly on its edge.
        Dim barTolerance As Single = 0

        'Collect all of the Grille bars into Vertical and Horizontal Lists
        For Each oGrilleBar As GrilleBar In oWindow.GrillePattern.GrilleBars

            'Straighten Vertical Bars if they slightly extend below bottom
            If oGrilleBar.GrilleBarType = GrilleBarTypes.VerticalBar Then
                ' Vertical bars drawn bottom to top have their Y ends swapped, so that DrawStartY
                ' is never greater than DrawEndY when the midpoint is taken.
                If oGrilleBar.DrawStartY > oGrilleBar.DrawEndY Then
                    Dim tmp As Single = oGrilleBar.DrawStartY
                    oGrilleBar.DrawStartY = oGrilleBar.DrawEndY
                    oGrilleBar.DrawEndY = tmp
                End If
            End If
            ' On ellipse windows, an ellipse bar with any draw coordinate exactly 0 is located by
            ' its centre. Every other bar is located by the midpoint of its drawn ends; for
            ' example, a bar from X 10 to X 30 gives Xa 20.
            If oWindow.WindowType = WindowTypes.Ellipse And oGrilleBar.GrilleBarType = GrilleBarTypes.EllipseBar And
                (oGrilleBar.DrawStartX = 0 Or oGrilleBar.DrawStartY = 0 Or oGrilleBar.DrawEndX = 0 Or oGrilleBar.DrawEndY = 0) Then
                Xa = oGrilleBar.CenterX
                Ya = oGrilleBar.CenterY
            Else
                Xa = oGrilleBar.DrawStartX + (oGrilleBar.DrawEndX - oGrilleBar.DrawStartX) / 2
                Ya = oGrilleBar.DrawStartY + (oGrilleBar.DrawEndY - oGrilleBar.DrawStartY) / 2
            End If
            ' The window's grille pattern covers every lite, so this test keeps only the bars
            ' whose reference point sits in this lite's daylight opening. Spoke bars are set aside
            ' in their own list, so they produce no dimensions.
            If Xa + barTolerance >= oGlass.DOStartX And Xa - barTolerance <= oGlass.DOStartX + oGlass.DOWidth And Ya + barTolerance >= oGlass.DOStartY And Ya - barTolerance <= oGlass.DOStartY + oGlass.DOHeight Then
                If oGrilleBar.GrilleBarType = GrilleBarTypes.SpokeBar Then
                    splitVerticalGrilleBarList.Add(oGrilleBar)
                Else
                    GrilleBarList1.Add(oGrilleBar)
                End If
            End If
        Next

        ' Collect Horizontal Bar Dimensions
        For Each oGrilleBar As GrilleBar In GrilleBarList1
            ' Bars with no segments are skipped. Horizontal bars give their offset from the origin
            ' Y, and vertical bars their offset from X, each rounded to 0.0001. Every other bar
            ' type passes the filter but adds no dimension.
            If Not oGrilleBar.GrilleBarType = GrilleBarTypes.SpokeBar AndAlso oGrilleBar.GrilleBarSegments.Count > 0 Then
                If oGrilleBar.GrilleBarType = GrilleBarTypes.HorizontalBar Then
                    hValue.Add(GeneralMath.Round(oGrilleBar.DrawStartY - Y, 0.0001, GeneralMath.RoundDirection.Nearest))
                ElseIf oGrilleBar.GrilleBarType = GrilleBarTypes.VerticalBar Then
                    vValue.Add(GeneralMath.Round(oGrilleBar.DrawStartX - X, 0.0001, GeneralMath.RoundDirection.Nearest))
                End If
            End If
        Next

        ' Sorting puts the dimensions in ascending order, so Dim 1 is always the bar nearest the
        ' grille origin in that direction.
        hValue.Sort()
        vValue.Sort()


        For row As Integer = 0 To hValue.Count - 1

            ' Each horizontal offset becomes "EDI Horizontal Bar Dim n". After this loop,
            ' iBarCount holds one more than the number of bars, which is where the padding below
            ' starts.
            child1inst = New MultilevelBomInstruction("EDI Horizontal Bar Dim " & iBarCount.ToString, hValue(row).ToString)
            child1.Instructions.Add(child1inst)

            iBarCount = iBarCount + 1
        Next

        'add additional horizontal bar dimensions if required
        For iBarCount = iBarCount To iMaxBar

            ' The padding carries on the same numbering with "0" up to slot 20; with 3 bars, Dims
            ' 4 to 20 are zeros. With more than 20 bars the padding loop runs zero times, and the
            ' part carries every real dimension instead.
            child1inst = New MultilevelBomInstruction("EDI Horizontal Bar Dim " & iBarCount.ToString, "0")

            child1.Instructions.Add(child1inst)

        Next

        For COL As Integer = 0 To vValue.Count - 1

            ' Vertical dimensions use their own counter, iBarCount2, so both series start at 1 and
            ' are padded separately to 20.
            child1inst = New MultilevelBomInstruction("EDI Vertical Bar Dim " & iBarCount2.ToString, vValue(COL).ToString)
            child1.Instructions.Add(child1inst)
            iBarCount2 = iBarCount2 + 1
        Next


        'add additional Vertical bar dimensions if required
        For iBarCount2 = iBarCount2 To iMaxBar
            child1inst = New MultilevelBomInstruction("EDI Vertical Bar Dim " & iBarCount2.ToString, "0")
            child1.Instructions.Add(child1inst)
        Next

        '****begin part price****

        'Declare the price Variables
        Dim fPrice As Single
        ' One count per lettered lite type plus the two diamond types. Each count starts at 0 and
        ' is read from the matching question on the lite.
        Dim fNumberColonialLites As Single, fNumberALites As Single, fNumberBLites As Single, fNumberCLites As Single, fNumberDLites As Single, fNumberELites As Single, fNumberFLites As Single
        Dim fNumberDPolygonLites As Single, fNumberDRadiusLites As Single
        fPrice = 0 : fNumberColonialLites = 0
        fNumberALites = 0 : fNumberBLites = 0 : fNumberCLites = 0
        fNumberDLites = 0 : fNumberELites = 0 : fNumberFLites = 0
        fNumberDPolygonLites = 0 : fNumberDRadiusLites = 0


        If oGlass IsNot Nothing Then
            Dim ANumQuestion As Question = oGlass.Questions("Number of A Lites")
            Dim BNumQuestion As Question = oGlass.Questions("Number of B Lites")
            Dim CNumQuestion As Question = oGlass.Questions("Number of C Lites")
            Dim DNumQuestion As Question = oGlass.Questions("Number of D Lites")
            Dim ENumQuestion As Question = oGlass.Questions("Number of E Lites")
            Dim FNumQuestion As Question = oGlass.Questions("Number of F Lites")
            Dim fNumberDPoligonLiteQuestion As Question = oGlass.Questions("Number of Diamond Polygon Lites")
            Dim fNumberDRadiusLiteQuestion As Question = oGlass.Questions("Number of Diamond Radius Lites")
            If ANumQuestion IsNot Nothing Then
                ' A count is taken only when its question exists and its value is zero or more. A
                ' negative value or a missing question leaves that count at 0, so it drops out of
                ' every price term.
                If ANumQuestion.CurrentFloatValue >= 0 Then
                    fNumberALites = ANumQuestion.CurrentFloatValue
                End If
            End If
            If BNumQuestion IsNot Nothing Then
                If BNumQuestion.CurrentFloatValue >= 0 Then
                    fNumberBLites = BNumQuestion.CurrentFloatValue
                End If

            End If
            If CNumQuestion IsNot Nothing Then
                If CNumQuestion.CurrentFloatValue >= 0 Then
                    fNumberCLites = CNumQuestion.CurrentFloatValue
                End If
            End If
            If DNumQuestion IsNot Nothing Then
                If DNumQuestion.CurrentFloatValue >= 0 Then
                    fNumberDLites = DNumQuestion.CurrentFloatValue
                End If
            End If
            If ENumQuestion IsNot Nothing Then
                If ENumQuestion.CurrentFloatValue >= 0 Then
                    fNumberELites = ENumQuestion.CurrentFloatValue
                End If
            End If
            If FNumQuestion IsNot Nothing Then
                If FNumQuestion.CurrentFloatValue >= 0 Then
                    fNumberFLites = FNumQuestion.CurrentFloatValue
                End If
            End If
            If fNumberDPoligonLiteQuestion IsNot Nothing Then
                If fNumberDPoligonLiteQuestion.CurrentFloatValue >= 0 Then
                    fNumberDPolygonLites = fNumberDPoligonLiteQuestion.CurrentFloatValue
                End If
            End If
            If fNumberDRadiusLiteQuestion IsNot Nothing Then
                If fNumberDRadiusLiteQuestion.CurrentFloatValue >= 0 Then
                    fNumberDRadiusLites = fNumberDRadiusLiteQuestion.CurrentFloatValue
                End If
            End If
        End If

        'sum the total number of lites and colonial lites
        fNumberColonialLites = fNumberALites + fNumberBLites + fNumberCLites + fNumberDLites + fNumberELites + fNumberFLites + fNumberDPolygonLites + fNumberDRadiusLites

        ' Despite its name, fNumberColonialLites is the sum of all eight counts, whatever the
        ' pattern; for example, 4 A lites and 2 B lites give 6. The pricing branch follows the
        ' final GrilleType, so PER DWG, empty, Special, Sunburst and the other unmatched names all
        ' use the last Else branch.
        If GrilleType = "Colonial" Then

            If oGlass.GlassShape = WindowTypes.Rectangle Then
                ' A Colonial grille pays one per-lite rate, chosen by glass shape and bar size,
                ' times the total lite count. CDbl converts the looked-up value, so 6 lites at a
                ' rate of 3.5 add 21.
                fPrice += fNumberColonialLites * CDbl(CommonConstants.PK_LookupAttribute(oWindow, "443", "COLONIAL-RECTANGLE", sBarSize, "-"))
            Else
                fPrice += fNumberColonialLites * CDbl(CommonConstants.PK_LookupAttribute(oWindow, "443", "COLONIAL-SHAPE", sBarSize, "-"))
            End If

        ElseIf GrilleType.Contains("Marginal") Then

            ' Every name containing "Marginal" lands here, including Double Marginal and the
            ' positional names. Non-rectangular glass adds nothing in this branch, and the same
            ' holds for the Ladder branch below.
            If oGlass.GlassShape = WindowTypes.Rectangle Then
                fPrice += fNumberColonialLites * CDbl(CommonConstants.PK_LookupAttribute(oWindow, "443", "PRAIRIE-RECTANGLE", sBarSize, "-"))
            End If

        ElseIf GrilleType.Contains("Ladder") Then

            If oGlass.GlassShape = WindowTypes.Rectangle Then
                fPrice += fNumberColonialLites * CDbl(CommonConstants.PK_LookupAttribute(oWindow, "443", "CRAFTSMAN-RECTANGLE", sBarSize, "-"))
            End If

        ElseIf GrilleType = "Diamond" Then

            fPrice += fNumberColonialLites * CDbl(CommonConstants.PK_LookupAttribute(oWindow, "443", "DIAMOND-ANY", sBarSize, "-"))

        ElseIf GrilleType = "Starburst" Then

            ' A Starburst prices the A lites at the lower-colonial rate and the remaining lites at
            ' the radius rate. With 2 A lites out of 8, that is 6 radius lites plus 2
            ' lower-colonial lites.
            fPrice += (fNumberColonialLites - fNumberALites) * CDbl(CommonConstants.PK_LookupAttribute(oWindow, "443", "RADIUS-ANY", sBarSize, "-"))
            fPrice += fNumberALites * CDbl(CommonConstants.PK_LookupAttribute(oWindow, "443", "LOWER-COLONIAL-ANY", sBarSize, "-"))

        Else

            ' The fallback prices A lites as lower colonial, B, C and F lites as radius, and D and
            ' E lites at the gothic/spider rate. The two diamond counts are not priced in this
            ' branch.
            fPrice += fNumberALites * CDbl(CommonConstants.PK_LookupAttribute(oWindow, "443", "LOWER-COLONIAL-ANY", sBarSize, "-"))
            fPrice += (fNumberBLites + fNumberCLites + fNumberFLites) * CDbl(CommonConstants.PK_LookupAttribute(oWindow, "443", "RADIUS-ANY", sBarSize, "-"))
            fPrice += (fNumberDLites + fNumberELites) * CDbl(CommonConstants.PK_LookupAttribute(oWindow, "443", "GOTHIC-SPIDER-ANY", sBarSize, "-"))

        End If

        'Price addition for surround
        If Not oGlass.GlassShape = WindowTypes.Rectangle Then
            ' A surround charge is added only for non-rectangular glass. Geometric shapes add one
            ' flat amount, and circles, ellipses and ovals add a rate times the grille width.
            ' Every other shape adds the radius rate times the width; for example, 28.9375 × 2 =
            ' 57.875.
            Select Case oGlass.GlassShape
                Case WindowTypes.RightTriangle, WindowTypes.LeftTriangle, WindowTypes.IsoscelesTriangle, WindowTypes.Triangle, WindowTypes.Parallelagram, WindowTypes.MirroredParallelagram,
                    WindowTypes.Trapezoid, WindowTypes.ATrapezoid, WindowTypes.BTrapezoid, WindowTypes.MirroredTrapezoid, WindowTypes.MirroredATrapezoid, WindowTypes.MirroredBTrapezoid,
                    WindowTypes.Pentagon, WindowTypes.Hexagon, WindowTypes.Octagon, WindowTypes.Diamond
                    fPrice += CommonConstants.PK_LookupAttribute(oWindow, "443", "SURROUND-GEOMETRIC", "-", "-")
                Case WindowTypes.Circle, WindowTypes.Ellipse, WindowTypes.Oval
                    fPrice += (fGrilleWidth) * CommonConstants.PK_LookupAttribute(oWindow, "443", "SURROUND-CIRCLE-OVAL", "-", "-")
                Case Else
                    fPrice += (fGrilleWidth) * CommonConstants.PK_LookupAttribute(oWindow, "443", "SURROUND-RADIUS", "-", "-")
            End Select
        End If

        'wood price modifiers
        If Not sSpeciesPD = "Pine" Then
            ' The species multiplier scales everything added so far, including the surround
            ' charge. Pine, after mapping, skips it and keeps the base price.
            fPrice *= CommonConstants.PK_LookupAttribute(oWindow, "443", "SPECIES-MULTIPLIER", sSpeciesPD, "-")
        End If

        ' The primed charges are added after the multiplier, so species does not scale them. A
        ' lites pay the rectangle rate and all other lites pay the shape rate.
        If sColorFinishPD = "Primed Latex" Then
            fPrice += fNumberALites * CommonConstants.PK_LookupAttribute(oWindow, "443", "PRIMED-RECTANGLE", "-", "-")
            fPrice += (fNumberColonialLites - fNumberALites) * CommonConstants.PK_LookupAttribute(oWindow, "443", "PRIMED-SHAPE", "-", "-")
        End If

        ' The price is rounded up to the next cent, so 41.231 becomes 41.24. The same rounded
        ' figure is then written as the EDI Price, the Price and the Cost.
        fPrice = GeneralMath.Round(fPrice, 0.01, GeneralMath.RoundDirection.Up)

        ' FormatNumber with 2 decimals sends the price as text with two decimal places.
        child1inst = New MultilevelBomInstruction("EDI Price", FormatNumber(fPrice, 2))
        child1.Instructions.Add(child1inst)


        child1inst = New MultilevelBomInstruction("Price", FormatNumber(fPrice, 2))
        child1.Instructions.Add(child1inst)

        child1inst = New MultilevelBomInstruction("Cost", FormatNumber(fPrice, 2))
        child1.Instructions.Add(child1inst)

        Dim fEstLT As Single

        ' The color/finish, finish and color descriptions are read fresh for the interior
        ' removable wood. The Color value, held in GrilleSpeciesPD, is what goes out as "Grille
        ' Color".
        Dim GrilleColorPD As Object = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Wood Removable", "Interior", True).ColorFinish
        Dim GrilleFinishPD As Object = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Wood Removable", "Interior", True).Finish
        Dim GrilleSpeciesPD As Object = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Wood Removable", "Interior", True).Color
        child1inst = New MultilevelBomInstruction("Grille Color/Finish", GrilleColorPD)
        child1.Instructions.Add(child1inst)


        child1inst = New MultilevelBomInstruction("Grille Finish", GrilleFinishPD)
        child1.Instructions.Add(child1inst)

        child1inst = New MultilevelBomInstruction("Grille Color", GrilleSpeciesPD)
        child1.Instructions.Add(child1inst)


        'Add description attribute
        Dim sPDescription As String = GrilleType & " Grille, " & sSpeciesPD &
                ", Width/Height: " & sGrilleWidth & " x " & sGrilleHeight &
                ", " & sBarSize & " " & sBarProfile & " Bar"
        ' The description uses the final GrilleType, the mapped species and the 1/64 fraction
        ' strings. The W×H part appears only when both counts are non-zero; for example, 3 wide
        ' and 2 high adds ", 3W2H", while PER DWG grilles with 0 lites leave it out.
        If Not fLitesWide = 0 And Not fLitesHigh = 0 Then
            sPDescription &= ", " & fLitesWide & "W" & fLitesHigh & "H"
        End If

        ' The OSM fractions come last, so the description always ends with the overall size
        ' including the fBar1Dim allowance.
        sPDescription &= ", Overall OSM: " & sOSMWidth & " x " & sOSMHeight
        child1inst = New MultilevelBomInstruction("PurchaseDescription", sPDescription)
        child1.Instructions.Add(child1inst)


        'Add Leadtime
        fEstLT = 6
        ' GrilleFinishPD is an Object compared with text, which Option Strict Off allows. The lead
        ' time is 14 for finished non-Pine, 11 for finished Pine and 12 for unfinished non-Pine.
        ' Unfinished Pine keeps the starting value of 6.
        If GrilleFinishPD <> "Unfinished" Then
            If Not sSpeciesPD = "Pine" Then
                fEstLT = 14
            Else
                fEstLT = 11
            End If
        Else
            If Not sSpeciesPD = "Pine" Then
                fEstLT = 12
            End If
        End If
        child1inst = New MultilevelBomInstruction("Purchased Leadtime", fEstLT)
        child1.Instructions.Add(child1inst)

        ' Both symmetry instructions carry fixed text, so the receiving side always sees these
        ' keys, with the same value every time.
        child1inst = New MultilevelBomInstruction("EDI Grille Symmetry Width", "TBD - Future Functionality")
        child1.Instructions.Add(child1inst)

        child1inst = New MultilevelBomInstruction("EDI Grille Symmetry Height", "TBD - Future Functionality")
        child1.Instructions.Add(child1inst)

    End Sub

#End Region 'CSGrids Procedures


End Class
