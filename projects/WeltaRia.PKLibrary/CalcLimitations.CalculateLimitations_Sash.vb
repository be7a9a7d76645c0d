' Checks a configured set of windows or doors against sash, panel, door and weight rules and
' records the matching notes and limits. A single method runs a fixed series of independent
' blocks. Each block clears the shared flags, scans common.Windows (with most scans stopping at
' the first match), and then posts at most one message per flag after the loop. Messages are
' posted as soft notes, hard limits, manufacturer notes, or sizing limits, and the overrideable
' sizing limits also receive strOverrideSize. Unit type and series name come from the first
' window, while hinging is joined across all windows; stile-and-rail rules are handed to a
' separate call partway through.
Imports CSSharedFunctions = WeltaRia.PKLibrary.ClientScriptInternal.CSSharedFunctions
Imports TormeVex
Imports ZALDETIA.DataAccessInterface

Partial Public Class CalcLimitations
    Inherits GeneratedScript_CalcLimitations

#Region "Script"

#Region "Sash Related"

    ''' <summary>
    ''' Every block works on the same pattern: find any offending window, then add one message.
    ''' Because of this, a set with several offending windows still gets each message only once.
    ''' strOverrideSize is passed to the overrideable sizing limits and to the stile-and-rail call.
    ''' </summary>
    Private Sub CalculateLimitations_Sash(ByVal common As WeltaRia.VSACommon, ByRef strOverrideSize As String)
        Dim sngPanelsWide As Single
        Dim blnHasFlushPanel As Boolean
        Dim NoScreens_Overrideable As Boolean
        ' blnIsTooBig and blnNoScreens act as general flags reused by every block, so each block
        ' must reset them before its loop. Their names do not describe what a given block tests.
        Dim blnIsTooBig As Boolean = False
        Dim blnNoScreens As Boolean = False
        Dim blnHasOtherPanel As Boolean
        Dim blnCutDownTall As Boolean
        Dim blnCutDownShort As Boolean
        Dim strSashPerimeterSealType As String
        Dim strTempString As String = ""
        strSashPerimeterSealType = ""
        Dim strClientSeriesName As String
        Dim strUnitType As String
        Dim blnIsClassic As Boolean
        Dim blnIsDoubleHung As Boolean
        Dim blnIsDoubleHungBay As Boolean
        Dim blnIsDoubleSlider As Boolean
        Dim blnIsPocketWindow As Boolean
        Dim blnIsSingleHung As Boolean
        Dim blnIsTripleSlider As Boolean
        Dim strChangeSpecies As String
        Dim strSashPlough As String
        Dim strSpecies As String
        Dim strLooseSashHinging As String
        Dim objQuestion As WeltaRia.Question
        Dim strModel As String
        Dim strPatioModel As String
        Dim blnDoubleHungUnit As Boolean
        Dim strDoubleHungModel As String
        Dim strDoorPanelStyle As String
        Dim strDoorPanelGlass As String
        Dim strDoorSashMaterial As String
        Dim sngPanelHeight As Single
        Dim strPanelThickness As String
        Dim blnIsCenterOpen As Boolean
        Dim blnIsDoubleManual As Boolean
        Dim blnIsSingleManual As Boolean
        Dim strDoorHardware As String
        Dim strLeftPanels As String
        Dim strRightPanels As String
        Dim strPanelStyle As String
        Dim strSashMaterial As String
        Dim sngPanelWidth As Single
        Dim strInteriorPanelStyle As String
        Dim strHinging As String
        Dim strWindowHardware As String
        ' The glass weight is kept as Object because CustomValue's result is used directly. The
        ' sash weights below are Singles, so their CustomValue results are converted when
        ' assigned.
        Dim objGlassWeight As Object
        Dim strGlassType As String
        Dim objLatitudeBottomSashWeight As Single
        Dim objLatitudeTopSashWeight As Single
        Dim objForgentBottomSashWeight As Single
        Dim objForgentTopSashWeight As Single
        Dim strScreen As String

        ' Joins the hinging answer of every window into one string. For example, windows answering
        ' "F" and "L" give "FL". The loose-sash check later searches this combined string.
        For i As Integer = 0 To common.Windows.Count - 1
            strSashPerimeterSealType &= CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Hinging", True, "")
        Next
        ' Unit type and series name are taken from the first window only. The checks that use them
        ' apply that value to every window in the set.
        strUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Unit Type", True, "")
        strClientSeriesName = common.Windows.Item(0).SeriesName.ToString

        blnIsTooBig = False
        For i As Integer = 0 To common.Windows.Count - 1
            blnIsDoubleHung = CSSharedFunctions.CC_IsDoubleHung(common.Windows(i))
            blnIsSingleHung = CSSharedFunctions.CC_IsSingleHung(common.Windows(i))
            blnIsPocketWindow = CSSharedFunctions.CC_IsPocketWindow(common.Windows(i))
            blnIsDoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(common.Windows(i))
            blnIsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(common.Windows(i))
            blnIsDoubleHungBay = CSSharedFunctions.CC_IsDoubleHungBay(common.Windows(i))
            blnIsClassic = CSSharedFunctions.CC_IsClassic(common.Windows(i))
            strChangeSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Species-Finish-Color", "Change Species", True, "")
            strSpecies = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Species-Finish-Color", "Species", True, "")
            strSashPlough = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Hardware-Accessories", "Sash Plough", True, "")
            ' The note applies only when the plough answer is "No Sash Plough", the species change
            ' is anything other than "Leave All Pine", and the window is a double hung, double
            ' hung bay, double slider, pocket, single hung or triple slider unit. The scan stops
            ' at the first such window.
            If strSashPlough <> "" AndAlso (strSashPlough = "No Sash Plough" And Not (strChangeSpecies = "Leave All Pine") And (blnIsDoubleHung Or blnIsDoubleHungBay Or blnIsDoubleSlider Or blnIsPocketWindow Or blnIsSingleHung Or blnIsTripleSlider)) Then
                blnIsTooBig = True
                Exit For
            End If
        Next
        If blnIsTooBig Then
            AddWindowLimitation_Soft("Note: The Sash Plough option has been changed to ""No Sash Plough"" since this unit has a Non-Pine Interior.", common)
        End If

        blnIsTooBig = False
        For i As Integer = 0 To common.Windows.Count - 1
            ' A barn sash whose own unit type is "Sash Only" gets the soft note about having no
            ' frame or hardware. Other barn sash configurations pass silently.
            If CSSharedFunctions.CC_IsBarnSash(common.Windows(i)) Then
                If CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Unit Type", True, "") = "Sash Only" Then
                    blnIsTooBig = True
                    Exit For
                End If
            End If
        Next
        If blnIsTooBig Then
            AddWindowLimitation_Soft("Note: Unit is manufactured from double hung sash profile with no frame or hardware for placement directly into an opening.  Trim strips (part# 68103/5) are available to 'stop' the sash into the opening.", common)
        End If

        blnIsTooBig = False
        ' Only the first window is tested for vinyl and for the casement, awning, casement bay or
        ' casement bow types. Together with the unit type from the same window, this decides
        ' whether the loose-sash rule runs.
        If strUnitType = "Sash Only" And CSSharedFunctions.CC_IsVinyl(common.Windows(0)) And (CSSharedFunctions.CC_IsCasement(common.Windows(0)) Or CSSharedFunctions.CC_IsAwning(common.Windows(0)) Or CSSharedFunctions.CC_IsCasementBay(common.Windows(0)) Or CSSharedFunctions.CC_IsCasementBow(common.Windows(0))) Then
            objQuestion = Nothing
            strLooseSashHinging = strSashPerimeterSealType
            ' The rule passes if any window's hinging contains L, R or V, since the joined string
            ' is searched as a whole. For example, "FF" contains none of these and raises the hard
            ' limit, while "FL" passes.
            If Not strSashPerimeterSealType.Contains("L") And Not strSashPerimeterSealType.Contains("R") And Not strSashPerimeterSealType.Contains("V") Then
                blnIsTooBig = True
            End If
            If blnIsTooBig Then
                AddWindowLimitation_Hard("Must have an operating sash if ""Loose Sash"" is selected for a vinyl unit.", common)
            End If
        End If

        ' Stile-and-rail checks run here, after the loose-sash check and before the model checks.
        ' They use the same common object and override string.
        CalculateLimitations_StileAndRail(common, strOverrideSize)

        blnIsTooBig = False
        For i As Integer = 0 To common.Windows.Count - 1
            strModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Model", True, "")
            ' Any window with the "XL Sterling" model adds the bulletin note once, and the scan
            ' ends at the first match.
            If strModel = "XL Sterling" Then
                blnIsTooBig = True
                Exit For
            End If
        Next
        If blnIsTooBig Then
            AddWindowLimitation_ManufacturerNote("Per Product Bulletin #682 dated 6/8/2015, XL Sterling have non-tiltable sash and interior visual differences from Sterling.", common)
        End If

        blnIsTooBig = False
        blnNoScreens = False
        For i As Integer = 0 To common.Windows.Count - 1
            strPatioModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Model", True, "")
            ' The first Viewport window decides which message is posted. If the series name of the
            ' first window is "Classic Series", the Classic discontinuation limit is posted; any
            ' other series gets the Heritage one. blnNoScreens serves as the second flag here.
            If strPatioModel = "Viewport" Then
                If strClientSeriesName = "Classic Series" Then
                    blnIsTooBig = True
                    Exit For
                Else
                    blnNoScreens = True
                    Exit For
                End If
            End If
        Next
        If blnIsTooBig Then
            AddWindowLimitation_Hard("Per Product Bulletin #349 dated 3/20/2009, Classic Viewport Sliding Patio doors were discontinued 2009.  Inventory no longer exists for service purposes.", common)
        End If
        If blnNoScreens Then
            AddWindowLimitation_Hard("Per Product Bulletin #19 dated 8/15/2006, Heritage Viewport Sliding Patio doors were discontinued for 2007.  Inventory no longer exists for service purposes.", common)
        End If

        blnIsTooBig = False
        For i As Integer = 0 To common.Windows.Count - 1
            blnDoubleHungUnit = CSSharedFunctions.CC_IsDoubleHung(common.Windows(i))
            strDoubleHungModel = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Model", True, "")
            ' The note requires a double hung window with model Majesta or XL Sterling, and the
            ' first window's unit type must be "Complete Unit".
            If blnDoubleHungUnit And (strDoubleHungModel = "Majesta" Or strDoubleHungModel = "XL Sterling") And strUnitType = "Complete Unit" Then
                blnIsTooBig = True
                Exit For
            End If
        Next
        If blnIsTooBig Then
            AddWindowLimitation_ManufacturerNote(" As standard sash will be shipped loose.", common)
        End If

        blnIsTooBig = False
        blnIsTooBig = False
        blnHasOtherPanel = False
        blnHasFlushPanel = False
        blnCutDownTall = False
        blnCutDownShort = False
        ' This loop has no early exit, so every exterior door feeds all four flags: the saddle
        ' note, the mixed flush panel note, and the two cutdown limits.
        For i As Integer = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsExteriorDoor(common.Windows(i)) Then
                strDoorSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Sash Material", True, "")
                strDoorPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Panel Style", True, "")
                strDoorPanelGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Panel with Glass", True, "")
                If strDoorSashMaterial = "Fiberglass" And strDoorPanelGlass = "Venting Glass" Then
                    blnIsTooBig = True
                End If
                ' Panel styles beginning with 814 or 819 count as flush and all other styles count
                ' as other. The mixed-saddle note needs at least one door of each kind, so a set
                ' whose doors are all one kind gets no note.
                If strDoorPanelStyle.StartsWith("814") Or strDoorPanelStyle.StartsWith("819") Then
                    blnHasFlushPanel = True
                Else
                    blnHasOtherPanel = True
                End If
                ' AndAlso means the cutdown validity test runs only for fiberglass or steel doors.
                ' A door that fails it adds the taller range limit when its panel style is "1",
                ' and the shorter range limit for any other style.
                If (strDoorSashMaterial = "Fiberglass" Or strDoorSashMaterial.Contains("Steel")) AndAlso Not CSSharedFunctions.CC_NewKDoorCutDownValid(common.Windows(i)) Then
                    If strDoorPanelStyle = "1" Then
                        blnCutDownTall = True
                    Else
                        blnCutDownShort = True
                    End If
                End If
            End If
        Next
        If blnIsTooBig Then
            AddWindowLimitation_ManufacturerNote("Glass Saddle is white and is NOT paintable or stainable.", common)
        End If
        If blnHasOtherPanel And blnHasFlushPanel Then
            AddWindowLimitation_ManufacturerNote("819/814 panels have flush saddle compared to the non-flush saddle of the differing panel style(s) mulled to them.", common)
        End If
        If blnCutDownTall Then
            strTempString = "Fiberglass/Steel doors can only be cutdown in height 1/4"" to 18 15/16""."
            AddWindowLimitation_Sizing_Overrideable(strTempString, common, strOverrideSize)
        End If
        If blnCutDownShort Then
            strTempString = "Fiberglass doors can only be cutdown in height 1/4"" to 4 3/4""."
            AddWindowLimitation_Sizing_Overrideable(strTempString, common, strOverrideSize)
        End If

        blnIsTooBig = False
        For i As Integer = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsFoldingDoorOrWindow(common.Windows(i)) Then
                strPanelThickness = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Panel Thickness", True, "")
                ' When the height dimension is missing, the height stays 0, which never exceeds
                ' 96, so no note is raised. For example, a 97 inch panel at "1 3/4""" thickness
                ' raises the note, but the same panel at "2 1/4""" does not.
                sngPanelHeight = 0
                If common.Windows(i).Dimensions("Individual Panel Height") IsNot Nothing Then
                    sngPanelHeight = common.Windows(i).Dimensions("Individual Panel Height").Value
                End If
                If sngPanelHeight > 96 And Not (strPanelThickness = "2 1/4""") Then
                    blnIsTooBig = True
                    Exit For
                End If
            End If
        Next
        If blnIsTooBig Then
            AddWindowLimitation_ManufacturerNote("Panel Thickness of 2-1/4"" is recommended on panels taller than 96"" to aid in preventing warpage.", common)
        End If

        blnIsTooBig = False
        blnNoScreens = False
        For i As Integer = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsFoldingDoorOrWindow(common.Windows(i)) AndAlso (CSSharedFunctions.CC_IsUltra(common.Windows(i)) Or CSSharedFunctions.CC_IsHeritage(common.Windows(i))) Then
                blnIsCenterOpen = CSSharedFunctions.CC_IsCenterOpen(common.Windows(i))
                blnIsSingleManual = CSSharedFunctions.CC_IsSingleManual(common.Windows(i))
                blnIsDoubleManual = CSSharedFunctions.CC_IsDoubleManual(common.Windows(i))
                strLeftPanels = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Number of Left Panels", True, "")
                strRightPanels = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Number of Right Panels", True, "")
                strDoorHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Hardware-Accessories", "Door Hardware", True, "")
                ' And binds tighter than Or, so any double manual unit sets the manual flag. A
                ' single manual unit sets it unless its hardware mentions neither "Multi" nor
                ' "Single" and one side has "0" panels.
                If blnIsDoubleManual Or blnIsSingleManual And Not (Not (strDoorHardware.Contains("Multi") Or strDoorHardware.Contains("Single")) And (strLeftPanels = "0" Or strRightPanels = "0")) Then
                    blnIsTooBig = True
                ElseIf blnIsCenterOpen And (Not blnIsSingleManual And Not blnIsDoubleManual) Then
                    blnNoScreens = True
                End If
            Else
                CSSharedFunctions.CC_IsExteriorDoor(common.Windows(i))
            End If
        Next
        If blnIsTooBig Then
            AddWindowLimitation_ManufacturerNote("Panel Width & Non-Hinge Stile Width will increase by 1/16"" on Manual Panels.", common)
        End If
        If blnNoScreens Then
            AddWindowLimitation_ManufacturerNote("Panel Width & Non-Hinge Stile Width will increase by 1/16"" on Center Opening Panels.", common)
        End If

        blnIsTooBig = False
        ' clientInfo and its groupings are checked for Nothing first, so a missing client or
        ' grouping list skips the whole infusion check.
        If (Not clientInfo Is Nothing) Then
            If (Not clientInfo.Groupings Is Nothing) Then
                For Each cg As ClientGrouping In clientInfo.Groupings
                    ' Exit For leaves only the inner window loop, so the grouping loop keeps
                    ' going. The flag stays True once set, and the note is added once after all
                    ' groupings.
                    If cg.IntegrationID = "INFP" Then
                        For i As Integer = 0 To common.Windows.Count - 1
                            If CSSharedFunctions.CC_IsExteriorDoor(common.Windows(i)) Then
                                strSashMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Sash Material", True, "")
                                strPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Panel Style", True, "")
                                If strSashMaterial = "Wood" Then
                                    ' In Visual Basic, comparing a string with Nothing treats
                                    ' Nothing as an empty string. As a result, a blank panel style
                                    ' is excluded along with "Full Lite".
                                    If strPanelStyle <> "Full Lite" And strPanelStyle <> Nothing Then
                                        blnIsTooBig = True
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next
                If blnIsTooBig = True Then
                    AddWindowLimitation_ManufacturerNote("Infusion Panel Construction.", common)
                End If
            End If
        End If

        blnIsTooBig = False
        For i As Integer = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsInteriorDoor(common.Windows(i)) Then
                ' The panel count is read only when both the parent window set and the layout
                ' question exist. Otherwise the door is taken as a single panel.
                sngPanelsWide = 1
                If common.Windows(i).ParentWindowset IsNot Nothing AndAlso common.Windows(i).ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                    sngPanelsWide = common.Windows(i).ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
                strInteriorPanelStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Panel Style", True, "")
                ' The panel width is the door width less 1.625, divided by the panel count. For
                ' example, a 45.625 door with 2 panels gives (45.625 - 1.625) / 2 = 22, which is
                ' within the 22 limit and so checks the listed styles. A single panel door of that
                ' width gives 44 and is skipped.
                sngPanelWidth = CSng((common.Windows(i).Width - 1.625) / sngPanelsWide)
                If sngPanelWidth <= 22 Then
                    Select Case strInteriorPanelStyle
                        Case "6TKP", "4TKP", "4TRP", "6TRP",
                             "3TC", "3AC", "3EC", "3TCRV", "3ACRV", "3ECRV",
                             "4TC", "4AC", "4EC", "5TC", "5AC", "5EC",
                             "6TC", "6AC", "6EC", "6CC", "6CAC", "6CEC",
                             "3TH", "3AH", "3EH", "3THRV", "3AHRV", "3EHRV",
                             "4TH", "4AH", "4EH", "5TH", "5AH", "5EH",
                             "6AH", "6EH", "6CH", "6CAH", "6CEH",
                             "2TFV", "2AFV", "2EFV",
                             "3TF", "3AF", "3EF", "3TFRV", "3AFRV", "3EFRV",
                             "4TF", "4AF", "4EF", "5TF", "5AF", "5EF",
                             "6TF", "6AF", "6EF", "6CF", "6CAF", "6CEF",
                             "1L2TH", "2L2TH", "2LA2TH"
                            blnIsTooBig = True
                            Exit For
                    End Select
                End If
            End If
        Next
        If blnIsTooBig Then
            AddWindowLimitation_ManufacturerNote("To maintain structural integrity, doors 22"" or less have half the panel count shown in the door code and drawing.", common)
        End If

        blnIsTooBig = False
        blnNoScreens = False
        For i As Integer = 0 To common.Windows.Count - 1
            ' The chain narrows the check to Vista Luxe casement or awning windows. The hinging
            ' must be L, R or V, and the hardware must be Evo.
            If CSSharedFunctions.CC_IsVistaLuxe(common.Windows(i)) Then
                If CSSharedFunctions.CC_IsCasement(common.Windows(i)) Or CSSharedFunctions.CC_IsAwning(common.Windows(i)) Then
                    strHinging = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Unit", "Hinging", True, "")
                    If strHinging = "L" Or strHinging = "R" Or strHinging = "V" Then
                        strWindowHardware = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Hardware-Accessories", "Window Hardware", True, "")
                        If strWindowHardware = "Evo" Then
                            ' Glass type and glass weight are both read from the first sub-unit
                            ' only.
                            strGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i).SubUnits(0), "Glass", "Glass Type", True, "")
                            objGlassWeight = CSSharedFunctions.CustomValue("CalculateGlassWeight", Nothing, common.Windows(i).SubUnits(0))
                            ' The glass weight is an Object and is compared late-bound. The
                            ' loop stops at the first Evo venting window with standard glass
                            ' over the limit. Custom-glass windows met before it raise the note
                            ' and the scan goes on.
                            If objGlassWeight > 65 And strGlassType <> "Custom" Then
                                blnIsTooBig = True
                                Exit For
                            ElseIf strGlassType = "Custom" Then
                                blnNoScreens = True
                            End If
                        End If
                    End If
                End If
            End If
        Next
        ' Standard glass over the limit adds an overrideable sizing limit, which can then be
        ' overridden through strOverrideSize. Custom glass adds only a manufacturer note.
        If blnIsTooBig = True Then
            strTempString = "Venting unit with Evo operator exceeds glass weight maximum of 65 lbs.  Try tempered and/or different glass to reduce weight."
            AddWindowLimitation_Sizing_Overrideable(strTempString, common, strOverrideSize)
        End If

        If blnNoScreens = True Then
            strTempString = "Venting unit with Evo operator and custom glass should not exceed a glass weight maximum of 65 lbs."
            AddWindowLimitation_ManufacturerNote(strTempString, common)
        End If

        blnIsTooBig = False
        'Latitude
        For i As Integer = 0 To common.Windows.Count - 1
            ' Only Latitude Series double or single hung units are weighed, using each
            ' window's own series name.
            If (CSSharedFunctions.CC_IsDoubleHung(common.Windows(i)) Or CSSharedFunctions.CC_IsSingleHung(common.Windows(i))) And common.Windows(i).SeriesName.ToString = "Latitude Series" Then
                ' Each sash is tested separately against 54.99, so either one alone triggers the
                ' limit. For example, a top sash of 55.0 triggers it, while 54.99 does not.
                objLatitudeTopSashWeight = CSSharedFunctions.CustomValue("CalculateTopSashWeight", Nothing, common.Windows(i))
                objLatitudeBottomSashWeight = CSSharedFunctions.CustomValue("CalculateBottomSashWeight", Nothing, common.Windows(i))
                If objLatitudeTopSashWeight > 54.99 Or objLatitudeBottomSashWeight > 54.99 Then
                    blnIsTooBig = True
                    Exit For
                End If
            End If
        Next

        If blnIsTooBig = True Then
            strTempString = "Maximum sash weight of 55 lbs is exceeded."
            AddWindowLimitation_Sizing_Overrideable(strTempString, common, strOverrideSize)
        End If

        'Forgent
        'Hard limit if sash weights are greater than 80, unless the limits are overridden
        blnIsTooBig = False
        NoScreens_Overrideable = False
        For i As Integer = 0 To common.Windows.Count - 1
            ' The override flag is reassigned for every window, and the scan exits on the first
            ' overweight window. The flag used afterward therefore belongs to that window, because
            ' later windows are never read.
            NoScreens_Overrideable = CSSharedFunctions.CC_IsOverrideForgentLimits(common.Windows(i))
            If (CSSharedFunctions.CC_IsDoubleHung(common.Windows(i)) Or CSSharedFunctions.CC_IsSingleHung(common.Windows(i))) And common.Windows(i).SeriesName.ToString = "Forgent Series" Then
                objForgentTopSashWeight = CSSharedFunctions.CustomValue("CalculateTopSashWeight", Nothing, common.Windows(i))
                objForgentBottomSashWeight = CSSharedFunctions.CustomValue("CalculateBottomSashWeight", Nothing, common.Windows(i))
                ' Either sash above 80 on a Forgent Series double or single hung window triggers
                ' the limit. An exactly 80 sash passes.
                If objForgentTopSashWeight > 80 Or objForgentBottomSashWeight > 80 Then
                    blnIsTooBig = True
                    Exit For
                End If
            End If
        Next
        If blnIsTooBig = True Then
            strTempString = "Maximum sash weight of 80 lbs is exceeded."
            ' If the overweight window allows its limits to be overridden, the message becomes an
            ' overrideable sizing limit. Otherwise it is posted as a hard sizing limit that
            ' strOverrideSize cannot lift.
            If NoScreens_Overrideable = True Then
                AddWindowLimitation_Sizing_Overrideable(strTempString, common, strOverrideSize)
            Else
                AddWindowLimitation_Sizing_Hard(strTempString, common)
            End If
        End If
        blnIsTooBig = False
        ' This scan has no early exit, but the flag only ever changes to True. Any Forgent double
        ' hung window with "Half Screen" therefore adds the fixed top sash note once.
        For i As Integer = 0 To common.Windows.Count - 1
            If CSSharedFunctions.CC_IsForgent(common.Windows(i)) Then
                If CSSharedFunctions.CC_IsDoubleHung(common.Windows(i)) Then
                    'screen code
                    strScreen = CSSharedFunctions.GetQuestionCurrentBackEndValue(common.Windows(i), "Hardware-Accessories", "Screen", True, "")
                    If strScreen = "Half Screen" Then
                        blnIsTooBig = True
                    End If
                End If
            End If
        Next

        If blnIsTooBig = True Then
            AddWindowLimitation_Soft("MFG Note: Fixed Top Sash is mandatory with Half Screen.", common)
        End If

    End Sub

#End Region

#End Region

End Class
