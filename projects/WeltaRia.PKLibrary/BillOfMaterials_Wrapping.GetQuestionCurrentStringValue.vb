' Builds bill-of-materials instructions for wrapping and mull parts. Helpers read question answers
' and instruction values, and fall back to an empty string or zero when anything is missing.
' VinylPopulateGeoBomInstructionValues and MullPartInstructions are the main producers: they turn
' segment formulas, mull geometry and attribute-table lookups into named part instructions, and
' add a fractional-inch companion to numeric lengths. MullPartInstructions reads the finish
' answers from the first window of Common and derives lengths from the mull orientation. As its
' last lookups it replaces the part ID, so every step keyed on the original ID must run before
' that.
Imports System.Data.OleDb
Imports WeltaRia.PKLibrary.BillOfMaterials

Partial Public Class BillOfMaterials_Wrapping
    Inherits VSAPKLibrary

#Region "Helpers"
    ''' <summary>
    ''' Finds the question group by name on the window, then the question within it, and hands off
    ''' to the Question overload. It returns "" when the window or group is Nothing.
    ''' </summary>
    Private Function GetQuestionCurrentStringValue(ByVal oW As AWindow, ByVal strQG As String, ByVal strQ As String, Optional ByVal bCheckVisiblity As Boolean = False) As String
        If oW IsNot Nothing Then
            Dim qg As QuestionGroup = oW.QuestionGroups.Item(strQG)
            If qg IsNot Nothing Then
                Dim ques As Question = qg.Questions.Item(strQ)
                Return GetQuestionCurrentStringValue(ques, bCheckVisiblity)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Same lookup as the window overload, but it reads the question groups of a wrapping. A
    ''' missing wrapping or group yields "".
    ''' </summary>
    Private Function GetQuestionCurrentStringValue(ByVal oWrap As VSAWrapping, ByVal strQG As String, ByVal strQ As String, Optional ByVal bCheckVisiblity As Boolean = False) As String
        If oWrap IsNot Nothing Then
            Dim qg As QuestionGroup = oWrap.QuestionGroups.Item(strQG)
            If qg IsNot Nothing Then
                Dim ques As Question = qg.Questions.Item(strQ)
                Return GetQuestionCurrentStringValue(ques, bCheckVisiblity)
            End If
        End If
        Return ""
    End Function

    ''' <summary>
    ''' Grille apps hold questions directly, with no group level. An empty Questions collection
    ''' short-circuits to "" before any lookup by name.
    ''' </summary>
    Private Function GetQuestionCurrentStringValue(ByVal oGrilleApp As AGrilleApp, ByVal strQ As String, Optional ByVal bCheckVisiblity As Boolean = False) As String
        If oGrilleApp IsNot Nothing AndAlso oGrilleApp.Questions.Count > 0 Then
            Dim ques As Question = oGrilleApp.Questions.Item(strQ)
            Return GetQuestionCurrentStringValue(ques, bCheckVisiblity)
        End If

        Return ""
    End Function

    ''' <summary>
    ''' All other overloads end here. With bCheckVisiblity False, any non-Nothing answer is
    ''' returned. With it True, the answer is returned only if the question is visible or its
    ''' CommonLogicValue is User, so a hidden, non-user answer gives "".
    ''' </summary>
    Private Function GetQuestionCurrentStringValue(ByVal oQ As Question, Optional ByVal bCheckVisiblity As Boolean = False) As String
        If oQ IsNot Nothing Then
            If oQ.CurrentStringValue IsNot Nothing Then
                If bCheckVisiblity Then
                    If oQ.Visible Or oQ.CommonLogicValue = CommonLogicValues.User Then
                        Return oQ.CurrentStringValue
                    End If
                Else
                    Return oQ.CurrentStringValue
                End If
            End If
        End If

        Return ""
    End Function

    ''' <summary>
    ''' Returns the raw text value, or "" when the instruction is Nothing.
    ''' </summary>
    Private Function GetInstructionValues(ByVal oInstruction As MultilevelBomInstruction) As String
        If oInstruction Is Nothing Then Return ""
        Return oInstruction.Value
    End Function

    ''' <summary>
    ''' Returns 0 both for a missing instruction and for a value IsNumeric rejects. For example,
    ''' "12.5" gives 12.5 and "N/A" gives 0.
    ''' </summary>
    Private Function GetInstructionValues_Numeric(ByVal oInstruction As MultilevelBomInstruction) As Single
        If oInstruction Is Nothing Then Return 0

        If Not IsNumeric(oInstruction.Value) Then Return 0

        Return CType(oInstruction.Value, Single)
    End Function

