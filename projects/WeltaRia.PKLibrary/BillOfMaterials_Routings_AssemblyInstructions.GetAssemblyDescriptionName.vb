' Turns bill-of-materials assembly names into short display descriptions, and adds hinging, panel
' installation order and glass installation order instructions to folding door unit assemblies.
' GetAssemblyDescriptionName maps the assembly name through fixed cases, using window type checks,
' the product name, question answers and "Glass Location" instructions to pick sash, glass and
' screen labels. When the sub mull group has mulls, it also prefixes the unit designation. Each
' folding door routine walks the unit assembly's children whose names contain "Panel", reads the
' number after "Panel ", and attaches new MultilevelBomInstruction objects to them. The glass
' routine also adds those same instructions to the matching Glass child.
Option Strict Off
Option Explicit On

Imports WeltaRia

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Returns the assembly name unchanged unless a case below renames it, so an unlisted name such
    ''' as "Hardware" comes back as is. Bow and bay checks read Common.Windows(0), not oWindow, so
    ''' Common must hold at least one window.
    ''' </summary>
    Private Function GetAssemblyDescriptionName(ByVal Common As VSACommon, ByVal oWindow As AWindow, ByVal oAssembly As TormeVex.MultilevelBom, ByVal oSMG As MullHelpers.SubMullGroup) As String

        Dim sDescript As String = oAssembly.Name
        Dim sAssembly As String = oAssembly.Name
        Dim bIsStand As Boolean = CC_IsCasementBow(Common.Windows(0))
        Dim bIsBay As Boolean = CC_IsCasementBay(Common.Windows(0))
        Dim bIsDoubleHungBay As Boolean = CC_IsDoubleHungBay(Common.Windows(0))
        ' Product name chooses which sash naming rule applies further down.
        Dim sProductName As String = CustomString("ReturnWindowProductName", Nothing, oWindow)

        Dim sRoot As String = sAssembly
        ' Any name containing "Extension Jamb" is routed to the "Extension Jambs" case, which
        ' keeps the full original name.
        If sAssembly.Contains("Extension Jamb") Then sRoot = "Extension Jambs"
        Select Case sRoot
            Case "Parent Window Assembly Instructions"
                sDescript = "Common Instructions"
            Case "Exterior Casing/Accessories"
                sDescript = "Acc:Exterior"
            Case "Interior Casing/Accessories"
                sDescript = "Acc:Interior"
            Case "Extension Jambs"
                sDescript = sAssembly
            Case "Bow/Bay Accessories"
                ' Bay checks win over the bow check; if neither is true, the description stays
                ' "Bow/Bay Accessories".
                If bIsBay Or bIsDoubleHungBay Then
                    sDescript = "Bay Components"
                ElseIf bIsStand Then
                    sDescript = "Bow Components"
                End If
            Case "Mull Components"
                sDescript = "Mull Components"
            ' Only names in this list reach the inner Select and the mull designation prefix at
            ' the end of this case.
            Case "Unit", "Frame", "Sash", "Sash - Top", "Sash - Bottom", "Screen", "Glass", "Jambliner", _
                 "Sash - Left", "Sash - Right", "Sash - Center", "Sash - Center/Left", "Sash - Center/Right", _
                 "Sash 1", "Sash 2", "Sash 3", "Sash 4", _
                 "Screen - Flanker Left", "Screen - Flanker Right", "Screen - w/Astragal", _
                 "Exterior Grille Bars", "Interior Grille Bars"
                Select Case sAssembly
                    Case "Unit", "Frame", "Sash", "Screen", "Jambliner", "Exterior Grille Bars", "Interior Grille Bars"
                        sDescript = sAssembly
                    ' Sash names get product-specific labels; if no branch renames them, they keep
                    ' the assembly name.
                    Case "Sash - Bottom", "Sash - Top", "Sash - Center/Left", "Sash - Left", "Sash - Right", "Sash - Center", "Sash - Center/Right", "Sash 1", "Sash 2", "Sash 3", "Sash 4"
                        'Enhanced the instructions for Forgent in case of awning fixed units(previously only fixed units were considered)
                        If CSSharedFunctions.CC_IsForgent(oWindow) = True And sProductName = "Sliding Window" Then
                            Dim sCurrentValue As String
                            ' For Forgent sliding windows, only "Sash - Left" and "Sash - Right"
                            ' are renamed, and a hinging value of "AF" swaps which side is Lock
                            ' and which is Keeper. Other sash names in this branch are left as is.
                            sCurrentValue = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Hinging")
                            If sCurrentValue = "AF" Then
                                If CStr(sRoot) = "Sash - Left" Then sDescript = "Sash:Lock"
                                If CStr(sRoot) = "Sash - Right" Then sDescript = "Sash:Keeper"

                            Else

                                If CStr(sRoot) = "Sash - Left" Then sDescript = "Sash:Keeper"
                                If CStr(sRoot) = "Sash - Right" Then sDescript = "Sash:Lock"
                            End If


                        ElseIf sProductName = "Triple Sliders" Or sProductName = "Picture Sliders" Then
                            If sProductName = "Triple Sliders" Or sProductName = "Picture Sliders" Or sProductName = "Double Slider" Then
                                If sAssembly.Contains(" - ") Then
                                    ' Turns "Sash - Left" into "Sash:Left"; numbered names like
                                    ' "Sash 1" have no " - " and stay unchanged.
                                    sDescript = Replace(CStr(sAssembly), " - ", ":")
                                End If
                            End If
                        Else
                            Dim sLoc As String = ""
                            ' A missing "Glass Location" instruction leaves sLoc empty, so the
                            ' name is kept. A value such as "Top Sash" gives "Sash:Top".
                            Dim oGI As TormeVex.MultilevelBomInstruction = oAssembly.Instructions("Glass Location")
                            If Not oGI Is Nothing Then sLoc = oGI.Value
                            If sLoc.Contains(" Sash") Then
                                sDescript = "Sash:" & sLoc.Replace(" Sash", "")
                            End If
                        End If
                    Case "Glass"
                        Dim sLoc As String = ""
                        Dim oGI As TormeVex.MultilevelBomInstruction = oAssembly.Instructions("Glass Location")
                        ' Same rule as for sashes, but prefixed "Glass:", e.g. "Bottom Sash" gives
                        ' "Glass:Bottom"; a location without " Sash" keeps "Glass".
                        If Not oGI Is Nothing Then
                            sLoc = oGI.Value
                            If sLoc.Contains(" Sash") Then sDescript = "Glass:" & sLoc.Replace(" Sash", "")
                        End If
                    Case "Screen - Flanker Left", "Screen - Flanker Right", "Screen - w/Astragal"
                        ' Re-checks the exact name to pick the flanker or astragal screen label.
                        Select Case sAssembly
                            Case "Screen - Flanker Left"
                                sDescript = "Screen:Left Flank"
                            Case "Screen - Flanker Right"
                                sDescript = "Screen:Right Flank"
                            Case "Screen - w/Astragal"
                                sDescript = "Screen:w/Astragal"
                        End Select
                End Select
                'Group MUll componentent
                If oSMG.Mulls.Count > 0 Then
                    ' Runs only when the sub mull group holds mulls, so oSMG must not be Nothing
                    ' for these names. Designation "A" with "Frame" gives "A Frame". An empty
                    ' designation leaves the description alone.
                    Dim sDesignation As String = CustomString("ReturnUnitDesignation", Nothing, oWindow)
                    If sDesignation <> "" Then sDescript = sDesignation & " " & sDescript
                End If
        End Select



        Return sDescript
    End Function

    ''' <summary>
    ''' Builds a "Unit Hinging" value with one letter per child whose name contains "Panel", in the
    ''' collection's order. Panels numbered up to the left-panel count get "L" and the rest get "R".
    ''' With 2 left panels and Panel 1 to Panel 4, the result is "LLRR".
    ''' </summary>
    Private Sub AddUnitHingingInstruction_FoldingDoors(ByVal oWindow As AWindow, ByVal oUnitAssembly As TormeVex.MultilevelBom)
        Dim oHingingInstruction As TormeVex.MultilevelBomInstruction
        Dim sngNumOfLeftPanels As Single
        Dim sngNumOfRightPanels As Single

        Dim sngNumOfPanels As Single = 0
        ' Each count falls back to 0 when its instruction is missing or not numeric.
        If Not oUnitAssembly.Instructions("Number of Panels Wide") Is Nothing AndAlso IsNumeric(oUnitAssembly.Instructions("Number of Panels Wide").Value) Then
            sngNumOfPanels = CSng(oUnitAssembly.Instructions("Number of Panels Wide").Value)
        End If
        sngNumOfLeftPanels = 0
        If Not oUnitAssembly.Instructions("Number Of Left Panels") Is Nothing AndAlso IsNumeric(oUnitAssembly.Instructions("Number Of Left Panels").Value) Then
            sngNumOfLeftPanels = CSng(oUnitAssembly.Instructions("Number Of Left Panels").Value)
        End If
        sngNumOfRightPanels = 0
        If Not oUnitAssembly.Instructions("Number Of Right Panels") Is Nothing AndAlso IsNumeric(oUnitAssembly.Instructions("Number Of Right Panels").Value) Then
            sngNumOfRightPanels = CSng(oUnitAssembly.Instructions("Number Of Right Panels").Value)
        End If

        Dim sHinging As String = ""
        Dim oAssembly As TormeVex.MultilevelBom
        Dim iPanelNum As Integer
        For Each oAssembly In oUnitAssembly
            If oAssembly.Name.Contains("Panel") Then
                iPanelNum = 0
                ' A panel name without a number after "Panel " gets 0, which is at or below any
                ' non-negative left count, so it hinges "L".
                If oAssembly.Name.Contains("Panel ") AndAlso IsNumeric(oAssembly.Name.Replace("Panel ", "")) Then
                    iPanelNum = CInt(oAssembly.Name.Replace("Panel ", ""))
                End If
                If iPanelNum <= sngNumOfLeftPanels Then
                    sHinging = sHinging & "L"
                Else
                    sHinging = sHinging & "R"
                End If
            End If
        Next oAssembly

        ' The hinging string is added as a new instruction on the unit assembly itself, not on the
        ' panels.
        oHingingInstruction = New TormeVex.MultilevelBomInstruction("Unit Hinging", sHinging)
        oUnitAssembly.Instructions.Add(oHingingInstruction)
    End Sub

    ''' <summary>
    ''' Gives each panel a display string "Install #n of N" and a separate sort instruction holding
    ''' just n. Panel totals come from the parent windowset layout and the left and right counts
    ''' come from question answers. All of these are re-read for every panel but give the same
    ''' result each time.
    ''' </summary>
    Private Sub AddPanelInstallationOrderInstructions_FoldingDoors(ByVal oWindow As AWindow, ByVal oUnitAssembly As TormeVex.MultilevelBom)
        'Handles code for adding panel installation order instructions
        'This covers all panels in the mull group

        If CC_IsVistaLuxeAL(oWindow) Then Exit Sub
        Dim oAssembly As TormeVex.MultilevelBom
        For Each oAssembly In oUnitAssembly
            If oAssembly.Name.Contains("Panel") Then
                Dim oPanelInstallOrderInstruction As New TormeVex.MultilevelBomInstruction("Panel Installation Order", "")
                Dim oPanelInstallOrderSortInstruction As New TormeVex.MultilevelBomInstruction("Panel Installation Sort", "")
                Dim sPanelName As String
                Dim iPanelNum As Integer

                sPanelName = oAssembly.Name
                iPanelNum = 0
                sPanelName = Replace(sPanelName, "Panel ", "")
                If IsNumeric(sPanelName) Then iPanelNum = CInt(sPanelName)

                Dim iNumOfPanels As Integer = 0
                ' Without a parent windowset or that layout question, the total stays 0 and the
                ' display reads "of 0".
                If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                    iNumOfPanels = CInt(oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
                End If

                Dim sIsFloat As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Floating Panels")
                Dim sNumOfLeftPanels As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Left Panels")
                Dim sNumOfRightPanels As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Right Panels")
                Dim iNumOfLeftPanels As Integer = 0
                Dim iNumOfRightPanels As Integer = 0
                If IsNumeric(sNumOfLeftPanels) Then iNumOfLeftPanels = CInt(sNumOfLeftPanels)
                If IsNumeric(sNumOfRightPanels) Then iNumOfRightPanels = CInt(sNumOfRightPanels)
                Dim sInstOrderVal As String = "Install #"
                Dim iInstOrderNum As Integer = 0
                ' Floating panels and left panels install in their own number order. Right panels
                ' count back from the far end and come after the left ones. With 5 panels and 2
                ' left, Panel 3 gives 5-3+1+2 = 5 and Panel 5 gives 3.
                If sIsFloat = "Yes" Or iPanelNum <= iNumOfLeftPanels Then
                    sInstOrderVal = sInstOrderVal & iPanelNum
                    iInstOrderNum = iPanelNum
                Else
                    sInstOrderVal = sInstOrderVal & (iNumOfPanels - iPanelNum + 1 + iNumOfLeftPanels)
                    iInstOrderNum = iNumOfPanels - iPanelNum + 1 + iNumOfLeftPanels
                End If
                sInstOrderVal = sInstOrderVal & " of " & iNumOfPanels
                oPanelInstallOrderInstruction.Value = sInstOrderVal
                oAssembly.Instructions.Add(oPanelInstallOrderInstruction)
                ' The sort value is the bare number as text, matching the number in the display
                ' string.
                oPanelInstallOrderSortInstruction.Value = CStr(iInstOrderNum)
                oAssembly.Instructions.Add(oPanelInstallOrderSortInstruction)
            End If
        Next oAssembly

    End Sub

    ''' <summary>
    ''' Gives each panel a "Glass Installation Order" display string and sort number, then copies
    ''' both instructions onto the first Glass child whose "Glass Location" equals that panel's
    ''' name.
    ''' </summary>
    Private Sub AddGlassInstallationOrderInstructions_FoldingDoors(ByVal oWindow As AWindow, ByVal oUnitAssembly As TormeVex.MultilevelBom)
        'This covers all panels in the mull group

        Dim iGlassPanelCounter As Integer = 0
        Dim oUnitComponent As TormeVex.MultilevelBom
        For Each oAssembly As TormeVex.MultilevelBom In oUnitAssembly
            If oAssembly.Name.Contains("Panel") Then
                Dim oGlassInstallOrderInstruction As New TormeVex.MultilevelBomInstruction("Glass Installation Order", "")
                Dim oGlassInstallOrderSortInstruction As New TormeVex.MultilevelBomInstruction("Glass Installation Sort", "")

                Dim sPanelName As String
                Dim iPanelNum As Integer

                sPanelName = oAssembly.Name
                iPanelNum = 0
                sPanelName = Replace(sPanelName, "Panel ", "")
                If IsNumeric(sPanelName) Then iPanelNum = CInt(sPanelName)

                Dim iNumOfPanels As Integer = 0
                If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                    iNumOfPanels = CInt(oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue)
                End If

                Dim sIsFloat As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Floating Panels")
                Dim sNumOfLeftPanels As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Left Panels")
                Dim sNumOfRightPanels As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Number of Right Panels")

                Dim iNumOfLeftPanels As Integer = 0
                Dim iNumberOfRightPanels As Integer = 0
                If IsNumeric(sNumOfLeftPanels) Then iNumOfLeftPanels = CInt(sNumOfLeftPanels)
                If IsNumeric(sNumOfRightPanels) Then iNumberOfRightPanels = CInt(sNumOfRightPanels)

                Dim sGlassOrderVal As String = "Install #"
                Dim iGlassOrderNum As Integer = 0
                ' Right-only layouts glaze in panel number order. This test comes first, so it
                ' wins even when floating is "Yes".
                If iNumberOfRightPanels > 0 And iNumOfLeftPanels = 0 Then
                    'Right Panels glazed:
                    sGlassOrderVal = sGlassOrderVal & iPanelNum
                    iGlassOrderNum = iPanelNum
                ElseIf iNumOfLeftPanels > 0 And iNumberOfRightPanels = 0 Or sIsFloat = "Yes" Then
                    'Left Panels glazed
                    sGlassOrderVal = sGlassOrderVal & (iNumOfPanels - (iPanelNum - 1))
                    iGlassOrderNum = iNumOfPanels - (iPanelNum - 1)
                ElseIf iNumOfLeftPanels > 0 And iNumberOfRightPanels > 0 Then
                    'Left and Right Panels glazed
                    If iPanelNum <= iNumOfLeftPanels Then
                        sGlassOrderVal = sGlassOrderVal & (iNumOfLeftPanels - (iPanelNum - 1))
                        iGlassOrderNum = iNumOfLeftPanels - (iPanelNum - 1)
                    ElseIf iPanelNum > (iNumOfPanels - iNumberOfRightPanels) Then
                        sGlassOrderVal = sGlassOrderVal & iPanelNum
                        iGlassOrderNum = iPanelNum
                    End If
                End If

                ' A panel matched by no branch keeps "Install # of N" with sort value 0.
                sGlassOrderVal = sGlassOrderVal & " of " & iNumOfPanels
                oGlassInstallOrderInstruction.Value = sGlassOrderVal
                oAssembly.Instructions.Add(oGlassInstallOrderInstruction)
                oGlassInstallOrderSortInstruction.Value = CStr(iGlassOrderNum)
                oAssembly.Instructions.Add(oGlassInstallOrderSortInstruction)
                iGlassPanelCounter = iGlassPanelCounter + 1
                'Add Glass Instructions also for glass piece
                For Each oUnitComponent In oUnitAssembly
                    If oUnitComponent.Name = "Glass" Then
                        If Not oUnitComponent.Instructions("Glass Location") Is Nothing Then
                            If oUnitComponent.Instructions("Glass Location").Value = oAssembly.Name Then
                                oUnitComponent.Instructions.Add(oGlassInstallOrderInstruction)
                                oUnitComponent.Instructions.Add(oGlassInstallOrderSortInstruction)
                                Exit For
                            End If
                        End If
                    End If
                Next oUnitComponent
            End If
        Next oAssembly
    End Sub

End Class
