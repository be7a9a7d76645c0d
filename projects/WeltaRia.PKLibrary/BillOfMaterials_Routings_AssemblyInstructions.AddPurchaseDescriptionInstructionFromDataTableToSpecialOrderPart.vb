' Builds a "PurchaseDescription" instruction for a special-order part from the rows that
' BOM_GetPurchaseDescriptions returns. For each row, the instruction-type column picks one
' instruction list: unit, common, current assembly, parent assembly or part. The row's Name,
' Value, Suppress and Expression then decide whether a matching instruction is formatted and
' appended. A shared list records which instruction names are already in the text, so that no name
' is added twice across rows. After the rows are read, a custom panel quote, a fixed profile and a
' vinyl color may be appended to the text. Other helpers build PDL and wood grille description
' text, compose a vinyl frame profile code, fetch glass ADP data, and write mull connection type
' and summary instructions onto Common's assemblies.
#Region "Imports"

Imports System.Data.SqlClient
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.ClassLibrary

#End Region

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "Methods"

#Region "Purchase Description"

    ''' <summary>
    ''' AddPurchaseDescriptionInstructionFromDataTableToSpecialOrderPart was written to add the purchase description to the end of the Hardware part that was added when there was a hardware
    ''' package selected at the unit level.  This Hardware part is generically designed to hold any purchase description.
    ''' </summary>
    ''' <param name="Common"></param>
    ''' <param name="oWindow"></param>
    ''' <remarks></remarks>
    Public Overloads Sub AddPurchaseDescriptionInstructionFromDataTableToSpecialOrderPart(ByVal Common As VSACommon, ByVal oWindow As AWindow,
                                                                    ByVal oAssembly As MultilevelBom,
                                                                    ByVal oSpecialOrderPart As MultilevelBomPart)

        ' Column 1 of each row holds the instruction type and is read by position, while the other
        ' columns are read by name.
        Const intIndexOfInstructionType As Integer = 1

        ' The description-set key takes one of two values, chosen by the vinyl check on
        ' Common.Windows(0) rather than on oWindow.
        Dim strPurchaseDescription As String = "Bradedor"
        If CSSharedFunctions.CC_IsVinyl(Common.Windows(0)) Then strPurchaseDescription = "Manawa"
        ' Holds every instruction already folded into the description text. The helper uses it to
        ' skip names it has seen, and on the dev server each entry is copied as an "EDI " part
        ' instruction.
        Dim oInstructionFromDescription As MultilevelBomInstructionList = New MultilevelBomInstructionList

        Dim oDT As DataTable
        Dim oMLBInstruction As MultilevelBomInstruction
        Dim oRow As DataRow
        Dim oList As MultilevelBomInstructionList

        Dim strName As String, strvalue As String, bytSuppress As String, strExpression As String

        Dim bytIsUserOnDevServer As Boolean = False

        Dim strColor As String
        Dim strExteriorColor As String
        Dim strInteriorcolor As String
        Dim strTwoToneColor As String
        Dim strExteriorFinish As String
        Dim strInteriorFinish As String
        Dim strBaseColor As String
        Dim strCustomPanelStylequote As String
        Dim oWindowInstruction As MultilevelBomInstruction


        ' The instruction is built only when the part has none, so calling again on the same part
        ' changes nothing.
        If oSpecialOrderPart.Instructions.Item("PurchaseDescription") Is Nothing Then
            ' Starts empty, and each accepted row appends a piece that usually ends in ", ".
            oMLBInstruction = New MultilevelBomInstruction("PurchaseDescription", "")
            oDT = BOM_GetPurchaseDescriptions(LibraryObject, strPurchaseDescription, oSpecialOrderPart.ID)

            ' With no table the value stays empty, so the length test below keeps the part
            ' unchanged.
            If Not oDT Is Nothing Then
                For Each oRow In oDT.Rows
                    If oRow IsNot Nothing Then
                        ' All per-row values are reset so that a missing column never carries over
                        ' the previous row's value.
                        oList = Nothing
                        strvalue = ""
                        bytSuppress = ""
                        strExpression = ""
                        strName = ""

                        ' If the type column is missing, oList stays Nothing and the helper
                        ' returns without appending anything.
                        If oRow(intIndexOfInstructionType) IsNot Nothing Then
                            oList = PurchaseDescription_GetAssembliesByInstrcutionType(Common, oWindow, oList, oAssembly, oSpecialOrderPart, oRow(intIndexOfInstructionType).ToString)
                        End If
                        If oRow("Name") IsNot Nothing Then strName = oRow("Name").ToString
                        If oRow("Value") IsNot Nothing Then strvalue = oRow("Value").ToString
                        If oRow("Suppress") IsNot Nothing Then bytSuppress = oRow("Suppress").ToString 'Was getting system null object error w/o String To Stop It
                        If oRow("Expression") IsNot Nothing Then strExpression = oRow("Expression").ToString
                        ' The whole table and the current row are passed so the helper can check
                        ' other rows with the same Name.
                        PurchaseDescription_AddInstructionToValue(oMLBInstruction, oList, strName, strvalue, bytSuppress, strExpression, oDT, oRow, oInstructionFromDescription)

                    End If
                Next
            End If

            ' Nothing is added to the part unless at least one row contributed text.
            If (oMLBInstruction.Value.Length > 0) Then
                ' Removes the trailing separator left by the last piece, so "Hinging: Right, "
                ' becomes "Hinging: Right".
                If oMLBInstruction.Value.EndsWith(", ") Then oMLBInstruction.Value = oMLBInstruction.Value.Remove(oMLBInstruction.Value.Length - 2, 2)

                ' Any Panel Style back-end value containing "Custom" leads to the vendor quote
                ' answer being appended as ", Quote # <answer>".
                strTwoToneColor = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Style")
                If strTwoToneColor.Contains("Custom") Then
                    strCustomPanelStylequote = ""
                    strCustomPanelStylequote = oWindow.QuestionGroups.Item("Unit").Questions.Item("Custom Panel Style Quote# from Vendor").CurrentStringValue

                    If strCustomPanelStylequote <> "" Or strCustomPanelStylequote Is Nothing = False Then oMLBInstruction.Value &= ", Quote # " & strCustomPanelStylequote
                End If

                ' The instruction is added before the later appends, which reach it again through
                ' a lookup by its name.
                oSpecialOrderPart.Instructions.Add(oMLBInstruction)

                ' Only on the dev server, each instruction recorded in oInstructionFromDescription
                ' also becomes its own part instruction, named "EDI " plus its name and carrying
                ' its value.
                bytIsUserOnDevServer = CSSharedFunctions.CC_IsUserOnDevServer(Common.Windows(0))
                If bytIsUserOnDevServer Then
                    For Each oWindowInstruction In oInstructionFromDescription
                        AddNewPartInstruction(oSpecialOrderPart, "EDI " & oWindowInstruction.Name, oWindowInstruction.Value)
                    Next
                End If

                Dim strHinging As String = "", strColorInstruction As String = ""
                ' Hinging matters only for one sliding-door check below, where the value "SDLT" is
                ' required.
                strHinging = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")

                ' The profile text is appended when any sidelite or transom check passes, or when
                ' the sliding-door check passes together with "SDLT" hinging.
                If (CSSharedFunctions.CC_IsTeutonicSlidingDoorSidelite(oWindow) = True Or CSSharedFunctions.CC_IsTeutonicSlidingDoorTransom(oWindow) = True) _
                    Or (CSSharedFunctions.CC_IsFSCSlidingDoor(oWindow) = True AndAlso strHinging = "SDLT") _
                    Or CSSharedFunctions.CC_IsFSCSlidingDoorTransom(oWindow) = True Then
                    strColorInstruction = ", Profile: MW063, "
                    If strColorInstruction.Length > 0 Then oSpecialOrderPart.Instructions.Item("PurchaseDescription").Value &= strColorInstruction
                End If

                ' Each finish, color and base color value comes from its own call for the Frame
                ' exterior or interior.
                strExteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior").Finish
                strInteriorFinish = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior").Finish

                strExteriorColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior").Color
                strInteriorcolor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior").Color

                strBaseColor = CSSharedFunctions.GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior").BaseColor

                strColor = ""
                strColorInstruction = ""
                ' Color text is built only for vinyl, tested here on oWindow. For any other unit
                ' strColor stays empty and nothing is appended.
                If CSSharedFunctions.CC_IsVinyl(oWindow) Then
                    ' Three cases apply. Exterior finish "None" gives the base color alone. A
                    ' non-empty exterior finish, or an interior finish other than "None", gives
                    ' exterior | base | exterior; for example, "Black" and "White" give "Black |
                    ' White | Black". An empty exterior finish with an interior finish of "None"
                    ' gives exterior | base.
                    If strExteriorFinish = "None" Then
                        strColor = strBaseColor
                    ElseIf strExteriorFinish <> "" Or strInteriorFinish <> "None" Then
                        strColor = strExteriorColor & " | " & strBaseColor & " | " & strExteriorColor
                    Else
                        strColor = strExteriorColor & " | " & strBaseColor
                    End If
                End If
                If strColor <> "" Then
                    strColorInstruction = ", Color: " & strColor
                    If strColorInstruction.Length > 0 Then oSpecialOrderPart.Instructions.Item("PurchaseDescription").Value &= strColorInstruction
                End If


            End If
        End If
    End Sub

    ''' <summary>
    ''' PurchaseDescription_AddInstructionToValue was added with the intention to create the Purchase Description instruuction at the Hardware Part level 
    ''' for a unit with a single assembly and a hardware package.
    ''' </summary>
    ''' <param name="oPurchaseDescripiton"></param>
    ''' <param name="oInstructionsFromAssembly"></param>
    ''' <param name="strName"></param>
    ''' <param name="strvalue"></param>
    ''' <param name="strSuppress"></param>
    ''' <param name="strExpression"></param>
    ''' <param name="oDT"></param>
    ''' <param name="oCurrentRow"></param>
    ''' <param name="oListOfInstructionsAddedToPurchaseDescription"></param>
    ''' <remarks></remarks>
    Private Sub PurchaseDescription_AddInstructionToValue(ByVal oPurchaseDescripiton As MultilevelBomInstruction, ByVal oInstructionsFromAssembly As MultilevelBomInstructionList,
                                                          ByVal strName As String, ByVal strvalue As String, ByVal strSuppress As String, ByVal strExpression As String,
                                                          ByVal oDT As DataTable, ByVal oCurrentRow As DataRow,
                                                          ByVal oListOfInstructionsAddedToPurchaseDescription As MultilevelBomInstructionList)
        ' A row whose instruction type yielded no list contributes nothing.
        If oInstructionsFromAssembly Is Nothing Then Exit Sub

        ' The row's Name must match an instruction in the selected list; otherwise the row is
        ' ignored.
        If Not oInstructionsFromAssembly.Item(strName) Is Nothing Then
            Dim Instruct As MultilevelBomInstruction = oInstructionsFromAssembly.Item(strName)
            Dim HingeToLookAt As Boolean
            If Instruct.Name = "Hinging" Then HingeToLookAt = True
            Dim bytMatchesDifferentRowInDT As Boolean
            ' Suppress is compared as text. A null column becomes an empty string, which matches
            ' neither case, so that row does nothing.
            Select Case strSuppress
            'Don't use the same instruction and value in more than one row in a datatable, 
            'Example don't use "Hinging" = Right two times.
                Case "False"
                    ' "*" is a wildcard that accepts any value, but it defers to another row with
                    ' the same Name whose Value equals the instruction's actual value.
                    If strvalue = "*" Then
                        bytMatchesDifferentRowInDT = False
                        For Each row As DataRow In oDT.Rows
                            ' Another row means the same Name and a different DataRow object than
                            ' the one being processed.
                            If row IsNot Nothing AndAlso row("Name") IsNot Nothing AndAlso strName = row("Name").ToString AndAlso row IsNot oCurrentRow Then
                                ' A Suppress "True" row with the exact value marks the wildcard as
                                ' suppressed. The loop keeps going, so a later non-suppressed
                                ' exact row can still win.
                                If row("Suppress") IsNot Nothing AndAlso row("Suppress").ToString = "True" Then
                                    If row("Value") IsNot Nothing AndAlso row("Value").ToString = Instruct.Value Then
                                        bytMatchesDifferentRowInDT = True
                                    End If
                                ElseIf row("Suppress") IsNot Nothing AndAlso row("Suppress").ToString = "False" Then
                                    ' A non-suppressed exact-value row supplies its own Expression
                                    ' in place of the wildcard's. For example, with rows Hinging=*
                                    ' and Hinging=Right and an actual value of Right, the text
                                    ' uses the Right row's Expression. When that row is reached
                                    ' later, it finds the name already recorded and skips it.
                                    If row("Value") IsNot Nothing AndAlso row("Value").ToString = Instruct.Value Then
                                        If oListOfInstructionsAddedToPurchaseDescription.Item(Instruct.Name) Is Nothing Then
                                            oPurchaseDescripiton.Value &= PurchaseDescription_GetValueFromExpression(row("Expression"), Instruct)
                                            oListOfInstructionsAddedToPurchaseDescription.Add(Instruct)
                                        End If
                                        ' The method returns right after the specific row's text
                                        ' is used, even if the name was already recorded.
                                        Exit Sub
                                    End If
                                End If
                            End If
                        Next
                        ' No other row matched the actual value, so the wildcard's own Expression
                        ' is used.
                        If bytMatchesDifferentRowInDT = False Then
                            If oListOfInstructionsAddedToPurchaseDescription.Item(Instruct.Name) Is Nothing Then
                                oPurchaseDescripiton.Value &= PurchaseDescription_GetValueFromExpression(strExpression, Instruct)
                                oListOfInstructionsAddedToPurchaseDescription.Add(Instruct)
                            End If
                        End If
                    ElseIf strvalue = Instruct.Value Then
                        If oListOfInstructionsAddedToPurchaseDescription.Item(Instruct.Name) Is Nothing Then
                            oPurchaseDescripiton.Value &= PurchaseDescription_GetValueFromExpression(strExpression, Instruct)
                            oListOfInstructionsAddedToPurchaseDescription.Add(Instruct)
                        End If
                    ElseIf strvalue = "Need Instruction" Then
                        If oListOfInstructionsAddedToPurchaseDescription.Item(Instruct.Name) Is Nothing Then
                            oPurchaseDescripiton.Value &= "Instr NotFound (" & strName & "), "
                            oListOfInstructionsAddedToPurchaseDescription.Add(Instruct)
                        End If
                    End If

                Case "True" 'Was not pulling the True Ones in when the Window Level Purchase Description Instruction Was Pulled
                    ' Rows with Suppress "True" append nothing directly here; they take effect
                    ' only through the wildcard check above.
                    If strvalue = oInstructionsFromAssembly.Item(strName).Value Then
                    End If
            End Select
        End If
    End Sub

    ''' <summary>
    ''' The was created to get the value that will be in the purchase description.
    ''' </summary>
    ''' <param name="strExpression"></param>
    ''' <param name="oInstruction"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function PurchaseDescription_GetValueFromExpression(ByVal strExpression As String, ByVal oInstruction As MultilevelBomInstruction) As String
        ' Both placeholders are replaced in every place they occur. For example, "[[Name]]:
        ' [[Value]]" with Hinging=Right gives "Hinging: Right", and then ", " is added.
        Dim strChangingExpression As String = strExpression
        If strChangingExpression.Contains("[[Name]]") Then strChangingExpression = strChangingExpression.Replace("[[Name]]", oInstruction.Name)
        If strChangingExpression.Contains("[[Value]]") Then strChangingExpression = strChangingExpression.Replace("[[Value]]", oInstruction.Value)

        ' An expression ending in " x " is left open so the next piece joins it directly. One
        ' ending in " #" has every '#' removed, not only the last, and also gets no separator. Any
        ' other expression gets ", ".
        If strChangingExpression.EndsWith(" x ") = False And strChangingExpression.EndsWith(" #") = False Then
            strChangingExpression &= ", "
        ElseIf strChangingExpression.EndsWith(" #") Then
            strChangingExpression = strChangingExpression.Replace("#", "")
        End If

        Return strChangingExpression
    End Function

    ''' <summary>
    ''' Maps a row's type text, compared in upper case, to an instruction list. An unrecognised type
    ''' returns Nothing, which makes the caller skip the row.
    ''' </summary>
    Private Function PurchaseDescription_GetAssembliesByInstrcutionType(ByVal Common As VSACommon, ByVal oWindow As AWindow,
                                                                        ByVal oInstructionsFromAssembly As MultilevelBomInstructionList,
                                                                        ByVal oCurrentAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart,
                                                                        ByVal strInstructionType As String) As MultilevelBomInstructionList
        Dim oAssembly As MultilevelBom
        Dim oInstructionList As MultilevelBomInstructionList = Nothing

        Dim intCounter As Integer = 0
        Select Case strInstructionType.ToUpper
            Case "UNIT"
                ' Searches the window's top-level assemblies and their direct children for the
                ' name "Unit". The loop never stops early, so the last match wins.
                For Each oAssembly In oWindow.MultiLevelBOM
                    If oAssembly.Name = "Unit" Then
                        oInstructionList = oAssembly.Instructions
                    Else
                        For Each objAssembly As MultilevelBom In oAssembly
                            If objAssembly.Name = "Unit" Then
                                oInstructionList = objAssembly.Instructions
                            End If
                        Next
                    End If
                Next

            Case "COMMON"
                ' Uses Common's BOM, not the window's, and accepts either name. The last match in
                ' the list wins.
                For Each oAssembly In Common.MultiLevelBOM
                    If oAssembly.Name = "Common Instructions" Or oAssembly.Name = "Parent Window Assembly Instructions" Then
                        oInstructionList = oAssembly.Instructions
                    End If
                Next

            Case "ASSEMBLY"
                oInstructionList = oCurrentAssembly.Instructions

            Case "PARENT ASSEMBLY"
                ' Finds the current assembly by reference, searching up to six levels deep, and
                ' returns its parent's list. If the current assembly is top-level, its own list is
                ' returned. Deeper nesting gives Nothing.
                For Each oAssembly In oWindow.MultiLevelBOM
                    If oCurrentAssembly Is oAssembly Then
                        oInstructionList = oAssembly.Instructions
                    Else
                        For Each oAssembly1 As MultilevelBom In oAssembly
                            If oCurrentAssembly Is oAssembly1 Then
                                oInstructionList = oAssembly.Instructions
                            Else
                                For Each oAssembly2 As MultilevelBom In oAssembly1
                                    If oCurrentAssembly Is oAssembly2 Then
                                        oInstructionList = oAssembly1.Instructions
                                    Else
                                        For Each oAssembly3 As MultilevelBom In oAssembly2
                                            If oCurrentAssembly Is oAssembly3 Then
                                                oInstructionList = oAssembly2.Instructions
                                            Else
                                                For Each oAssembly4 As MultilevelBom In oAssembly3
                                                    If oCurrentAssembly Is oAssembly4 Then
                                                        oInstructionList = oAssembly3.Instructions
                                                    Else
                                                        For Each oAssembly5 As MultilevelBom In oAssembly4
                                                            If oCurrentAssembly Is oAssembly5 Then
                                                                oInstructionList = oAssembly4.Instructions
                                                            End If
                                                        Next
                                                    End If
                                                Next
                                            End If
                                        Next
                                    End If
                                Next
                            End If
                        Next
                    End If
                Next

            Case "PART"
                ' Uses the special-order part's own instructions.
                oInstructionList = oPart.Instructions
        End Select
        Return oInstructionList
    End Function

    ''' <summary>
    ''' Use this function for Jambset to always use the AdpWidth and AdpLength in the instructions. This will be true if Use Shape Default Length Width is set to false in the
    ''' Series/Line Enhancement Selection Elements.
    ''' </summary>
    ''' <param name="oWindow">Current window.</param>
    ''' <remarks></remarks>
    Private Function GetGlassDimensionsFromADPForPODescriptions(ByVal oWindow As AWindow, ByVal oADP As GeneralShapeParametric) As GeneralShapeParametric
        ' Only the first glass subunit with a non-Nothing glass(0) is used, and its generated ADP
        ' is returned. If there is none, the passed-in oADP comes back unchanged.
        For Each oSubunit As AWindow In oWindow.SubUnits.GetByType(SubUnitTypes.Glass)
            If oSubunit.glass(0) IsNot Nothing Then
                ' The library call takes its arguments as an Object array, so the single glass
                ' object is wrapped in a one-element array.
                Dim oParameters(0) As Object
                oParameters(0) = oSubunit.glass(0)
                oADP = LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", oParameters)
                Return oADP
            End If
        Next

        Return oADP
    End Function

    ''' <summary>
    ''' The purpose of this function is to get the vinyl frame profile for the color of the special order window that will be used in the Purchase Description
    ''' </summary>
    ''' <param name="oWindow"></param>
    ''' <param name="oAssembly"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetFrameProfileForSpecialOrderVinylWindow(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom) As String
        Dim strSeries As String
        Dim strVariableModel As String
        Dim strVinylProductName As String
        Dim strFrameGroup As String
        Dim strFrameAssembly As String
        Dim strFrameProfile As String = ""
        Dim strExteriorFinish As String
        Dim strInteriorFinish As String

        ' The lookup key is the series name, a hyphen, and the product name.
        strVinylProductName = CustomString("ReturnWindowProductName", Nothing, oWindow)
        strVariableModel = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        strSeries = oWindow.SeriesName & "-" & strVinylProductName

        ' One series and product pair gains a " 2.0" suffix when the matching check is true.
        If strSeries = "Forgent Series-Double Hung Direct Set" And CSSharedFunctions.CC_IsForgent2_0(oWindow) = True Then
            strSeries &= " " & "2.0"
        End If

        strFrameGroup = "Frame"
        strFrameAssembly = "Frame-Head"

        ' For one series, a Model answer ending in "Narrow Profile" adds "-Narrow Profile" to the
        ' key.
        If oWindow.SeriesName = "Windquest Series" And strVariableModel.EndsWith("Narrow Profile") Then
            strSeries &= "-Narrow Profile"
        End If

        ' The attribute is looked up under group "Frame" and assembly "Frame-Head" using the key
        ' built above.
        strFrameProfile = PK_LookupAttribute(oWindow, "237", strSeries, strFrameGroup, strFrameAssembly)

        strExteriorFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color")
        If strFrameProfile <> "" Then
            ' The exterior color digit is added only when a profile was found: "3" for White and
            ' "5" for Beige. Any other color adds nothing.
            Select Case strExteriorFinish
                Case "White"
                    strFrameProfile &= "3"
                Case "Beige"
                    strFrameProfile &= "5"
            End Select
        End If

        strInteriorFinish = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color")
        ' The interior laminate suffix is appended even when the profile is empty. For example, a
        ' found profile "P100" with White exterior and Dark Oak Laminate interior gives "P1003OD".
        Select Case strInteriorFinish
            Case "Natural Cherry Laminate"
                strFrameProfile &= "OC"
            Case "Dark Oak Laminate"
                strFrameProfile &= "OD"
            Case "Natural Oak Laminate"
                strFrameProfile &= "OL"
            Case "White Ash Laminate"
                strFrameProfile &= "OW"
        End Select
        Return strFrameProfile
    End Function

    ''' <summary>
    ''' The instruction is added only when "Bar Size" exists. For example, Bar Size "A", Second Bar
    ''' Size "B" and interior profile "C" give "A and B C PDL Bars". A Second Bar Size of "None" is
    ''' left out.
    ''' </summary>
    Private Sub AddPDLDescriptionInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim bInternationalWindow As Boolean = CSSharedFunctions.CC_IsVinyl(oWindow)
        Dim InstructionFromOption_PDL As MultilevelBomInstruction = New MultilevelBomInstruction("PDL Description", "")
        If Not oAssembly.Instructions.Item("Bar Size") Is Nothing Then
            InstructionFromOption_PDL.Value = oAssembly.Instructions.Item("Bar Size").Value
            If Not oAssembly.Instructions.Item("Second Bar Size") Is Nothing AndAlso
                (oAssembly.Instructions.Item("Second Bar Size").Value <> "None") Then
                InstructionFromOption_PDL.Value &= " and " & oAssembly.Instructions.Item("Second Bar Size").Value
            End If
            If Not oAssembly.Instructions.Item("Bar Profile - Interior") Is Nothing Then
                InstructionFromOption_PDL.Value &= " " & oAssembly.Instructions.Item("Bar Profile - Interior").Value & " PDL Bars"
            End If
            oAssembly.Instructions.Add(InstructionFromOption_PDL)
        End If
    End Sub

    ''' <summary>
    ''' Builds the same text as the PDL helper, with the same suffix, but stores it under the name
    ''' "Wood Grille Description".
    ''' </summary>
    Private Sub AddWoodGrilleDescriptionInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim InstructionFromOption_WoodGrille As MultilevelBomInstruction = New MultilevelBomInstruction("Wood Grille Description", "")
        If Not oAssembly.Instructions.Item("Bar Size") Is Nothing Then
            InstructionFromOption_WoodGrille.Value = oAssembly.Instructions.Item("Bar Size").Value
            If Not oAssembly.Instructions.Item("Second Bar Size") Is Nothing AndAlso
                (oAssembly.Instructions.Item("Second Bar Size").Value <> "None") Then
                InstructionFromOption_WoodGrille.Value &= " and " & oAssembly.Instructions.Item("Second Bar Size").Value
            End If
            If Not oAssembly.Instructions.Item("Bar Profile - Interior") Is Nothing Then
                InstructionFromOption_WoodGrille.Value &= " " & oAssembly.Instructions.Item("Bar Profile - Interior").Value & " PDL Bars"
            End If
            oAssembly.Instructions.Add(InstructionFromOption_WoodGrille)
        End If
    End Sub