#End Region

    ''' <summary>
    ''' Runs each geo-BOM formula against the segment and writes the result into the same-named part
    ''' instruction, then adds the orientation instruction. Results that are Nothing, empty or "0"
    ''' leave the part untouched, so a zero dimension never creates an instruction.
    ''' </summary>
    Private Sub VinylPopulateGeoBomInstructionValues(ByVal oWindow As AWindow, ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal segment As CompSegment)
        Dim instructions As List(Of CSSharedFunctions.GeoBomInstruction) = CSSharedFunctions.BOM_GetGeoBomPartInstructions(oPart)
        Dim strResult As String = ""
        Dim bShowPart As Boolean = False

        For Each instruction As CSSharedFunctions.GeoBomInstruction In instructions
            strResult = instruction.Formula.Invoke(segment)

            If strResult IsNot Nothing AndAlso strResult IsNot String.Empty AndAlso strResult <> "0" Then
                ' Cut Angle instructions are suppressed for DBL-shaped windows. Every other
                ' non-empty result is shown.
                If instruction.Name.Contains("Cut Angle") And oWindow.Shape = WindowTypes.DBL Then
                    bShowPart = False
                Else
                    bShowPart = True
                End If

                If bShowPart Then
                    'make sure that the base instructions (cut length, width, angle, etc) exist
                    AddBomPartInstruction(oPart, oAssembly, instruction.Name, instruction.DefaultValue)
                    ' AddBomPartInstruction may keep an existing non-empty value, so the formula
                    ' result is assigned explicitly afterwards to always win.
                    oPart.Instructions(instruction.Name).Value = strResult

                    ' The IsNumeric check guards the Single conversion inside
                    ' AddBomFractionalInstruction. For example, a result of "36.5" also produces a
                    ' "Cut Length (Fractional Inches)" instruction.
                    If instruction.Name = "Cut Length" And IsNumeric(oPart.Instructions(instruction.Name).Value) Then
                        AddBomFractionalInstruction(oPart, oAssembly, "Cut Length (Fractional Inches)", oPart.Instructions(instruction.Name).Value)
                    End If
                End If
            End If
        Next
        ' Add the Part Orientaion as an instructon
        AddPartOrientaionInstruction(oPart, segment)
    End Sub

    ''' <summary>
    ''' Tags a part with its component names. The base name is the assembly name, or "Extension
    ''' Jambs" when the description mentions an extension jamb. "-Complete Set" is always added.
    ''' </summary>
    Private Sub AddComponentPartsInstructions_WrappingParts(ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal oAssembly As CommonLibrary.MultilevelBom)

        Dim strComponentPartName As String = oAssembly.Name

        If oPart.Description.Contains("Extension Jamb") Then
            strComponentPartName = "Extension Jambs"
        End If

        ' Add the Component Part Name as an instructon
        AddBomPartInstruction(oPart, oAssembly, "Component Part Name", strComponentPartName & "-Complete Set")

        ' All four checks write "Component Part Name 2" through AddBomPartInstruction, which only
        ' fills a missing or empty value. The first matching keyword in Head, Sill, Left, Right
        ' order therefore wins. For example, "Head Left" keeps "-Head".
        If oPart.Description.Contains("Head") Then
            AddBomPartInstruction(oPart, oAssembly, "Component Part Name 2", strComponentPartName & "-Head")
        End If

        If oPart.Description.Contains("Sill") Then
            AddBomPartInstruction(oPart, oAssembly, "Component Part Name 2", strComponentPartName & "-Sill")
        End If

        If oPart.Description.Contains("Left") Then
            AddBomPartInstruction(oPart, oAssembly, "Component Part Name 2", strComponentPartName & "-Left")
        End If

        If oPart.Description.Contains("Right") Then
            AddBomPartInstruction(oPart, oAssembly, "Component Part Name 2", strComponentPartName & "-Right")
        End If

    End Sub

    ''' <summary>
    ''' Value must be numeric text, because CType to Single runs unchecked here. The converter is
    ''' called with 0.015625 (1/64) and RoundDirection.Nearest, and an inch mark is appended. A new
    ''' instruction is added on every call.
    ''' </summary>
    Private Sub AddBomFractionalInstruction(ByVal part As CommonLibrary.MultilevelBomPart, ByVal oAssembly As CommonLibrary.MultilevelBom, _
                         ByVal instruction As String, ByVal Value As String)
        Dim bomItem As CommonLibrary.MultilevelBomInstruction
        Dim value_Single As Single = CType(Value, Single)
        Dim FractionValue As String = CommonLibrary.GeneralMath.ConvertDecimalToFraction(value_Single, 0.015625F, CommonLibrary.GeneralMath.RoundDirection.Nearest) & """"
        ' If the converter returns an empty string, only the inch mark remains, and it is replaced
        ' with 0".
        If FractionValue.StartsWith("""") Then
            FractionValue = "0" & """"
        End If
        ' A leading space from the converter is dropped, so values never start with whitespace.
        If FractionValue.StartsWith(" ") Then
            FractionValue = FractionValue.Remove(0, 1)
        End If
        bomItem = New CommonLibrary.MultilevelBomInstruction(instruction, FractionValue)
        part.Instructions.Add(bomItem)
    End Sub
    ''' <summary>
    ''' Maps the segment orientation's text to a direction. Text containing Head or Sill becomes
    ''' Horizontal, and text containing Side becomes Vertical. Any other orientation adds no
    ''' instruction at all.
    ''' </summary>
    Private Sub AddPartOrientaionInstruction(ByVal oPart As CommonLibrary.MultilevelBomPart, ByVal segment As CompSegment)
        Dim bomItem As CommonLibrary.MultilevelBomInstruction
        Dim Orientation As String = ""

        bomItem = New CommonLibrary.MultilevelBomInstruction("Part Orientation", "")
        If segment.Orientation.ToString.Contains("Head") Or segment.Orientation.ToString.Contains("Sill") Then
            Orientation = "Horizontal"
        ElseIf segment.Orientation.ToString.Contains("Side") Then
            Orientation = "Vertical"
        End If
        If Orientation <> "" Then
            bomItem.Value = Orientation
            oPart.Instructions.Add(bomItem)
        End If
    End Sub
    ''' <summary>
    ''' Turns an orientation name (Head, Sill, LeftSide, RightSide) into a part label that depends
    ''' on whether the assembly description contains Frame, Sash or Glazing Bead, checked in that
    ''' order. An orientation outside those four yields "" in those branches. Any other assembly
    ''' returns the orientation text unchanged.
    ''' </summary>
    Private Function GetPartOrientationDesc(ByVal owindow As AWindow, ByVal Orientaion As String, ByVal strAssemblyDescription As String) As String
        Dim result As String = ""
        Dim ProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, owindow)
        Dim bIsSingleSlider, bIsDoubleSlider, bIsPictureSlider, bIsTripleSlider, bIsVinyl As Boolean

        bIsSingleSlider = CSSharedFunctions.CC_IsSingleSlider(owindow)
        bIsPictureSlider = CSSharedFunctions.CC_IsPictureSlider(owindow)
        bIsDoubleSlider = CSSharedFunctions.CC_IsDoubleSlider(owindow)
        bIsTripleSlider = CSSharedFunctions.CC_IsTripleSlider(owindow)
        bIsVinyl = CSSharedFunctions.CC_IsVinyl(owindow)

        Dim strSillReverse As String
        ' The Reverse Operation answer decides which slider meeting stile is active. Only the
        ' exact values "No" and "Yes" change the result.
        strSillReverse = CSSharedFunctions.GetQuestionCurrentBackEndValue(owindow, "Unit", "Reverse Operation", True, "")
        If strAssemblyDescription.Contains("Frame") Then
            Select Case Orientaion
                Case "Head"
                    result &= "Head"
                Case "Sill"
                    result &= "Sill"
                Case "LeftSide"
                    result &= "Left Side"
                Case "RightSide"
                    result &= "Right Side"
            End Select
        ElseIf strAssemblyDescription.Contains("Sash") Then
            Select Case Orientaion
                Case "Head"
                    result &= "Rail Top"
                    ' For vinyl hung windows, the top rail of the bottom sash becomes the check
                    ' rail. Single Hung is included here, but not in the matching Sill rule for
                    ' the top sash.
                    If bIsVinyl And (ProductName = "Double Hung" Or ProductName = "Single Hung" Or ProductName = "Double Hung-Replacement : 3 1/4"" Frame") And strAssemblyDescription = "Sash - Bottom" Then
                        result = "Check Rail"
                    End If
                Case "Sill"
                    result &= "Rail Bottom"
                    If bIsVinyl And (ProductName = "Double Hung" Or ProductName = "Double Hung-Replacement : 3 1/4"" Frame") And strAssemblyDescription = "Sash - Top" Then
                        result = "Check Rail"
                    End If
                Case "LeftSide"
                    result &= "Stile Left"
                    ' Vinyl single or double sliders use reverse operation. For example, a right
                    ' sash's left stile is Inactive with "No" and Active with "Yes". Picture and
                    ' triple sliders ignore it and use the sash position alone.
                    If bIsVinyl And (bIsSingleSlider Or bIsDoubleSlider) Then
                        If strSillReverse = "No" And strAssemblyDescription = "Sash - Right" Then
                            result = "Meeting Stile-Inactive"
                        ElseIf strSillReverse = "Yes" And strAssemblyDescription = "Sash - Right" Then
                            result = "Meeting Stile-Active"
                        End If
                    ElseIf bIsVinyl And (bIsPictureSlider Or bIsTripleSlider) Then
                        If strAssemblyDescription = "Sash - Right" Then
                            result = "Meeting Stile-Active"
                        ElseIf strAssemblyDescription = "Sash - Center" Then
                            result = "Meeting Stile-Inactive"
                        End If
                    End If
                Case "RightSide"
                    result &= "Stile Right"
                    If bIsVinyl And (bIsSingleSlider Or bIsDoubleSlider) Then
                        ' This mirrors the LeftSide rules. With "No", the left sash's right stile
                        ' is the active meeting stile.
                        If strSillReverse = "No" And strAssemblyDescription = "Sash - Left" Then
                            result = "Meeting Stile-Active"
                        ElseIf strSillReverse = "Yes" And strAssemblyDescription = "Sash - Left" Then
                            result = "Meeting Stile-Inactive"
                        End If
                    ElseIf bIsVinyl And (bIsPictureSlider Or bIsTripleSlider) Then
                        If strAssemblyDescription = "Sash - Left" Then
                            result = "Meeting Stile-Active"
                        ElseIf strAssemblyDescription = "Sash - Center" Then
                            result = "Meeting Stile-Inactive"
                        End If
                    End If
            End Select
        ElseIf strAssemblyDescription.Contains("Glazing Bead") Then
            Select Case Orientaion
                Case "Head"
                    result &= "Horz.-Top"
                Case "Sill"
                    result &= "Horz.-Bottom"
                Case "LeftSide"
                    result &= "Vert.-Left"
                Case "RightSide"
                    result &= "Vert.-Right"
            End Select
        Else
            result &= Orientaion
        End If
        Return result
    End Function
    ''' <summary>
    ''' Looks up attribute rows in group TableID whose Attr1 equals the profile, with single quotes
    ''' doubled for the SQL literal. It returns True on the first row whose Attr3 contains
    ''' "Laminate", and False when no rows match.
    ''' </summary>
    Private Function CheckforLaminatedParts(ByVal PartProfile As String, ByVal TableID As String) As Boolean
        Dim Result As Boolean = False
        Dim dsNewDataset As System.Data.DataTable
        Dim Query As String = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = " & TableID & " AND Attr1 = '" & Replace(PartProfile, "'", "''") & "'"
        dsNewDataset = Nothing
        FillAttributeDataset(Query, dsNewDataset)
        ' The loop reads the table that FillAttributeDataset leaves in dsNewDataset.
        For Each dr As DataRow In dsNewDataset.Rows
            If dr IsNot Nothing Then
                Dim strAttrValue As String = CType(dr.Item("Attr3"), String)
                If strAttrValue.Contains("Laminate") Then
                    Result = True
                    Exit For
                End If
            End If
        Next
        Return Result
    End Function
    ''' <summary>
    ''' This overload uses an empty default, so it creates a blank instruction if missing and never
    ''' overwrites an existing one.
    ''' </summary>
    Private Function AddBomPartInstruction(ByVal part As CommonLibrary.MultilevelBomPart, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal instruction As String) As CommonLibrary.MultilevelBomInstruction
        Return AddBomPartInstruction(part, oAssembly, instruction, "")
    End Function
    ''' <summary>
    ''' Creates the instruction with defaultValue when absent. An existing instruction is changed
    ''' only when its value is "" and defaultValue is non-empty, so filled values are preserved. For
    ''' example, an existing "12" stays "12", and an existing "" becomes "5" for a default of "5".
    ''' The instruction now on the part is returned.
    ''' </summary>
    Private Function AddBomPartInstruction(ByVal part As CommonLibrary.MultilevelBomPart, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal instruction As String, ByVal defaultValue As String) As CommonLibrary.MultilevelBomInstruction
        If part.Instructions(instruction) Is Nothing Then
            part.Instructions.Add(New CommonLibrary.MultilevelBomInstruction(instruction, defaultValue))
        ElseIf part.Instructions(instruction).Value = "" AndAlso defaultValue <> String.Empty Then
            part.Instructions(instruction).Value = defaultValue
        End If

        Return part.Instructions(instruction)
    End Function

    ''' <summary>
    ''' Fills a mull part's instructions from the first window's finish answers, the mull's size and
    ''' orientation, its sub-mull group, and attribute groups 213, 214, 215 and 218. Flags chosen by
    ''' part ID decide which instructions are written. It ends by replacing the part ID with a
    ''' looked-up value and computing how many parts are produced.
    ''' </summary>
    Private Sub MullPartInstructions(ByVal Common As VSACommon, ByVal oMull As Mull, ByVal oMullPart As CommonLibrary.MultilevelBomPart, ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal oSMG As MullHelpers.SubMullGroup, Optional ByVal sQuantity As Single = 1)
        Dim bProfile, bColor, bCutLength, bMullWidth, bPartLength, bOrientation, bLaminates, bCheckLaminate, bCoatingColor, bNumProduced, bTMULL As Boolean
        Dim nCutLength, nLengthIntervals, nMullLength, nWidth, nHeight As Single
        Dim sExteriorCoatingColor, sExteriorCoatingStaticText, sInteriorFinish, sInteriorColor, sSeries, sATTR2, sATTR1, sMullFrameInterior, sFrameInterior, sMullOrientation, sMullSubProductType, sPartLength As String
        Dim iTempWindow As AWindow
        Dim bIsTMULL As Boolean
        Dim sJambsApplied As String
        Dim iMull As Mull
        Dim sFractionValue As String
        Dim strQuery As String
        Dim sAttrVarList, sSpecies_Finish_ColorValue As String
        Dim dsNewDataset As System.Data.DataTable
        Dim sFT As String
        Dim fPartLength As Single
        Dim dr As DataRow
        Dim sAttrValue As String

        ' Finish answers come from Common.Windows(0) only, so all windows of the mull share its
        ' finish.
        sSpecies_Finish_ColorValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Color", True, "")
        sExteriorCoatingStaticText = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating", True, "")
        sInteriorFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Interior Finish", True, "")
        sInteriorColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Interior Color", True, "")

        nCutLength = 0
        nMullLength = 0
        sMullSubProductType = oMull.CurrentAnswer.DisplayName
        nWidth = oMull.Width
        nHeight = oMull.Height
        sMullOrientation = oMull.MullOrientation.ToString
        ' Cut length runs across the mull and mull length runs along it. For example, a Horizontal
        ' mull of width 30 and height 4 gets a cut length of 4 and a mull length of 30. Any other
        ' orientation leaves both at 0.
        If sMullOrientation = "Horizontal" Then
            nCutLength = nHeight
            nMullLength = nWidth
        ElseIf sMullOrientation = "Vertical" Then
            nCutLength = nWidth
            nMullLength = nHeight
        End If

        sMullFrameInterior = ""
        nLengthIntervals = 0
        sPartLength = CStr(0)
        sSeries = Common.Windows(0).SeriesName.ToString
        sATTR1 = oMullPart.ID
        sATTR2 = sMullSubProductType
        sExteriorCoatingColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Color", True, "")
        ' When an exterior coating is on but no coating color was answered, the frame coating
        ' color is used instead.
        If sExteriorCoatingStaticText = "Yes" And sExteriorCoatingColor = "" Then
            sExteriorCoatingColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating Frame Color", True, "")
        End If

        bProfile = True
        bCutLength = True
        bMullWidth = True
        bPartLength = True
        bColor = True
        bOrientation = True
        bCheckLaminate = True
        bCoatingColor = True
        bLaminates = True
        bNumProduced = True
        bTMULL = False

        ' Reinforcement parts skip the color, laminate-check and coating instructions.
        ' MullStructuralRebar keeps laminates and sets bTMULL, which follows the part ID. It is
        ' separate from the geometric bIsTMULL below.
        Select Case oMullPart.ID
            Case "WoodMullReinforcement", "WoodMullReinforcementHP", "SteelMullReinforcement", "MullStructuralRebar"
                bColor = False
                bCheckLaminate = False
                bCoatingColor = False
                If oMullPart.ID <> "MullStructuralRebar" Then
                    bLaminates = False
                End If
                If oMullPart.ID = "MullStructuralRebar" Then
                    bTMULL = True
                End If
            Case "MullClips"
                bCoatingColor = False
                AddNewPartInstruction(oMullPart, oAssembly, "Point Of View", "Interior")
        End Select

        If bProfile Then
            ' The profile lookup uses the part ID and the mull answer's display name. Its result
            ' also keys the part-length query, the laminate checks and the later group 215 ID
            ' lookup.
            sMullFrameInterior = CommonConstants.PK_LookupAttribute(Common.Windows(0), "214", sSeries, sATTR1, sATTR2)

            AddNewPartInstruction(oMullPart, oAssembly, "Profile", sMullFrameInterior)
        End If

        If bCutLength Then
            ' For the group 213 lookup, Attr2 switches from the mull answer to the orientation. It
            ' gets "-Radius" added for vertical Windquest Series mulls whose group has a casement
            ' grille of CAS or CAS2 shape.
            sATTR2 = sMullOrientation
            If Common.Windows(0).SeriesName.ToString = "Windquest Series" And sMullOrientation = "Vertical" Then
                For Each iTempWindow In oSMG.WIDs
                    If iTempWindow.ProductType = ProductTypes.CasementGrille And (iTempWindow.Shape = WindowTypes.CAS Or iTempWindow.Shape = WindowTypes.CAS2) Then
                        sATTR2 = sATTR2 & "-Radius"
                        Exit For
                    End If
                Next
            End If
            ' Flush mulls add suffixes to Attr1 in a fixed order: "-Flush", then "-JambsApplied"
            ' for interior parts when the wrapping has jambs applied, then "-TMULL".
            If sMullSubProductType.Contains("Flush") Then
                sATTR1 = sATTR1 & "-Flush"
                sJambsApplied = CSSharedFunctions.GetQuestionCurrentBackEndValue(CType(Common.Windows(0).ParentWrapping, VSAWrapping), "Casing-Jambs-Trim", "Jambs Applied", True, "")
                If sJambsApplied = "Yes" And oMullPart.ID.Contains("Interior") Then
                    sATTR1 = sATTR1 & "-JambsApplied"
                End If

                'TMULL Logic
                bIsTMULL = False
                If sMullOrientation = "Vertical" Then
                    For Each iMull In oSMG.Mulls
                        ' A vertical mull forms a T when a horizontal mull touches its top or
                        ' bottom end and spans strictly past both of its sides. For example, a
                        ' vertical mull with X 10–12 and Y 0–40 meets a horizontal mull with X
                        ' 0–60 starting at Y 40.
                        If iMull.MullOrientation = MullOrientations.Horizontal AndAlso (iMull.StartY = oMull.EndY Or iMull.EndY = oMull.StartY) AndAlso (iMull.StartX < oMull.StartX And iMull.EndX > oMull.EndX) Then
                            bIsTMULL = True
                            Exit For
                        End If
                    Next
                End If
                If bIsTMULL Then
                    sATTR1 = sATTR1 & "-TMULL"
                End If
            End If

            ' Add Length Intervals
            sFrameInterior = CommonConstants.PK_LookupAttribute(Common.Windows(0), "213", sSeries, sATTR1, sATTR2)
            ' The group 213 value is an offset added to the mull length. For example, 30 plus
            ' "1.5" gives a cut length of 31.5. A non-numeric lookup leaves the cut length at 0.
            If IsNumeric(sFrameInterior) Then
                nLengthIntervals = nMullLength + CDbl(sFrameInterior)
            End If
        End If
        If bMullWidth Then
            AddNewPartInstruction(oMullPart, oAssembly, "Mull Width", CStr(nCutLength))
            sFractionValue = CommonLibrary.GeneralMath.ConvertDecimalToFraction(nCutLength, 0.015625F, CommonLibrary.GeneralMath.RoundDirection.Nearest) & """"
            If sFractionValue.StartsWith("""") Then
                sFractionValue = "0" & """"
            End If
            If sFractionValue.StartsWith(" ") Then
                sFractionValue = sFractionValue.Remove(0, 1)
            End If
            AddNewPartInstruction(oMullPart, oAssembly, "Mull Width (Fractional Inches)", sFractionValue)
        End If

        ' Non-rebar parts read the stock length from Attr2 of group 215, keyed on the profile,
        ' with "HP" added for the HP reinforcement.
        If bPartLength And Not bTMULL Then
            If oMullPart.ID = "WoodMullReinforcementHP" Then
                sMullFrameInterior = sMullFrameInterior & "HP"
            End If
            strQuery = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = '" & Replace(sMullFrameInterior, "'", "''") & "'"
            sPartLength = DataLookupAttr(strQuery, "Attr2")
        ElseIf bPartLength And bTMULL Then
            ' Rebar picks the shortest stock length in group 218 that is at least the cut length.
            ' For example, with rows 72, 96 and 144 and a cut of 80, it picks 96. If no row
            ' qualifies, it stays at 999.
            fPartLength = 999.0F 'something really large
            sAttrVarList = "218"
            sFT = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = 218 AND Attr1 = '" & Replace(sSeries, "'", "''") & "' AND Attr2 = '" & Replace(oMullPart.ID, "'", "''") & "'"
            dsNewDataset = Nothing
            ' Connect to the database and get the dataset
            FillAttributeDataset(sFT, dsNewDataset)
            For Each dr In dsNewDataset.Rows
                If dr IsNot Nothing Then
                    sAttrValue = CType(dr.Item("Attr3"), String)
                    If CSng(sAttrValue) >= nLengthIntervals And CSng(sAttrValue) < fPartLength Then
                        fPartLength = CSng(sAttrValue)
                    End If
                End If
            Next
            sPartLength = CStr(fPartLength)
        End If
        AddNewPartInstruction(oMullPart, oAssembly, "Cut Length", CStr(nLengthIntervals))
        AddNewPartInstruction(oMullPart, oAssembly, "Part Length", sPartLength)

        AddNewPartInstruction(oMullPart, oAssembly, "Quantity", CStr(sQuantity))

        If bColor Then
            AddNewPartInstruction(oMullPart, oAssembly, "Color", sSpecies_Finish_ColorValue)
        End If

        If bOrientation Then
            AddNewPartInstruction(oMullPart, oAssembly, "Part Orientation", sMullOrientation)
        End If

        If bCheckLaminate And oMullPart.Description.Contains("Interior") AndAlso CheckforLaminatedParts(sMullFrameInterior, "215") And sInteriorFinish = "Interior Laminate" And Not oMullPart.Description.Contains("Exterior") Then
            AddNewPartInstruction(oMullPart, oAssembly, "Interior Laminate", sInteriorColor)
            AddNewPartInstruction(oMullPart, oAssembly, "Interior Color", sInteriorColor)
        End If

        If bCoatingColor AndAlso Not oMullPart.Description.Contains("Interior") And sExteriorCoatingStaticText = "Yes" And Not (sExteriorCoatingColor = "None") Then
            AddNewPartInstruction(oMullPart, oAssembly, "Exterior Coating Color", sExteriorCoatingColor)
        End If

        If bLaminates And Not bTMULL Then
            sSeries = sMullFrameInterior
            sATTR1 = sPartLength
            sATTR2 = sSpecies_Finish_ColorValue

            If CheckforLaminatedParts(sMullFrameInterior, "215") And sInteriorFinish = "Interior Laminate" AndAlso sInteriorFinish = "Interior Laminate" And oMullPart.Description.Contains("Interior") Then
                sATTR2 = sATTR2 & "/" & sInteriorColor
            End If
            oMullPart.ID = CommonConstants.PK_LookupAttribute(Common.Windows(0), "215", sSeries, sATTR1, sATTR2)
        ElseIf bLaminates And bTMULL Then
            'gotta do this again because the first bLaminates copied/pasted gets skipped during a TMULL
            sSeries = Common.Windows(0).SeriesName.ToString
            sATTR1 = oMullPart.ID
            sATTR2 = sPartLength
            oMullPart.ID = CommonConstants.PK_LookupAttribute(Common.Windows(0), "218", sSeries, sATTR1, sATTR2)
        End If

        ' Parts produced equals cut length divided by part length, times quantity. For example, 48
        ' / 96 × 2 = 1. If the part length is 0, the quotient is infinite and the text check
        ' leaves the part value unchanged.
        If bNumProduced AndAlso (IsNumeric(oMullPart.Instructions("Part Length").Value) And IsNumeric(oMullPart.Instructions("Cut Length").Value)) Then
            Dim nTempNumProduced As Single
            Dim sCutlength_single As Single = CType(oMullPart.Instructions("Cut Length").Value, Single)
            Dim sPartLength_single As Single = CType(oMullPart.Instructions("Part Length").Value, Single)
            nTempNumProduced = (sCutlength_single / sPartLength_single) * sQuantity
            If CStr(nTempNumProduced) <> "Infinity" Then
                oMullPart.Value = CType(CStr(nTempNumProduced), Single)
            End If
        End If
        'Needed for Colonial bars case 1027:01179
        If sMullFrameInterior = "6428" And sInteriorFinish = "Interior Laminate" AndAlso (oMullPart.Instructions("Interior Color") IsNot Nothing And oMullPart.Instructions("Color") IsNot Nothing) Then
            If oMullPart.Instructions("Interior Color").Value = "White Ash Laminate" And oMullPart.Instructions("Color").Value = "Beige" Then
                oMullPart.Instructions("Color").Value = "White"
                If oMullPart.Description.Contains("Beige") Then
                    oMullPart.Description = oMullPart.Description.Replace("Beige", "White")
                End If
            ElseIf oMullPart.Instructions("Color").Value = "White" Then
                oMullPart.Instructions("Color").Value = "Beige"
                If oMullPart.Description.Contains("White") Then
                    oMullPart.Description = oMullPart.Description.Replace("White", "Beige")
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' An empty value is ignored entirely, so it never clears an existing assembly instruction.
    ''' Otherwise the instruction is created or overwritten. Numeric values whose names contain
    ''' Width, Height or Length also get a fractional instruction. For example, "Frame Width" set to
    ''' "36.5" gets both instructions.
    ''' </summary>
    Private Sub AddNewAssembyInstruction(ByVal oAssembly As CommonLibrary.MultilevelBom, ByVal strInstructionName As String, ByVal strValue As String)
        If strValue = "" Then
            Exit Sub
        End If
        If oAssembly.Instructions(strInstructionName) Is Nothing Then
            oAssembly.Instructions.Add(New CommonLibrary.MultilevelBomInstruction(strInstructionName, strValue))
        Else
            oAssembly.Instructions(strInstructionName).Value = strValue
        End If

        If IsNumeric(strValue) And (strInstructionName.Contains("Width") Or strInstructionName.Contains("Height") Or strInstructionName.Contains("Length")) Then
            AddNewFractionalAssemblyInstruction(oAssembly, strInstructionName, CType(strValue, Single))
        End If
    End Sub
End Class
