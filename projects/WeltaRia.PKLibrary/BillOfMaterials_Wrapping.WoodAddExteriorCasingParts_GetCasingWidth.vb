' Works out the exterior casing width, as a Single, that a window's wood wrapping bill of
' materials uses for one casing part. The method first reads three answers from the wrapping's
' "Casing-Jambs-Trim" questions. It then branches on the window's series name. The Heritage and
' Ultra/VistaLuxe branches look up a width from the casing profile code, let certain answers
' replace it, and then add or substitute back band values. Any other series gets a width only from
' a special flat width answer or a custom casing answer, and otherwise gets 0.
Option Strict Off
Option Explicit On

Imports System
Imports System.Math
Imports WeltaRia

Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.Interfaces
Imports ZALDETIA.Interfaces.ClassInterfaces
Imports TormeVex


Partial Public Class BillOfMaterials_Wrapping : Inherits VSAPKLibrary


#Region "Private Functions - Wood Wrapping"

    ''' <summary>
    ''' strOption set to "Secondary" changes the width for a few profiles, strWhichCasingPart
    ''' chooses between the two pieces of the "2114+2115" profile, and strOrientation chooses which
    ''' per-side flat width answer applies. oWindow supplies the series name, product configuration,
    ''' windowset and wrapping that every lookup reads.
    ''' </summary>
    Private Function WoodAddExteriorCasingParts_GetCasingWidth(ByVal strCasingProfile As String, _
                                                                ByVal strBackBandProfile As String, _
                                                                ByVal strOption As String, _
                                                                ByVal strWhichCasingPart As String, _
                                                                ByVal strOrientation As String, _
                                                                ByRef oWindow As WeltaRia.AWindow) As Single

        ' Starts at zero and is returned unchanged when nothing sets it, for example an unlisted
        ' series whose casing width type is neither special width nor custom.
        Dim fltCasingWidth As Single = 0
        Dim strCasingWidthTypeAnswer As String
        Dim strBackBandTypeAnswer As String
        Dim strCasingWidthAnswer As String
        ' Exact string matches on this value choose one of three branches below, so any other
        ' spelling falls through to the generic branch.
        Dim strSeriesName As String = oWindow.SeriesName
        Dim oWrapping As VSAWrapping = oWindow.ParentWrapping
        Dim strQ_CasingTabName As String = "Casing-Jambs-Trim"
        Dim strG_Casing As String = "Exterior Casing/Accessories"
        Dim bLookinMainQonlyWoodCasing As Boolean = True


        ' Casing width type answer from the "Exterior Casing/Accessories" group, compared later
        ' against fixed strings such as "Custom Casing" and "Special Width Flat Casing".
        strCasingWidthTypeAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, strQ_CasingTabName, strG_Casing, bLookinMainQonlyWoodCasing)

        ' The same locals are reset and passed again for each lookup; only the group name differs
        ' across the three calls, and the main-question flag stays True.
        oWrapping = oWindow.ParentWrapping
        strQ_CasingTabName = "Casing-Jambs-Trim"
        strG_Casing = "Back Band"
        bLookinMainQonlyWoodCasing = True

        ' Back band type answer; the branches below test it only for "Custom Back Band".
        strBackBandTypeAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, strQ_CasingTabName, strG_Casing, bLookinMainQonlyWoodCasing)

        oWrapping = oWindow.ParentWrapping
        strQ_CasingTabName = "Casing-Jambs-Trim"
        strG_Casing = "Flat Casing Width"
        bLookinMainQonlyWoodCasing = True

        ' Flat width kept as text; it is converted with Frac2Num only when the width type is
        ' "Special Width Flat Casing".
        strCasingWidthAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWrapping, strQ_CasingTabName, strG_Casing, bLookinMainQonlyWoodCasing)

        ' Heritage path in three stages: a profile table gives a base width, the casing width type
        ' answer may replace it, and the back band stage then adds an offset or substitutes the
        ' band's thickness.
        If strSeriesName = "Heritage Series" Then
            '' New logic for Heritage Series
            '1 1/2" Lincoln		2801
            '1 3/4" Jefferson		2803
            '1 3/4" Jefferson		2802
            '1 3/4" Casing      	2114
            '1 3/4" Casing      	2027
            '2" Casing          	2115
            '2" Casing on two parts 2114 + 2115
            '2 1/8" Jackson      	2008
            '2 5/16" Adams       	2010
            '2 1/2" Franklin     	2012
            '2 11/16" Madison    	2836
            '3 3/8" Hamilton     	2824
            '3 1/2" Lewis   		2025
            '3 1/2" Monroe   		2825
            '4" Washington   		2826
            '4 1/4" Grant    		2831
            '4 5/8" Grant    		2832
            '5 1/2" Lincoln  		2821
            Select Case strCasingProfile
                ' With no casing profile the width stays 0 unless this is the secondary casing,
                ' which starts at 1.9375 and may be widened for bay configurations.
                Case ""
                    fltCasingWidth = 0
                    If strOption = "Secondary" Then
                        fltCasingWidth = 1.9375
                        ' Only walk-out and comfort nook bays reach the windowset geometry checks;
                        ' every other configuration keeps 1.9375.
                        If oWindow.ProductConfiguration = WeltaRia.ProductConfigurations.BayWalkOut Or oWindow.ProductConfiguration = WeltaRia.ProductConfigurations.BayComfortNook Then
                            Dim fltNumberOfSides As Single = CSSharedFunctions.BB_ReturnNumberOfSides(oWindow.ParentWindowset)
                            ' Under Option Strict Off the Single side count converts implicitly to
                            ' Integer, which rounds to the nearest whole number before the count
                            ' comparisons.
                            Dim iNumberOfSides As Integer = fltNumberOfSides
                            Dim fltAngleOfDeflection As Single = CommonConstants.BB_GetAngleofDeflection(oWindow.ParentWindowset, False)
                            Dim bWalkOut As Boolean = CSSharedFunctions.BB_ReturnIsWalkOut(oWindow.ParentWindowset)
                            ' Both tests must pass: the windowset is not reported as a walk-out,
                            ' and the deflection angle is anything but 90. Otherwise 1.9375
                            ' stands.
                            If bWalkOut = False And fltAngleOfDeflection <> 90 Then
                                ' Example: a BayWalkOut configuration with a 4-sided windowset
                                ' gives 2.125, and one with 6 sides gives 2.304.
                                If oWindow.ProductConfiguration = WeltaRia.ProductConfigurations.BayWalkOut And (iNumberOfSides = 3 Or iNumberOfSides = 4) Then ''Walk-Out 30 ,35,40,45
                                    fltCasingWidth = 2.125
                                ElseIf oWindow.ProductConfiguration = WeltaRia.ProductConfigurations.BayWalkOut And (iNumberOfSides = 5 Or iNumberOfSides = 6) Then '' Walk-Out 50,55,60
                                    fltCasingWidth = 2.304
                                ElseIf oWindow.ProductConfiguration = WeltaRia.ProductConfigurations.BayWalkOut And iNumberOfSides = 7 Or oWindow.ProductConfiguration = WeltaRia.ProductConfigurations.BayComfortNook Then '' Walk-Out 65,70,75,80,85 ; Bay Angle
                                    fltCasingWidth = 2.507
                                End If
                            End If
                        End If
                    End If
                ' Three profile codes share one width, so adding a code to this list gives it
                ' 1.9375 without a separate case.
                Case "2802", "2803", "2027"
                    ''1 3/4" Jefferson		2802		2803
                    ''1 3/4" Casing		2027
                    fltCasingWidth = 1.9375
                Case "2114"
                    ''1 3/4" Casing 2114
                    fltCasingWidth = 1.9375
                Case "2115"
                    ''2" Casing 2115		
                    fltCasingWidth = 2
                ' Combined two-piece profile: the caller asks for each piece separately through
                ' strWhichCasingPart.
                Case "2114+2115"
                    ''Use both 2114 and 2115
                    fltCasingWidth = 2
                    ' "PartA" gives the 2114 width and "PartB" gives the 2115 width. Any other
                    ' value keeps the default of 2.
                    If strWhichCasingPart = "PartA" Then fltCasingWidth = 1.9375
                    If strWhichCasingPart = "PartB" Then fltCasingWidth = 2

                Case "2008"
                    ''2 1/8" Jackson      	2008
                    fltCasingWidth = 2.125
                Case "2010"
                    ''2 5/16" Adams       	2010
                    fltCasingWidth = 2.304
                Case "2012"
                    ''2 1/2" Franklin     	2012
                    fltCasingWidth = 2.507
                Case "2836"
                    ''2 11/16" Madison    	2836
                    fltCasingWidth = 2.6875

                Case "2824"
                    ''3 3/8" Hamilton     	2824
                    fltCasingWidth = 3.375

                ' "2029" also maps to 3.5 here.
                Case "2825", "2029"
                    ''3 1/2" Monroe   		2825
                    fltCasingWidth = 3.5

                Case "2826"
                    ''4" Washington   		2826
                    fltCasingWidth = 4

                ' Both codes return 4.25, so "2832" gets the same width as "2831".
                Case "2831", "2832"
                    ''4 1/4" Grant   			2831
                    ''4 5/8" Grant    			2832
                    fltCasingWidth = 4.25

                Case "2821"
                    ''5 1/2" Lincoln  			2821
                    fltCasingWidth = 5.5
            End Select

            ' The answer overrides run only when a profile code was given. A non-empty code
            ' missing from the table starts at 0 and can still get a width here.
            If strCasingProfile <> "" Then

                ' A special width replaces the table width with the converted text answer, and an
                ' empty answer leaves the table width in place.
                If strCasingWidthTypeAnswer = "Special Width Flat Casing" Then
                    ''Flat 4" or 5 1/2" Special Width


                    If strCasingWidthAnswer <> "" Then
                        fltCasingWidth = CommonConstants.Frac2Num(strCasingWidthAnswer)
                    End If

                ElseIf strCasingWidthTypeAnswer = "Specify Flat Casing Width per Side" Then
                    '' Specify Flat Casing Width per Side


                    Dim oQuestionGroup_BackBand As WeltaRia.QuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                    ' Per-side mode reads the general "Flat Casing Width" question first. It then
                    ' lets the question for the given orientation replace that value, so the
                    ' side-specific answer wins whenever it qualifies.
                    If Not oQuestionGroup_BackBand Is Nothing Then

                        Dim oFlatCasingWidthQ As WeltaRia.Question = Nothing
                        oFlatCasingWidthQ = oQuestionGroup_BackBand.Questions("Flat Casing Width")
                        If Not oFlatCasingWidthQ Is Nothing Then
                            If oFlatCasingWidthQ.Visible = True AndAlso Not oFlatCasingWidthQ.CurrentAnswer Is Nothing Then
                                ' An answer counts only when the question and its answer are both
                                ' visible and the value is above zero. A hidden or zero answer
                                ' keeps whatever width was set before.
                                If oFlatCasingWidthQ.CurrentAnswer.Visible = True AndAlso oFlatCasingWidthQ.CurrentAnswer.FloatValue > 0 Then
                                    fltCasingWidth = oFlatCasingWidthQ.CurrentAnswer.FloatValue
                                End If
                            End If
                        End If

                        ' Example: general width 4 and sill width 5.5. Orientation "Sill" returns
                        ' 5.5, while "Head" with no usable head answer returns 4. Orientation
                        ' strings outside these four keep the general width.
                        Select Case strOrientation
                            Case "Sill"
                                oFlatCasingWidthQ = oQuestionGroup_BackBand.Questions("Flat Casing Width for Sill")
                                If Not oFlatCasingWidthQ Is Nothing Then
                                    If oFlatCasingWidthQ.Visible = True AndAlso Not oFlatCasingWidthQ.CurrentAnswer Is Nothing Then
                                        If oFlatCasingWidthQ.CurrentAnswer.Visible = True AndAlso oFlatCasingWidthQ.CurrentAnswer.FloatValue > 0 Then
                                            fltCasingWidth = oFlatCasingWidthQ.CurrentAnswer.FloatValue
                                        End If
                                    End If
                                End If

                            Case "LeftSide"
                                oFlatCasingWidthQ = oQuestionGroup_BackBand.Questions("Flat Casing Width for Left Side")
                                If Not oFlatCasingWidthQ Is Nothing Then
                                    If oFlatCasingWidthQ.Visible = True AndAlso Not oFlatCasingWidthQ.CurrentAnswer Is Nothing Then
                                        If oFlatCasingWidthQ.CurrentAnswer.Visible = True AndAlso oFlatCasingWidthQ.CurrentAnswer.FloatValue > 0 Then
                                            fltCasingWidth = oFlatCasingWidthQ.CurrentAnswer.FloatValue
                                        End If
                                    End If
                                End If

                            Case "Head"
                                oFlatCasingWidthQ = oQuestionGroup_BackBand.Questions("Flat Casing Width for Head")
                                If Not oFlatCasingWidthQ Is Nothing Then
                                    If oFlatCasingWidthQ.Visible = True AndAlso Not oFlatCasingWidthQ.CurrentAnswer Is Nothing Then
                                        If oFlatCasingWidthQ.CurrentAnswer.Visible = True AndAlso oFlatCasingWidthQ.CurrentAnswer.FloatValue > 0 Then
                                            fltCasingWidth = oFlatCasingWidthQ.CurrentAnswer.FloatValue
                                        End If
                                    End If
                                End If

                            Case "RightSide"
                                oFlatCasingWidthQ = oQuestionGroup_BackBand.Questions("Flat Casing Width for Right Side")
                                If Not oFlatCasingWidthQ Is Nothing Then
                                    If oFlatCasingWidthQ.Visible = True AndAlso Not oFlatCasingWidthQ.CurrentAnswer Is Nothing Then
                                        If oFlatCasingWidthQ.CurrentAnswer.Visible = True AndAlso oFlatCasingWidthQ.CurrentAnswer.FloatValue > 0 Then
                                            fltCasingWidth = oFlatCasingWidthQ.CurrentAnswer.FloatValue
                                        End If
                                    End If
                                End If


                        End Select

                    End If

                ElseIf strCasingWidthTypeAnswer = "4"" Flat Casing" Then
                    ' The fixed flat casing choices ignore the table width and any typed width.
                    fltCasingWidth = 4
                ElseIf strCasingWidthTypeAnswer = "5 1/2"" Flat Casing" Then
                    fltCasingWidth = 5.5
                ElseIf strCasingWidthTypeAnswer = "Custom Casing" Then
                    ''Custom Casing



                    Dim oQuestionGroup_ExteriorCasing As WeltaRia.QuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                    ' Custom casing needs a visible, non-empty profile number before the custom
                    ' width question is consulted at all.
                    If Not IsNothing(oQuestionGroup_ExteriorCasing) Then

                        Dim oCustomExteriorCasingProfileQ As WeltaRia.Question
                        oCustomExteriorCasingProfileQ = oQuestionGroup_ExteriorCasing.Questions("Custom Exterior Casing Profile#")


                        If Not IsNothing(oCustomExteriorCasingProfileQ) Then
                            If oCustomExteriorCasingProfileQ.Visible = True AndAlso oCustomExteriorCasingProfileQ.CurrentStringValue.Length > 0 Then
                                Dim oCustomExteriorCasingProfileWidthQ As WeltaRia.Question = oQuestionGroup_ExteriorCasing.Questions("Custom Exterior Casing Profile Width")

                                If Not oCustomExteriorCasingProfileWidthQ Is Nothing Then
                                    ' Together the two tests accept only a positive width. Zero or
                                    ' a negative value keeps the table width.
                                    If oCustomExteriorCasingProfileWidthQ.CurrentFloatValue <> 0 Then
                                        If oCustomExteriorCasingProfileWidthQ.CurrentFloatValue > 0 Then
                                            fltCasingWidth = oCustomExteriorCasingProfileWidthQ.CurrentFloatValue
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If
            End If

            '' Figure the back band
            Dim BandO_ThicknessEx As Single = 0
            ' Holds the vertical offset added to the casing width. Together with the band
            ' thickness it stays 0 unless a known or custom back band sets them.
            Dim fltCasingHeight As Single = 0
            Select Case strBackBandProfile
                ' Catalog back band: 1.5 is the thickness used when there is no casing, and 0.75
                ' is the offset added on top of an existing casing width.
                Case "2828"
                    '' 3/4" x 1 1/2" Back Band 2828
                    BandO_ThicknessEx = 1.5
                    fltCasingHeight = 0.75
            End Select


            ' With no back band profile the casing width passes through untouched. With any
            ' profile, even one missing from the table, the combination step below still runs.
            If strBackBandProfile <> "" Then
                ''Back band logic only applies to window or door
                If strBackBandTypeAnswer = "Custom Back Band" Then

                    ' Custom back band answers override the catalog thickness and offset. Each
                    ' value is taken only if its own question gives one.
                    Dim oQuestionGroup_BackBand As WeltaRia.QuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                    If Not oQuestionGroup_BackBand Is Nothing Then

                        Dim oCustomBackBandProfileQ As WeltaRia.Question

                        oCustomBackBandProfileQ = oQuestionGroup_BackBand.Questions("Custom Back Band Profile#")
                        If Not IsNothing(oCustomBackBandProfileQ) Then
                            If oCustomBackBandProfileQ.Visible = True AndAlso oCustomBackBandProfileQ.CurrentStringValue.Length > 0 Then

                                ''Custom Back Band

                                Dim oCustomBackBandProfileWidthQ As WeltaRia.Question = oQuestionGroup_BackBand.Questions("Custom Back Band Profile Width")
                                If Not oCustomBackBandProfileWidthQ Is Nothing Then
                                    ' The non-zero and non-negative tests together admit only
                                    ' positive values. A custom band that supplies only a width
                                    ' keeps the catalog offset, or 0 for an unknown profile code.
                                    If oCustomBackBandProfileWidthQ.CurrentFloatValue <> 0 Then
                                        If oCustomBackBandProfileWidthQ.CurrentFloatValue >= 0 Then
                                            BandO_ThicknessEx = oCustomBackBandProfileWidthQ.CurrentFloatValue
                                        End If
                                    End If
                                End If

                                ' The up/down offset answer becomes the height added to the casing
                                ' width in the final step.
                                Dim oCustomBackBandProfileUDOffsetQ As WeltaRia.Question = oQuestionGroup_BackBand.Questions("Custom Back Band Profile UD Offset from Casing")
                                If Not oCustomBackBandProfileUDOffsetQ Is Nothing Then
                                    If oCustomBackBandProfileUDOffsetQ.CurrentFloatValue <> 0 Then
                                        If oCustomBackBandProfileUDOffsetQ.CurrentFloatValue >= 0 Then
                                            fltCasingHeight = oCustomBackBandProfileUDOffsetQ.CurrentFloatValue
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' With no casing profile the band alone sets the width. For example, a secondary
                ' empty profile at 1.9375 with back band "2828" returns 1.5, so the secondary
                ' width survives only when no back band profile is given.
                If strCasingProfile = "" Then
                    fltCasingWidth = BandO_ThicknessEx
                Else
                    ' Example: casing "2012" (2.507) with back band "2828" (offset 0.75) returns
                    ' 3.257.
                    fltCasingWidth = fltCasingWidth + fltCasingHeight
                End If

            End If

        ElseIf strSeriesName = "Ultra Series" Or strSeriesName = "VistaLuxe Collection" Then
            ''''' Use this logic for ultra series
            Select Case strCasingProfile
                ''7/16" Jamb Ext-Int Frame Rabbet- Typ use for door and window j-channel
                ''7/16" Jamb Ext-Int Frame Rabbet-Haven- Typ use for door and window j-channel
                ''7/16" Jamb Ext-Int Frame Rabbet-Signature- Typ use for door and window j-channel
                Case "B842", "B842H", "B842S"
                    ' Ultra and VistaLuxe use their own profile code table. Unlisted or empty
                    ' codes leave the width at 0, and unlike Heritage there is no special-width,
                    ' fixed flat or per-side handling.
                    fltCasingWidth = 0.75
                Case "BU940", "BU941"    '1/4" x 1-1/4" Blind Window Casing
                    fltCasingWidth = 0.258
                Case "B802"	'1 5/16" x 5/8" Casing
                    fltCasingWidth = 1.315
                Case "BU864"	'1 1/2" x 1 1/2" Prehung Sill
                    fltCasingWidth = 1.5
                Case "BU900"	'1 5/8" Bed Stool
                    fltCasingWidth = 1.635
                Case "BU866"	'1 13/16" x 1 1/4" Window Trim
                    fltCasingWidth = 1.8125
                Case "B820", "B860", "BU865", "BU919", "BU924", "BU929", "BU942"	'1 15/16" WW Casing Window Wedge
                    fltCasingWidth = 1.9375
                Case "BU374", "BU375"
                    '***** Lincoln Profile 1-3/4" *****
                    fltCasingWidth = 2
                Case "B8329"	'15/16" x 2 3/16" Rail Filler
                    fltCasingWidth = 2.1875
                    ' The secondary piece of this profile uses 1 instead of 2.1875.
                    If strOption = "Secondary" Then fltCasingWidth = 1
                Case "B822", "BU921"	'2 7/8" x 1 1/4" Bedmold
                    fltCasingWidth = 2.894
                Case "BU944"	'3" x 1 1/4" Bed Stool
                    fltCasingWidth = 3
                Case "BU917"	'3 3/8" x 1/2" Casing
                    fltCasingWidth = 3.379
                Case "B821", "BU920"	'3 3/8" x 1 1/4" Bedmold
                    fltCasingWidth = 3.3875
                Case "B843", "BU922"
                    fltCasingWidth = 3.644
                Case "BU825"	'4 3/8" x 7/16" Rail Filler
                    '***** Cape Cod Profile 3 1/2" *****
                    fltCasingWidth = 0.192
                Case "BU911", "BU916"
                    '***** Heirlooom Profile 4" *****

                    '***** English Profile 4" *****
                    fltCasingWidth = 1.140625
                Case "BU910"
                    '***** English Profile 4" *****
                    fltCasingWidth = 1.140625
                    ' The secondary piece uses 0.171875 instead of 1.140625.
                    If strOption = "Secondary" Then fltCasingWidth = 0.171875
            End Select

            ' In this series "Custom Casing" is the only casing width type that can replace the
            ' table width, using the same visible profile number and positive width rules as
            ' Heritage.
            If strCasingProfile <> "" Then
                If strCasingWidthTypeAnswer = "Custom Casing" Then
                    ''Custom Casing
                    Dim oQuestionGroup_ExteriorCasing As WeltaRia.QuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                    If Not IsNothing(oQuestionGroup_ExteriorCasing) Then

                        Dim oCustomExteriorCasingProfileQ As WeltaRia.Question
                        oCustomExteriorCasingProfileQ = oQuestionGroup_ExteriorCasing.Questions("Custom Exterior Casing Profile#")


                        If Not IsNothing(oCustomExteriorCasingProfileQ) Then
                            ' Custom profile number must be visible and non-empty, or the custom
                            ' width question is skipped.
                            If oCustomExteriorCasingProfileQ.Visible = True AndAlso oCustomExteriorCasingProfileQ.CurrentStringValue.Length > 0 Then
                                Dim oCustomExteriorCasingProfileWidthQ As WeltaRia.Question = oQuestionGroup_ExteriorCasing.Questions("Custom Exterior Casing Profile Width")

                                If Not oCustomExteriorCasingProfileWidthQ Is Nothing Then
                                    ' Only a positive custom width replaces the table value.
                                    If oCustomExteriorCasingProfileWidthQ.CurrentFloatValue <> 0 Then
                                        If oCustomExteriorCasingProfileWidthQ.CurrentFloatValue > 0 Then
                                            fltCasingWidth = oCustomExteriorCasingProfileWidthQ.CurrentFloatValue
                                        End If
                                    End If
                                End If
                            End If
                        End If

                    End If
                End If
            End If

            '' Figure the back band
            Dim BandO_ThicknessEx As Single = 0
            Dim fltCasingHeight As Single = 0
            Select Case strBackBandProfile
                ' Both back band codes use the same catalog values as Heritage "2828": thickness
                ' 1.5 and offset 0.75.
                Case "B823", "BU905"	'3/4" x 1 1/2" Back Band 2828
                    BandO_ThicknessEx = 1.5
                    fltCasingHeight = 0.75
            End Select


            ' Same back band rules as the Heritage branch: a profile triggers the combination
            ' step, and custom answers may replace each catalog value.
            If strBackBandProfile <> "" Then
                ''Back band logic only applies to window or door
                If strBackBandTypeAnswer = "Custom Back Band" Then
                    Dim oQuestionGroup_BackBand As WeltaRia.QuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                    If Not IsNothing(oQuestionGroup_BackBand) Then
                        Dim oCustomBackBandProfileQ As WeltaRia.Question

                        oCustomBackBandProfileQ = oQuestionGroup_BackBand.Questions("Custom Back Band Profile#")
                        If Not IsNothing(oCustomBackBandProfileQ) Then
                            If oCustomBackBandProfileQ.Visible = True AndAlso oCustomBackBandProfileQ.CurrentStringValue.Length > 0 Then

                                ''Custom Back Band

                                Dim oCustomBackBandProfileWidthQ As WeltaRia.Question = oQuestionGroup_BackBand.Questions("Custom Back Band Profile Width")
                                If Not oCustomBackBandProfileWidthQ Is Nothing Then
                                    ' Only a positive custom width replaces the catalog thickness.
                                    If oCustomBackBandProfileWidthQ.CurrentFloatValue <> 0 Then
                                        If oCustomBackBandProfileWidthQ.CurrentFloatValue >= 0 Then
                                            BandO_ThicknessEx = oCustomBackBandProfileWidthQ.CurrentFloatValue
                                        End If
                                    End If
                                End If

                                Dim oCustomBackBandProfileUDOffsetQ As WeltaRia.Question = oQuestionGroup_BackBand.Questions("Custom Back Band Profile UD Offset from Casing")
                                If Not oCustomBackBandProfileUDOffsetQ Is Nothing Then
                                    ' Only a positive custom offset replaces the catalog height.
                                    If oCustomBackBandProfileUDOffsetQ.CurrentFloatValue <> 0 Then
                                        If oCustomBackBandProfileUDOffsetQ.CurrentFloatValue >= 0 Then
                                            fltCasingHeight = oCustomBackBandProfileUDOffsetQ.CurrentFloatValue
                                        End If
                                    End If
                                End If
                            End If
                        End If
                    End If
                End If

                ' Example: casing "B820" (1.9375) with back band "B823" gives 1.9375 + 0.75 =
                ' 2.6875. An empty casing with "B823" gives 1.5.
                If strCasingProfile = "" Then
                    fltCasingWidth = BandO_ThicknessEx
                Else
                    fltCasingWidth = fltCasingWidth + fltCasingHeight
                End If
            End If
        Else
            ' For any other series the profile codes, strOption, strOrientation and the back band
            ' play no part. Only these two answer types set the width, and every other answer
            ' returns 0.
            If strCasingWidthTypeAnswer = "Special Width Flat Casing" Then
                ''Flat 4" or 5 1/2" Special Width


                If strCasingWidthAnswer <> "" Then
                    ' Here the converted text is the whole width, since there is no table value
                    ' underneath. An empty answer returns 0.
                    fltCasingWidth = CommonConstants.Frac2Num(strCasingWidthAnswer)
                End If

            ElseIf strCasingWidthTypeAnswer = "Custom Casing" Then
                ''Custom Casing


                Dim oQuestionGroup_ExteriorCasing As WeltaRia.QuestionGroup = oWindow.ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
                ' Custom casing follows the same chain as the other branches: group present,
                ' profile number visible and filled, then a positive width.
                If Not oQuestionGroup_ExteriorCasing Is Nothing Then

                    Dim oCustomExteriorCasingProfileQ As WeltaRia.Question
                    oCustomExteriorCasingProfileQ = oQuestionGroup_ExteriorCasing.Questions("Custom Exterior Casing Profile#")

                    If Not oCustomExteriorCasingProfileQ Is Nothing Then
                        If oCustomExteriorCasingProfileQ.Visible = True AndAlso oCustomExteriorCasingProfileQ.CurrentStringValue.Length > 0 Then
                            Dim oCustomExteriorCasingProfileWidthQ As WeltaRia.Question = oQuestionGroup_ExteriorCasing.Questions("Custom Exterior Casing Profile Width")

                            If Not oCustomExteriorCasingProfileWidthQ Is Nothing Then
                                ' A zero or negative custom width leaves the result at 0 in this
                                ' branch.
                                If oCustomExteriorCasingProfileWidthQ.CurrentFloatValue <> 0 Then
                                    If oCustomExteriorCasingProfileWidthQ.CurrentFloatValue > 0 Then
                                        fltCasingWidth = oCustomExteriorCasingProfileWidthQ.CurrentFloatValue
                                    End If
                                End If
                            End If
                        End If
                    End If

                End If
            End If
        End If

        ' Casing width in the same units as the table values. It includes any back band offset or
        ' substitution for the two named series.
        Return fltCasingWidth

    End Function

#End Region

End Class
