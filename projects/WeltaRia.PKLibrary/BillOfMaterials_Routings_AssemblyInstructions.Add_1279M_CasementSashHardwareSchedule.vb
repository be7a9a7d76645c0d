' Builds the casement sash hardware schedule for one window by attaching named instructions to
' multilevel BOM assemblies. Guard checks on unit type, hinging, assembly name and the frame's
' product sequence decide whether anything is written at all. The sash assembly may receive the
' schedule header and a hardware flag, while keeper and snubber positions are looked up from
' height or width tables. Those positions are written to the parent assembly, each as a decimal
' value and as a fractional inch string.
Option Strict Off
Option Explicit On

Imports WeltaRia
Imports TormeVex
Imports TormeVex.GeneralMath
Imports System.Math
Imports VB = Microsoft.VisualBasic

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region " Add 1279 Casement Sash Hardware"
    ''' <summary>
    ''' Every exit happens before any instruction is added, except the hardware flag, which is
    ''' written before the parent lookup. Once the keeper tables run, eight keeper instructions and
    ''' four snubber instructions are always added to the parent assembly, even when their value is
    ''' 0.
    ''' </summary>
    Private Sub Add_1279M_CasementSashHardwareSchedule(ByVal oWindow As AWindow, ByVal oAssembly As CommonLibrary.MultilevelBom)

        ' Glass-only units and stand-alone glass component parts carry no sash hardware, so the
        ' method stops here.
        If GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True) = "Glass Only" Then Exit Sub
        If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oWindow) Then Exit Sub

        Dim sHingingType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging", True)
        ' The hinging instruction comes from the assembly being processed, while the hinging type
        ' comes from the window's answers. Either one can mark the sash as non-opening.
        Dim sHinging As String = GetInstructionValues(oAssembly.Instructions.Item("Hinging"))
        Dim sHardware As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "With Hardware", True)
        Dim sProduct As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim sPerformance As String = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True)
        ' The frame sequence code becomes the value of the schedule header instruction added
        ' below.
        Dim sSequenceCodeFrame As String = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        ' Item(0) is read as the frame further down, so an empty BOM has to stop the method first.
        If oWindow.MultiLevelBOM.Count = 0 Then Exit Sub
        If Not oAssembly.Name.Contains("Sash") Then Exit Sub
        ' A hinging type of "S", or a Stationary or Fixed hinging instruction, ends the method.
        ' Because of this, the later checks that sHingingType is not "S" always pass.
        If sHingingType = "S" Or sHinging = "Stationary" Or sHinging = "Fixed" Then Exit Sub

        Dim oParentAssembly As MultiLevelBom

        'get the assembly that holds the owner for the instruction for the sub comps that are sent to a parent stock.
        Dim oFrame As MultiLevelBom
        ' The first BOM entry is treated as the frame. Without a Product Sequence instruction on
        ' it, the method stops before writing anything.
        oFrame = oWindow.MultiLevelBOM.Item(0)

        If oFrame.Instructions.Item("Product Sequence") Is Nothing Then Exit Sub

        Dim oInstruction As New CommonLibrary.MultilevelBomInstruction("1279M - Casement Sash Hardware Schedule", sSequenceCodeFrame)
        ' The header instruction goes only on the assembly named exactly "Sash Hardware". Other
        ' sash assemblies that pass the Contains("Sash") check still get the hardware flag and the
        ' keeper and snubber schedule.
        If oAssembly.Name = "Sash Hardware" Then
            oAssembly.Instructions.Add(oInstruction)
        End If

        ' Any other hardware answer, such as blank, adds no flag. "No" keeps the constructor value
        ' "No Hardware".
        If sHardware = "No" Or sHardware = "Yes" Then
            Dim oHardware As New CommonLibrary.MultilevelBomInstruction("Hardware Applied", "No Hardware")
            If sHardware = "Yes" Then oHardware.Value = "Hardware Applied"
            oAssembly.Instructions.Add(oHardware)
        End If

        ' All location instructions go to this parent assembly, not to oAssembly, per the frame
        ' comment above about sub components sent to a parent stock.
        oParentAssembly = BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)

        ' Vintage picks the keeper table. "Pre-#918" and "#918" have their own tables, and every
        ' other value, including blank, uses the last table.
        Dim sWindowVintage As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Vintage", True)
        If sHingingType <> "S" Then
            Dim dLocation1 As Single = 0
            Dim dLocation2 As Single = 0
            Dim dLocation3 As Single = 0
            Dim dLocation4 As Single = 0
            ' Width is used only by the awning snubber table. Keeper positions depend on height
            ' alone.
            Dim dWidth As Single = oWindow.Width
            Dim dHeight As Single = oWindow.Height

            ' Keeper tables apply to any product name containing "Casement". The snubber tables
            ' further down require the exact names "Casement" or "Awnings".
            If sProduct.Contains("Casement") Then

                If sWindowVintage = "Pre-#918" Then

                    ' Cases are tested top to bottom, and the first upper bound the height does
                    ' not exceed wins. For example, a 45" height skips <= 41.749 and matches <=
                    ' 53.749, giving 13 and 21.
                    Select Case dHeight
                        Case Is <= 21.749F
                            dLocation1 = 4.16
                            dLocation2 = 0
                            dLocation3 = 0
                            dLocation4 = 0
                        Case Is <= 33.749F
                            dLocation1 = 13
                            dLocation2 = 0
                            dLocation3 = 0
                            dLocation4 = 0
                        Case Is <= 41.749F
                            dLocation1 = 13
                            dLocation2 = 13
                            dLocation3 = 0
                            dLocation4 = 0
                        Case Is <= 53.749F
                            dLocation1 = 13
                            dLocation2 = 21
                            dLocation3 = 0
                            dLocation4 = 0
                        Case Is <= 60.749F
                            dLocation1 = 13
                            dLocation2 = 16.5
                            dLocation3 = 16.5
                            dLocation4 = 0
                        Case Is <= 69.749F
                            dLocation1 = 13
                            dLocation2 = 20
                            dLocation3 = 20
                            dLocation4 = 0
                        Case Is >= 69.75F
                            dLocation1 = 13
                            dLocation2 = 24.5
                            dLocation3 = 24.5
                            dLocation4 = 0
                    End Select

                ElseIf sWindowVintage = "#918" Then

                    ' This table uses the same first-match rule with bounds at x.499. A 45" height
                    ' matches <= 47.499 and gives 13 and 21. A 31" height matches <= 33.499 and
                    ' gives 13 and 9.
                    Select Case dHeight
                        Case Is <= 21.749F
                            dLocation1 = 4.16
                            dLocation2 = 0
                            dLocation3 = 0
                            dLocation4 = 0
                        Case Is <= 29.499F
                            dLocation1 = 13
                            dLocation2 = 0
                            dLocation3 = 0
                            dLocation4 = 0
                        Case Is <= 33.499F
                            dLocation1 = 13
                            dLocation2 = 9
                            dLocation3 = 0
                            dLocation4 = 0
                        Case Is <= 35.499F
                            dLocation1 = 13
                            dLocation2 = 13
                            dLocation3 = 0
                            dLocation4 = 0
                        Case Is <= 41.499F
                            dLocation1 = 13
                            dLocation2 = 15
                            dLocation3 = 0
                            dLocation4 = 0
                        Case Is <= 47.499F
                            dLocation1 = 13
                            dLocation2 = 21
                            dLocation3 = 0
                            dLocation4 = 0
                        Case Is <= 53.499F
                            dLocation1 = 13
                            dLocation2 = 27
                            dLocation3 = 0
                            dLocation4 = 0
                        Case Is <= 60.499F
                            dLocation1 = 13
                            dLocation2 = 16.5
                            dLocation3 = 16.5
                            dLocation4 = 0
                        Case Is <= 66.499F
                            dLocation1 = 13
                            dLocation2 = 20
                            dLocation3 = 20
                            dLocation4 = 0
                        Case Is <= 69.499F
                            dLocation1 = 13
                            dLocation2 = 22.5
                            dLocation3 = 22.5
                            dLocation4 = 0
                        Case Is >= 69.5F
                            dLocation1 = 13
                            dLocation2 = 24.5
                            dLocation3 = 24.5
                            dLocation4 = 0
                    End Select

                Else

                    ' This table uses strict less-than bounds and always sets 4.0625 and 15.09375
                    ' as the first two keepers. The height only selects locations 3 and 4. For
                    ' example, a 45" height is under 47.438 and gives 4.0625, 15.09375, 15 and 0.
                    Select Case dHeight
                        Case Is < 26.75F
                            dLocation1 = 4.0625
                            dLocation2 = 0
                            dLocation3 = 0
                            dLocation4 = 0
                        Case Is < 35.438F
                            dLocation1 = 4.0625
                            dLocation2 = 15.09375
                            dLocation3 = 0
                            dLocation4 = 0
                        Case Is < 39.438F
                            dLocation1 = 4.0625
                            dLocation2 = 15.09375
                            dLocation3 = 9
                            dLocation4 = 0
                        Case Is < 41.438F
                            dLocation1 = 4.0625
                            dLocation2 = 15.09375
                            dLocation3 = 13
                            dLocation4 = 0
                        Case Is < 47.438F
                            dLocation1 = 4.0625
                            dLocation2 = 15.09375
                            dLocation3 = 15
                            dLocation4 = 0
                        Case Is < 53.438F
                            dLocation1 = 4.0625
                            dLocation2 = 15.09375
                            dLocation3 = 21
                            dLocation4 = 0
                        Case Is < 59.438F
                            dLocation1 = 4.0625
                            dLocation2 = 15.09375
                            dLocation3 = 27
                            dLocation4 = 0
                        Case Is < 66.438F
                            dLocation1 = 4.0625
                            dLocation2 = 15.09375
                            dLocation3 = 16.5
                            dLocation4 = 16.5
                        Case Is < 71.438F
                            dLocation1 = 4.0625
                            dLocation2 = 15.09375
                            dLocation3 = 20
                            dLocation4 = 20
                        Case Is >= 71.438F
                            dLocation1 = 4.0625
                            dLocation2 = 15.09375
                            dLocation3 = 22.5
                            dLocation4 = 22.5
                    End Select

                End If

            Else
                ' Products whose name does not contain "Casement" get a single keeper at 4.16, and
                ' locations 2 to 4 stay 0.
                dLocation1 = 4.16
            End If

            ' CStr formats the Single with the current culture, so the decimal separator in the
            ' plain value follows the machine's regional settings.
            Dim oLocation1 As New CommonLibrary.MultilevelBomInstruction("Keeper Location 1", CStr(dLocation1))
            oParentAssembly.Instructions.Add(oLocation1)

            Dim oLocationFI1 As New CommonLibrary.MultilevelBomInstruction("Keeper Location 1 (Fractional Inches)", CStr(dLocation1))
            ' The constructor value is replaced by the fractional form, in 0.0625 steps rounded
            ' up, with an inch mark appended. A value such as 15.09375 is not a whole number of
            ' sixteenths, so the round-up direction decides which step it lands on.
            oLocationFI1.Value = ConvertDecimalToFraction(dLocation1, 0.0625F, GeneralMath.RoundDirection.RoundUp) & """"
            oParentAssembly.Instructions.Add(oLocationFI1)

            ' Locations 2 to 4 are written even when they are 0. The schedule therefore always
            ' carries four keeper pairs, and unused positions show 0.
            Dim oLocation2 As New CommonLibrary.MultilevelBomInstruction("Keeper Location 2", CStr(dLocation2))
            oParentAssembly.Instructions.Add(oLocation2)

            Dim oLocationFI2 As New CommonLibrary.MultilevelBomInstruction("Keeper Location 2 (Fractional Inches)", CStr(dLocation2))
            oLocationFI2.Value = ConvertDecimalToFraction(dLocation2, 0.0625F, GeneralMath.RoundDirection.RoundUp) & """"
            oParentAssembly.Instructions.Add(oLocationFI2)

            Dim oLocation3 As New CommonLibrary.MultilevelBomInstruction("Keeper Location 3", CStr(dLocation3))
            oParentAssembly.Instructions.Add(oLocation3)

            Dim oLocationFI3 As New CommonLibrary.MultilevelBomInstruction("Keeper Location 3 (Fractional Inches)", CStr(dLocation3))
            oLocationFI3.Value = ConvertDecimalToFraction(dLocation3, 0.0625F, GeneralMath.RoundDirection.RoundUp) & """"
            oParentAssembly.Instructions.Add(oLocationFI3)

            Dim oLocation4 As New CommonLibrary.MultilevelBomInstruction("Keeper Location 4", CStr(dLocation4))
            oParentAssembly.Instructions.Add(oLocation4)

            Dim oLocationFI4 As New CommonLibrary.MultilevelBomInstruction("Keeper Location 4 (Fractional Inches)", CStr(dLocation4))
            oLocationFI4.Value = ConvertDecimalToFraction(dLocation4, 0.0625F, GeneralMath.RoundDirection.RoundUp) & """"
            oParentAssembly.Instructions.Add(oLocationFI4)

            'This is snubber stuff
            If sHingingType <> "S" Then
                '--- Location 1 ---
                Dim dSnubberLoc1 As Single = 0
                ' Both snubber locations start at 0 and stay 0 when the product name or stile
                ' check fails. They are still written below.
                Dim dSnubberLoc2 As Single = 0
                Dim dWidth1 As Single = 0
                ' Only these two exact product names get snubber positions.
                If sProduct = "Casement" Or sProduct = "Awnings" Then

                    ' if there is a stile in the assembly, put in the instructions
                    Dim bStile As Boolean = False
                    Dim oPart As MultiLevelBomPart
                    ' The first part whose description contains "Stile" or "Rail" enables the
                    ' snubber tables. If the parent has no such part, both locations stay 0.
                    For Each oPart In oParentAssembly.Parts
                        If oPart.Description.Contains("Stile") Or oPart.Description.Contains("Rail") Then
                            bStile = True
                            Exit For
                        End If
                    Next
                    If bStile Then

                        If sProduct = "Casement" Then
                            ' Heights up to 23.5 get no snubbers, and heights up to 42 get 6.5625
                            ' for both locations. A height of 59.51 or more gets 6.5625 and
                            ' 22.5625. Case Else covers heights above 42 and below 59.51, so 50"
                            ' gives 6.5625 and 18.5625.
                            Select Case dHeight
                                Case Is <= 23.5F
                                    dSnubberLoc1 = 0
                                    dSnubberLoc2 = 0
                                Case Is <= 42.0F
                                    dSnubberLoc1 = 6.5625
                                    dSnubberLoc2 = 6.5625
                                Case Is >= 59.51F
                                    dSnubberLoc1 = 6.5625
                                    dSnubberLoc2 = 22.5625
                                Case Else
                                    dSnubberLoc1 = 6.5625
                                    dSnubberLoc2 = 18.5625
                            End Select

                        ElseIf sProduct = "Awnings" Then
                            ' Awnings are keyed on width with descending lower bounds. For
                            ' example, a 30" width fails >= 41.51 and matches >= 23.5, giving
                            ' 6.5625 for both.
                            Select Case dWidth
                                Case Is >= 41.51F
                                    dSnubberLoc1 = 6.5625
                                    dSnubberLoc2 = 18.5625
                                Case Is >= 23.5F
                                    dSnubberLoc1 = 6.5625
                                    dSnubberLoc2 = 6.5625
                                ' Widths below 23.5 match the empty Case Else, so both snubber
                                ' locations keep their starting value of 0.
                                Case Else
                            End Select
                        End If
                    End If
                End If

                ' The snubber pair is added in the same order as the keepers, decimal value first
                ' and then the fractional string.
                Dim oSnubberLocation1 As New CommonLibrary.MultilevelBomInstruction("Snubber Location 1", CStr(dSnubberLoc1))
                oParentAssembly.Instructions.Add(oSnubberLocation1)

                Dim oSnubberLocationFI1 As New CommonLibrary.MultilevelBomInstruction("Snubber Location 1 (Fractional Inches)", CStr(dSnubberLoc1))
                ' This uses the same sixteenth-inch round-up conversion as the keeper locations,
                ' so both kinds of location use one rounding rule.
                oSnubberLocationFI1.Value = ConvertDecimalToFraction(dSnubberLoc1, 0.0625F, GeneralMath.RoundDirection.RoundUp) & """"
                oParentAssembly.Instructions.Add(oSnubberLocationFI1)

                '--- Location 2 ---
                Dim oSnubberLocation2 As New CommonLibrary.MultilevelBomInstruction("Snubber Location 2", CStr(dSnubberLoc2))
                oParentAssembly.Instructions.Add(oSnubberLocation2)

                Dim oSnubberLocationFI2 As New CommonLibrary.MultilevelBomInstruction("Snubber Location 2 (Fractional Inches)", CStr(dSnubberLoc2))
                oSnubberLocationFI2.Value = ConvertDecimalToFraction(dSnubberLoc2, 0.0625F, GeneralMath.RoundDirection.RoundUp) & """"
                oParentAssembly.Instructions.Add(oSnubberLocationFI2)

            End If
        End If

    End Sub
#End Region


End Class
