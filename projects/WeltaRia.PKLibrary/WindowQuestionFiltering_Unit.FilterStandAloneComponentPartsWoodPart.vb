' Sets which component-part questions and answers a stand-alone wood part window shows, and fills
' in some defaults, from the answers already given. A single method does this in a fixed order:
' category and location, then profile, length, jamb dimensions, grow width and thickness, hardware
' and lock questions, species, finish and color. Each step reads current answers back from the
' window through GetQuestionCurrentBackEndValue, so a default written by an earlier step, such as
' a location or a translated profile, feeds every later step. The lookups go through
' PK_LookupAttribute against numbered attribute groups, and a non-empty or "True" result keeps an
' answer visible. Every touched question is validated only at the end, after its final visible
' answer set is known.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports TormeVex.ModuleConstants
Imports ZALDETIA.Dao
Imports ZALDETIA.Data
Imports WeltaRia
Imports WeltaRia.CustomCodeShared
Imports WeltaRia.CustomCodeShared.CustomCodeSharedDialog
Imports WeltaRia.CustomCodeShared.CustomCodeSharedCopyPasteDialog
Imports WeltaRia.CustomCodeShared.CustomCodeSharedUnitShapeDialog
Imports WeltaRia.VSAPKLibrary
Imports ZALDETIA.User
Imports ZALDETIA.User.UserFunctions

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary
    ' General information about this module
    ' This module contains "Window Specific" functions for Window Questions

