' Builds the "Stop Protector" vinyl parts (part MW059) for a wrapped window unit and records them
' in the unit's multilevel BOM under "Interior Casing/Accessories". The routine reads wrapping
' answers, leaves early when the options rule the part out, and gets the frame segments to learn
' which sides exist. It then emits one part per segment, sized from either a calculated mull box
' or the first window's own size. The BOM group is created locally and attached to the common
' object only if it holds parts and that key is not already there.
Imports WeltaRia.VSAMullSeparator
Imports WeltaRia.PKLibrary.VinylBomHelpers
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.PKLibrary.MullHelpers
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia.VSAJamb
Imports WeltaRia.PKLibrary.CSSharedFunctions
Imports WeltaRia.PKLibrary.SharedLibrary.CalcComLengthHelpers
Imports WeltaRia.VSACommon
Imports WeltaRia.VSAMull
Partial Public Class BillOfMaterials_Wrapping

    Inherits WeltaRia.VSAPKLibrary


#Region "Wrapping"

    ''' <summary>
    ''' Every answer is read from the first window or its parent wrapping, so for a multi-window
    ''' unit, Windows(0) stands for the whole unit.
    ''' </summary>
    Private Sub GetForgent_StopProtector(ByVal common As AVSACommon)

        Dim prodLine = common.Windows(0).SeriesName.ToString

        Dim length As String

        Dim BoxWidth As Single
        Dim BoxHeight As Single

        Dim JambDepth As String
        Dim WindowsJambBase As String
        Dim OtherJambDepth As String
        Dim InstallationPrep As String
        Dim WrapItem As String
        Dim JambApplied As String

        Dim CasingTrim As String

        WrapItem = GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Model", True)
        JambDepth = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)
        WindowsJambBase = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jamb Base", False)
        OtherJambDepth = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Other Jamb Depth", True)
        InstallationPrep = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Installation Prep", True)
        JambApplied = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", False)
        CasingTrim = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", False)

        ' For "Forgent Series" the part is made only when the model is "Glastra/Wood" and the
        ' installation prep is not "Remove Fin". Every other product line passes this check.
        If prodLine = "Forgent Series" AndAlso Not (WrapItem = "Glastra/Wood" And Not InstallationPrep = "Remove Fin") Then
            Exit Sub
        End If

        Dim replacementItem As String = ""
        ' Field-service orders answer "Replacement Item" and other orders answer "Unit Type". Both
        ' feed the "Component Part Kit" exit below.
        If CC_IsFieldService(common.Windows(0)) Then
            replacementItem = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Replacement Item", True)
        Else
            replacementItem = CommonConstants.GetQuestionCurrentBackEndValue(common.Windows(0), "Unit", "Unit Type", True)
        End If

        ' When "Other" is chosen, the typed-in depth replaces it, so the comparison below gets a
        ' number and not the word "Other".
        If JambDepth = "Other" Then
            JambDepth = OtherJambDepth
        End If

        ' Stops when the jamb depth is greater than the jamb base while jambs are applied and some
        ' interior casing is chosen, or when the item is a component part kit. For example, depth
        ' 4-9/16 against base 3-1/4 with "Yes" and any casing other than "None" gives no stop
        ' protector.
        If ((CommonConstants.Frac2Num(JambDepth) > CommonConstants.Frac2Num(WindowsJambBase) AndAlso JambApplied = "Yes") And Not CasingTrim = "None") Or replacementItem = "Component Part Kit" Then Exit Sub

        BoxWidth = 0
        BoxHeight = 0

        'designate the part name and number for this system
        Dim partNumber As String = ""
        Dim length2 As String = CStr(0)
        Dim partName As String = ""

        Dim partDescription As String
        Dim productName As String
        productName = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, common.Windows(0))
        length = CStr(0)
        Dim partList As MultilevelBomInstructionList = New MultilevelBomInstructionList

        Dim sequenceSuffix As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", common.Windows(0).ParentCommon, common.Windows(0))

        Dim partDelimiter As String = "-"

        Dim casingInfo As String = GetQuestionCurrentBackEndValue(common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories", True)
        Dim multiBom As New MultilevelBom("Interior Casing/Accessories", 1.0)
        'get segments and calculate component lengths
        Dim cs() As CompSegment = CSSharedFunctions.GetConfigurationsCompSegs_ADPTempWorkaround(common.Windows, False, False, True)
        ' With no frame segments there are no sides to emit, so nothing is added.
        If cs Is Nothing Then Exit Sub
        Dim componentLengths() As CompSegment = CalcCompLengths(cs, VinylGetWrappingCompSettings(common, multiBom, casingInfo))


        ' The rotated segments are used here only for their Orientation. The cut lengths come from
        ' the box or window sizes set below, not from the segment lengths.
        Dim rotatedCompLengths() As CompSegment = CSSharedFunctions.RotateCompSegments(componentLengths)
        Dim returnms As SubMullGroup = MullHelpers.GetSMGFromWindow(common.Windows(0))

        ' Fixed catalog data: every stop protector uses the same part number and a 120 stock "Part
        ' Length".
        partNumber = "MW059"
        partName = "Stop Protector"
        length2 = CStr(120)

        Dim MUWindowList As WindowList = New WindowList

        Dim BoxLength As Single = 0
        Dim BoxDepth As Single = 0

        Dim MUOrientationsList As New List(Of Single)
        Dim MUCompLengthList As New List(Of Single)
        Dim TempMull As Mull = New Mull
        Dim TempMull2 As Mull = New Mull

        Dim Casement As Boolean = False
        Dim homesealMull As Boolean = False
        Dim SecurityBarMull As Boolean = False
        Dim MullList As New List(Of Mull)
        ' Casement is set only when the unit has at least one mull, every mull is HomeSeal, and
        ' none is of another type. A single non-HomeSeal mull makes it false.
        For Each mullitem As Mull In common.Mulls
            MullList.Add(mullitem)
        Next
        If MullList.Count > 0 Then
            For Each Ingrmull As Mull In MullList
                If Ingrmull.MullType = MullTypes.HomeSeal Then
                    homesealMull = True
                Else
                    SecurityBarMull = True
                End If
            Next

            If homesealMull = True And SecurityBarMull = False Then
                Casement = True
            End If
        End If


        ' A unit with mulls but no casement result falls into this branch and produces no parts.
        ' The window-size branch below runs only when there are no mulls at all.
        If common.Mulls.Count > 0 Then
            For Each Mullitem As Mull In common.Mulls

                ' The loop body runs its calculation at most once, on the first mull. The box size
                ' comes from the custom calculations, not from the mull itself.
                If Casement Then
                    BoxWidth = CSSharedFunctions.CustomValue("CalculateMullBoxWidth", common, common.Windows(0))
                    BoxHeight = CSSharedFunctions.CustomValue("CalculateMullBoxHeight", common, common.Windows(0))
                    Exit For
                End If

            Next
            If (Casement) Then
                ' If either calculated box dimension is zero or less, no parts are emitted and
                ' multiBom stays empty, so it is not attached.
                If BoxWidth > 0 AndAlso BoxHeight > 0 Then
                    Dim addCutDim As Single = 0
                    For Each tempPart As CompSegment In rotatedCompLengths
                        Dim tempOrientationStr As String = tempPart.Orientation.ToString
                        Dim partOrientation As String = ""
                        ' Head and Sill map to "Horizontal" and the two sides map to "Vertical".
                        ' Any other orientation leaves this blank and leaves length as it was.
                        If tempOrientationStr = "Head" Or tempOrientationStr = "Sill" Then partOrientation = "Horizontal"

                        If tempOrientationStr = "LeftSide" Or tempOrientationStr = "RightSide" Then partOrientation = "Vertical"

                        ' Horizontal pieces get their deduction from the box width and vertical
                        ' pieces from the box height, keyed on the product name. For a Casement
                        ' box 36 wide and 48 high, the head is 36 - 1.25 = 34.75 and each side is
                        ' 48 - 2.375 = 45.625. A Double Hung box gives 35 and 48.
                        If tempOrientationStr = "Head" Or tempOrientationStr = "Sill" Then
                            If productName.Contains("Casement") Or productName.Contains("Awnings") Then
                                addCutDim = 1.25
                            ElseIf productName.Contains("Double Hung") Then
                                addCutDim = 1
                            End If
                            length = BoxWidth - addCutDim
                        ElseIf tempOrientationStr = "LeftSide" Or tempOrientationStr = "RightSide" Then
                            If productName.Contains("Casement") Or productName.Contains("Awnings") Then
                                addCutDim = 2.375
                            ElseIf productName.Contains("Double Hung") Then
                                addCutDim = 0
                            End If
                            length = BoxHeight - addCutDim
                        End If

                        ' Only the mull-box path adds a "Grey" color instruction. The plain-window
                        ' path below does not.
                        partList.Add(New MultilevelBomInstruction("Color", "Grey"))
                        partList.Add(New MultilevelBomInstruction("Cut Length", length))
                        partList.Add(New MultilevelBomInstruction("Part Length", length2))
                        partList.Add(New MultilevelBomInstruction("Part Orientation", partOrientation))

                        'Stop Protectors 

                        partDescription = BOM_CreatePartDescription(partName, "", "", tempOrientationStr, False)

                        ' Each segment produces one part of quantity 1 in multiBom, with the
                        ' orientation in its description so that the head, sill and sides can be
                        ' told apart.
                        CreatePartByLookup(multiBom, "Vinyl Component", partNumber, partNumber, partDescription, 1.0, "", partName, sequenceSuffix, partList, Nothing)

                    Next
                End If

                ' The group is attached only when it has parts and the key is not already taken,
                ' so an existing "Interior Casing/Accessories" entry is kept and these parts are
                ' not merged into it.
                If multiBom.Parts.Count > 0 Then
                    If common.MultiLevelBOM("Interior Casing/Accessories") Is Nothing Then
                        common.MultiLevelBOM.Add(multiBom)
                    End If
                End If
            End If

        Else

            ' With no mulls, the first window's own size stands for the box.
            BoxWidth = common.Windows(0).Width
            BoxHeight = common.Windows(0).Height

            For Each newPart As CompSegment In rotatedCompLengths
                Dim tempOrientationStr As String = newPart.Orientation.ToString
                Dim Orientation As String = ""
                If tempOrientationStr = "Head" Or tempOrientationStr = "Sill" Then Orientation = "Horizontal"

                If tempOrientationStr = "LeftSide" Or tempOrientationStr = "RightSide" Then Orientation = "Vertical"

                ' The head and sill are cut 1 shorter than the width, and the sides use the full
                ' height. A 30 x 48 window gives 29 and 48.
                If tempOrientationStr = "Head" Or tempOrientationStr = "Sill" Then
                    length = BoxWidth - 1
                ElseIf tempOrientationStr = "LeftSide" Or tempOrientationStr = "RightSide" Then
                    length = BoxHeight
                End If

                partList.Add(New MultilevelBomInstruction("Cut Length", length))
                partList.Add(New MultilevelBomInstruction("Part Length", length2))
                partList.Add(New MultilevelBomInstruction("Part Orientation", Orientation))

                'Stop Protectors 

                partDescription = BOM_CreatePartDescription(partName, "", "", tempOrientationStr, False)

                CreatePartByLookup(multiBom, "Vinyl Component", partNumber, partNumber, partDescription, 1.0, "", partName, sequenceSuffix, partList, Nothing)
                ' This check sits inside the loop, so the group is attached right after the first
                ' part is created. Later parts go into the same multiBom object, and the key check
                ' keeps it from being added twice.
                If multiBom.Parts.Count > 0 Then
                    If common.MultiLevelBOM("Interior Casing/Accessories") Is Nothing Then
                        common.MultiLevelBOM.Add(multiBom)
                    End If
                End If
            Next
        End If
    End Sub

#End Region


End Class
