' Decides whether one bill-of-materials part belongs on the "1078W - Folding Door Panel Parts
' List" and, if it does, tags it with that list instruction and gives it a numeric "Sort Parts"
' position. A left or right stile also pulls hardware applied to that stile onto the list, with
' fractional positions just after the stile. For an astragal assembly, the position comes from the
' assembly's location, and installation order and sort are copied from a matching assembly
' elsewhere in the window. Lock stile machining answers and a once-per-assembly panel style
' description are then added from the window's current back-end answers.
Imports System.Windows.Forms
Imports WeltaRia
Imports TormeVex
Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions : Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns nothing; every result is written into the Instructions collections of oPart, of
    ''' sibling parts in oAssembly.Parts, or of oAssembly. oWindow is only read, for its other BOM
    ''' assemblies and for question answers.
    ''' </summary>
    Private Sub Add_1078W_FoldingDoorPanelsPartsList(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)

        ' Defaults are empty strings, so a missing instruction compares the same as an empty value
        ' in every test below.
        Dim sPartClass As String = ""
        Dim sPartType As String = ""
        Dim sDBProfile As String = ""

        If Not oPart.Instructions("Part Class") Is Nothing Then sPartClass = oPart.Instructions("Part Class").Value

        If Not oPart.Instructions("Part Type") Is Nothing Then sPartType = oPart.Instructions("Part Type").Value

        If Not oPart.Instructions("Profile") Is Nothing Then sDBProfile = oPart.Instructions("Profile").Value

        Dim bGoOn As Boolean = False

        ' Inclusion rules only ever turn bGoOn on, and each is independent of the others. The
        ' BU606 block further down can turn it off again and runs last, so it overrides every
        ' inclusion.
        If sPartClass = "Wood Part" Or sPartClass = "Aluminum Extrusion" Then bGoOn = True

        If oAssembly.Name = "Astragal" And (sDBProfile = "BU618" Or sDBProfile = "B5605") Then
            bGoOn = True
        End If

        If oAssembly.Name = "Astragal" And sPartClass = "Hardware" Then
            bGoOn = True
        End If

        If sDBProfile = "PVC Component" Then
            bGoOn = True
        End If

        ' Every part of a "Glass" assembly is included, and an empty Part Type becomes "Glass", so
        ' the list instruction created below never carries an empty value for glass.
        If oAssembly.Name = "Glass" Then
            bGoOn = True
            If sPartType = "" Then
                sPartType = "Glass"
            End If
        End If

        If sDBProfile = "BU606" Then
            ' AndAlso keeps the Value read from running when the part has no Color instruction.
            If Not oPart.Instructions("Color") Is Nothing AndAlso oPart.Instructions("Color").Value = "Mill" Then
                bGoOn = False
            End If
            ' A BU606 part is dropped if either the color is Mill or the part ID is
            ' "Anodized-Linetec", even when an earlier rule such as the Wood Part or Aluminum
            ' Extrusion class included it.
            If oPart.ID = "Anodized-Linetec" Then
                bGoOn = False
            End If
        End If
        If bGoOn = True Then

            ' The list instruction's value is the part type, and this same object is also attached
            ' to the stile hardware found below.
            Dim oBomInstruction As New MultilevelBomInstruction("1078W - Folding Door Panel Parts List", sPartType)

            ' Added only when the part lacks an instruction of that name, so handling the same
            ' part twice does not duplicate it.
            If oPart.Instructions(oBomInstruction.Name) Is Nothing Then oPart.Instructions.Add(oBomInstruction)

            '*****  JULY 31, 2018 Requested switch to Sort Parts
            If oAssembly.Name <> "Astragal" Then
                ' Position bands are 5-7 for the left side, 10-13 for the right, 15-17 for the
                ' head, 20-22 for the bottom, 30-36 for intermediate stiles, 40-44 for
                ' intermediate rails and 50 for raised panels. Fallbacks are 80, 90, 95 and 100.
                ' Beads and extrusions take one more than their matching stile or rail, so they
                ' sort directly after it.
                Select Case sPartType
                    Case "Left Stile", "Right Stile", "Stile"
                        ' Any stile whose description lacks "Left" takes the right-side number 10,
                        ' including one that names neither side.
                        If oPart.Description.Contains("Left") Then
                            AddNewPartInstruction(oPart, "Sort Parts", 5)

                            ' Hardware on the left stile is numbered 5.01, 5.02 and so on, in the
                            ' order it appears in oAssembly.Parts. The list instruction is added
                            ' before the number, and parts that already have it are skipped, so
                            ' each hardware part is numbered once.
                            Dim dHardwareSequence As Single = 5.01
                            For Each oPartHwr As MultilevelBomPart In oAssembly.Parts
                                If oPartHwr.Instructions(oBomInstruction.Name) Is Nothing Then
                                    If Not oPartHwr.Instructions("Part Class") Is Nothing Then
                                        If oPartHwr.Instructions("Part Class").Value = "Hardware" Then
                                            If Not oPartHwr.Instructions("Applied To") Is Nothing Then
                                                If oPartHwr.Instructions("Applied To").Value = "Left Stile" Then
                                                    oPartHwr.Instructions.Add(oBomInstruction)
                                                    AddNewPartInstruction(oPartHwr, "Sort Parts", dHardwareSequence)
                                                    dHardwareSequence = dHardwareSequence + 0.01
                                                End If
                                            End If
                                        End If
                                    End If
                                End If

                            Next
                        Else

                            AddNewPartInstruction(oPart, "Sort Parts", 10)

                            ' The same hardware sweep for the right stile, starting at 10.01.
                            Dim dHardwareSequence As Single = 10.01
                            For Each oPartHwr As MultilevelBomPart In oAssembly.Parts
                                If oPartHwr.Instructions(oBomInstruction.Name) Is Nothing Then
                                    If Not oPartHwr.Instructions("Part Class") Is Nothing Then
                                        If oPartHwr.Instructions("Part Class").Value = "Hardware" Then
                                            If Not oPartHwr.Instructions("Applied To") Is Nothing Then
                                                If oPartHwr.Instructions("Applied To").Value = "Right Stile" Then
                                                    oPartHwr.Instructions.Add(oBomInstruction)
                                                    AddNewPartInstruction(oPartHwr, "Sort Parts", dHardwareSequence)
                                                    dHardwareSequence = dHardwareSequence + 0.01
                                                End If
                                            End If
                                        End If
                                    End If
                                End If
                            Next
                        End If
                    Case "Top Rail", "Bottom Rail", "Rail"
                        ' Only "Head" or "Top" gives 15; every other rail description, including
                        ' one with neither word, gives 20.
                        If oPart.Description.Contains("Head") Or oPart.Description.Contains("Top") Then
                            AddNewPartInstruction(oPart, "Sort Parts", 15)
                        Else
                            AddNewPartInstruction(oPart, "Sort Parts", 20)
                        End If
                    Case "Intermediate Stile"
                        ' Tests run in order and the first matching number wins; an intermediate
                        ' stile with no numbered match gets 36.
                        If oPart.Description.Contains("Stile 1") Then
                            AddNewPartInstruction(oPart, "Sort Parts", 30)
                        ElseIf oPart.Description.Contains("Stile 2") Then
                            AddNewPartInstruction(oPart, "Sort Parts", 32)
                        ElseIf oPart.Description.Contains("Stile 3") Then
                            AddNewPartInstruction(oPart, "Sort Parts", 34)
                        Else
                            AddNewPartInstruction(oPart, "Sort Parts", 36)
                        End If
                    Case "Intermediate Rail"
                        If oPart.Description.Contains("Rail 1") Then
                            AddNewPartInstruction(oPart, "Sort Parts", 40)
                        ElseIf oPart.Description.Contains("Rail 2") Then
                            AddNewPartInstruction(oPart, "Sort Parts", 42)
                        Else
                            AddNewPartInstruction(oPart, "Sort Parts", 44)
                        End If
                    Case "Raised Panel"
                        AddNewPartInstruction(oPart, "Sort Parts", 50)
                    Case "Glazing Bead"
                        ' Side words are tested before position words, so a description containing
                        ' both "Left" and "Top" gets 6, not 16.
                        If oPart.Description.Contains("Left") Then
                            AddNewPartInstruction(oPart, "Sort Parts", 6)
                        ElseIf oPart.Description.Contains("Right") Then
                            AddNewPartInstruction(oPart, "Sort Parts", 11)
                        ElseIf oPart.Description.Contains("Head") Or oPart.Description.Contains("Top") Then
                            AddNewPartInstruction(oPart, "Sort Parts", 16)
                        ElseIf oPart.Description.Contains("Sill") Or oPart.Description.Contains("Bottom") Then
                            AddNewPartInstruction(oPart, "Sort Parts", 21)
                        Else
                            AddNewPartInstruction(oPart, "Sort Parts", 80)
                        End If
                    Case "Door Panel Extrusion"
                        If oPart.Description.Contains("Left") Then
                            AddNewPartInstruction(oPart, "Sort Parts", 7)
                        ElseIf oPart.Description.Contains("Right") Then
                            AddNewPartInstruction(oPart, "Sort Parts", 12)
                        ElseIf oPart.Description.Contains("Head") Or oPart.Description.Contains("Top") Then
                            AddNewPartInstruction(oPart, "Sort Parts", 17)
                        ElseIf oPart.Description.Contains("Sill") Or oPart.Description.Contains("Bottom") Then
                            AddNewPartInstruction(oPart, "Sort Parts", 22)
                        Else
                            AddNewPartInstruction(oPart, "Sort Parts", 90)
                        End If
                    Case Else
                        AddNewPartInstruction(oPart, "Sort Parts", 100)
                End Select

            Else 'for oAssembly.Name = Astragal
                If oAssembly.Name = "Astragal" Then
                    ' Without an "Astragal Location" instruction on the assembly, an astragal part
                    ' is listed but gets no Sort Parts value.
                    If Not oAssembly.Instructions("Astragal Location") Is Nothing Then
                        Dim sLocation As String = oAssembly.Instructions("Astragal Location").Value
                        If sLocation = "Left Stile" Then
                            AddNewPartInstruction(oPart, "Sort Parts", 7)
                        ElseIf sLocation = "Right Stile" Then
                            AddNewPartInstruction(oPart, "Sort Parts", 13)
                        Else
                            AddNewPartInstruction(oPart, "Sort Parts", 95)
                        End If
                        ' The assembly's own location instruction object is attached to the part
                        ' so the part carries the location itself.
                        If oPart.Instructions("Astragal Location") Is Nothing Then oPart.Instructions.Add(oAssembly.Instructions("Astragal Location"))
                        ' Copies Panel Installation Order and Panel Installation Sort into this
                        ' assembly from assemblies in the window whose "Astragal Location" value
                        ' is equal. It walks every top-level BOM and each assembly directly inside
                        ' it.
                        If oAssembly.Instructions("Panel Installation Order") Is Nothing Or oAssembly.Instructions("Panel Installation Sort") Is Nothing Then
                            For Each oBom As MultilevelBom In oWindow.MultiLevelBOM
                                For Each oBomMatch As MultilevelBom In oBom
                                    If Not oBomMatch.Instructions("Astragal Location") Is Nothing Then
                                        If oBomMatch.Instructions("Astragal Location").Value = oAssembly.Instructions("Astragal Location").Value Then
                                            If oAssembly.Instructions("Panel Installation Order") Is Nothing Then
                                                If Not oBomMatch.Instructions("Panel Installation Order") Is Nothing Then
                                                    oAssembly.Instructions.Add(oBomMatch.Instructions("Panel Installation Order"))
                                                End If
                                            End If
                                            ' Exit For leaves only the inner loop. The outer loop
                                            ' then moves to the next top-level BOM, where a
                                            ' missing Installation Order can still be filled.
                                            If Not oAssembly.Instructions("Panel Installation Sort") Is Nothing Then Exit For
                                            If Not oBomMatch.Instructions("Panel Installation Sort") Is Nothing Then
                                                oAssembly.Instructions.Add(oBomMatch.Instructions("Panel Installation Sort"))
                                            End If
                                            ' Stops at the first matching assembly within this
                                            ' top-level BOM, even if it had no Sort to copy; a
                                            ' later top-level BOM may still supply it.
                                            Exit For
                                        End If
                                    End If
                                Next
                            Next
                        End If

                    End If
                End If
            End If


            '-- Set the Lock Stile boring, mortise and strike prep marks
            '   April 7, 2023 - Modified to use AWindow
            If Not oAssembly.Instructions("Lock Stile Location") Is Nothing AndAlso
                                oPart.Description.Contains(oAssembly.Instructions("Lock Stile Location").Value) Then

                ' Runs only when the part description contains the assembly's Lock Stile Location
                ' value. The three answers come from the "Hardware-Accessories" group, and each
                ' empty answer adds no instruction.
                Dim sBoring As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Boring", True, "")
                Dim sMortise As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Mortise", True, "")
                Dim sStrikePrep As String = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Strike Prep",
                                                                       True, "")

                If sBoring.Length > 0 Then AddNewPartInstruction(oPart, "Boring", sBoring)
                If sMortise.Length > 0 Then AddNewPartInstruction(oPart, "Mortise", sMortise)
                If sStrikePrep.Length > 0 Then AddNewPartInstruction(oPart, "Strike Prep", sStrikePrep)

            End If

            ' Built once per assembly: after it is stored, later parts of the same assembly skip
            ' this block. If the panel style answer is empty, nothing is stored and the next part
            ' queries again.
            If oAssembly.Instructions("Panel Style Description") Is Nothing Then
                'May 2, 2024 - current value from database

                Dim sPanelStyle As String = GetQuestionCurrentBackEndValue(oWindow, "Unit",
                                                                           "Panel Style",
                                                                       True, "")

                Dim sPaneStyleDescription As String = ""
                If sPanelStyle.Length > 0 Then
                    ' Example: style "Shaker", rail width "3 1/2" and location "24" give "Shaker -
                    ' 3 1/2 Cross Rail at 24". With only the location present, the result is
                    ' "Shaker at 24".
                    If sPanelStyle.Contains("Cross Rail at") = False Then
                        sPaneStyleDescription = sPanelStyle
                        If Not oAssembly.Instructions("Intermediate Rail 1 Overall Width (Fractional Inches)") Is Nothing Then
                            sPaneStyleDescription += " - " & oAssembly.Instructions("Intermediate Rail 1 Overall Width (Fractional Inches)").Value & " Cross Rail"
                        End If
                        If Not oAssembly.Instructions("Cross Rail Location (Fractional Inches)") Is Nothing Then
                            sPaneStyleDescription += " at " & oAssembly.Instructions("Cross Rail Location (Fractional Inches)").Value
                        End If
                    Else
                        ' A style that already contains "Cross Rail at" is used unchanged, so the
                        ' rail text is not appended twice.
                        sPaneStyleDescription = sPanelStyle
                    End If
                    AddNewAssemblyInstruction(oAssembly, "Panel Style Description", sPaneStyleDescription)
                End If
            End If
        End If
    End Sub


End Class