#End Region

    Private Sub AddMullConnectionTypeInstruction_Vinyl(ByVal Common As VSACommon)
        Dim oSMG As MullHelpers.SubMullGroup
        Dim strMullConnectionType As String = ""
        Dim strMullConnectionrule As String
        Dim oAssembly As MultilevelBom
        Dim oSubAssembly As MultilevelBom
        Dim oMullComponent As MultilevelBom
        Dim objWindow As AWindow
        Dim oTransomUnit As AWindow
        Dim oCommonBomInstruction As MultilevelBom
        Dim oMull As Mull
        Dim strMullConnection As String
        Dim strCalculatedMullConnectionType As String
        Dim oMLBInstruction As MultilevelBomInstruction



        '--to get combined Mull Connection type
        For Each oAssembly In Common.MultiLevelBOM
            ' For the parent window assembly, gathers the connection types of children of "Mull
            ' Components" in Common's BOM and joins them with "/". The duplicate test is a
            ' substring check, so "Clip", "Bolt", "Clip" gives "Clip/Bolt".
            If oAssembly.Name = "Parent Window Assembly Instructions" Then
                For Each oSubAssembly In Common.MultiLevelBOM
                    If oSubAssembly.Name = "Mull Components" Then
                        For Each oMullComponent In oSubAssembly
                            If Not oMullComponent.Instructions.Item("Mull Connection Type") Is Nothing Then
                                If strMullConnectionType.Contains(oMullComponent.Instructions.Item("Mull Connection Type").Value) = False Then
                                    If strMullConnectionType.Length > 0 Then
                                        strMullConnectionType &= "/" & oMullComponent.Instructions.Item("Mull Connection Type").Value
                                    Else
                                        strMullConnectionType &= oMullComponent.Instructions.Item("Mull Connection Type").Value
                                    End If
                                End If
                            End If
                        Next
                    End If
                Next

                If strMullConnectionType.Length > 0 Then
                    ' The slash-joined value is written only when at least one type was found.
                    AddNewAssemblyInstruction(oAssembly, "Mull Connection Type", strMullConnectionType)
                End If
            End If
        Next

        '---this is working with SMG
        strMullConnectionrule = "Not Mulled"
        ' The rule becomes "Mulled" if any unit in the first window's sub-mull group needs a vinyl
        ' drip cap; otherwise it stays "Not Mulled".
        oSMG = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        For Each objWindow In oSMG.WIDs
            If CSSharedFunctions.CC_IsVinylDripCapNeeded(objWindow) Then strMullConnectionrule = "Mulled"
        Next

        '--ADD TRANSOM WITH MULL CONNECTION BEING SAME AS PARENT
        For Each oTransomUnit In Common.Windows
            If CSSharedFunctions.CC_IsExternalVendorUnit(oTransomUnit) Then
                For Each oCommonBomInstruction In oTransomUnit.MultiLevelBOM
                    AddNewAssemblyInstruction(oCommonBomInstruction, "Mull Connection Type", strMullConnectionrule)
                Next
            End If
        Next

        ' The summary is built only when the group has at least one mull.
        If oSMG.Mulls.Count > 0 Then
            strMullConnection = ""
            strCalculatedMullConnectionType = ""
            ' The first option's display name starts both strings and replaces the earlier
            ' slash-joined value. For mulls A, B, A, the summary is "Mix of A & B & A" and the
            ' type is "A | B | A". A repeated name is appended again, so A, A gives "A & A".
            For Each oMull In oSMG.Mulls
                If Not oMull.SelectedMullOption Is Nothing Then
                    If strCalculatedMullConnectionType.Length = 0 Then
                        strCalculatedMullConnectionType = oMull.SelectedMullOption.DisplayName
                        strMullConnectionType = strCalculatedMullConnectionType
                    ElseIf strCalculatedMullConnectionType.Contains(oMull.SelectedMullOption.DisplayName) = False And strCalculatedMullConnectionType.Contains("Mix of") = False Then
                        strCalculatedMullConnectionType = "Mix of " & strCalculatedMullConnectionType & " & " & oMull.SelectedMullOption.DisplayName
                        strMullConnectionType &= " | " & oMull.SelectedMullOption.DisplayName
                    ElseIf strCalculatedMullConnectionType.Contains(oMull.SelectedMullOption.DisplayName) = False Then
                        strCalculatedMullConnectionType = strCalculatedMullConnectionType & " & " & oMull.SelectedMullOption.DisplayName
                        strMullConnectionType &= " | " & oMull.SelectedMullOption.DisplayName
                    ElseIf strCalculatedMullConnectionType.Length > 0 Then
                        strCalculatedMullConnectionType = strCalculatedMullConnectionType & " & " & oMull.SelectedMullOption.DisplayName
                        strMullConnectionType &= " | " & oMull.SelectedMullOption.DisplayName
                    End If
                End If
            Next

            ' The summary instruction is added directly to the parent window assembly. The
            ' pipe-joined type is then passed to AddNewAssemblyInstruction after the earlier
            ' slash-joined one.
            For Each oCommonBomInstruction In Common.MultiLevelBOM
                If oCommonBomInstruction.Name = "Parent Window Assembly Instructions" AndAlso strCalculatedMullConnectionType <> "" Then
                    oMLBInstruction = New MultilevelBomInstruction("Mull Connection Summary", strCalculatedMullConnectionType)
                    oCommonBomInstruction.Instructions.Add(oMLBInstruction)
                    AddNewAssemblyInstruction(oCommonBomInstruction, "Mull Connection Type", strMullConnectionType)
                End If
            Next
        End If
    End Sub

#End Region

End Class
