' Each function here is a shared Boolean condition over a Window configuration, and each returns
' False when given Nothing. They read the window's current answers through
' GetQuestionCurrentBackEndValue, layout questions on the parent windowset, or dimensions, and
' combine them with the results of other CC_ predicates. Several first climb the ParentWindow
' chain to the topmost window and read their answers from there rather than from the window passed
' in. No state is shared between calls, so the conditions can be evaluated in any order.
Imports System.Data.SqlClient

Imports WeltaRia.DataAccessObjects
Imports WeltaRia.BusinessObjects
Imports WeltaRia.Attributes
Imports System.Math

Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary


#Region "Configurable Conditions"

    ''' <summary>
    ''' True only when the unit is not direct set, meaning Frame Type does not contain "Direct Set"
    ''' and neither VistaLuxe direct-set predicate holds. The result then depends on the material:
    ''' Forgent units need a non-door product type, vinyl units go through the two vinyl tests
    ''' below, and every other material is True unless it is an interior cased opening.
    ''' </summary>
    Public Shared Function CC_IsAnySashSet(ByVal oWindow As Window) As Boolean 'CC_IsAnySashSet
        If oWindow IsNot Nothing Then
            Dim bIsForgent As Boolean
            Dim bIsVinyl As Boolean
            Dim bIs4500 As Boolean
            Dim bIsVistaLuxeDirectSet As Boolean
            Dim bIsVistaLuxeCasementAwningDirectSet As Boolean
            Dim bIsIntCasedOpening As Boolean
            Dim sFrameType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True)
            bIsForgent = CC_IsForgent(oWindow)
            bIsVinyl = CC_IsVinyl(oWindow)
            bIs4500 = CC_Is4500(oWindow)
            bIsVistaLuxeDirectSet = CC_IsVistaLuxeDirectSet(oWindow)
            bIsVistaLuxeCasementAwningDirectSet = CC_IsVistaLuxeCasementAwningDirectSet(oWindow)
            bIsIntCasedOpening = CC_IsInteriorCasedOpening(oWindow)
            Dim sHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
            ' Stays 0 when there is no parent windowset or it has no "Number of Panels Wide"
            ' question, so 0 never matches the one-panel test further down.
            Dim fltNumberOfPanelsWide As Single = 0
            If oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                fltNumberOfPanelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
            If sFrameType.Contains("Direct Set") = False And bIsVistaLuxeDirectSet = False And bIsVistaLuxeCasementAwningDirectSet = False Then
                If bIsForgent Then
                    If oWindow.ProductType <> ProductTypes.Door Then
                        Return True
                    End If
                ElseIf bIsVinyl Then
                    ' The first vinyl test needs all three: not a door, not arched, and Hinging
                    ' not "S". Any unit failing it, such as one hinged "S", still gets the
                    ' cottage-hung or pocket-window test below.
                    If oWindow.ProductType <> ProductTypes.Door And oWindow.ProductConfiguration <> ProductConfigurations.Arched And sHinging <> "S" Then
                        Return True
                    Else
                        ' And binds tighter than Or, so this reads CottageHung Or (PocketWindow
                        ' And Not (4500 and one panel wide)). Example: a 4500 pocket window one
                        ' panel wide gives False, the same at two panels wide gives True, and a
                        ' cottage-hung unit is True whatever its series or panel count.
                        If oWindow.BaseProductType = ProductTypes.CottageHung Or oWindow.BaseProductType = ProductTypes.PocketWindow And Not (bIs4500 = True And fltNumberOfPanelsWide = 1) Then
                            Return True
                        End If
                    End If

                Else
                    ' For non-Forgent, non-vinyl units no product type is excluded here; only an
                    ' interior cased opening is rejected.
                    If bIsIntCasedOpening = False Then
                        Return True
                    End If
                End If

            End If
        End If
        Return False
    End Function


    'CC_IsAnyJambliners
    Public Shared Function CC_IsAnyJambliners(ByVal oWindow As Window) As Boolean
        ' All predicates and the model answer are evaluated up front, before the combined test.
        If oWindow IsNot Nothing Then
            Dim bIsVinyl As Boolean = CC_IsVinyl(oWindow)
            Dim bIsDoubleHung As Boolean = CC_IsDoubleHung(oWindow)
            Dim bIsSashKit As Boolean = CC_IsSashKit(oWindow)
            Dim bIsSingleHung As Boolean = CC_IsSingleHung(oWindow)
            Dim bIsPocketWindow As Boolean = CC_IsPocketWindow(oWindow)
            Dim sModel As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True)
            Dim bIsDoubleHungBay As Boolean = CC_IsDoubleHungBay(oWindow)
            Dim bIsSingleHungBay As Boolean = CC_IsSingleHungBay(oWindow)


            ' And binds tighter than Or, so for non-vinyl units this is True for any of: single or
            ' double hung with a model other than "Old World Classic"; a sash kit; a pocket
            ' window; or a single or double hung bay whose product type is not PatioDoor. Example:
            ' a non-vinyl sash kit with model "Old World Classic" is still True, because the model
            ' test attaches only to the hung group.
            If (bIsVinyl = False) AndAlso ((bIsDoubleHung = True Or bIsSingleHung = True) And sModel <> "Old World Classic" Or bIsSashKit = True Or bIsPocketWindow = True Or (bIsDoubleHungBay = True Or bIsSingleHungBay = True) And oWindow.ProductType <> ProductTypes.PatioDoor) Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True only for non-vinyl double or triple sliders.
    ''' </summary>
    Public Shared Function CC_IsAnyHeadSillTrack(ByVal oWindow As Window) As Boolean

        If oWindow IsNot Nothing Then
            Dim bIsVinyl As Boolean = CC_IsVinyl(oWindow)
            Dim bIsDoubleSlider As Boolean = CC_IsDoubleSlider(oWindow)
            Dim bIsTripleSlider As Boolean = CC_IsTripleSlider(oWindow)
            If bIsVinyl = False AndAlso (bIsDoubleSlider = True Or bIsTripleSlider = True) Then
                Return True
            End If
        End If
        Return False
    End Function

    'CC_IsAnyAstragal
    Public Shared Function CC_IsAnyAstragal(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            ' Stays 0 without a parent windowset or the layout question, so none of the
            ' panel-count alternatives below can match in that case.
            Dim fltNumberOfPanelsWide As Single = 0
            If oWindow.ParentWindowset IsNot Nothing AndAlso oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                fltNumberOfPanelsWide = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
            Dim bIsVinyl As Boolean = CC_IsVinyl(oWindow)
            Dim bIsFoldingDoorOrWindow As Boolean = CC_IsFoldingDoorOrWindow(oWindow)
            Dim bIsMultiSlide As Boolean = CC_IsMultiSlide(oWindow)
            Dim bIsCenterOpen As Boolean = CC_IsCenterOpen(oWindow)
            Dim bIsExteriorDoor As Boolean = CC_IsExteriorDoor(oWindow)
            Dim bIsSlidingDoor As Boolean = CC_IsSlidingDoor(oWindow)

            ' Astragal and With Astragal are separate answers feeding different alternatives. With
            ' Astragal gates the folding and multi-slide case, and Astragal gates the two-panel
            ' exterior door case.
            Dim sAstragal As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Astragal", True)
            Dim sWithAstragal As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "With Astragal", True)
            Dim sHinging As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
            ' Vinyl is excluded, then any one alternative suffices. The first is a center-open
            ' folding or multi-slide unit whose With Astragal is not exactly "No", so an empty
            ' answer also passes. The others are a sliding door exactly 4 panels wide, an exterior
            ' door more than 2 wide, and an exterior door exactly 2 wide whose Astragal does not
            ' contain "No Astragal". Example: a 2-wide exterior door answered "No Astragal" is
            ' False, but at 3 wide it is True regardless of that answer.
            If bIsVinyl = False AndAlso ((bIsFoldingDoorOrWindow = True Or bIsMultiSlide = True) And bIsCenterOpen = True And sWithAstragal <> "No" _
                                                    Or (bIsSlidingDoor = True And fltNumberOfPanelsWide = 4) _
                                                    Or (bIsExteriorDoor = True And fltNumberOfPanelsWide > 2) _
                                                    Or (bIsExteriorDoor = True And fltNumberOfPanelsWide = 2 And sAstragal.Contains("No Astragal") = False)) Then
                Return True
            End If
        End If
        Return False
    End Function

    'CC_IsAnySill
    Public Shared Function CC_IsAnySill(ByVal oWindow As Window) As Boolean
        ' True only for non-vinyl units that CC_IsDoor accepts.
        If oWindow IsNot Nothing Then
            Dim bIsVinyl As Boolean = CC_IsVinyl(oWindow)
            Dim bIsDoor As Boolean = CC_IsDoor(oWindow)
            If bIsVinyl = False Then
                If bIsDoor Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True when exactly one side of a folding unit has an odd panel count (1, 3, 5 or 7) and
    ''' neither floating nor stationary panels are chosen. This makes it mutually exclusive with
    ''' CC_IsDoubleManual for the same window.
    ''' </summary>
    Public Shared Function CC_IsSingleManual(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim oTopWindowUnit As Window = oWindow
            ' Climbs to the first ancestor with no ParentWindow, and all answers are then read
            ' from that root rather than from the window passed in.
            Do Until oTopWindowUnit.ParentWindow Is Nothing
                oTopWindowUnit = oTopWindowUnit.ParentWindow
            Loop
            If CC_IsFoldingDoorOrWindow(oTopWindowUnit) Then
                Dim sStationaryPanels As String = GetQuestionCurrentBackEndValue(oTopWindowUnit, "Unit", "Stationary Panels", True)
                Dim sFloatingPanels As String = GetQuestionCurrentBackEndValue(oTopWindowUnit, "Unit", "Floating Panels", True)
                ' Any answer other than exactly "Yes", including an empty one, counts as not
                ' chosen.
                If sFloatingPanels <> "Yes" And sStationaryPanels <> "Yes" Then
                    Dim sNumberOfLeftPanels As String = GetQuestionCurrentBackEndValue(oTopWindowUnit, "Unit", "Number of Left Panels", True)
                    Dim sNumberOfRightPanels As String = GetQuestionCurrentBackEndValue(oTopWindowUnit, "Unit", "Number of Right Panels", True)
                    ' This is an exclusive-or on "left count is odd" and "right count is odd",
                    ' compared as strings. Example: Left "3" with Right "2" gives True; Left "3"
                    ' with Right "1" gives False (that is the double case); Left "2" with Right
                    ' "4" gives False. A value outside the listed strings, such as "9" or "",
                    ' counts as not odd.
                    If ((sNumberOfLeftPanels = "1" Or sNumberOfLeftPanels = "3" Or sNumberOfLeftPanels = "5" Or sNumberOfLeftPanels = "7") And Not (sNumberOfRightPanels = "1" Or sNumberOfRightPanels = "3" Or sNumberOfRightPanels = "5" Or sNumberOfRightPanels = "7")) _
                    Or (Not (sNumberOfLeftPanels = "1" Or sNumberOfLeftPanels = "3" Or sNumberOfLeftPanels = "5" Or sNumberOfLeftPanels = "7") And (sNumberOfRightPanels = "1" Or sNumberOfRightPanels = "3" Or sNumberOfRightPanels = "5" Or sNumberOfRightPanels = "7")) Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same root walk and panel checks as CC_IsSingleManual, but True only when both sides have a
    ''' count from 1, 3, 5 or 7.
    ''' </summary>
    Public Shared Function CC_IsDoubleManual(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim oTopWindowUnit As Window = oWindow
            Do Until oTopWindowUnit.ParentWindow Is Nothing
                oTopWindowUnit = oTopWindowUnit.ParentWindow
            Loop
            If CC_IsFoldingDoorOrWindow(oTopWindowUnit) Then
                Dim sStationaryPanels As String = GetQuestionCurrentBackEndValue(oTopWindowUnit, "Unit", "Stationary Panels", True)
                Dim sFloatingPanels As String = GetQuestionCurrentBackEndValue(oTopWindowUnit, "Unit", "Floating Panels", True)
                If sFloatingPanels <> "Yes" And sStationaryPanels <> "Yes" Then
                    Dim sNumberOfLeftPanels As String = GetQuestionCurrentBackEndValue(oTopWindowUnit, "Unit", "Number of Left Panels", True)
                    Dim sNumberOfRightPanels As String = GetQuestionCurrentBackEndValue(oTopWindowUnit, "Unit", "Number of Right Panels", True)
                    ' Example: Left "1" with Right "5" gives True, while Left "1" with Right "2"
                    ' gives False here and True in CC_IsSingleManual.
                    If (sNumberOfLeftPanels = "1" Or sNumberOfLeftPanels = "3" Or sNumberOfLeftPanels = "5" Or sNumberOfLeftPanels = "7") And (sNumberOfRightPanels = "1" Or sNumberOfRightPanels = "3" Or sNumberOfRightPanels = "5" Or sNumberOfRightPanels = "7") Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' String.Contains is ordinal and case-sensitive, so the parent windowset's display name must
    ''' include "Corner Section" with exactly that casing.
    ''' </summary>
    Public Shared Function CC_IsCornerSection(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.DisplayName.Contains("Corner Section") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Matches a case-sensitive "Tabletop" anywhere in the parent windowset's display name.
    ''' CC_IsTabletopDisplayFromOption instead checks the Display Unit answer.
    ''' </summary>
    Public Shared Function CC_IsTabletopDisplayFromProductTree(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing AndAlso oWindow.ParentWindowset IsNot Nothing Then
            If oWindow.ParentWindowset.DisplayName.Contains("Tabletop") Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Shared Function CC_IsTabletopDisplayFromOption(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            ' The answer is read from the window's ParentWrapping, not from the window itself, and
            ' must equal "Tabletop Display" exactly.
            Dim sDisplayUnit As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Display Unit", True)
            If sDisplayUnit = "Tabletop Display" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' True if either source says "Wide Stiles": the Panel Style answer, or the "Modify Stiles and
    ''' Rails" dimension's backend answer.
    ''' </summary>
    Public Shared Function CC_IsWideStiles(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim sPanelStyle As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
            Dim oStilesAndRailsDim As Dimension
            Dim sStilesAndRails As String = ""
            oStilesAndRailsDim = oWindow.Dimensions("Modify Stiles and Rails")
            ' The dimension is consulted only when both it and its current answer are visible.
            ' Otherwise sStilesAndRails stays "", which never matches.
            If oStilesAndRailsDim IsNot Nothing AndAlso oStilesAndRailsDim.Visible Then
                If oStilesAndRailsDim.CurrentAnswer IsNot Nothing AndAlso oStilesAndRailsDim.CurrentAnswer.Visible Then
                    sStilesAndRails = oStilesAndRailsDim.CurrentAnswerBackendName
                End If
            End If

            If sPanelStyle = "Wide Stiles" Or sStilesAndRails = "Wide Stiles" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Mirrors CC_IsWideStiles but tests for "Regular Stiles". The two can both be True if Panel
    ''' Style and the dimension disagree.
    ''' </summary>
    Public Shared Function CC_IsRegularStiles(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim sPanelStyle As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style", True)
            Dim oStilesAndRailsDim As Dimension
            Dim sStilesAndRails As String = ""
            oStilesAndRailsDim = oWindow.Dimensions("Modify Stiles and Rails")
            If oStilesAndRailsDim IsNot Nothing AndAlso oStilesAndRailsDim.Visible Then
                If oStilesAndRailsDim.CurrentAnswer IsNot Nothing AndAlso oStilesAndRailsDim.CurrentAnswer.Visible Then
                    sStilesAndRails = oStilesAndRailsDim.CurrentAnswerBackendName
                End If
            End If

            If sPanelStyle = "Regular Stiles" Or sStilesAndRails = "Regular Stiles" Then
                Return True
            End If
        End If
        Return False
    End Function

    Public Shared Function CC_IsDisplayUnit(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            ' Any Display Unit answer other than "No" or empty counts. Example: "Tabletop Display"
            ' and "Display Unit Only" both give True.
            Dim sDisplayUnit As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Display Unit", False)
            If sDisplayUnit <> "No" And sDisplayUnit <> "" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same test as CC_IsDisplayUnit but also rejects "Display Unit Only". Example: "Display Unit
    ''' Only" is True there and False here, while "Tabletop Display" is True in both.
    ''' </summary>
    Public Shared Function CC_IsDisplayNonUnitOnly(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim sDisplayUnit As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Display Unit", False)
            If sDisplayUnit <> "No" And sDisplayUnit <> "" And sDisplayUnit <> "Display Unit Only" Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Requires lineal bulk parts plus an exact, whole-string match of the parent windowset's
    ''' display name. This is stricter than the Contains checks used for corner and tabletop
    ''' sections.
    ''' </summary>
    Public Shared Function CC_IsBulkFastenersAdhesives(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim bIsLinealBulkParts As Boolean = CC_IsLinealBulkParts(oWindow)
            If bIsLinealBulkParts Then
                If oWindow.ParentWindowset IsNot Nothing Then
                    If oWindow.ParentWindowset.DisplayName = "Fasteners/Adhesives" Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same pattern as the fasteners check, with the display name required to equal "Paint".
    ''' </summary>
    Public Shared Function CC_IsBulkPaint(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim bIsLinealBulkParts As Boolean = CC_IsLinealBulkParts(oWindow)
            If bIsLinealBulkParts Then
                If oWindow.ParentWindowset IsNot Nothing Then
                    If oWindow.ParentWindowset.DisplayName = "Paint" Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same pattern again, with the display name required to equal "FieldMullKit" exactly, without
    ''' a space.
    ''' </summary>
    Public Shared Function CC_IsLinealFieldMullKit(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim bIsLinealBulkParts As Boolean = CC_IsLinealBulkParts(oWindow)
            If bIsLinealBulkParts Then
                If oWindow.ParentWindowset IsNot Nothing Then
                    If oWindow.ParentWindowset.DisplayName = "FieldMullKit" Then
                        Return True
                    End If
                End If
            End If
        End If
        Return False
    End Function

    Public Shared Function CC_IsLooseAnodizedDarkBronzeSillProfile(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            ' Answers are read from the topmost window in the ParentWindow chain, not from the
            ' window passed in.
            Dim oLooseWindow As Window = oWindow
            Do Until oLooseWindow.ParentWindow Is Nothing
                oLooseWindow = oLooseWindow.ParentWindow
            Loop
            Dim bIsStandAloneComponentPartsAluminumExtrusion As Boolean = CC_IsStandAloneComponentPartsAluminumExtrusion(oLooseWindow)
            Dim sComponentProfile As String = GetQuestionCurrentBackEndValue(oLooseWindow, "Extrusion Component Parts", "Component Profile", True)
            Dim sFinishType As String = GetQuestionCurrentBackEndValue(oLooseWindow, "Extrusion Component Parts", "Finish Type", True)
            Dim sColor As String = GetQuestionCurrentBackEndValue(oLooseWindow, "Extrusion Component Parts", "Color", True)

            ' The main case is a stand-alone aluminum extrusion with finish exactly "Anodized" and
            ' color "Dark Bronze" whose profile is one of the eleven listed codes.
            If bIsStandAloneComponentPartsAluminumExtrusion And sFinishType = "Anodized" And (sColor = "Dark Bronze" And (sComponentProfile = "B1014" Or sComponentProfile = "B1016" Or sComponentProfile = "B1018" Or sComponentProfile = "B1111" Or sComponentProfile = "B1089" Or sComponentProfile = "B1090" Or sComponentProfile = "BU679" Or sComponentProfile = "BU134" Or sComponentProfile = "MW068" Or sComponentProfile = "MW074" Or sComponentProfile = "MW075")) Or (sColor = "Champagne" And sComponentProfile = "BU333") Then
                Return True
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Follows one of two paths by profile. A non-custom profile is looked up as attribute 387. A
    ''' profile containing "Custom" is resolved by the free-text Custom WoodPart Profile answer
    ''' through the wood-parts table. Any other outcome returns False.
    ''' </summary>
    Public Shared Function CC_IsGrowProfileWoodPart(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim sProfile As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Profile", True)
            Dim sCustomWoodPartProfile As String = ""
            ' The custom text is fetched only when it is a Text-type question with a non-Nothing
            ' value; otherwise it stays "".
            If sProfile.Contains("Custom") Then
                Dim oQG As QuestionGroup = oWindow.QuestionGroups("Component Parts")
                If oQG IsNot Nothing Then
                    Dim oQuestionWoodPartProfile As Question = oQG.Questions("Custom WoodPart Profile")
                    If oQuestionWoodPartProfile IsNot Nothing AndAlso oQuestionWoodPartProfile.QuestionType = QuestionTypes.Text Then
                        If oQuestionWoodPartProfile.CurrentStringValue IsNot Nothing Then
                            sCustomWoodPartProfile = oQuestionWoodPartProfile.CurrentStringValue
                        End If
                    End If
                End If
            End If

            If sProfile IsNot Nothing AndAlso sProfile.Contains("Custom") = False Then
                Dim sDefaultText As String = "-"
                Dim sNotApplicableText As String = "-"
                Dim sAttributeValue As String = "-"
                Dim sSetDefaultTextIfNull As String = "No"

                ' Both the default and not-applicable texts are "-". A result of "" or "-"
                ' therefore means no value, and any other returned value gives True.
                Dim dAttributeValue As String = CommonConstants.PK_LookupAttribute(oWindow, CStr(387), sProfile, sDefaultText, sNotApplicableText)
                sAttributeValue = dAttributeValue
                sDefaultText = sDefaultText
                sNotApplicableText = sNotApplicableText

                If sAttributeValue <> "" And sAttributeValue <> "-" Then
                    Return True
                End If
            ElseIf sCustomWoodPartProfile IsNot Nothing AndAlso sCustomWoodPartProfile <> "" Then
                Dim sWoodPart As String = ""
                Dim dtWoodParts As DataTable = BOM_GetWoodPartsProfile(oWindow.LibraryObject, sCustomWoodPartProfile)

                If dtWoodParts IsNot Nothing Then
                    ' Each row contributes the first non-empty "Profile Width" or "Profile
                    ' Thickness" cell, in column order. Later rows overwrite earlier ones, so the
                    ' last row with a value decides. Example: row 1 width "VARIES" and row 2 width
                    ' "3/4" end with "3/4", giving False.
                    For Each objRow As DataRow In dtWoodParts.Rows
                        If objRow IsNot Nothing Then
                            For Each objColumn As DataColumn In dtWoodParts.Columns
                                Dim sValueColumn As String = objColumn.ColumnName.ToString()
                                If sValueColumn = "Profile Width" Then
                                    If IsDBNull(sValueColumn = "Profile Width") = False Then
                                        ' DBNull's ToString yields "", so null cells are passed
                                        ' over by this check.
                                        If objRow.Item(sValueColumn).ToString() <> "" Then
                                            sWoodPart = objRow.Item(sValueColumn).ToString()
                                            ' Exit For leaves only the inner column loop, so
                                            ' scanning resumes with the next row.
                                            Exit For
                                        End If
                                    End If
                                ElseIf sValueColumn = "Profile Thickness" Then
                                    If IsDBNull(sValueColumn = "Profile Thickness") = False Then
                                        If objRow.Item(sValueColumn).ToString() <> "" Then
                                            sWoodPart = objRow.Item(sValueColumn).ToString()
                                            Exit For
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Next
                    ' The table is disposed only after every row has been read into sWoodPart.
                    dtWoodParts.Dispose()
                End If

                ' Contains is case-sensitive, so only the upper-case "VARIES" marks a growing
                ' profile.
                If sWoodPart.Contains("VARIES") Then
                    Return True
                Else
                    Return False
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Uses the same attribute-387 lookup as CC_IsGrowProfileWoodPart, but passes "VARIES" as the
    ''' default text and has no custom-profile branch. It is True whenever the lookup result is
    ''' neither "" nor "-".
    ''' </summary>
    Public Shared Function CC_IsGrowProfileThicknessWoodPart(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim sProfile As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Profile", True)
            If sProfile IsNot Nothing Then
                Dim sDefaultText As String = "VARIES"
                Dim sNotApplicableText As String = "-"
                Dim sAttributeValue As String = "-"
                Dim sSetDefaultTextIfNull As String = "No"

                Dim dAttributeValue As String = CommonConstants.PK_LookupAttribute(oWindow, CStr(387), sProfile, sDefaultText, sNotApplicableText)
                sAttributeValue = dAttributeValue
                sDefaultText = sDefaultText
                sNotApplicableText = sNotApplicableText

                If sAttributeValue <> "" And sAttributeValue <> "-" Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Climbs to the topmost window, requires it to be a stand-alone component wood part, then
    ''' looks for a case-sensitive "FORGENT" in its component profile.
    ''' </summary>
    Public Shared Function CC_IsComponentPartsWoodPartForgent(ByVal oWindow As Window) As Boolean 'Forgent
        If oWindow IsNot Nothing Then
            Dim oTopLevelComponentPart As Window = oWindow
            Do Until oTopLevelComponentPart.ParentWindow Is Nothing
                oTopLevelComponentPart = oTopLevelComponentPart.ParentWindow
            Loop
            If CC_IsStandAloneComponentPartsWoodPart(oTopLevelComponentPart) Then
                Dim sComponentProfile As String = GetQuestionCurrentBackEndValue(oTopLevelComponentPart, "Component Parts", "Component Profile", True)
                If sComponentProfile.Contains("FORGENT") Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads Unit Type from the topmost window in the ParentWindow chain, which must equal "Evo
    ''' Operator Conversion Kit" exactly.
    ''' </summary>
    Public Shared Function CC_IsEvoOperatorKit(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim oLoosePart As Window = oWindow
            Do Until oLoosePart.ParentWindow Is Nothing
                oLoosePart = oLoosePart.ParentWindow
            Loop
            Dim sType As String = GetQuestionCurrentBackEndValue(oLoosePart, "Unit", "Unit Type", True)
            If sType = "Evo Operator Conversion Kit" Then
                Return True
            End If
        End If
        Return False
    End Function
    ''' <summary>
    ''' Returns False for every input, including Nothing.
    ''' </summary>
    Public Shared Function CC_TurnedOff(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Return False
        End If
        Return False
    End Function

    ''' <summary>
    ''' Applies a series of independent rules, and the first one that matches returns True. The
    ''' rules cover non-AllStat casements in Gothic, triangle, octagonal or hexagonal shapes, any
    ''' Other shape, certain primed veneered interior doors by size and jamb depth, and deep-jamb
    ''' vinyl casement bows or bays.
    ''' </summary>
    Public Shared Function CC_IsCustomProcessUnit(ByVal oWindow As Window) As Boolean
        If oWindow IsNot Nothing Then
            Dim bIsCasement As Boolean = CC_IsCasement(oWindow)
            Dim bIsAllStat As Boolean = CC_IsAllStat(oWindow)
            Dim bIsGeometric As Boolean = CC_IsGeometric(oWindow)
            Dim bIsGothic As Boolean = CC_IsGothic(oWindow)
            Dim bIsCustomUnit As Boolean = CC_IsCustomUnit(oWindow)
            Dim fWidth As Single = oWindow.Width
            Dim fHeight As Single = oWindow.Height
            'Exclusion - Casement units (other than AllStat Casement)
            If bIsCasement And bIsAllStat = False AndAlso (bIsGothic = True Or oWindow.Shape = WindowTypes.Triangle Or oWindow.Shape = WindowTypes.Octagonal Or oWindow.Shape = WindowTypes.Hexagonal) Then
                Return True
            End If
            'Exclusion - Shape = Other (to exclude dimensions beyond expected range)
            Dim bIsOtherShape As Boolean = CC_IsOtherShape(oWindow)
            If bIsOtherShape = True Then
                Return True
            End If
            'Interior Door
            Dim sInteriorFrameSize As String = ""
            Dim sInteriorCasedOpeningJambType As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Jamb Type", True)
            Dim sInteriorCasedOpeningFrameSpecies As String = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Frame Species", True)
            Dim bIsInteriorDoor As Boolean = CC_IsInteriorDoor(oWindow)

            ' The nominal size is reduced to a frame-size code by substring, checked in order
            ' "6-8", "7-0", "8-0". If none matches, the code stays "" and the interior door rule
            ' cannot apply.
            Dim sInteriorDoorPanelSize As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Nominal Size", False)
            If sInteriorDoorPanelSize.Contains("6-8") Then
                sInteriorFrameSize = "68"
            ElseIf sInteriorDoorPanelSize.Contains("7-0") Then
                sInteriorFrameSize = "70"
            ElseIf sInteriorDoorPanelSize.Contains("8-0") Then
                sInteriorFrameSize = "80"
            End If
            ' Jamb Depth comes from the ParentWrapping. An empty answer leaves the depth at 0,
            ' which fails every depth range below.
            Dim sJambDepth As String = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
            Dim fJambDepth As Double = 0
            If sJambDepth <> "" Then
                fJambDepth = CommonConstants.Frac2Num(sJambDepth)
            End If
            ' Requires an interior door with Veneered jambs and Primed species. The depth must
            ' then be within 4.875 to 5.25 inclusive for 68 or 70 frames, or above 4.5625 and up
            ' to 5.25 for 80 frames. Example: a 7-0 door at 5.0 is True, an 8-0 door at 4.75 is
            ' True, and a 6-8 door at 4.75 is False.
            If bIsInteriorDoor = True AndAlso (sInteriorCasedOpeningJambType = "Veneered" _
                                     And sInteriorCasedOpeningFrameSpecies = "Primed" And (fJambDepth >= 4.875 And fJambDepth <= 5.25 And (sInteriorFrameSize = "68" Or sInteriorFrameSize = "70") _
                                                                                           Or (sInteriorFrameSize = "80" And (fJambDepth > 4.5625 And fJambDepth <= 5.25)))) Then
                Return True
            End If
            Dim bIsVinyl As Boolean, bIsCasementBow As Boolean, bIsBay As Boolean
            bIsVinyl = CC_IsVinyl(oWindow)
            bIsCasementBow = CC_IsCasementBow(oWindow)
            bIsBay = CC_IsBay(oWindow)
            ' The bound is strict. Example: a vinyl bay with a depth of 7.625 is True, while
            ' exactly 7.5625 is False.
            If bIsVinyl = True And (bIsCasementBow = True Or bIsBay = True) And fJambDepth > 7.5625 Then
                Return True
            End If
        End If
        Return False
    End Function

#End Region

End Class
