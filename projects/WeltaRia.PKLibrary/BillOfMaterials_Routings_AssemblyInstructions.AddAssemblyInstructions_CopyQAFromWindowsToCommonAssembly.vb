' Builds assembly and installation instructions for a window order's multilevel bill of materials.
' One routine copies chosen question answers from a list of windows onto a single common assembly.
' It uses FindQuestion to locate each question by group and name, then joins the per-window values
' into one string, or collapses them to a single value when all windows agree. Another routine
' picks installation-instruction part numbers for each window and, when the first window leads its
' mull group, for each qualifying mull; it looks up their descriptions in the item masters and
' adds them under a new "Installation Instructions" assembly. A third reads the first window's
' exterior coating answers and writes matching color instructions onto each window's assemblies,
' their frame, sash and bar sub-assemblies, and selected root assemblies.
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia.CommonXMLFunctions

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Each entry of oQAList must be a two-element array holding a question group name and a
    ''' question name; entries of any other length are skipped. For each entry it first gathers the
    ''' question's display names from every window where it is visible and answered. Then, for each
    ''' name, it builds one value across all windows and writes it as an instruction on oAssembly,
    ''' adding it or overwriting the existing value.
    ''' </summary>
    Private Sub AddAssemblyInstructions_CopyQAFromWindowsToCommonAssembly(ByVal oQAList As List(Of String()), ByVal oWindowList As WindowList, ByVal oAssembly As MultilevelBom)
        ' Any missing argument ends the routine with no instructions written.
        If oQAList Is Nothing Then Exit Sub
        If oWindowList Is Nothing Then Exit Sub
        If oAssembly Is Nothing Then Exit Sub

        'For each Assembly Instruction...
        For Each arr() As String In oQAList
            'If the result of this array does not exist on the common assembly, add it...
            If arr.Length = 2 Then
                Dim strPrimaryQG As String = arr(0)
                Dim strPrimaryQ As String = arr(1)

                'If one or more of the windows contains the P QuestionGroup/Question and answer found, find its Q's.
                Dim lstQDisplayNames As New List(Of String)

                ' A window counts only when the question is visible and holds an answer: a visible
                ' current answer for list types, any value for numeric questions, non-empty text
                ' for string questions. Other question types are never collected. A name is added
                ' once per qualifying window, so it can repeat, and a repeated name just
                ' recomputes and rewrites the same instruction below.
                For Each oWindow As AWindow In oWindowList
                    Dim oPQuestion As Question = FindQuestion(oWindow, strPrimaryQG, strPrimaryQ)
                    If Not oPQuestion Is Nothing Then
                        If oPQuestion.Visible Then
                            Select Case oPQuestion.QuestionType
                                Case QuestionTypes.List, QuestionTypes.DependentList
                                    If Not oPQuestion.CurrentAnswer Is Nothing Then
                                        If oPQuestion.CurrentAnswer.Visible Then
                                            lstQDisplayNames.Add(oPQuestion.DisplayName)
                                        End If
                                    End If
                                Case QuestionTypes.NumericValue
                                    ' Numeric questions count whenever visible, with no check on
                                    ' the value itself, so a zero is still collected.
                                    lstQDisplayNames.Add(oPQuestion.DisplayName)
                                Case QuestionTypes.StringValue
                                    If Not oPQuestion.CurrentStringValue = "" Then
                                        lstQDisplayNames.Add(oPQuestion.DisplayName)
                                    End If
                            End Select
                        End If
                    End If
                Next
                'Now check to see if hinging is occuring.... Hinging occurs when all of the found DR RIGHT/DR LEFT etc. are not all the same value...
                For Each strDisplayName As String In lstQDisplayNames
                    ' Holds exactly one value per window, in window order, so each position in the
                    ' joined string lines up with that window's position in oWindowList.
                    Dim lstFoundValues As New List(Of String)
                    For Each oWindow As AWindow In oWindowList
                        ' Count taken before this window is examined; if it is unchanged
                        ' afterwards, the window contributed nothing and is given "N/A".
                        Dim iCount As Integer = lstFoundValues.Count
                        Dim oPQuestion As Question = FindQuestion(oWindow, strPrimaryQG, strPrimaryQ)
                        If Not oPQuestion Is Nothing Then
                            If oPQuestion.Visible Then
                                ' A window whose question has a different display name is treated
                                ' as lacking the value and falls through to "N/A".
                                If oPQuestion.DisplayName = strDisplayName Then
                                    Select Case oPQuestion.QuestionType
                                        Case QuestionTypes.List, QuestionTypes.DependentList
                                            If Not oPQuestion.CurrentAnswer Is Nothing Then
                                                If oPQuestion.CurrentAnswer.Visible Then
                                                    lstFoundValues.Add(oPQuestion.CurrentAnswer.DisplayName)
                                                End If
                                            End If
                                        Case QuestionTypes.NumericValue
                                            ' The float is converted implicitly to its string
                                            ' form, so equal numbers compare as equal strings in
                                            ' the agreement check below.
                                            lstFoundValues.Add(oPQuestion.CurrentFloatValue)
                                        Case QuestionTypes.StringValue
                                            If Not oPQuestion.CurrentStringValue = "" Then
                                                lstFoundValues.Add(oPQuestion.CurrentStringValue)
                                            End If
                                    End Select
                                End If
                            End If
                        End If

                        'Make sure that each window got an entry for this window.... because this is all going into a single string...

                        If iCount = lstFoundValues.Count Then
                            'We need to add an N/A.
                            lstFoundValues.Add("N/A")
                        End If

                    Next
                    'Now that a list of found values has been collected for this strDisplayName, the instruction needs to be created.
                    Dim strAnswers As String = ":"

                    'Check for Hinging....
                    If arr(1) = "Hinging" Then
                        ' Questions named "Hinging" join the per-window values with a dash; all
                        ' others use a colon.
                        strAnswers = "-"
                    End If

                    ' Starts True and stays True only while every value equals the first one, so
                    ' it marks the case where all windows agree.
                    Dim bHinging As Boolean = True
                    Dim strAnswer As String = ""
                    Dim strAnswer_Hinging As String = ""
                    ' Worked example: for three windows answering L, R and nothing, the result is
                    ' "L:R:N/A" with bHinging False. For L, L, L it builds "L:L:L" with bHinging
                    ' True, which is then collapsed to "L".
                    For Each strVal As String In lstFoundValues
                        ' An empty strAnswer marks the first value; that value seeds both the
                        ' comparison base and the joined string.
                        If strAnswer = "" Then
                            strAnswer = strVal
                            strAnswer_Hinging = strVal
                        Else
                            If Not strVal = strAnswer Then
                                bHinging = False
                            End If
                            ' Every later value is appended with the separator whether or not it
                            ' matches, so the joined string carries one field per window.
                            strAnswer_Hinging &= strAnswers & strVal
                        End If
                    Next

                    ' A question named "Hinging" always keeps the full joined list, even when
                    ' every window has the same value, e.g. "L-L".
                    If strPrimaryQ = "Hinging" Then bHinging = False

                    ' When all windows agree, the instruction gets the single shared value instead
                    ' of the repeated list.
                    If bHinging Then
                        strAnswer_Hinging = strAnswer
                    Else
                        'Assume that no hinging answer is correct and use it.
                    End If
                    'End Check for Hinging...

                    'Now create the instruction...
                    If oAssembly.Instructions.Item(strDisplayName) Is Nothing Then
                        ' Instructions are keyed by display name, so a name already on the
                        ' assembly, from an earlier entry or an earlier pass, has its value
                        ' replaced rather than duplicated.
                        oAssembly.Instructions.Add(New MultilevelBomInstruction(strDisplayName, strAnswer_Hinging))
                    Else
                        oAssembly.Instructions.Item(strDisplayName).Value = strAnswer_Hinging
                    End If
                Next


            End If
        Next

    End Sub
    ''' <summary>
    ''' Looks up the named question group on the window, then the named question within it. Returns
    ''' Nothing when the window is Nothing or the group is missing; callers treat a Nothing result
    ''' as the question being absent from that window.
    ''' </summary>
    Private Shared Function FindQuestion(ByVal oWindow As AWindow, ByVal strQuestionGroup As String, ByRef strQuestion As String) As Question
        If oWindow Is Nothing Then Return Nothing
        Dim oQuestionGroup As QuestionGroup = oWindow.QuestionGroups.Item(strQuestionGroup)
        If oQuestionGroup Is Nothing Then Return Nothing
        Return oQuestionGroup.Questions.Item(strQuestion)
    End Function
    ''' <summary>
    ''' Runs only when the mull group's first window answers Unit Type "Complete Unit". It maps each
    ''' window, through a fixed chain of product-line and product-type tests, to at most one
    ''' installation-instruction part. When Common's first window is the first window of its mull
    ''' group, it also maps each simple or arch sub-mull set to a mull part, based on the
    ''' surrounding products and the chosen mull option. Parts are collected by part number and
    ''' added under a new "Installation Instructions" assembly on the common bill.
    ''' </summary>
    Private Sub AddInstallationInstructionsAssemblyAndParts_Vinyl(ByVal Common As VSACommon)
        Dim blnDoAssembly As Boolean
        Dim oSMG As MullHelpers.SubMullGroup
        Dim oParts As Dictionary(Of String, String)
        Dim intWDoubleHungCount, intDoubleHungCount, intAwCsCount, intFrmCntCount, intWoodGuardForgentCount, intSlideCount As Integer
        Dim oItemMasterDataTable As DataTable
        Dim strItemMasterPartNumber, strDescription As String

        ' oSMG is the mull group of the first window; its first WID drives the Unit Type check and
        ' the mull pass.
        oSMG = MullHelpers.GetSMGFromWindow(Common.Windows.Item(0))
        ' Is compares object identity, so mull instructions are gathered only when Common's first
        ' window is the very same object as the first window of its mull group.
        blnDoAssembly = (oSMG.WIDs(0) Is Common.Windows(0))

        ' Unit Type is read from the mull group's first window rather than from each window, so
        ' the whole set is either handled or skipped together.
        Dim strUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oSMG.WIDs(0), "Unit", "Unit Type", True, "")
        If strUnitType = "Complete Unit" Then
            intDoubleHungCount = 0
            intFrmCntCount = 0
            intSlideCount = 0
            intWDoubleHungCount = 0
            intAwCsCount = 0
            intWoodGuardForgentCount = 0
            ' Keyed by part number with the description as value; the key check before each Add
            ' keeps a part from being listed twice when several windows or mulls map to it.
            oParts = New Dictionary(Of String, String)
            strItemMasterPartNumber = ""
            strDescription = ""


            'scroll through the windows in the SMG, get their instructions
            For Each oWindow As AWindow In Common.Windows
                ' Product name and model feed the selection chain below. The first matching branch
                ' wins, so reordering the branches can change which part a window gets.
                Dim strP As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, CType(oWindow, Window))
                Dim strWindowType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")
                If CSSharedFunctions.CC_IsForgent1_0(CType(oWindow, Window)) And CSSharedFunctions.CC_IsDoubleHung(CType(oWindow, Window)) Then
                    strItemMasterPartNumber = "1100000613"
                    strDescription = "Forgent_1.0_Replacement_Double_Hung_Installation_Instructions"
                ElseIf CSSharedFunctions.CC_IsForgent1_0(CType(oWindow, Window)) And (strP = "Sliding Window" Or strP = "Triple Sliding Window") Then
                    strItemMasterPartNumber = "1100000614"
                    strDescription = "Forgent_replacement_Sliding_window_Installation_Instructions"
                ElseIf CSSharedFunctions.CC_IsForgent1_0(CType(oWindow, Window)) And (strP = "Double Hung Direct Set") Then
                    strItemMasterPartNumber = "1100000615"
                    strDescription = "Forgent_replacement_Direct_Set_Installation_Instructions"
                ElseIf CSSharedFunctions.CC_IsForgent2_0(CType(oWindow, Window)) And (CSSharedFunctions.CC_IsDoubleHung(CType(oWindow, Window)) Or CSSharedFunctions.CC_IsDoubleHungStudio(CType(oWindow, Window))) Then
                    strItemMasterPartNumber = "1100000616"
                    strDescription = "Forgent_2.0_Double_Hung_Installation_Instructions"
                ElseIf CSSharedFunctions.CC_IsForgent2_0(CType(oWindow, Window)) And (strP = "Sliding Window" Or strP = "Triple Sliding Window") Then
                    strItemMasterPartNumber = "1100000617"
                    strDescription = "Forgent_2.0_Sliding_Window_Installation_Instructions"
                ElseIf CSSharedFunctions.CC_IsForgent2_0(CType(oWindow, Window)) And strP = "Double Hung Direct Set" Or strP = "Casement/Awning Direct Set" Then
                    strItemMasterPartNumber = "1100000618"
                    strDescription = "Forgent_2.0_Direct_Set_Installation_Instructions"
                ElseIf CSSharedFunctions.CC_IsForgent(CType(oWindow, Window)) And (CSSharedFunctions.CC_IsCasement(CType(oWindow, Window)) Or CSSharedFunctions.CC_IsAwning(CType(oWindow, Window)) Or CSSharedFunctions.CC_IsCasementAwningPicture(CType(oWindow, Window))) Then
                    strItemMasterPartNumber = "1100000619"
                    strDescription = "Forgent_Casement_Awning_Installation_Instructions"
                ElseIf strWindowType = "Complementary Forgent - Glastra" And (CSSharedFunctions.CC_IsSlidingDoor(CType(oWindow, Window)) Or CSSharedFunctions.CC_IsSlidingDoorTransom(CType(oWindow, Window))) Then
                    strItemMasterPartNumber = "1100000620"
                    strDescription = "Forgent_Complementary_Sliding_Patio_Doors"
                End If

                'Add item to list as well as its Description
                If Not (strItemMasterPartNumber = "") And Not oParts.ContainsKey(strItemMasterPartNumber) Then
                    ' Fetches the part's Description field from the item masters. Any non-empty
                    ' description replaces the hardcoded fallback, the last non-empty row wins
                    ' when several come back, and the fallback stays when nothing is returned.
                    oItemMasterDataTable = CSSharedFunctions.BOM_GetFieldsFromItemMasters(LibraryObject, strItemMasterPartNumber, "Description")
                    If Not oItemMasterDataTable Is Nothing Then
                        For Each oRow As DataRow In oItemMasterDataTable.Rows
                            If Not oRow Is Nothing Then
                                If Not oRow("Description") Is Nothing Then
                                    If Not oRow("Description").ToString = "" Then
                                        strDescription = oRow("Description").ToString
                                    End If
                                End If
                            End If
                        Next
                    End If
                    ' The stored description is the item-master text when found, otherwise the
                    ' hardcoded name from the branch that chose the part.
                    oParts.Add(strItemMasterPartNumber, strDescription)
                End If
            Next


            'Loop through SMG to also get any Installation Instructions specific to Mulls
            If blnDoAssembly Then
                strItemMasterPartNumber = ""
                strDescription = ""

                ' The mull pass needs a non-empty group with a real first window before it reads
                ' the group's mulls.
                If oSMG.WIDs.Count > 0 Then
                    If Not oSMG.WIDs(0) Is Nothing Then
                        ' Only simple mull sets and arch sub-mull sets are classified below.
                        For Each m As Mull In oSMG.Mulls
                            'Only do mulls in simple sets or arch sets (let the window handle the third (arch) window.)
                            If m.MullType = MullTypes.Simple_Mull_Set Or m.MullType = MullTypes.Arch_SubMull_Set Then
                                'Get a WindowList of evertting to the left, right, top, and bottom of this mull
                                Dim wi As New WindowList
                                ' Windows on every side of the mull are pooled, so a trait of any
                                ' one neighbour applies to the whole mull.
                                wi.AddRange(m.LeftWindows)
                                wi.AddRange(m.RightWindows)
                                wi.AddRange(m.TopWindows)
                                wi.AddRange(m.BottomWindows)

                                Dim bAnyForgentMullWindow As Boolean = False
                                Dim bForgent1 As Boolean = False
                                Dim bForgent2 As Boolean = False
                                Dim bDoubleHungMullWindow As Boolean = False
                                Dim bDoubleHungDirectSet As Boolean = False
                                Dim bDoubleHungStudioMullWindow As Boolean = False
                                Dim bDoubleSliderMullWindow As Boolean = False
                                Dim bTripleSliderMullWindow As Boolean = False
                                Dim bAwningMullWindow As Boolean = False
                                Dim bCasementMullWindow As Boolean = False
                                Dim bCasementDirectSet As Boolean = False
                                Dim bCsAw_DS_AssemblyWindow As Boolean = False


                                Dim strWindowType As String = ""
                                Dim strP As String


                                ' Each flag becomes True if at least one neighbouring window has
                                ' that trait and is never cleared inside the loop, so mixed
                                ' neighbours can set several flags at once.
                                For Each w As AWindow In wi
                                    strP = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, CType(w, Window))

                                    strWindowType = CSSharedFunctions.GetQuestionCurrentBackEndValue(w, "Unit", "Model", True, "")

                                    If CSSharedFunctions.CC_IsForgent(CType(w, Window)) Then bAnyForgentMullWindow = True
                                    If CSSharedFunctions.CC_IsForgent1_0(CType(w, Window)) Then bForgent1 = True
                                    If CSSharedFunctions.CC_IsForgent2_0(CType(w, Window)) Then bForgent2 = True

                                    If CSSharedFunctions.CC_IsDoubleHung(CType(w, Window)) Then bDoubleHungMullWindow = True
                                    If CSSharedFunctions.CC_IsDoubleHungStudio(CType(w, Window)) Then bDoubleHungStudioMullWindow = True
                                    If CSSharedFunctions.CC_IsDoubleSlider(CType(w, Window)) Then bDoubleSliderMullWindow = True
                                    If CSSharedFunctions.CC_IsTripleSlider(CType(w, Window)) Then bTripleSliderMullWindow = True

                                    If CSSharedFunctions.CC_IsCasement(CType(w, Window)) Then bCasementMullWindow = True
                                    If CSSharedFunctions.CC_IsAwning(CType(w, Window)) Then bAwningMullWindow = True

                                    ' Direct set and picture sash products are recognised by their
                                    ' product name rather than by a product test.
                                    If strP = "Double Hung Direct Set" Then bDoubleHungDirectSet = True
                                    If strP = "Casement/Awning Direct Set" Then bCasementDirectSet = True
                                    If strP = "Casement/Awning Picture Sash Set" Then bCsAw_DS_AssemblyWindow = True
                                Next

                                ' The mull option's back-end name selects between impact mull
                                ' parts (V707 or Impact) and the half-inch reinforced field mull;
                                ' any other option leads no branch to choose a part.
                                Dim strMullType As String = m.SelectedMullOptionBackendName

                                ' Branches are tried in order and the first match wins. For
                                ' example, a Forgent 1.0 Double Hung Direct Set next to a V707
                                ' mull takes the direct-set impact part, even if a double hung
                                ' flag is also set.
                                If bForgent1 And bDoubleHungDirectSet And (strMullType = "V707" Or strMullType = "Impact") Then
                                    strItemMasterPartNumber = "1100000621"
                                    strDescription = "Forgent_1.0_Direct_Set_Impact_Mull"
                                ElseIf bForgent1 And (bDoubleHungMullWindow Or bDoubleSliderMullWindow Or bTripleSliderMullWindow Or bDoubleHungStudioMullWindow) And (strMullType = "V707" Or strMullType = "Impact") Then
                                    strItemMasterPartNumber = "1100000622"
                                    strDescription = "Forgent_1.0 DH_Sliding_Window_Impact_Mull"
                                ElseIf (bForgent2 And bDoubleHungDirectSet Or bCasementDirectSet) And (strMullType = "V707" Or strMullType = "Impact") Then
                                    strItemMasterPartNumber = "1100000623"
                                    strDescription = "Forgent_2.0_Direct_Set_Impact_Mull"
                                ElseIf (bCasementMullWindow Or bAwningMullWindow Or bCsAw_DS_AssemblyWindow) And (strMullType = "V707" Or strMullType = "Impact") Then
                                    strItemMasterPartNumber = "1100000624"
                                    strDescription = "Forgent_Casement_Impact_Mull"
                                ElseIf bForgent2 And (bDoubleHungMullWindow Or bDoubleSliderMullWindow Or bTripleSliderMullWindow Or bDoubleHungStudioMullWindow) And (strMullType = "V707" Or strMullType = "Impact") Then
                                    strItemMasterPartNumber = "1100000625"
                                    strDescription = "Forgent_2.0_DH_Impact_Mull"
                                ElseIf strMullType = "Reinforced 1/2"" Mull" And (bForgent2 And (bDoubleHungMullWindow Or bDoubleHungStudioMullWindow Or bDoubleSliderMullWindow Or bTripleSliderMullWindow) Or bCasementMullWindow Or bAwningMullWindow Or bCsAw_DS_AssemblyWindow) Then
                                    'All 2.0+ windows then they qualify...... No need to check for 1.0
                                    strItemMasterPartNumber = "1100000660"
                                    strDescription = "Forgent_Half_Inch_Reinforced_Field_Mull"
                                End If
                            End If

                            'Add item to list as well as its Description
                            If Not (strItemMasterPartNumber = "") And Not oParts.ContainsKey(strItemMasterPartNumber) Then
                                ' Same item-master description lookup as for windows, keeping the
                                ' hardcoded name when none is found.
                                oItemMasterDataTable = CSSharedFunctions.BOM_GetFieldsFromItemMasters(LibraryObject, strItemMasterPartNumber, "Description")
                                If Not oItemMasterDataTable Is Nothing Then
                                    For Each oRow As DataRow In oItemMasterDataTable.Rows
                                        If Not oRow Is Nothing Then
                                            If Not oRow("Description") Is Nothing Then
                                                If Not oRow("Description").ToString = "" Then
                                                    strDescription = oRow("Description").ToString
                                                End If
                                            End If
                                        End If
                                    Next
                                End If
                                oParts.Add(strItemMasterPartNumber, strDescription)
                            End If
                        Next
                    End If
                End If
            End If

            ' Nothing is added when no window or mull mapped to a part, so the common bill never
            ' gets an empty "Installation Instructions" assembly.
            If oParts.Count > 0 Then
                Dim moInstAssembly As New MultilevelBom("Installation Instructions", 1)
                For Each oPart As KeyValuePair(Of String, String) In oParts
                    ' Each collected part becomes one child part carrying its item-master or
                    ' fallback description.
                    Dim moInstPart As New MultilevelBomPart(oPart.Key, 1)
                    moInstPart.Description = oPart.Value
                    moInstAssembly.Parts.Add(moInstPart)
                Next
                Common.MultiLevelBOM.Add(moInstAssembly)
            End If
        End If
    End Sub
    ''' <summary>
    ''' Every answer is read from the first window only and applied across all windows and root
    ''' assemblies; the routine ends early when Exterior Coating is "No" or unanswered. When Match
    ''' All Exterior Coating Colors is "No", assembly-level instructions read "Mixed Colors" and
    ''' gain a summary instruction listing the separate colors. Frame, sash, bar, casing and mull
    ''' sub-assemblies get their own specific color either way.
    ''' </summary>
    Private Sub AddExteriorCoatingColorInstructions(ByVal Common As VSACommon)
        Dim strExteriorCoating As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating", True, "")
        If strExteriorCoating = "No" Or strExteriorCoating = "" Then Exit Sub

        Dim strExtCoatingColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Color", True, "")
        Dim strExtCoatingSashColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Sash Color", True, "")
        Dim strExtCoatingFrameColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Frame Color", True, "")
        Dim strExtCoating_DL_BarColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Divided Lite Bar Color", True, "")
        Dim strExtCoatingCasingAccessoriesColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Casing/Accessories Color", True, "")
        ' Only the literal "No" counts as mixed colors below; an empty or other answer uses the
        ' single overall color.
        Dim strMatchAllCoatingColors As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Match All Exterior Coating Colors", True, "")

        'Determine if Sliding door product
        Dim bSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(CType(Common.Windows(0), Window))

        'Setup for only one sash color
        Dim bCasementBay As Boolean
        Dim bCasementBow As Boolean
        Dim bDoubleHungBay As Boolean

        Dim bBayBow_Casement_DoubleHung As Boolean
        Dim bRadius_Geometric As Boolean
        Dim bRadiusHead As Boolean
        Dim bGeometric As Boolean

        ' These product tests shape the summary: bay/bow casement or double hung units show no
        ' sash entry, and radius or geometric units show no PDL entry.
        bRadiusHead = CSSharedFunctions.CC_IsRadiusHead(CType(Common.Windows(0), Window))
        bGeometric = CSSharedFunctions.CC_IsGeometric(CType(Common.Windows(0), Window))
        bCasementBay = CSSharedFunctions.CC_IsCasementBay(CType(Common.Windows(0), Window))
        bCasementBow = CSSharedFunctions.CC_IsCasementBow(CType(Common.Windows(0), Window))
        bDoubleHungBay = CSSharedFunctions.CC_IsDoubleHungBay(CType(Common.Windows(0), Window))

        bBayBow_Casement_DoubleHung = bCasementBay Or bCasementBow Or bDoubleHungBay
        bRadius_Geometric = bRadiusHead Or bGeometric

        'Exterior Coating Color Summary
        Dim oColorSummaryInstructionCopy As New MultilevelBomInstruction("Exterior Coating Color Summary", strExtCoatingColor)
        ' The summary starts as the overall color and is built from the parts only when that color
        ' is empty. For example, frame White and sash Bronze on a sliding door gives "Frame:
        ' White, Sash: Bronze". Empty colors are skipped.
        With oColorSummaryInstructionCopy
            If strExtCoatingColor = "" Then
                If Not strExtCoatingFrameColor = "" Then
                    .Value &= "Frame: " & strExtCoatingFrameColor & ", "
                End If
                If Not bBayBow_Casement_DoubleHung Then
                    If Not strExtCoatingSashColor = "" Then
                        .Value &= "Sash: " & strExtCoatingSashColor & ", "
                    End If
                End If
                ' Bar and casing colors are listed only for products that are neither sliding
                ' doors nor bay/bow units.
                If Not bSlidingDoor Then
                    If Not bBayBow_Casement_DoubleHung Then
                        If Not bRadius_Geometric Then
                            If Not strExtCoating_DL_BarColor = "" Then
                                .Value &= "PDL: " & strExtCoating_DL_BarColor & ", "
                            End If
                        End If
                        If Not strExtCoatingCasingAccessoriesColor = "" Then
                            .Value &= "Casing/Accessories: " & strExtCoatingCasingAccessoriesColor & ", "
                        End If
                    End If
                End If
                ' Each entry appends a trailing ", ", so the last one is trimmed; if no part color
                ' was set, the value stays empty.
                If .Value.EndsWith(", ") Then
                    .Value = .Value.Remove(.Value.Length - 2, 2)
                End If
            End If
        End With
        'Exterior Coating Color Summary

        'Exterior Coating Color - Multilevel BOM
        Dim oNewInstruction As MultilevelBomInstruction
        ' For each window and each of its top sub-assemblies, the assembly-level color and summary
        ' are added only where missing; then each child sub-assembly gets its part-specific color.
        For iWindow As Int32 = 0 To Common.Windows.Count - 1
            For topSubAssembly As Int32 = 0 To Common.Windows.Item(iWindow).MultiLevelBOM.Count - 1
                'For each parent window, add the instructions to the top assembly level, in lieu of the components assembly
                If Common.Windows.Item(iWindow).MultiLevelBOM.Item(topSubAssembly).Instructions.Item("Exterior Coating Color") Is Nothing Then
                    ' With no color instruction yet, the assembly gets the overall color, or
                    ' "Mixed Colors" plus the summary when colors do not all match.
                    oNewInstruction = New MultilevelBomInstruction("Exterior Coating Color", strExtCoatingColor)
                    If strMatchAllCoatingColors = "No" Then
                        oNewInstruction.Value = "Mixed Colors"
                    End If
                    Common.Windows.Item(iWindow).MultiLevelBOM.Item(topSubAssembly).Instructions.Add(oNewInstruction)
                    If strMatchAllCoatingColors = "No" Then
                        Common.Windows.Item(iWindow).MultiLevelBOM.Item(topSubAssembly).Instructions.Add(oColorSummaryInstructionCopy)
                    End If
                ElseIf Not Common.Windows.Item(iWindow).MultiLevelBOM.Item(topSubAssembly).Instructions.Item("Exterior Coating Color Summary") Is Nothing Then
                    'Do nothing...... probably already done for single dh or casement/awning... and this going to the top level bom.
                ElseIf strMatchAllCoatingColors = "No" Then
                    ' An assembly that already has a color but no summary still gets the summary
                    ' in the mixed case, so the summary is added once and never twice.
                    Common.Windows.Item(iWindow).MultiLevelBOM.Item(topSubAssembly).Instructions.Add(oColorSummaryInstructionCopy)
                End If

                'Add the matching color instruction to each sub component bom
                For Each oSubCompAssembly As MultilevelBom In Common.Windows.Item(iWindow).MultiLevelBOM.Item(topSubAssembly)
                    ' Sub-assemblies that already carry a color are left alone, so a color set
                    ' earlier is never overwritten.
                    If oSubCompAssembly.Instructions.Item("Exterior Coating Color") Is Nothing Then
                        ' Names are matched by substring in this order, so a name containing both
                        ' "Frame" and "Sash" takes the frame color; names matching none get no
                        ' color instruction here.
                        If oSubCompAssembly.Name.Contains("Frame") Then
                            AddNewAssemblyInstruction(oSubCompAssembly, "Exterior Coating Color", strExtCoatingFrameColor)
                        ElseIf (oSubCompAssembly.Name.Contains("Sash") Or _
                                oSubCompAssembly.Name.Contains("Astragal")) Then
                            AddNewAssemblyInstruction(oSubCompAssembly, "Exterior Coating Color", strExtCoatingSashColor)
                        ElseIf (oSubCompAssembly.Name.Contains("Exterior Grille Bars") Or _
                                oSubCompAssembly.Name.Contains("Exterior PDL Bars")) Then
                            AddNewAssemblyInstruction(oSubCompAssembly, "Exterior Coating Color", strExtCoating_DL_BarColor)
                        End If
                    End If
                Next
            Next
        Next

        'bay/bow & assembly window
        For root As Int32 = 0 To Common.MultiLevelBOM.Count - 1
            ' Root assemblies of the common bill are handled by name. Parent-window and bow/bay
            ' roots get the overall or "Mixed Colors" value, the exterior casing root gets its
            ' casing color, and mull components get the frame color; other roots are skipped.
            If Common.MultiLevelBOM.Item(root).Instructions.Item("Exterior Coating Color") Is Nothing Then
                If Common.MultiLevelBOM.Item(root).Name = "Parent Window Assembly Instructions" Or _
                Common.MultiLevelBOM.Item(root).Name = "Bow/Bay Accessories" Then

                    oNewInstruction = New MultilevelBomInstruction("Exterior Coating Color", strExtCoatingColor)
                    If strMatchAllCoatingColors = "No" Then
                        oNewInstruction.Value = "Mixed Colors"
                    End If
                    Common.MultiLevelBOM.Item(root).Instructions.Add(oNewInstruction)
                    If strMatchAllCoatingColors = "No" Then
                        Common.MultiLevelBOM.Item(root).Instructions.Add(oColorSummaryInstructionCopy)
                    End If

                ElseIf Common.MultiLevelBOM.Item(root).Name = "Exterior Casing/Accessories" Then
                    ' The casing root gets only its specific color, with no summary, even in the
                    ' mixed case.
                    AddNewAssemblyInstruction(Common.MultiLevelBOM.Item(root), "Exterior Coating Color", strExtCoatingCasingAccessoriesColor)
                ElseIf Common.MultiLevelBOM.Item(root).Name = "Mull Components" Then

                    ' The mull components root and each child whose name contains "Mull" get the
                    ' frame color.
                    AddNewAssemblyInstruction(Common.MultiLevelBOM.Item(root), "Exterior Coating Color", strExtCoatingFrameColor)
                    'if there are any toploads, add the frame color/instr
                    For Each oSubRootComp As MultilevelBom In Common.MultiLevelBOM.Item(root)
                        If oSubRootComp.Name.Contains("Mull") Then
                            AddNewAssemblyInstruction(oSubRootComp, "Exterior Coating Color", strExtCoatingFrameColor)
                        End If
                    Next
                End If

            ElseIf Not Common.MultiLevelBOM.Item(root).Instructions.Item("Exterior Coating Color Summary") Is Nothing Then
                'Do nothing...... probably already done for single dh or casement/awning.
            ElseIf (Common.MultiLevelBOM.Item(root).Name = "Parent Window Assembly Instructions" Or _
            Common.MultiLevelBOM.Item(root).Name = "Bow/Bay Accessories") AndAlso strMatchAllCoatingColors = "No" Then
                ' A parent-window or bow/bay root that already has a color but no summary gains
                ' the summary in the mixed case, mirroring the per-window pass.
                Common.MultiLevelBOM.Item(root).Instructions.Add(oColorSummaryInstructionCopy)
            End If

        Next
        'Exterior Coating Color - Multilevel BOM

    End Sub
End Class