#Region " Qes that get filtered in all products FilterComponentPartsWoodPart"

    ''' <summary>
    ''' Works entirely through the Question objects it is given, changing Visible, Locked, answer
    ''' visibility and current values on them rather than returning a result. All of them belong to
    ''' the "Component Parts" group of SourceWindow, which is the group the method also reads
    ''' current answers from by name. Callers must therefore pass the questions of that same window,
    ''' or the rules below will mix answers read from one window with visibility written to another.
    ''' </summary>
    Private Sub FilterStandAloneComponentPartsWoodPart(ByVal SourceWindow As AWindow, _
                                                        ByRef Series As Question, _
                                                        ByRef SubCategory As Question, _
                                                        ByRef PartCategory As Question, _
                                                        ByRef Location As Question, _
                                                        ByRef ComponentProfile As Question, _
                                                        ByRef DefaultLength As Question, _
                                                        ByRef ComponentPartLength As Question, _
                                                        ByRef MaximumLength As Question, _
                                                        ByRef XjmbFace As Question, _
                                                        ByRef XjmbPlaneDown As Question, _
                                                        ByRef WhichPiece As Question, _
                                                        ByVal ProfileWidth As Question, _
                                                        ByRef ProfileThickness As Question, _
                                                        ByRef SashType As Question, _
                                                        ByRef TypeofUnit As Question, _
                                                        ByVal TypeofUnitBottomAngle As Question, _
                                                        ByRef UnitHinging As Question, _
                                                        ByRef PrepForOperator As Question, _
                                                        ByRef PrepForHardware As Question, _
                                                        ByRef LockHandleLocation As Question, _
                                                        ByRef Pre106 As Question, _
                                                        ByRef KerfJamb As Question, _
                                                        ByRef TapeApplied As Question, _
                                                        ByRef CopedEnds As Question, _
                                                        ByRef GlazingBead As Question, _
                                                        ByRef MiteredEnds As Question, _
                                                        ByRef MiterBottomforNosing As Question, _
                                                        ByRef MiterBottomForSill As Question, _
                                                        ByRef IncludeBeadHolder As Question, _
                                                        ByRef Species As Question, _
                                                        ByRef BackbandApplied As Question, _
                                                        ByRef BackbevelCasing As Question, _
                                                        ByRef Fingerjoints As Question, _
                                                        ByRef ScreenPrep As Question, _
                                                        ByRef ForLockSide As Question, _
                                                        ByRef NumberOfLocks As Question, _
                                                        ByRef EndOrCenterStop As Question, _
                                                        ByRef StopLocation As Question, _
                                                        ByRef Radius As Question, _
                                                        ByRef UnitShape As Question, _
                                                        ByRef RadiusDescription As Question, _
                                                        ByRef CustomWoodPartSpecies As Question, _
                                                        ByRef FinishType As Question, _
                                                        ByRef color As Question, _
                                                        ByRef WhichSidePrefinished As Question, _
                                                        ByRef Quantity As Question, _
                                                        ByRef NotchNosingEnds As Question, _
                                                        ByRef NotchLength As Question, _
                                                        ByRef RetractableScreenCover As Question)

        ' The required questions are checked up front, and if any is missing the method returns
        ' before changing any visibility. Some parameters, such as UnitShape, RadiusDescription,
        ' StopLocation, CustomWoodPartSpecies and RetractableScreenCover, are not in this list and
        ' are tested where they are used.
        If Series Is Nothing Then Exit Sub
        If SubCategory Is Nothing Then Exit Sub
        If PartCategory Is Nothing Then Exit Sub
        If Location Is Nothing Then Exit Sub
        If ComponentProfile Is Nothing Then Exit Sub
        If Species Is Nothing Then Exit Sub
        If Fingerjoints Is Nothing Then Exit Sub
        If WhichPiece Is Nothing Then Exit Sub
        If MiteredEnds Is Nothing Then Exit Sub
        If MiterBottomforNosing Is Nothing Then Exit Sub
        If MiterBottomForSill Is Nothing Then Exit Sub
        If Radius Is Nothing Then Exit Sub
        If DefaultLength Is Nothing Then Exit Sub
        If ComponentPartLength Is Nothing Then Exit Sub
        If FinishType Is Nothing Then Exit Sub
        If color Is Nothing Then Exit Sub
        If WhichSidePrefinished Is Nothing Then Exit Sub
        If KerfJamb Is Nothing Then Exit Sub
        If TapeApplied Is Nothing Then Exit Sub
        If CopedEnds Is Nothing Then Exit Sub
        If GlazingBead Is Nothing Then Exit Sub
        If IncludeBeadHolder Is Nothing Then Exit Sub
        If BackbandApplied Is Nothing Then Exit Sub
        If BackbevelCasing Is Nothing Then Exit Sub
        If SashType Is Nothing Then Exit Sub
        If TypeofUnit Is Nothing Then Exit Sub
        If TypeofUnitBottomAngle Is Nothing Then Exit Sub
        If UnitHinging Is Nothing Then Exit Sub
        If PrepForOperator Is Nothing Then Exit Sub
        If PrepForHardware Is Nothing Then Exit Sub
        If LockHandleLocation Is Nothing Then Exit Sub
        If Pre106 Is Nothing Then Exit Sub
        If ScreenPrep Is Nothing Then Exit Sub
        If ForLockSide Is Nothing Then Exit Sub
        If NumberOfLocks Is Nothing Then Exit Sub
        If EndOrCenterStop Is Nothing Then Exit Sub
        If ProfileWidth Is Nothing Then Exit Sub
        If ProfileThickness Is Nothing Then Exit Sub
        If Quantity Is Nothing Then Exit Sub
        If NotchNosingEnds Is Nothing Then Exit Sub
        If NotchLength Is Nothing Then Exit Sub

        ' "-" is the placeholder this method passes in the PK_LookupAttribute filter slots it is
        ' not narrowing on. strFilter and strFilter2 are reset to it before most lookups, because
        ' one lookup's filter text would otherwise carry into the next.
        Dim strCustomFilters As String = ""
        Dim strFilter As String = "-"
        Dim strFilter2 As String = "-"
        Dim strBasicWindowLookup As String = ""
        Dim strWoodPartProfile As String = ""
        Dim strSeries As String = ""
        Dim strLocation As String = ""
        Dim strPartCategory As String = ""
        Dim strFinishType As String
        Dim strRadiusUnit As String
        Dim strSpecies As String
        Dim IsOnDevServer As Boolean
        Dim bIsComponentPartsWoodPart As Boolean = False
        Dim bIsStandAloneComponentPartsWoodPart As Boolean
        Dim bIsForgentWoodPart As Boolean
        Dim blnForgentAuthorized As Boolean
        Dim blnVluxeOnlyAuthorized As Boolean
        Dim blnTeuntonicOnlyAuthorized As Boolean
        Dim blnVivanteAuthorized As Boolean
        Dim bHideTypeOfUnit As Boolean
        Dim bIsSpecialGrowProfile As Boolean
        Dim bShowScreenPrep As Boolean
        Dim bHasDefaultLength As Boolean
        Dim bXjmbFaceSet As Boolean

        Dim iRow As DataRow
        Dim ldt As DataTable
        Dim strSQLString As String
        Dim sAnswerText As String
        Dim locationAnswer As ParadigmPlus.Answer
        Dim CompProfAnswer As ParadigmPlus.Answer
        Dim speciesAnswer As ParadigmPlus.Answer
        Dim colorAnswer As ParadigmPlus.Answer

        ' answerNameList collects profile answer names and keepList collects finish answer names.
        ' Each list is handed to ValidateInternalAnswers together with its question just before
        ' the final validation pass.
        Dim answerNameList As List(Of String)
        Dim keepList As List(Of String)

        Dim sTranslatedProfile As String
        Dim rProfWidth As Single
        Dim bIsCasingXjmb As Boolean
        Dim bIsDhXjmb As Boolean
        Dim rPlaneDownOffset As Single

        Dim strCompProfCurrentAnswer As String
        Dim sFingerjoints As String
        Dim sLengthValues() As String
        Dim sLength0 As String
        Dim sStdLengthString As String
        Dim sLength2 As String
        Dim sNoFjLengthString As String
        Dim sLength4 As String
        Dim rStdLength As Single
        Dim rNoFjLength As Single

        Dim sXjmbProfile As String
        Dim rXjmbFace As Single
        Dim rXjmbPlaneDownVal As Single

        Dim bSetKerfVal As Boolean
        Dim sDefaultKerfJamb As String
        Dim rXjmbPlaneDown As Single

        Dim bGeneratesProfWidthAnswer As Boolean
        Dim rGeneratesValue As Single
        Dim rProfWidthValue As Single
        Dim sCurrentCustomWidthProfile As String
        Dim sGrowProfWidthAnswer As String
        Dim sGrowProfWidth As String
        Dim componentGroup As QuestionGroup
        Dim customProfileQuestion As Question
        Dim dsWoodProf As DataTable
        Dim sProfileWidthValue As String
        Dim dtWoodProfRow As DataRow
        Dim dtWoodProfColumn As DataColumn
        Dim sColumnName As String
        Dim rRecommWidth As Single
        Dim rPossibleWidthsXafce As Single
        Dim rSelectedXafce As Single
        Dim sPossibleWidths() As String
        Dim sPossibleWidthValue As String
        Dim sDefaultProfWidthString As String
        Dim rPlaneDownValue As Single

        Dim bIsGrowProfileThicknessWoodPart As Boolean
        Dim rRecommThickness As Single
        Dim rPossThicknessXafce As Single
        Dim rActualThickness As Single
        Dim sProfThicknessAnswer As String
        Dim sProfileThicknessComp() As String
        Dim sPossibleThickValue As String
        Dim sDefaultProfThickString As String
        Dim sProfThicknessCompProf As String

        Dim sWhichPiece As String
        Dim sTypeOfUnit As String
        Dim sUnitHinging As String
        Dim sSashUnitType As String
        Dim sPrepForHardware As String
        Dim sEndOrCenterStop As String
        Dim sForLockSide As String
        Dim sNumberOfLocks As String
        Dim sLockUnitType As String
        Dim sBottomAngleUnit As String
        Dim bBackbandProfile As Boolean

        ' Filters applied in all products
        bIsStandAloneComponentPartsWoodPart = CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(CType(SourceWindow, Window))
        ' bIsForgentWoodPart comes from the window itself, apart from the profile name. It only
        ' matters when the interior finish list is chosen further down.
        bIsForgentWoodPart = CSSharedFunctions.CC_IsComponentPartsWoodPartForgent(CType(SourceWindow, Window))
        IsOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(CType(SourceWindow, Window))
        answerNameList = New List(Of String)
        keepList = New List(Of String)

        ' All the filtering below runs only for a stand-alone component-parts wood part. For any
        ' other window the method returns with nothing changed.
        If bIsStandAloneComponentPartsWoodPart Then
            bIsComponentPartsWoodPart = True

            ' Each authorization flag starts False and is set when any client grouping carries the
            ' matching integration ID. A missing clientInfo or grouping list leaves the flag
            ' False. The flags are read only in the component-profile loop, where they hide
            ' profile answers whose backend name contains the matching tag.
            blnForgentAuthorized = False
            If clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing Then
                For Each grouping As ClientGrouping In clientInfo.Groupings
                    If grouping.IntegrationID = "FORGENT" Then
                        blnForgentAuthorized = True
                    End If
                Next
            End If
            ' This flag can also be granted per user when a permission key appears anywhere in the
            ' user's security XML. Contains is a plain substring test on the whole XML text, not a
            ' parse, and each object on the chain is tested for Nothing first.
            If LibraryObject IsNot Nothing AndAlso LibraryObject.UserObject IsNot Nothing AndAlso LibraryObject.UserObject.SecurityXML IsNot Nothing AndAlso LibraryObject.UserObject.SecurityXML.Contains("Milenix_CanAccessForgentByUser") Then
                blnForgentAuthorized = True
            End If

            ' Either of two integration IDs grants this flag. A single matching grouping is
            ' enough, and later groupings cannot clear it again.
            blnVluxeOnlyAuthorized = False
            If clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing Then
                For Each grouping As ClientGrouping In clientInfo.Groupings
                    If grouping.IntegrationID = "VLONLY" Or grouping.IntegrationID = "VISTA" Then
                        blnVluxeOnlyAuthorized = True
                    End If
                Next
            End If

            blnVivanteAuthorized = False
            If clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing Then
                For Each grouping As ClientGrouping In clientInfo.Groupings
                    If grouping.IntegrationID = "VIVANTE" Then
                        blnVivanteAuthorized = True
                    End If
                Next
            End If

            blnTeuntonicOnlyAuthorized = False
            If clientInfo IsNot Nothing AndAlso clientInfo.Groupings IsNot Nothing Then
                For Each grouping As ClientGrouping In clientInfo.Groupings
                    If grouping.IntegrationID = "TTONLY" Then
                        blnTeuntonicOnlyAuthorized = True
                    End If
                Next
            End If

            ' bHideTypeOfUnit is decided once, from the profile as it was on entry, before any
            ' translation below swaps the current profile. It is read much later, where Stops and
            ' Operator Covers would otherwise show Type of Unit. The match is exact on the backend
            ' name, so a name that differs in any character is not covered.
            bHideTypeOfUnit = False
            Select Case ComponentProfile.CurrentAnswerBackendName
                Case "DH TRANSOM SILL STOP SQUARE (2492)", _
                     "FILLER 1-3/4 TRANSOM DH (2384)", _
                     "FILLER 1-3/4 TRANSOM DH SQUARE (2493)", _
                     "HEAD FILLER 1-3/4 TRANSOM DH SQUARE (2497)", _
                     "DH TRANSOM SILL STOP (4808)", _
                     "INTERIOR STOP DH TRANSOM SQUARE (4449)", _
                     "SILL FILLER 1-3/4 TRANSOM DH (2379)", _
                     "SILL FILLER 1-3/4 TRANSOM DH SQUARE (2496)", _
                     "SILL FILLER CLAD PRO STUDIO SQUARE (4444)", _
                     "SILL FILLER CLAD STUDIO SQUARE (4440)", _
                     "SILL FILLER HERITAGE STUDIO SQUARE (4442)", _
                     "SILL FILLER HERITAGE XL STUDIO SQUARE (4443)", _
                     "SILL FILLER STUDIO (4383)", _
                     "SILL FILLER ULTRA STERLING STUDIO SQUARE (4441)", _
                     "SILL FILLER ULTRA XL STUDIO SQUARE (4452)", _
                     "STR STUDIO STOP SQUARE (4447)", _
                     "XL STR UDH STUDIO INT STOP SQUARE (4448)", _
                     "XL STR UDH STUDIO INT STOP (4411)", _
                     "916 SLIDING WINDOW INT STOP (4417)", _
                     "STR STUDIO STOP (4306)", _
                     "STR STUDIO STOPS IMPACT (4398)", _
                     "DH SQR STOP (4838)", _
                     "FILLER SQR ULTRA DH (2494)", _
                     "SILL FILLER SQR DHS BAY (4445)", _
                     "FILLER SQR 2 1/4 DH TRANSOM (4471)", _
                     "DH STOP SILL (4825)", _
                     "FORGENT DH SILL RISER COVER (4419)", _
                     "FORGENT DH REPLACEMENT STOP (4430)", _
                     "FORGENT DIRECT SET STOP DH (4704)", _
                     "FORGENT FLUSH STOP DH (4706)"
                    bHideTypeOfUnit = True
            End Select

            If bIsComponentPartsWoodPart Then
                ' Series is made visible with every answer hidden, so the question appears but
                ' offers no choice here.
                Series.Visible = True
                Series.HideAllAnswers()
                ldt = Nothing
                iRow = Nothing

                'get current cat series to set questions visibility
                strSeries = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True, "")

                ' Part Category starts with every answer visible and then drops the non-wood
                ' categories. Astragals and Wood Grilles are hidden without a Nothing test, so
                ' those two answers must exist in the list. Each of the other names is tested
                ' first and skipped when absent.
                If PartCategory IsNot Nothing Then
                    PartCategory.Visible = True
                    PartCategory.ShowAllAnswers()
                    PartCategory.Answers("Astragals").Visible = False
                    PartCategory.Answers("Wood Grilles").Visible = False
                    If PartCategory.Answers("Window Handles") IsNot Nothing Then
                        PartCategory.Answers("Window Handles").Visible = False
                    End If
                    If PartCategory.Answers("Window Hinges") IsNot Nothing Then
                        PartCategory.Answers("Window Hinges").Visible = False
                    End If
                    If PartCategory.Answers("Window Locking Hardware") IsNot Nothing Then
                        PartCategory.Answers("Window Locking Hardware").Visible = False
                    End If
                    If PartCategory.Answers("Window Screen Hardware") IsNot Nothing Then
                        PartCategory.Answers("Window Screen Hardware").Visible = False
                    End If
                    If PartCategory.Answers("Combination Window") IsNot Nothing Then
                        PartCategory.Answers("Combination Window").Visible = False
                    End If
                    If PartCategory.Answers("Jambliners") IsNot Nothing Then
                        PartCategory.Answers("Jambliners").Visible = False
                    End If
                    If PartCategory.Answers("Screws") IsNot Nothing Then
                        PartCategory.Answers("Screws").Visible = False
                    End If
                    If PartCategory.Answers("Miscellaneous Window Hardware") IsNot Nothing Then
                        PartCategory.Answers("Miscellaneous Window Hardware").Visible = False
                    End If
                    If PartCategory.Answers("Window Operating Hardware") IsNot Nothing Then
                        PartCategory.Answers("Window Operating Hardware").Visible = False
                    End If
                    If PartCategory.Answers("Weatherstrip") IsNot Nothing Then
                        PartCategory.Answers("Weatherstrip").Visible = False
                    End If
                End If

                ' Location starts with every answer hidden. The loop below turns back on only the
                ' answers that the attribute table pairs with the current part category.
                If Location IsNot Nothing Then
                    Location.Visible = True
                    Location.HideAllAnswers()
                End If

                If Location IsNot Nothing Then
                    ldt = Nothing
                    iRow = Nothing
                    ' For each location answer, rows of attribute group 351 whose Attr2 contains
                    ' "category::answer" make that answer visible. Example: category Stops and
                    ' answer Interior Part build LIKE '%Stops::Interior Part%', and any returned
                    ' row with a non-empty Attr2 shows Interior Part. If no row matches, the
                    ' answer stays hidden.
                    For Each locationAnswer In Location.Answers
                        sAnswerText = locationAnswer.BackendName
                        ' The category comes from the window's current answer, and every pass of
                        ' the loop reads the same value. With no category chosen, the pattern
                        ' becomes '%::answer%' and can still match rows for any category.
                        strPartCategory = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Part Category", True, "")
                        strSQLString = "SELECT Attr2 FROM Attributes WHERE "
                        ' Single quotes in the category and in the answer name are doubled so that
                        ' each stays inside the SQL string literal.
                        strSQLString = strSQLString & "Attr2 like '%" & Replace(strPartCategory, "'", "''") & "::" & Replace(sAnswerText, "'", "''") & "%'"
                        strSQLString &= " AND GroupID = 351"
                        ' The same ldt variable is reused for every answer. The inner loop then
                        ' walks whatever rows the fill left in it for this query.
                        FillAttributeDataset(strSQLString, ldt)
                        For Each iRow In ldt.Rows
                            strFilter = iRow("Attr2").ToString()
                            If strFilter <> "" Then
                                locationAnswer.Visible = True
                            End If
                        Next
                    Next

                    ' With translation rule 14 allowed and this parting stop selected, Location
                    ' defaults to Interior Part. It does so only when that answer survived the
                    ' filter above and is not already the current one. This has to come after the
                    ' visibility loop because it checks Visible.
                    If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 14) AndAlso ComponentProfile.CurrentAnswer IsNot Nothing AndAlso ComponentProfile.CurrentAnswerBackendName = "PARTING STOP STR/UPKDH (4327)" Then
                        If Location.CurrentAnswer Is Nothing OrElse Location.CurrentAnswerBackendName <> "Interior Part" Then
                            If Location.Answers("Interior Part") IsNot Nothing AndAlso Location.Answers("Interior Part").Visible Then
                                Location.CurrentAnswer = Location.Answers("Interior Part")
                                ' AnsweredBy marks the location as a default assignment rather
                                ' than an answer the user chose.
                                Location.AnsweredBy = AnsweredBy.DefaultAssignment
                            End If
                        End If
                    End If

                    ' The same default applies to a second parting stop profile, gated by
                    ' translation rule 16 instead.
                    If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 16) AndAlso ComponentProfile.CurrentAnswer IsNot Nothing AndAlso ComponentProfile.CurrentAnswerBackendName = "DH PARTING STOP (2301)" Then
                        If Location.CurrentAnswer Is Nothing OrElse Location.CurrentAnswerBackendName <> "Interior Part" Then
                            If Location.Answers("Interior Part") IsNot Nothing AndAlso Location.Answers("Interior Part").Visible Then
                                Location.CurrentAnswer = Location.Answers("Interior Part")
                                Location.AnsweredBy = AnsweredBy.DefaultAssignment
                            End If
                        End If
                    End If
                End If
            End If

            If ComponentProfile IsNot Nothing Then
                ' The location is read here, after the possible default above, so the profile
                ' filter uses any location that default just set.
                strLocation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Location", True, "")
                ' strPartCategory here holds the value read inside the location loop. If Location
                ' had no answers the loop never ran, so the category is still empty and the filter
                ' becomes "::location".
                strFilter = strPartCategory & "::" & strLocation
                strFilter2 = strBasicWindowLookup
                strBasicWindowLookup = "-"
                ComponentProfile.Visible = True
                ComponentProfile.HideAllAnswers()
                ' Every profile answer is looked up in attribute group 351 against
                ' "category::location", and a non-empty result shows it. A visible answer whose
                ' backend name carries one of the four integration tags is then hidden again
                ' unless the matching flag is set. For example, a tagged profile with no matching
                ' grouping ends hidden even though the lookup matched.
                For Each CompProfAnswer In ComponentProfile.Answers
                    strFilter2 = "-"
                    strCustomFilters = CommonConstants.PK_LookupAttribute(SourceWindow, CStr(351), CompProfAnswer.BackendName, strFilter, strFilter2)
                    If strCustomFilters <> "" Then
                        CompProfAnswer.Visible = True
                        If CompProfAnswer.BackendName.Contains("FORGENT") And Not blnForgentAuthorized Then
                            CompProfAnswer.Visible = False
                        End If
                        If CompProfAnswer.BackendName.Contains("TEUTONIC") And Not blnTeuntonicOnlyAuthorized Then
                            CompProfAnswer.Visible = False
                        End If
                        If CompProfAnswer.BackendName.Contains("VLUXE") And Not blnVluxeOnlyAuthorized Then
                            CompProfAnswer.Visible = False
                        End If
                        If CompProfAnswer.BackendName.Contains("VIVANTE") And Not blnVivanteAuthorized Then
                            CompProfAnswer.Visible = False
                        End If
                    End If
                    ' Not Listed / Custom is kept visible on every pass whatever the lookup
                    ' returns. Its name goes into answerNameList, which ValidateInternalAnswers
                    ' receives with ComponentProfile at the end.
                    answerNameList.Add("Not Listed / Custom")
                    ComponentProfile.Answers.SetVisible(True, "Not Listed / Custom")
                Next

                If ComponentProfile.CurrentAnswer IsNot Nothing Then
                    sTranslatedProfile = ""
                    rProfWidth = 0
                    bIsCasingXjmb = False
                    bIsDhXjmb = False
                    ' With translation rule 9, each listed casing extension-jamb or flat-casing
                    ' profile is replaced by a generic profile plus a width. The casing jamb cases
                    ' also set bIsCasingXjmb, which later puts a 0.125 gap between width and
                    ' plane-down; the two flat-casing cases set only the width. Example: "XJMB
                    ' 3-1/4 CS (4006)" maps to the ">= 1-13/16" generic profile with width 3.375.
                    If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 9) Then
                        Select Case ComponentProfile.CurrentAnswerBackendName
                            Case "XJMB 1-1/16 CSMT (4000)"
                                sTranslatedProfile = "XJMB CSMT < 1-13/16 (4255)"
                                rProfWidth = 1.1875
                                bIsCasingXjmb = True
                            Case "XJMB 11/16 CS (4001)"
                                sTranslatedProfile = "XJMB CSMT < 1-13/16 (4255)"
                                rProfWidth = 0.8125
                                bIsCasingXjmb = True
                            Case "XJMB 1-11/16 CS (4002)"
                                sTranslatedProfile = "XJMB CSMT < 1-13/16 (4255)"
                                rProfWidth = 1.8125
                                bIsCasingXjmb = True
                            Case "XJMB 3-1/16 CS (4004)"
                                sTranslatedProfile = "XJMB CSMT >= 1-13/16 (4254)"
                                rProfWidth = 3.1875
                                bIsCasingXjmb = True
                            Case "XJMB 3-1/4 CS (4006)"
                                sTranslatedProfile = "XJMB CSMT >= 1-13/16 (4254)"
                                rProfWidth = 3.375
                                bIsCasingXjmb = True
                            Case "XJMB 2-1/8 CS (4008)"
                                sTranslatedProfile = "XJMB CSMT >= 1-13/16 (4254)"
                                rProfWidth = 2.25
                                bIsCasingXjmb = True
                            Case "XJMB 2-3/4 CS (4010)"
                                sTranslatedProfile = "XJMB CSMT >= 1-13/16 (4254)"
                                rProfWidth = 2.875
                                bIsCasingXjmb = True
                            Case "XJMB 4-1/8 CSMT (4012)"
                                sTranslatedProfile = "XJMB CSMT >= 1-13/16 (4254)"
                                rProfWidth = 4.25
                                bIsCasingXjmb = True
                            Case "XJMB 4-11/16 CSMT (4016)"
                                sTranslatedProfile = "XJMB CSMT >= 1-13/16 (4254)"
                                rProfWidth = 4.8125
                                bIsCasingXjmb = True
                            Case "XJMB CSMT 5-1/8 (4018)"
                                sTranslatedProfile = "XJMB CSMT >= 1-13/16 (4254)"
                                rProfWidth = 5.25
                                bIsCasingXjmb = True
                            Case "XJMB 5-9/16 CSMT (4019)"
                                sTranslatedProfile = "XJMB CSMT >= 1-13/16 (4254)"
                                rProfWidth = 5.6875
                                bIsCasingXjmb = True
                            Case "XJMB 1-13/16 706CS (4021)"
                                sTranslatedProfile = "XJMB CSMT >= 1-13/16 (4254)"
                                rProfWidth = 1.9375
                                bIsCasingXjmb = True
                            Case "XJMB 3-13/16 706 CS (4023)"
                                sTranslatedProfile = "XJMB CSMT >= 1-13/16 (4254)"
                                rProfWidth = 3.9375
                                bIsCasingXjmb = True
                            Case "XJMB 6-3/4 706 CS (4033)"
                                sTranslatedProfile = "XJMB CSMT >= 1-13/16 (4254)"
                                rProfWidth = 4.125
                                bIsCasingXjmb = True
                            Case "XJMB 7-1/8 706 CS (4035)"
                                sTranslatedProfile = "XJMB CSMT >= 1-13/16 (4254)"
                                rProfWidth = 4.5
                                bIsCasingXjmb = True
                            Case "FC 4"" (2826)"
                                sTranslatedProfile = "FLAT CASING (2824)"
                                rProfWidth = 4
                            Case "FC 5-1/2"" (2821)"
                                sTranslatedProfile = "FLAT CASING (2824)"
                                rProfWidth = 5.5
                        End Select
                    End If

                    ' Translation rule 23 does the same for double-hung jamb profiles and sets
                    ' bIsDhXjmb, whose plane-down offset is 0. No backend name appears in both
                    ' lists, so at most one of the two Select blocks matches a given profile.
                    If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 23) Then
                        Select Case ComponentProfile.CurrentAnswerBackendName
                            Case "XJMB 1/4 DH (4325)"
                                sTranslatedProfile = "XJMB DH < 1-13/16 (4264)"
                                rProfWidth = 0.25
                                bIsDhXjmb = True
                            Case "XJMB 7/16 DH (4324)"
                                sTranslatedProfile = "XJMB DH < 1-13/16 (4264)"
                                rProfWidth = 0.4375
                                bIsDhXjmb = True
                            Case "XJMB 5/8 DH (4322)"
                                sTranslatedProfile = "XJMB DH < 1-13/16 (4264)"
                                rProfWidth = 0.625
                                bIsDhXjmb = True
                            Case "XJMB 5/8 DH (4321)"
                                sTranslatedProfile = "XJMB DH < 1-13/16 (4264)"
                                rProfWidth = 1
                                bIsDhXjmb = True
                            Case "XJMB 1-1/4 DH (4320)"
                                sTranslatedProfile = "XJMB DH < 1-13/16 (4264)"
                                rProfWidth = 1.25
                                bIsDhXjmb = True
                            Case "XJMB 1-13/16 DH (4318)"
                                sTranslatedProfile = "XJMB DH >= 1-13/16 (4268)"
                                rProfWidth = 1.8125
                                bIsDhXjmb = True
                            Case "XJMB 2 DH (4316)"
                                sTranslatedProfile = "XJMB DH >= 1-13/16 (4268)"
                                rProfWidth = 2
                                bIsDhXjmb = True
                            Case "XJMB 2-3/16 DH (4314)"
                                sTranslatedProfile = "XJMB DH >= 1-13/16 (4268)"
                                rProfWidth = 2.1875
                                bIsDhXjmb = True
                            Case "XJMB 2-7/16 DH (4313)"
                                sTranslatedProfile = "XJMB DH >= 1-13/16 (4268)"
                                rProfWidth = 2.4375
                                bIsDhXjmb = True
                            Case "XJMB 2-3/4 DH (4312)"
                                sTranslatedProfile = "XJMB DH >= 1-13/16 (4268)"
                                rProfWidth = 2.75
                                bIsDhXjmb = True
                            Case "XJMB 3"" DH (4311)"
                                sTranslatedProfile = "XJMB DH >= 1-13/16 (4268)"
                                rProfWidth = 3
                                bIsDhXjmb = True
                            Case "XJMB 3-7/16 DH (4309)"
                                sTranslatedProfile = "XJMB DH >= 1-13/16 (4268)"
                                rProfWidth = 3.4375
                                bIsDhXjmb = True
                        End Select
                    End If

                    ' The swap happens only when the generic answer exists and is still visible
                    ' after the profile filter above. Otherwise the selected profile stays
                    ' unchanged and no width or plane-down is written.
                    If sTranslatedProfile <> "" AndAlso ComponentProfile.Answers(sTranslatedProfile) IsNot Nothing AndAlso ComponentProfile.Answers(sTranslatedProfile).Visible Then
                        ComponentProfile.CurrentAnswer = ComponentProfile.Answers(sTranslatedProfile)
                        If ProfileWidth IsNot Nothing Then
                            ' The width is marked as a default assignment. A width of 0 from the
                            ' table leaves the current width value unchanged.
                            ProfileWidth.AnsweredBy = AnsweredBy.DefaultAssignment
                            If rProfWidth > 0 Then
                                ProfileWidth.CurrentFloatValue = rProfWidth
                            End If
                            ' Width and plane-down are kept consistent with each other. An
                            ' existing plane-down wins and the width is rebuilt from it; otherwise
                            ' the plane-down is derived from the width. Example for a casing jamb:
                            ' width 3.375 and no plane-down gives a plane-down of 3.25, while a
                            ' plane-down of 3 already set makes the width 3.125. Double-hung jambs
                            ' use an offset of 0, so both end equal.
                            If (bIsCasingXjmb Or bIsDhXjmb) AndAlso XjmbPlaneDown IsNot Nothing Then
                                rPlaneDownOffset = 0
                                If bIsCasingXjmb Then
                                    rPlaneDownOffset = 0.125
                                End If
                                XjmbPlaneDown.AnsweredBy = AnsweredBy.DefaultAssignment
                                If XjmbPlaneDown.CurrentFloatValue > 0 Then
                                    ProfileWidth.CurrentFloatValue = XjmbPlaneDown.CurrentFloatValue + rPlaneDownOffset
                                Else
                                    XjmbPlaneDown.CurrentFloatValue = ProfileWidth.CurrentFloatValue - rPlaneDownOffset
                                End If
                            End If
                        End If
                    End If
                End If
            End If

            ' Category and profile are read again after the possible translation, so every later
            ' rule sees the generic profile answer instead of the one selected on entry.
            strPartCategory = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Part Category", True, "")
            strWoodPartProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Profile", True, "")

            bIsSpecialGrowProfile = False
            ' A profile whose backend name contains any of these sixteen codes counts as a special
            ' grow profile. The flag only chooses the 0.296875 offset in the grow width step.
            ' Contains is a substring test, so a code matches anywhere in the name.
            If strWoodPartProfile.Contains("4291") Or strWoodPartProfile.Contains("4292") Or strWoodPartProfile.Contains("4293") Or strWoodPartProfile.Contains("4294") Or _
               strWoodPartProfile.Contains("4295") Or strWoodPartProfile.Contains("4296") Or strWoodPartProfile.Contains("4297") Or strWoodPartProfile.Contains("4298") Or _
               strWoodPartProfile.Contains("4283") Or strWoodPartProfile.Contains("4284") Or strWoodPartProfile.Contains("4285") Or strWoodPartProfile.Contains("4286") Or _
               strWoodPartProfile.Contains("4287") Or strWoodPartProfile.Contains("4288") Or strWoodPartProfile.Contains("4289") Or strWoodPartProfile.Contains("4290") Then
                bIsSpecialGrowProfile = True
            End If

            ' Fingerjoint choices depend on category, location and profile. Exterior Casing and
            ' exterior mull covers offer every answer, most other listed categories offer only No
            ' Fingerjoints, and two frame profiles offer only Standard Fingerjoints. A category
            ' not listed here leaves Fingerjoints exactly as it was on entry. The mull, sash and
            ' sliding-part branches read strLocation from the read taken before the profile
            ' filter.
            If strPartCategory = "Exterior Casing" Then
                If Fingerjoints IsNot Nothing Then
                    Fingerjoints.Visible = True
                    Fingerjoints.ShowAllAnswers()
                End If
                ' A sill nosing under Exterior Casing overrides the full list set just above,
                ' leaving only No Fingerjoints.
                If strWoodPartProfile.Contains("SILL NSG") Or strWoodPartProfile.Contains("SILL NOSING") Then
                    If Fingerjoints IsNot Nothing Then
                        Fingerjoints.Visible = True
                        Fingerjoints.HideAllAnswers()
                        Fingerjoints.Answers("No Fingerjoints").Visible = True
                    End If
                End If
            ElseIf strPartCategory = "Mull Covers/Mull Casing" And strLocation.Contains("Exterior") Then
                If Fingerjoints IsNot Nothing Then
                    Fingerjoints.Visible = True
                    Fingerjoints.ShowAllAnswers()
                End If
            ElseIf strPartCategory = "Mull Covers/Mull Casing" And strLocation.Contains("Interior") Then
                If Fingerjoints IsNot Nothing Then
                    Fingerjoints.Visible = True
                    Fingerjoints.HideAllAnswers()
                    Fingerjoints.Answers("No Fingerjoints").Visible = True
                End If
            ElseIf strPartCategory = "PDL Bars" Then
                If Fingerjoints IsNot Nothing Then
                    Fingerjoints.Visible = True
                    Fingerjoints.HideAllAnswers()
                    Fingerjoints.Answers("No Fingerjoints").Visible = True
                End If
            ElseIf strPartCategory = "Sash" And strLocation.Contains("Exterior") Then
                If Fingerjoints IsNot Nothing Then
                    Fingerjoints.Visible = True
                    Fingerjoints.HideAllAnswers()
                    Fingerjoints.Answers("No Fingerjoints").Visible = True
                    ' For this profile the whole question is hidden, right after its answers were
                    ' narrowed to one.
                    If strWoodPartProfile.Contains("9834") Then
                        Fingerjoints.Visible = False
                    End If
                End If
            ElseIf strPartCategory = "Glazing Bead" Or strPartCategory = "Extension Jambs" Or strPartCategory = "Stops" Or strPartCategory = "Operator Covers" Then
                If Fingerjoints IsNot Nothing Then
                    Fingerjoints.Visible = True
                    Fingerjoints.HideAllAnswers()
                    Fingerjoints.Answers("No Fingerjoints").Visible = True
                End If
            ElseIf strPartCategory = "Frame (Jamb)" Or strPartCategory = "Frame (Sill)" Then
                ' Frame profiles other than these four codes leave Fingerjoints untouched.
                If strWoodPartProfile.Contains("2304") Or strWoodPartProfile.Contains("2306") Then
                    If Fingerjoints IsNot Nothing Then
                        Fingerjoints.Visible = True
                        Fingerjoints.ShowAllAnswers()
                    End If
                ElseIf strWoodPartProfile.Contains("2301") Or strWoodPartProfile.Contains("2796") Then
                    If Fingerjoints IsNot Nothing Then
                        Fingerjoints.Visible = True
                        Fingerjoints.HideAllAnswers()
                        Fingerjoints.Answers("Standard Fingerjoints").Visible = True
                    End If
                End If
            ElseIf strPartCategory = "Miscellaneous Sliding Window Parts" And strLocation.Contains("Interior") Then
                If Fingerjoints IsNot Nothing Then
                    Fingerjoints.Visible = True
                    Fingerjoints.HideAllAnswers()
                    Fingerjoints.Answers("No Fingerjoints").Visible = True
                End If
            End If

            ' Any profile name containing "Custom", which includes Not Listed / Custom, reopens
            ' every fingerjoint answer. This overrides all the category rules above.
            If strWoodPartProfile.Contains("Custom") AndAlso Fingerjoints IsNot Nothing Then
                Fingerjoints.Visible = True
                Fingerjoints.ShowAllAnswers()
            End If

            ' The default length comes from the same group 351 lookup that decided profile
            ' visibility, read as a "::" separated list. Index 1 is used as the
            ' standard-fingerjoint length and index 3 as the no-fingerjoint length. Indexes 0, 2
            ' and 4 are kept as strings but do not affect the value.
            bHasDefaultLength = False
            If strPartCategory <> "" Then
                strCompProfCurrentAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Profile", True, "")
                sFingerjoints = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Fingerjoints", True, "")
                strFilter = "-"
                strFilter2 = "-"
                If strCompProfCurrentAnswer IsNot Nothing Then
                    DefaultLength.Visible = True
                    strFilter = strPartCategory & "::" & strLocation
                    strCustomFilters = CommonConstants.PK_LookupAttribute(SourceWindow, "351", strCompProfCurrentAnswer, strFilter, strFilter2)
                    If strWoodPartProfile = "Not Listed / Custom" Then
                        ' A Not Listed / Custom profile gets a fixed five-part string instead of
                        ' the lookup result, so both lengths come out as 120.
                        strCustomFilters = "0::120::120::120::120"
                    End If
                    sStdLengthString = ""
                    sLength2 = ""
                    sNoFjLengthString = ""
                    sLength4 = ""
                    sLength0 = ""
                    rNoFjLength = 0
                    rStdLength = 0
                    If strCustomFilters <> "" Then
                        ' Each index is read only when the split reached it, so a short result
                        ' leaves the later lengths at 0. Example: "0::120::120::96::120" has
                        ' UBound 4 and gives 120 for standard and 96 for no fingerjoints. Index 0
                        ' is read only when there are at least two parts, and index 4 only when
                        ' there are exactly five.
                        sLengthValues = Split(strCustomFilters, "::")
                        If UBound(sLengthValues) > 0 Then
                            sLength0 = sLengthValues(0)
                        End If
                        If UBound(sLengthValues) > 1 Then
                            sStdLengthString = sLengthValues(1)
                            ' A segment that is not numeric leaves its length at 0, which the
                            ' choice below treats as no length given.
                            If IsNumeric(sStdLengthString) Then
                                rStdLength = CSng(sStdLengthString)
                            End If
                        End If
                        If UBound(sLengthValues) > 2 Then
                            sLength2 = sLengthValues(2)
                        End If
                        If UBound(sLengthValues) > 3 Then
                            sNoFjLengthString = sLengthValues(3)
                            If IsNumeric(sNoFjLengthString) Then
                                rNoFjLength = CSng(sNoFjLengthString)
                            End If
                        End If
                        If UBound(sLengthValues) = 4 Then
                            sLength4 = sLengthValues(4)
                        End If
                    End If
                    ' The length follows the fingerjoint answer. Standard uses the standard
                    ' length, No uses the no-fingerjoint length, and no answer prefers standard,
                    ' then no-fingerjoint, then 120. Example: standard 0 and no-fingerjoint 96
                    ' with Fingerjoints unanswered give 96. When the answer is Standard but that
                    ' length is 0, DefaultLength keeps its previous value.
                    If strCustomFilters <> "" Then
                        bHasDefaultLength = True
                        DefaultLength.Visible = True
                        If sFingerjoints = "Standard Fingerjoints" And rStdLength <> 0 Then
                            DefaultLength.CurrentFloatValue = rStdLength
                        ElseIf sFingerjoints = "No Fingerjoints" And rNoFjLength <> 0 Then
                            DefaultLength.CurrentFloatValue = rNoFjLength
                        ElseIf sFingerjoints = "" Then
                            If rStdLength = 0 And rNoFjLength > 0 Then
                                DefaultLength.CurrentFloatValue = rNoFjLength
                            ElseIf rStdLength > 0 Then
                                DefaultLength.CurrentFloatValue = rStdLength
                            Else
                                DefaultLength.CurrentFloatValue = 120
                            End If
                        End If
                    End If
                    ' DefaultLength is locked whenever the profile value was read, even if the
                    ' lookup came back empty and no length was written.
                    DefaultLength.Locked = True
                End If
            End If

            ' Within this block Component Part Length is shown on every call.
            ComponentPartLength.Visible = True

            bXjmbFaceSet = False
            ' For extension jambs that are not grow profiles, the face comes from the selected
            ' profile answer's FloatValue. A positive face is shown locked and sets bXjmbFaceSet,
            ' while a face of 0 hides the question. bXjmbFaceSet then gates the plane-down write
            ' below.
            If strPartCategory = "Extension Jambs" AndAlso Not CSSharedFunctions.CC_IsGrowProfileWoodPart(CType(SourceWindow, Window)) Then
                sXjmbProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Profile", True, "")
                strFilter = "-"
                strFilter2 = "-"
                If sXjmbProfile IsNot Nothing AndAlso ComponentProfile.CurrentAnswer IsNot Nothing Then
                    XjmbFace.Visible = True
                    XjmbFace.CurrentFloatValue = ComponentProfile.CurrentAnswer.FloatValue
                    rXjmbFace = XjmbFace.CurrentFloatValue
                    If rXjmbFace > 0 Then
                        XjmbFace.Locked = True
                        bXjmbFaceSet = True
                    Else
                        XjmbFace.Visible = False
                    End If
                End If
            End If

            If strPartCategory = "Extension Jambs" Then
                If Not CSSharedFunctions.CC_IsGrowProfileWoodPart(CType(SourceWindow, Window)) Or _
                   (strWoodPartProfile.Contains("4254") Or strWoodPartProfile.Contains("4551") Or strWoodPartProfile.Contains("4255") Or strWoodPartProfile.Contains("4552") Or _
                    strWoodPartProfile.Contains("4264") Or strWoodPartProfile.Contains("4484") Or strWoodPartProfile.Contains("4873") Or strWoodPartProfile.Contains("4268") Or _
                    strWoodPartProfile.Contains("4485") Or strWoodPartProfile.Contains("4537") Or strWoodPartProfile.Contains("4486") Or strWoodPartProfile.Contains("4276") Or _
                    strWoodPartProfile.Contains("4553") Or strWoodPartProfile.Contains("4299") Or strWoodPartProfile.Contains("4483") Or strWoodPartProfile.Contains("ADAPT") Or _
                    strWoodPartProfile.Contains("4858")) Then
                    ' The plane-down default starts from the face value. For the listed generic
                    ' jamb profiles it is taken from the profile answer's FloatValue instead, and
                    ' bXjmbFaceSet is forced True. The inner list holds the same codes as the
                    ' outer one, so a grow profile reaches this point only through one of those
                    ' codes.
                    rXjmbPlaneDownVal = XjmbFace.CurrentFloatValue
                    If strWoodPartProfile.Contains("4254") Or strWoodPartProfile.Contains("4551") Or strWoodPartProfile.Contains("4858") Or strWoodPartProfile.Contains("4255") Or _
                       strWoodPartProfile.Contains("4552") Or strWoodPartProfile.Contains("4264") Or strWoodPartProfile.Contains("4484") Or strWoodPartProfile.Contains("4268") Or _
                       strWoodPartProfile.Contains("4485") Or strWoodPartProfile.Contains("4537") Or strWoodPartProfile.Contains("4486") Or strWoodPartProfile.Contains("4873") Or _
                       strWoodPartProfile.Contains("4276") Or strWoodPartProfile.Contains("4553") Or strWoodPartProfile.Contains("4299") Or strWoodPartProfile.Contains("4483") Or _
                       strWoodPartProfile.Contains("ADAPT") Then
                        rXjmbPlaneDownVal = ComponentProfile.CurrentAnswer.FloatValue
                        bXjmbFaceSet = True
                    End If
                    ' The plane-down is written only when the value is positive and a face was
                    ' set. SetCurrentAnswer receives the number as text, so 2.5 becomes "2.5".
                    If rXjmbPlaneDownVal > 0 AndAlso (Not XjmbPlaneDown Is Nothing And bXjmbFaceSet) Then
                        XjmbPlaneDown.Visible = True
                        XjmbPlaneDown.SetCurrentAnswer(CStr(rXjmbPlaneDownVal))
                    End If
                End If

                'Extension Jamb Bar Cope and Kerf Filters
                If KerfJamb IsNot Nothing Then
                    ' Kerf Jamb is fixed to Yes and locked for five profile codes. It is fixed to
                    ' No and locked for the other listed jamb profiles only when the visible
                    ' plane-down is above 0 and at most 1. Example: a 4264 profile with plane-down
                    ' 0.75 gets No locked, while the same profile with 1.5 is shown but left
                    ' unset.
                    sDefaultKerfJamb = "No"
                    rXjmbPlaneDown = 0
                    ' The plane-down is read only while its question is visible, so a hidden
                    ' plane-down counts as 0 and keeps Kerf Jamb hidden unless a Yes profile
                    ' applies.
                    If Not XjmbPlaneDown Is Nothing AndAlso XjmbPlaneDown.Visible Then
                        rXjmbPlaneDown = XjmbPlaneDown.CurrentFloatValue
                    End If
                    bSetKerfVal = False
                    If strWoodPartProfile.Contains("4276") Or strWoodPartProfile.Contains("4553") Or strWoodPartProfile.Contains("4299") Or strWoodPartProfile.Contains("4483") Or strWoodPartProfile.Contains("4550") Then
                        sDefaultKerfJamb = "Yes"
                        bSetKerfVal = True
                    ElseIf (strWoodPartProfile.Contains("4264") Or strWoodPartProfile.Contains("4484") Or strWoodPartProfile.Contains("4268") Or strWoodPartProfile.Contains("4485") Or _
                            strWoodPartProfile.Contains("4537") Or strWoodPartProfile.Contains("4486") Or strWoodPartProfile.Contains("4255") Or strWoodPartProfile.Contains("4552") Or _
                            strWoodPartProfile.Contains("4873")) AndAlso (rXjmbPlaneDown > 0 And rXjmbPlaneDown <= 1) Then
                        sDefaultKerfJamb = "No"
                        bSetKerfVal = True
                    End If
                    If bSetKerfVal Then
                        KerfJamb.Visible = True
                        ' The answer is set before locking, and CommonLocked is reset to None
                        ' alongside the lock.
                        KerfJamb.SetCurrentAnswer(sDefaultKerfJamb)
                        KerfJamb.Locked = True
                        KerfJamb.CommonLocked = CommonLock.None
                    End If
                    If Not bSetKerfVal And rXjmbPlaneDown > 0 Then
                        KerfJamb.Visible = True
                    End If
                End If
            End If

            ' PDL Bars show Tape Applied and Coped Ends with all their answers. Glazing Bead
            ' appears only when the current coped-ends answer's display name contains Sash.
            If strPartCategory = "PDL Bars" Then
                If TapeApplied IsNot Nothing Then
                    TapeApplied.Visible = True
                    TapeApplied.ShowAllAnswers()
                End If
                If CopedEnds IsNot Nothing Then
                    CopedEnds.Visible = True
                    CopedEnds.ShowAllAnswers()
                    If CopedEnds.CurrentAnswer.DisplayName.Contains("Sash") AndAlso GlazingBead IsNot Nothing Then
                        GlazingBead.Visible = True
                        GlazingBead.ShowAllAnswers()
                    End If
                End If
            End If

            strWoodPartProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Profile", True, "")
            ' Which Piece is offered for casings, extension jambs, stops and two profile groups.
            ' Sill nosings allow only Sill/Bottom, profile 2666 drops Sill/Bottom, and OG LUG
            ' allows only the two side pieces. The sash branch starts from no answers and adds the
            ' two sides only for profiles whose name contains L/S.
            If strPartCategory = "Exterior Casing" Or strPartCategory = "Extension Jambs" Or strPartCategory = "Stops" Or strWoodPartProfile.Contains("2666") Or strWoodPartProfile.Contains("OG LUG") Then
                If WhichPiece IsNot Nothing Then
                    WhichPiece.Visible = True
                    WhichPiece.ShowAllAnswers()
                    If strWoodPartProfile.Contains("SILL NSG") Or strWoodPartProfile.Contains("SILL NOSING") Then
                        WhichPiece.HideAllAnswers()
                        WhichPiece.Answers("Sill/Bottom").Visible = True
                    ElseIf strWoodPartProfile.Contains("2666") Then
                        WhichPiece.Answers("Sill/Bottom").Visible = False
                    ElseIf strWoodPartProfile.Contains("OG LUG") Then
                        WhichPiece.HideAllAnswers()
                        WhichPiece.Answers("Left Side (OSV)").Visible = True
                        WhichPiece.Answers("Right Side (OSV)").Visible = True
                    End If
                End If
            ElseIf strPartCategory = "Sash" AndAlso WhichPiece IsNot Nothing Then
                WhichPiece.Visible = True
                WhichPiece.HideAllAnswers()
                If strWoodPartProfile.Contains("L/S") Then
                    WhichPiece.Answers("Left Side (OSV)").Visible = True
                    WhichPiece.Answers("Right Side (OSV)").Visible = True
                End If
            End If

            'Grow Logic Starts
            If strWoodPartProfile IsNot Nothing AndAlso CSSharedFunctions.CC_IsGrowProfileWoodPart(CType(SourceWindow, Window)) Then
                ' A grow profile's width comes from one of two sources. A named profile uses
                ' attribute group 387 keyed by its name. A custom profile uses the Profile Width
                ' column of the wood-part profile table for the text typed in Custom WoodPart
                ' Profile. Either way the result is a "::" separated string whose first part is
                ' the default width.
                strFilter = "-"
                strFilter2 = "-"
                sGrowProfWidthAnswer = "No"
                bGeneratesProfWidthAnswer = False
                rGeneratesValue = 0
                rProfWidthValue = 0
                sGrowProfWidth = ""
                sCurrentCustomWidthProfile = ""
                If strWoodPartProfile.Contains("Custom") Then
                    ' The custom profile text is read only when that question exists in the
                    ' Component Parts group and is a text question with a value.
                    componentGroup = SourceWindow.QuestionGroups("Component Parts")
                    If componentGroup IsNot Nothing Then
                        customProfileQuestion = componentGroup.Questions("Custom WoodPart Profile")
                        If customProfileQuestion IsNot Nothing AndAlso customProfileQuestion.QuestionType = QuestionTypes.Text AndAlso customProfileQuestion.CurrentStringValue IsNot Nothing Then
                            sCurrentCustomWidthProfile = customProfileQuestion.CurrentStringValue
                        End If
                    End If
                End If

                If Not strWoodPartProfile.Contains("Custom") Then
                    sGrowProfWidth = CommonConstants.PK_LookupAttribute(SourceWindow, CStr(387), strWoodPartProfile, strFilter, strFilter2)
                ElseIf Not (sCurrentCustomWidthProfile Is Nothing) Or Not (sCurrentCustomWidthProfile = "") Then
                    sProfileWidthValue = ""
                    ' The loop keeps the first non-empty Profile Width value within each row. Exit
                    ' For leaves only the column loop, so a later row with a value replaces the
                    ' value from an earlier row. The table is disposed once reading is done.
                    dsWoodProf = CSSharedFunctions.BOM_GetWoodPartsProfile(SourceWindow.LibraryObject, sCurrentCustomWidthProfile)
                    If dsWoodProf IsNot Nothing Then
                        For Each dtWoodProfRow In dsWoodProf.Rows
                            If dtWoodProfRow IsNot Nothing Then
                                For Each dtWoodProfColumn In dsWoodProf.Columns
                                    sColumnName = dtWoodProfColumn.ColumnName.ToString()
                                    If sColumnName = "Profile Width" AndAlso Not IsDBNull(sColumnName = "Profile Width") AndAlso dtWoodProfRow(sColumnName).ToString() <> "" Then
                                        sProfileWidthValue = dtWoodProfRow(sColumnName).ToString()
                                        Exit For
                                    End If
                                Next
                            End If
                        Next
                        dsWoodProf.Dispose()
                    End If
                    sGrowProfWidth = sProfileWidthValue
                End If

                ' bGeneratesProfWidthAnswer marks profiles whose width is computed as plane-down
                ' plus an offset instead of being defaulted. The offset is 0.125 for the first
                ' group, 0.296875 for the special grow profiles, and 0 for ADAPT and the remaining
                ' jamb codes. The tests run in order, so a name that matches several groups takes
                ' the first.
                If strWoodPartProfile.Contains("4254") Or strWoodPartProfile.Contains("4551") Or strWoodPartProfile.Contains("4858") Or strWoodPartProfile.Contains("4255") Or _
                   strWoodPartProfile.Contains("4552") Or strWoodPartProfile.Contains("4873") Or strWoodPartProfile.Contains("4276") Or strWoodPartProfile.Contains("4553") Then
                    bGeneratesProfWidthAnswer = True
                    rGeneratesValue = 0.125
                ElseIf bIsSpecialGrowProfile Then
                    bGeneratesProfWidthAnswer = True
                    rGeneratesValue = 0.296875
                ElseIf strWoodPartProfile.Contains("ADAPT") Then
                    bGeneratesProfWidthAnswer = True
                    rGeneratesValue = 0
                ElseIf strWoodPartProfile.Contains("4264") Or strWoodPartProfile.Contains("4484") Or strWoodPartProfile.Contains("4268") Or strWoodPartProfile.Contains("4485") Or _
                       strWoodPartProfile.Contains("4537") Or strWoodPartProfile.Contains("4486") Or strWoodPartProfile.Contains("4299") Or strWoodPartProfile.Contains("4483") Then
                    bGeneratesProfWidthAnswer = True
                    rGeneratesValue = 0
                End If

                ' An empty width string leaves ProfileWidth and its answers untouched. Otherwise
                ' every answer is hidden first. The question then becomes eligible to show when
                ' the first part, parsed by Frac2Num, is above 0 or is the literal VARIES.
                If sGrowProfWidth <> "" Then
                    sDefaultProfWidthString = ""
                    sPossibleWidthValue = ""
                    rPossibleWidthsXafce = 0
                    rSelectedXafce = 0
                    rRecommWidth = 0
                    sPossibleWidths = Split(sGrowProfWidth, "::")
                    ProfileWidth.HideAllAnswers()
                    If UBound(sPossibleWidths) >= 0 Then
                        If sPossibleWidths(0) IsNot Nothing Then
                            sDefaultProfWidthString = sPossibleWidths(0)
                        End If
                        ' VARIES skips the numeric parse and makes the width eligible to show
                        ' straight away.
                        If sDefaultProfWidthString <> "VARIES" Then
                            rSelectedXafce = CSng(CommonConstants.Frac2Num(sDefaultProfWidthString))
                            If UBound(sPossibleWidths) >= 2 AndAlso sPossibleWidths(2) IsNot Nothing Then
                                rRecommWidth = CSng(CommonConstants.Frac2Num(sPossibleWidths(2)))
                            Else
                                rRecommWidth = rSelectedXafce
                            End If
                            rRecommWidth = rSelectedXafce
                            If rSelectedXafce > 0 Then
                                sGrowProfWidthAnswer = "Yes"
                            End If
                            If UBound(sPossibleWidths) = 1 Then
                                sPossibleWidthValue = sPossibleWidths(1)
                                If IsNumeric(sPossibleWidthValue) Then
                                    rPossibleWidthsXafce = CSng(sPossibleWidthValue)
                                    If ProfileWidth Is Nothing AndAlso rSelectedXafce >= 0 Then
                                        sGrowProfWidthAnswer = "Yes"
                                    End If
                                End If
                            End If
                        Else
                            sGrowProfWidthAnswer = "Yes"
                        End If
                    End If

                    ' A generated width is plane-down plus the group offset, then locked. Example:
                    ' plane-down 2.5 gives 2.625 for a first-group profile and 2.796875 for a
                    ' special grow profile. This reads the plane-down written in the
                    ' extension-jamb step above, so that step must run first. For other profiles,
                    ' SetDefaultAnswer receives True when the recommended width is non-zero.
                    If sGrowProfWidthAnswer = "Yes" And Not (sDefaultProfWidthString = "") Then
                        ProfileWidth.Visible = True
                        If Not bGeneratesProfWidthAnswer Then
                            ProfileWidth.SetDefaultAnswer(rRecommWidth <> 0)
                        Else
                            rPlaneDownValue = XjmbPlaneDown.CurrentFloatValue
                            rProfWidthValue = rPlaneDownValue + rGeneratesValue
                            ProfileWidth.CurrentFloatValue = rProfWidthValue
                            ProfileWidth.SetDefaultAnswer(rProfWidthValue <> 0)
                            ProfileWidth.Locked = True
                            ProfileWidth.CommonLocked = CommonLock.None
                        End If
                    End If
                    ' Width validation runs only when a width string was found, and the window is
                    ' passed in.
                    ValidateCurrentQuestion(ProfileWidth, CType(SourceWindow, Window))
                End If
            End If

            bIsGrowProfileThicknessWoodPart = CSSharedFunctions.CC_IsGrowProfileThicknessWoodPart(CType(SourceWindow, Window))
            ' Thickness uses the group 387 lookup again with VARIES as the filter, and the result
            ' is parsed like the width: the first part is the default thickness and the third is
            ' the recommended one. The step is gated on strCustomFilters, which at this point
            ' holds the most recent lookup result above, normally the default-length one.
            If bIsGrowProfileThicknessWoodPart AndAlso strCustomFilters <> "" Then
                sProfThicknessAnswer = "No"
                sDefaultProfThickString = ""
                sPossibleThickValue = ""
                rPossThicknessXafce = 0
                rActualThickness = 0
                rRecommThickness = 0
                strFilter = "VARIES"
                strFilter2 = "-"
                sProfThicknessCompProf = CommonConstants.PK_LookupAttribute(SourceWindow, CStr(387), strWoodPartProfile, strFilter, strFilter2)
                sProfileThicknessComp = Split(sProfThicknessCompProf, "::")
                ProfileThickness.HideAllAnswers()
                If UBound(sProfileThicknessComp) >= 0 Then
                    If sProfileThicknessComp(0) IsNot Nothing Then
                        sDefaultProfThickString = sProfileThicknessComp(0)
                    End If
                    ' The default thickness goes through Frac2Num, and only a value above 0 lets
                    ' ProfileThickness be shown below.
                    rActualThickness = CSng(CommonConstants.Frac2Num(sDefaultProfThickString))
                    If UBound(sProfileThicknessComp) >= 2 AndAlso sProfileThicknessComp(2) IsNot Nothing Then
                        rRecommThickness = CSng(CommonConstants.Frac2Num(sProfileThicknessComp(2)))
                    Else
                        rRecommThickness = rActualThickness
                    End If
                    If rActualThickness > 0 Then
                        sProfThicknessAnswer = "Yes"
                    End If
                End If
                If UBound(sProfileThicknessComp) = 1 Then
                    sPossibleThickValue = sProfileThicknessComp(1)
                    If IsNumeric(sPossibleThickValue) Then
                        rPossThicknessXafce = CSng(sPossibleThickValue)
                        If ProfileThickness Is Nothing AndAlso rActualThickness >= 0 Then
                            sProfThicknessAnswer = "Yes"
                        End If
                    End If
                End If
                If sProfThicknessAnswer = "Yes" And Not (sDefaultProfThickString = "") Then
                    ProfileThickness.Visible = True
                End If
                ValidateCurrentQuestion(ProfileThickness, CType(SourceWindow, Window))
            End If

            ' A sill nosing casing shows Notch Nosing Ends, and Notch Length follows when that
            ' answer's display name is Yes.
            If strPartCategory = "Exterior Casing" And (strWoodPartProfile.Contains("SILL NSG") Or strWoodPartProfile.Contains("SILL NOSING")) Then
                NotchNosingEnds.Visible = True
                NotchNosingEnds.ShowAllAnswers()
                If NotchNosingEnds.CurrentAnswer.DisplayName = "Yes" AndAlso NotchLength IsNot Nothing Then
                    NotchLength.Visible = True
                End If
            End If

            ' The chosen piece is read once here and drives the hardware, lock, radius, screen
            ' prep and miter rules below.
            sWhichPiece = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Which Piece", True, "")

            ' Operator Covers and Stops choose their Type of Unit answers by profile code. The
            ' bHideTypeOfUnit list from the start, plus two other codes, hide the question
            ' entirely. The code groups are tested in order, so a profile matching an earlier
            ' group never reaches a later one.
            If strPartCategory = "Operator Covers" Or strPartCategory = "Stops" Then
                If TypeofUnit IsNot Nothing Then
                    TypeofUnit.Visible = True
                    If strWoodPartProfile.Contains("4059") Or strWoodPartProfile.Contains("4065") Or strWoodPartProfile.Contains("4193") Or strWoodPartProfile.Contains("4192") Then
                        TypeofUnit.Answers("French Casement").Visible = True
                    ElseIf strWoodPartProfile.Contains("4698") Or strWoodPartProfile.Contains("4699") Or strWoodPartProfile.Contains("4700") Or strWoodPartProfile.Contains("4701") Or _
                           strWoodPartProfile.Contains("4710") Or strWoodPartProfile.Contains("4714") Or strWoodPartProfile.Contains("4806") Or strWoodPartProfile.Contains("4631") Or _
                           strWoodPartProfile.Contains("4682") Or strWoodPartProfile.Contains("4678") Or strWoodPartProfile.Contains("4637") Or strWoodPartProfile.Contains("4859") Or _
                           strWoodPartProfile.Contains("4860") Or strWoodPartProfile.Contains("4861") Or strWoodPartProfile.Contains("4862") Or strWoodPartProfile.Contains("4875") Or _
                           strWoodPartProfile.Contains("4876") Then
                        TypeofUnit.Answers("Direct Set").Visible = True
                    ElseIf strWoodPartProfile.Contains("2108") Then
                        TypeofUnit.Answers("Awning").Visible = True
                    ElseIf strWoodPartProfile.Contains("4398") Or bHideTypeOfUnit Or strWoodPartProfile.Contains("2759") Then
                        TypeofUnit.Visible = False
                    ElseIf strWoodPartProfile.Contains("4205") Then
                        TypeofUnit.Answers("Casement (Heritage Series)").Visible = True
                        TypeofUnit.Answers("Casement (Ultra Series)").Visible = True
                        TypeofUnit.Answers("French Casement (Heritage Series)").Visible = True
                        TypeofUnit.Answers("French Casement (Ultra Series)").Visible = True
                        TypeofUnit.Answers("Awning (Heritage Series)").Visible = True
                        TypeofUnit.Answers("Awning (Ultra Series)").Visible = True
                    Else
                        TypeofUnit.Answers("French Casement").Visible = True
                        TypeofUnit.Answers("Casement").Visible = True
                        TypeofUnit.Answers("Awning").Visible = True
                    End If
                End If

                ' Unit Hinging, for Operator Covers only, follows the type just read. Plain
                ' casement is tested first and excludes French, so a French Casement type falls
                ' through to the third branch. Example: "Casement (Heritage Series)" contains
                ' Casement but not French, so Left, Right and None/No Prep show.
                sTypeOfUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Type of Unit", True, "")
                If strPartCategory = "Operator Covers" AndAlso UnitHinging IsNot Nothing Then
                    UnitHinging.Visible = True
                    If sTypeOfUnit.Contains("Casement") And Not sTypeOfUnit.Contains("French") Then
                        UnitHinging.HideAllAnswers()
                        UnitHinging.Answers("Left").Visible = True
                        UnitHinging.Answers("Right").Visible = True
                        UnitHinging.Answers("None/No Prep").Visible = True
                    ElseIf sTypeOfUnit.Contains("Awning") Then
                        UnitHinging.HideAllAnswers()
                        UnitHinging.Answers("Venting").Visible = True
                        UnitHinging.Answers("None/No Prep").Visible = True
                    ElseIf sTypeOfUnit.Contains("French Casement") Then
                        UnitHinging.HideAllAnswers()
                        UnitHinging.Answers("Left - Right").Visible = True
                        UnitHinging.Answers("None/No Prep").Visible = True
                    End If
                End If

                ' Prep for Operator appears for casement or awning units hinged Left, Right or
                ' Venting, and for French casements hinged Left - Right. In both cases the Evo
                ' answer is removed unless the profile name contains VLUXE.
                sUnitHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit Hinging", True, "")
                If (sTypeOfUnit.Contains("Casement") Or sTypeOfUnit.Contains("Awning")) And Not sTypeOfUnit.Contains("French") And (sUnitHinging.Contains("Left") Or sUnitHinging.Contains("Right") Or sUnitHinging.Contains("Venting")) Then
                    If PrepForOperator IsNot Nothing Then
                        PrepForOperator.Visible = True
                        If Not strWoodPartProfile.Contains("VLUXE") Then
                            PrepForOperator.Answers.SetVisible(False, "Evo")
                        End If
                    End If
                ElseIf sTypeOfUnit.Contains("French Casement") And sUnitHinging = "Left - Right" AndAlso PrepForOperator IsNot Nothing Then
                    PrepForOperator.Visible = True
                    If Not strWoodPartProfile.Contains("VLUXE") Then
                        PrepForOperator.Answers.SetVisible(False, "Evo")
                    End If
                End If

                ' Awning units lose the two arm answers and every other type loses Roto. This
                ' happens whether or not the question was made visible above.
                If Not sTypeOfUnit.Contains("Awning") Then
                    If PrepForOperator IsNot Nothing Then
                        PrepForOperator.Answers.SetVisible(False, "Roto")
                    End If
                ElseIf PrepForOperator IsNot Nothing Then
                    PrepForOperator.Answers.SetVisible(False, "Dual Arm")
                    PrepForOperator.Answers.SetVisible(False, "Single Arm")
                End If

                ' For the 4214 awning side pieces this replaces everything above with just two
                ' answers.
                If sTypeOfUnit.Contains("Awning") And strWoodPartProfile.Contains("4214") And (sWhichPiece = "Right Side (OSV)" Or sWhichPiece = "Left Side (OSV)") AndAlso PrepForOperator IsNot Nothing Then
                    PrepForOperator.Visible = True
                    PrepForOperator.HideAllAnswers()
                    PrepForOperator.Answers("None").Visible = True
                    PrepForOperator.Answers("Marvel").Visible = True
                End If

                ' Prep for Hardware is shown for a 4201 awning sill piece, with its answers left
                ' as they are.
                If sTypeOfUnit.Contains("Awning") And strWoodPartProfile.Contains("4201") And sWhichPiece = "Sill/Bottom" Then
                    If PrepForHardware IsNot Nothing Then
                        PrepForHardware.Visible = True
                    End If
                End If
            ElseIf strPartCategory = "Glazing Bead" And strWoodPartProfile.Contains("1033") Then
                If TypeofUnit IsNot Nothing Then
                    TypeofUnit.Visible = True
                    TypeofUnit.Answers("For Insulated Glass").Visible = True
                    TypeofUnit.Answers("For Single Glazed Glass").Visible = True
                End If
            ElseIf strPartCategory = "Sash" Then
                ' Sash profiles branch on code. 6767 offers the two active/fixed hinging choices,
                ' 1449 offers unit types and then sash types for the chosen type, and L/S offers
                ' four hardware preps. For L/S, Lock Handle Location appears once a prep other
                ' than None is chosen.
                If strWoodPartProfile.Contains("6767") Then
                    UnitHinging.Visible = True
                    If UnitHinging IsNot Nothing Then
                        UnitHinging.HideAllAnswers()
                        UnitHinging.Answers("Active - Fixed").Visible = True
                        UnitHinging.Answers("Fixed - Active").Visible = True
                    End If
                ElseIf strWoodPartProfile.Contains("1449") Then
                    If TypeofUnit IsNot Nothing Then
                        TypeofUnit.Visible = True
                        TypeofUnit.Answers.SetVisible(True, "Double Hung")
                        TypeofUnit.Answers.SetVisible(True, "Sliding Window")
                        TypeofUnit.Answers.SetVisible(True, "Triple Sliding Window")
                    End If
                    ' The sash type list depends on the unit type just read back. An unanswered or
                    ' unlisted type leaves every sash answer hidden.
                    sSashUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Type of Unit", True, "")
                    If SashType IsNot Nothing Then
                        SashType.Visible = True
                        SashType.HideAllAnswers()
                        If sSashUnitType = "Double Hung" Then
                            SashType.Answers.SetVisible(True, "Bottom Sash")
                        ElseIf sSashUnitType = "Sliding Window" Then
                            SashType.Answers.SetVisible(True, "Active Right (OSV)")
                            SashType.Answers.SetVisible(True, "Active Left (OSV)")
                        ElseIf sSashUnitType = "Triple Sliding Window" Then
                            SashType.Answers.SetVisible(True, "Left Flanker (OSV)")
                            SashType.Answers.SetVisible(True, "Right Flanker (OSV)")
                        End If
                    End If
                ElseIf strWoodPartProfile.Contains("L/S") Then
                    If PrepForHardware IsNot Nothing Then
                        PrepForHardware.Visible = True
                        PrepForHardware.HideAllAnswers()
                        PrepForHardware.Answers.SetVisible(True, "None")
                        PrepForHardware.Answers.SetVisible(True, "100 Series")
                        PrepForHardware.Answers.SetVisible(True, "300 Series")
                        PrepForHardware.Answers.SetVisible(True, "180 Inset Handle")
                    End If
                    sPrepForHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Prep for Hardware", True, "")
                    If LockHandleLocation IsNot Nothing AndAlso Not (sPrepForHardware = "None") And Not (sPrepForHardware = "") Then
                        LockHandleLocation.Visible = True
                    End If
                End If
            End If

            If (strWoodPartProfile.Contains("4056") Or strWoodPartProfile.Contains("4058") And (sWhichPiece = "Left Side (OSV)" Or sWhichPiece = "Right Side (OSV)")) AndAlso Pre106 IsNot Nothing Then
                Pre106.Visible = True
            End If

            ' The lock questions cascade, and each is read back from the window before the next.
            ' For Lock Side appears for side pieces of the listed profiles. Number of Locks
            ' follows when that is Yes and the profile is not in the second list. End or Center
            ' Stop follows for 2 or 3 locks, with all answers, or for 1 lock, with End only. Stop
            ' Location follows when End is chosen.
            If (strWoodPartProfile.Contains("4066") Or strWoodPartProfile.Contains("4060") Or strWoodPartProfile.Contains("4204") Or strWoodPartProfile.Contains("4206") Or _
                strWoodPartProfile.Contains("4144") Or strWoodPartProfile.Contains("4058") Or strWoodPartProfile.Contains("4214") Or strWoodPartProfile.Contains("4236")) And _
               (sWhichPiece.Contains("Left") Or sWhichPiece.Contains("Right")) Then
                If ForLockSide IsNot Nothing Then
                    ForLockSide.Visible = True
                End If
                sForLockSide = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "For Lock Side", True, "")
                sLockUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Type of Unit", True, "")
                If sForLockSide = "Yes" And Not (strWoodPartProfile.Contains("4214") Or strWoodPartProfile.Contains("4058") Or strWoodPartProfile.Contains("4204") Or strWoodPartProfile.Contains("4060") Or strWoodPartProfile.Contains("4236")) AndAlso NumberOfLocks IsNot Nothing Then
                    NumberOfLocks.Visible = True
                    ' Casement and awning units get the same 0 to 3 answers. Any other unit type
                    ' shows the question with its answers as they were.
                    If sLockUnitType.Contains("Casement") And Not sLockUnitType.Contains("French") Then
                        NumberOfLocks.HideAllAnswers()
                        NumberOfLocks.Answers("0").Visible = True
                        NumberOfLocks.Answers("1").Visible = True
                        NumberOfLocks.Answers("2").Visible = True
                        NumberOfLocks.Answers("3").Visible = True
                    ElseIf sLockUnitType.Contains("Awning") Then
                        NumberOfLocks.HideAllAnswers()
                        NumberOfLocks.Answers("0").Visible = True
                        NumberOfLocks.Answers("1").Visible = True
                        NumberOfLocks.Answers("2").Visible = True
                        NumberOfLocks.Answers("3").Visible = True
                    End If
                End If
                sNumberOfLocks = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Number of Locks", True, "")
                If (sNumberOfLocks = "2" Or sNumberOfLocks = "3") And Not strWoodPartProfile.Contains("4204") Then
                    If EndOrCenterStop IsNot Nothing Then
                        EndOrCenterStop.Visible = True
                    End If
                ElseIf sNumberOfLocks = "1" And Not strWoodPartProfile.Contains("4204") AndAlso EndOrCenterStop IsNot Nothing Then
                    EndOrCenterStop.Visible = True
                    EndOrCenterStop.HideAllAnswers()
                    EndOrCenterStop.Answers("End").Visible = True
                End If
                sEndOrCenterStop = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "End or Center Stop", True, "")
                If sEndOrCenterStop = "End" AndAlso StopLocation IsNot Nothing Then
                    StopLocation.Visible = True
                End If
            End If

            'Only display radius option when appropriate
            If sWhichPiece = "Head/Top" Or sWhichPiece.Contains("Left Side") Or sWhichPiece.Contains("Right Side") Or strPartCategory = "PDL Bars" Or strPartCategory = "Glazing Bead" Or strPartCategory = "Interior Casing" Then
                ' Radius is offered for head and side pieces and for the three listed categories.
                ' It is then withdrawn again for OG LUG and L/S profiles.
                If Radius IsNot Nothing Then
                    Radius.Visible = True
                End If
                If strWoodPartProfile.Contains("OG LUG") Or strWoodPartProfile.Contains("L/S") Then
                    Radius.Visible = False
                End If
            End If

            ' Answering Yes to For Radius/Geometric Unit reveals the shape and description
            ' questions. Any other answer leaves them as they were.
            strRadiusUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "For Radius/Geometric Unit", True, "")
            If strRadiusUnit = "Yes" AndAlso UnitShape IsNot Nothing Then
                UnitShape.Visible = True
            End If
            If strRadiusUnit = "Yes" AndAlso RadiusDescription IsNot Nothing Then
                RadiusDescription.Visible = True
            End If

            ' Screen prep starts as allowed only for Stops. It is then cancelled for head or sill
            ' pieces and for the listed profile codes, and in every other case the question is
            ' hidden.
            bShowScreenPrep = False
            If strPartCategory = "Stops" Then
                bShowScreenPrep = True
            End If
            If sWhichPiece.Contains("Head") Or sWhichPiece.Contains("Sill") Then
                bShowScreenPrep = False
            End If
            If strWoodPartProfile.Contains("4057") Or strWoodPartProfile.Contains("4144") Or strWoodPartProfile.Contains("4306") Or strWoodPartProfile.Contains("4362") Or _
               strWoodPartProfile.Contains("4635") Or strWoodPartProfile.Contains("4631") Or strWoodPartProfile.Contains("4113") Or strWoodPartProfile.Contains("4074") Or _
               strWoodPartProfile.Contains("4090") Or strWoodPartProfile.Contains("4083") Or strWoodPartProfile.Contains("4089") Or strWoodPartProfile.Contains("4698") Or _
               strWoodPartProfile.Contains("4699") Or strWoodPartProfile.Contains("4700") Or strWoodPartProfile.Contains("4701") Or strWoodPartProfile.Contains("4206") Or _
               strWoodPartProfile.Contains("4236") Then
                bShowScreenPrep = False
            End If
            If bShowScreenPrep Then
                If ScreenPrep IsNot Nothing Then
                    ScreenPrep.Visible = True
                End If
            Else
                ScreenPrep.Visible = False
            End If

            strSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Species", True, "")
            ' The free-text custom species question appears only when Species is answered Custom.
            If strSpecies = "Custom" AndAlso CustomWoodPartSpecies IsNot Nothing Then
                CustomWoodPartSpecies.Visible = True
            End If

            ' And binds tighter than Or, so this condition is three alternatives. They are any
            ' Glazing Bead; an Exterior Casing that is not a sill nosing and has a piece chosen;
            ' or a Stops part with one of two exact profile names.
            If strPartCategory = "Glazing Bead" Or _
               strPartCategory = "Exterior Casing" And Not (strWoodPartProfile.Contains("SILL NSG") Or strWoodPartProfile.Contains("SILL NOSING")) And Not (sWhichPiece = "") Or _
               strPartCategory = "Stops" And (strWoodPartProfile = "DIRECT SET IMPACT STOP (4714)" Or strWoodPartProfile = "FILLER 1-3/4 TRANSOM DH (2384)") Then
                If MiteredEnds IsNot Nothing Then
                    MiteredEnds.Visible = True
                    MiteredEnds.ShowAllAnswers()
                End If
                ' Top Only is withdrawn unless the profile is the transom filler on a left or
                ' right piece.
                If Not (strWoodPartProfile = "FILLER 1-3/4 TRANSOM DH (2384)" And (sWhichPiece.Contains("Left") Or sWhichPiece.Contains("Right"))) Then
                    MiteredEnds.Answers.SetVisible(False, "Top Only")
                End If
            End If

            ' An exterior casing side piece with mitered ends Yes asks which unit sits below it,
            ' and that answer picks the miter-bottom question. Window offers the nosing miter and
            ' the sliding patio door offers only Fiberglass. The two door types each offer the
            ' sill list minus four answers.
            If strPartCategory = "Exterior Casing" And Not (strWoodPartProfile.Contains("SILL NSG") Or strWoodPartProfile.Contains("SILL NOSING")) And Not (sWhichPiece = "") AndAlso _
               sWhichPiece IsNot Nothing AndAlso (sWhichPiece.Contains("Left") Or sWhichPiece.Contains("Right")) AndAlso _
               MiteredEnds IsNot Nothing AndAlso MiteredEnds.CurrentAnswer.StringValue = "Yes" Then
                TypeofUnitBottomAngle.Visible = True
                TypeofUnitBottomAngle.ShowAllAnswers()
                If TypeofUnitBottomAngle IsNot Nothing Then
                    sBottomAngleUnit = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Type of Unit (Bottom Angle)", True, "")
                    If sBottomAngleUnit = "Window" Then
                        MiterBottomforNosing.Visible = True
                        MiterBottomforNosing.ShowAllAnswers()
                    ElseIf sBottomAngleUnit = "Garden Aire Sliding Patio Door" Then
                        MiterBottomForSill.Visible = True
                        MiterBottomForSill.HideAllAnswers()
                        MiterBottomForSill.Answers("Fiberglass").Visible = True
                    ElseIf sBottomAngleUnit = "Manor Outswing Door" Or sBottomAngleUnit = "Traditional Inswing Door" Then
                        MiterBottomForSill.Visible = True
                        MiterBottomForSill.ShowAllAnswers()
                        If sBottomAngleUnit = "Manor Outswing Door" Then
                            MiterBottomForSill.Answers("Oak - Edge Glue").Visible = False
                            MiterBottomForSill.Answers("Mahogany - Edge Glue").Visible = False
                            MiterBottomForSill.Answers("Mahogany - No Edge Glue").Visible = False
                            MiterBottomForSill.Answers("Fiberglass").Visible = False
                        ElseIf sBottomAngleUnit = "Traditional Inswing Door" Then
                            MiterBottomForSill.Answers("Oak").Visible = False
                            MiterBottomForSill.Answers("Mahogany").Visible = False
                            MiterBottomForSill.Answers("Aluminum").Visible = False
                            MiterBottomForSill.Answers("Fiberglass").Visible = False
                        End If
                    End If
                End If
            End If

            'Pandora #877 - components - species by cattype
            If Species IsNot Nothing Then
                ' The lookup key is a fixed series string joined to the part category, so the
                ' series answer read earlier does not affect it. Each species answer is shown only
                ' when group 350 returns "True" for that key, the Species filter and the answer's
                ' backend name.
                strSeries = "Heritage Series"
                strBasicWindowLookup = strSeries & "::" & strPartCategory
                If strBasicWindowLookup <> "" Then
                    strFilter = "Species"
                    Species.Visible = True
                    Species.HideAllAnswers()
                    For Each speciesAnswer In Species.Answers
                        strCustomFilters = CommonConstants.PK_LookupAttribute(SourceWindow, CStr(350), strBasicWindowLookup, strFilter, speciesAnswer.BackendName)
                        If strCustomFilters = "True" Then
                            speciesAnswer.Visible = True
                        End If
                    Next
                End If
                ' Profile overrides follow in order, so later ones win. A FORGENT profile allows
                ' only Pine, three codes remove the pine and fir answers, and codes 2647 and 9834
                ' each cut the list to one answer.
                If strWoodPartProfile.Contains("FORGENT") Then
                    Species.HideAllAnswers()
                    Species.Visible = True
                    Species.Answers("Pine").Visible = True
                End If
                If strWoodPartProfile.Contains("2597") Or strWoodPartProfile.Contains("2579") Or strWoodPartProfile.Contains("2645") Then
                    Species.Answers("Pine").Visible = False
                    Species.Answers("Knotty Pine").Visible = False
                    Species.Answers("Mixed Grain Fir").Visible = False
                    Species.Answers("Vertical Grain Fir").Visible = False
                End If
                If strWoodPartProfile.Contains("2647") Then
                    Species.HideAllAnswers()
                    Species.Answers("Pine").Visible = True
                End If
                If strWoodPartProfile.Contains("9834") Then
                    Species.HideAllAnswers()
                    Species.Answers("PVC").Visible = True
                End If
                ' Species is validated here with the window passed, and it is not repeated in the
                ' final pass.
                ValidateCurrentQuestion(Species, CType(SourceWindow, Window))
            End If

            strWoodPartProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Profile", True, "")
            If strPartCategory = "Exterior Casing" Then
                bBackbandProfile = False
                ' Backband Applied is offered only for these two profile codes under Exterior
                ' Casing.
                If strWoodPartProfile.Contains("2821") Or strWoodPartProfile.Contains("2826") Then
                    bBackbandProfile = True
                End If
                If bBackbandProfile AndAlso BackbandApplied IsNot Nothing Then
                    BackbandApplied.Visible = True
                    BackbandApplied.ShowAllAnswers()
                End If
            End If

            ' Backbevel Casing shows for every non-nosing exterior casing. Profile 2803 forces Yes
            ' by hiding No and setting Yes.
            If strPartCategory = "Exterior Casing" And Not (strWoodPartProfile.Contains("SILL NSG") Or strWoodPartProfile.Contains("SILL NOSING")) AndAlso BackbevelCasing IsNot Nothing Then
                BackbevelCasing.Visible = True
                BackbevelCasing.ShowAllAnswers()
                If strWoodPartProfile.Contains("2803") Then
                    BackbevelCasing.Answers("No").Visible = False
                    BackbevelCasing.SetCurrentAnswer("Yes")
                End If
            End If

            If ComponentPartLength IsNot Nothing Then
                ComponentPartLength.Visible = True
            End If

            ' Finish choices depend on location and profile. Interior parts get one of three
            ' lists, exterior parts get a shorter one, and any other location keeps FinishType as
            ' it was. Because of the branch order, an Interior Casing takes the second list
            ' whenever bIsForgentWoodPart is set. K-Kron2 goes into keepList whenever one of the
            ' two interior lists that include it is chosen.
            strLocation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Location", True, "")
            If FinishType IsNot Nothing Then
                If strLocation = "Interior Part" And Not strWoodPartProfile.Contains("FORGENT") And Not (strPartCategory = "Interior Casing") Then
                    FinishType.HideAllAnswers()
                    FinishType.Answers("Primed Latex").Visible = True
                    FinishType.Answers("KP2 Primed").Visible = True
                    FinishType.Answers("Unfinished").Visible = True
                    FinishType.Answers("Double Coat Clear").Visible = True
                    FinishType.Answers("Stain with Double Coat Sealer").Visible = True
                    FinishType.Answers("Colored Prefinish").Visible = True
                    FinishType.Answers("K-Kron2").Visible = True
                    keepList.Add("K-Kron2")
                    FinishType.Answers("Interior Paint").Visible = True
                    FinishType.Visible = True
                ElseIf strLocation = "Interior Part" And (bIsForgentWoodPart Or strWoodPartProfile.Contains("FORGENT")) Then
                    FinishType.HideAllAnswers()
                    FinishType.Answers("Primed Latex").Visible = True
                    FinishType.Answers("Unfinished").Visible = True
                    FinishType.Answers("Stain with Double Coat Sealer").Visible = True
                    FinishType.Answers("Double Coat Clear").Visible = True
                    FinishType.Answers("Interior Paint").Visible = True
                    FinishType.Visible = True
                ElseIf strLocation = "Interior Part" And strPartCategory = "Interior Casing" Then
                    FinishType.HideAllAnswers()
                    FinishType.Answers("Primed Latex").Visible = True
                    FinishType.Answers("KP2 Primed").Visible = True
                    FinishType.Answers("Unfinished").Visible = True
                    FinishType.Answers("Double Coat Clear").Visible = True
                    FinishType.Answers("Stain with Double Coat Sealer").Visible = True
                    FinishType.Answers("Colored Prefinish").Visible = True
                    FinishType.Answers("K-Kron2").Visible = True
                    keepList.Add("K-Kron2")
                    FinishType.Answers("Interior Paint").Visible = True
                    FinishType.Visible = True
                ElseIf strLocation = "Exterior Part" Then
                    FinishType.HideAllAnswers()
                    FinishType.Answers("Primed Latex").Visible = True
                    FinishType.Answers("KP2 Primed").Visible = True
                    FinishType.Answers("Unfinished").Visible = True
                    FinishType.Answers("K-Kron2").Visible = True
                    FinishType.Visible = True
                End If
                ' Profile 2647 then limits the list to K-Kron2, whatever the location.
                If strWoodPartProfile.Contains("2647") Then
                    FinishType.HideAllAnswers()
                    FinishType.Answers("K-Kron2").Visible = True
                End If
            End If

            ' Colors are listed only for finishes other than primed and unfinished. Each color is
            ' shown when group 10 returns "True" for the finish and the color.
            strFinishType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Finish Type", True, "")
            If color IsNot Nothing AndAlso Not strFinishType.Contains("Primed") And Not (strFinishType = "Unfinished") Then
                color.Visible = True
                color.HideAllAnswers()
                For Each colorAnswer In color.Answers
                    strCustomFilters = CommonConstants.PK_LookupAttribute(SourceWindow, CStr(10), strFinishType, colorAnswer.BackendName, "-")
                    If strCustomFilters = "True" Then
                        colorAnswer.Visible = True
                    End If

                    ' For some finish and color pairs a preview image path is attached. It is set
                    ' on the answer whether or not that answer ended visible.
                    If strFinishType = "Mica 70% Fluoropolymer" Then
                        Select Case colorAnswer.BackendName
                            Case "Autumn Spice", "Cafe Noir", "Cashmere Pearl", "Driftwood", "Espresso", "Golden Harvest", "Hazelnut", "Pearlescent White", "Pesto"
                                If colorAnswer.BackendName = "Autumn Spice" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MAS.gif"
                                ElseIf colorAnswer.BackendName = "Cafe Noir" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MCN.gif"
                                ElseIf colorAnswer.BackendName = "Cashmere Pearl" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MCP.gif"
                                ElseIf colorAnswer.BackendName = "Driftwood" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MDW.gif"
                                ElseIf colorAnswer.BackendName = "Espresso" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MES.gif"
                                ElseIf colorAnswer.BackendName = "Golden Harvest" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MGH.gif"
                                ElseIf colorAnswer.BackendName = "Hazelnut" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MHZ.gif"
                                ElseIf colorAnswer.BackendName = "Pearlescent White" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MPW.gif"
                                ElseIf colorAnswer.BackendName = "Pesto" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MPT.gif"
                                End If
                        End Select
                    ElseIf strFinishType = "70% Fluoropolymer" Then
                        Select Case colorAnswer.BackendName
                            Case "Antique Red", "Bayleaf", "Butterscotch", "Cape Cod", "Frosted Jade", "Kiwi", "Manchester", "Merlot", "Patriotic Blue", "Pumpkin Spice", "Sand", "Waterford"
                                If colorAnswer.BackendName = "Antique Red" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-AR.gif"
                                ElseIf colorAnswer.BackendName = "Bayleaf" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-BL.gif"
                                ElseIf colorAnswer.BackendName = "Butterscotch" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-BS.gif"
                                ElseIf colorAnswer.BackendName = "Cape Cod" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-CC.gif"
                                ElseIf colorAnswer.BackendName = "Frosted Jade" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-FJ.gif"
                                ElseIf colorAnswer.BackendName = "Kiwi" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-KI.gif"
                                ElseIf colorAnswer.BackendName = "Manchester" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MN.gif"
                                ElseIf colorAnswer.BackendName = "Merlot" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-ML.gif"
                                ElseIf colorAnswer.BackendName = "Patriotic Blue" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-PB.gif"
                                ElseIf colorAnswer.BackendName = "Pumpkin Spice" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-PS.gif"
                                ElseIf colorAnswer.BackendName = "Sand" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-SN.gif"
                                ElseIf colorAnswer.BackendName = "Waterford" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-WF.gif"
                                End If
                        End Select
                    ElseIf strFinishType = "K-Kron2" Then
                        Select Case colorAnswer.BackendName
                            Case "Antique Red", "Bayleaf", "Butterscotch", "Cape Cod", "Frosted Jade", "Kiwi", "Manchester", "Merlot", "Patriotic Blue", "Pumpkin Spice", "Sand", "Waterford"
                                If colorAnswer.BackendName = "Antique Red" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-AR.gif"
                                ElseIf colorAnswer.BackendName = "Bayleaf" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-BL.gif"
                                ElseIf colorAnswer.BackendName = "Butterscotch" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-BS.gif"
                                ElseIf colorAnswer.BackendName = "Cape Cod" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-CC.gif"
                                ElseIf colorAnswer.BackendName = "Frosted Jade" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-FJ.gif"
                                ElseIf colorAnswer.BackendName = "Kiwi" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-KI.gif"
                                ElseIf colorAnswer.BackendName = "Manchester" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-MN.gif"
                                ElseIf colorAnswer.BackendName = "Merlot" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-ML.gif"
                                ElseIf colorAnswer.BackendName = "Patriotic Blue" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-PB.gif"
                                ElseIf colorAnswer.BackendName = "Pumpkin Spice" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-PS.gif"
                                ElseIf colorAnswer.BackendName = "Sand" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-SN.gif"
                                ElseIf colorAnswer.BackendName = "Waterford" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-WF.gif"
                                End If
                        End Select
                    ElseIf strFinishType = "Anodized" Then
                        Select Case colorAnswer.BackendName
                            Case "Auburn", "Light Bronze", "Medium Bronze"
                                If colorAnswer.BackendName = "Auburn" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-AAU.gif"
                                ElseIf colorAnswer.BackendName = "Light Bronze" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-ALB.gif"
                                ElseIf colorAnswer.BackendName = "Medium Bronze" Then
                                    colorAnswer.HelpImage = "QA\Milenix\Images\ALL_EXTCOLOR\S-AMB.gif"
                                End If
                        End Select
                    End If

                    ' The Cloud White check comes after the lookup, so a lack of authorization
                    ' hides the answer even when the lookup returned "True".
                    If colorAnswer.BackendName = "Cloud White" AndAlso Not CSSharedFunctions.CC_IsCloudWhiteAuthorized(CType(SourceWindow, Window)) Then
                        colorAnswer.Visible = False
                    End If
                Next
                ' Profile 2647 cuts the colors to a single answer, matching its single finish
                ' above.
                If strWoodPartProfile.Contains("2647") Then
                    color.HideAllAnswers()
                    color.Answers("TimberWolf").Visible = True
                End If
            End If

            strWoodPartProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Profile", True, "")
            ' Which Side Prefinished is set shown or hidden on every call by the test below, so it
            ' never keeps its entry visibility.
            If WhichSidePrefinished IsNot Nothing Then
                If Not (strFinishType = "Unfinished") And strWoodPartProfile.Contains("2802") Or strWoodPartProfile.Contains("2825") Then
                    WhichSidePrefinished.Visible = True
                    WhichSidePrefinished.ShowAllAnswers()
                Else
                    WhichSidePrefinished.Visible = False
                End If
            End If

            ' Include Bead Holder is offered for glazing bead profiles whose backend name begins
            ' with this prefix. StartsWith is case-sensitive.
            If strPartCategory = "Glazing Bead" And strWoodPartProfile.StartsWith("GLAZING BEAD (6") AndAlso IncludeBeadHolder IsNot Nothing Then
                IncludeBeadHolder.Visible = True
                IncludeBeadHolder.ShowAllAnswers()
            End If

            If Quantity IsNot Nothing Then
                Quantity.Visible = True
            End If

            ' The retractable screen cover question appears for two profile codes, with all its
            ' answers.
            If Not RetractableScreenCover Is Nothing And (strWoodPartProfile.Contains("4194") Or strWoodPartProfile.Contains("4195")) Then
                RetractableScreenCover.Visible = True
                RetractableScreenCover.ShowAllAnswers()
            End If

            ' Validation runs last, so each question is checked against the visibility set above.
            ' ValidateInternalAnswers runs before ValidateCurrentQuestion for ComponentProfile and
            ' FinishType, which applies the collected name lists first. In this pass only
            ' ComponentPartLength and XjmbPlaneDown get the window passed. ProfileWidth,
            ' ProfileThickness and Species were validated in their own steps.
            ValidateCurrentQuestion(PartCategory, Nothing)
            ValidateCurrentQuestion(Location, Nothing)
            CSSharedFunctions.ValidateInternalAnswers(SourceWindow, ComponentProfile, answerNameList)
            ValidateCurrentQuestion(ComponentProfile, Nothing)
            ValidateCurrentQuestion(BackbandApplied, Nothing)
            ValidateCurrentQuestion(BackbevelCasing, Nothing)
            ValidateCurrentQuestion(DefaultLength, Nothing)
            ValidateCurrentQuestion(ComponentPartLength, CType(SourceWindow, Window))
            ValidateCurrentQuestion(MaximumLength, Nothing)
            ValidateCurrentQuestion(XjmbFace, Nothing)
            ValidateCurrentQuestion(XjmbPlaneDown, CType(SourceWindow, Window))
            ValidateCurrentQuestion(WhichPiece, Nothing)
            ValidateCurrentQuestion(TypeofUnit, Nothing)
            ValidateCurrentQuestion(UnitHinging, Nothing)
            ValidateCurrentQuestion(PrepForOperator, Nothing)
            ValidateCurrentQuestion(KerfJamb, Nothing)
            ValidateCurrentQuestion(TapeApplied, Nothing)
            ValidateCurrentQuestion(CopedEnds, Nothing)
            ValidateCurrentQuestion(GlazingBead, Nothing)
            ValidateCurrentQuestion(IncludeBeadHolder, Nothing)
            ValidateCurrentQuestion(MiteredEnds, Nothing)
            ValidateCurrentQuestion(Fingerjoints, Nothing)
            ValidateCurrentQuestion(ScreenPrep, Nothing)
            ValidateCurrentQuestion(ForLockSide, Nothing)
            ValidateCurrentQuestion(NumberOfLocks, Nothing)
            ValidateCurrentQuestion(EndOrCenterStop, Nothing)
            ValidateCurrentQuestion(StopLocation, Nothing)
            ValidateCurrentQuestion(Radius, Nothing)
            CSSharedFunctions.ValidateInternalAnswers(SourceWindow, FinishType, keepList)
            ValidateCurrentQuestion(FinishType, Nothing)
            ValidateCurrentQuestion(color, Nothing)
            ValidateCurrentQuestion(WhichSidePrefinished, Nothing)
            ValidateCurrentQuestion(Quantity, Nothing)
            ValidateCurrentQuestion(RetractableScreenCover, Nothing)
        End If
    End Sub

#End Region

End Class
