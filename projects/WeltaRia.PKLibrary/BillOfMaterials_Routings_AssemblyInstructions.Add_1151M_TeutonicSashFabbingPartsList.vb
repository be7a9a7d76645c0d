' Attaches manufacturing instructions to the assemblies and parts of a window's multilevel bill of
' materials. Each routine reads configuration answers through CSSharedFunctions question lookups,
' along with instructions already on the assembly or part. It then adds named
' MultilevelBomInstruction entries to those instruction collections, so its results depend on what
' earlier steps have already added. Two routines test for an existing instruction (Hinging
' Location and Cart Name) before acting. The 1045M routine ends by calling
' AddWelderProfileInstruction on the same assembly.
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.VSAEnumerations
Imports ZALDETIA.PKLibrary.VBasicLibrary

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "Private Subroutines"

#Region "Teutonic"

    ''' <summary>
    ''' Adds the 1151M fabbing instruction to the rail or stile on the side opposite the lock stile
    ''' or active sash. If no Hinging Location exists yet, it records one on the assembly. When the
    ''' user is on the dev server, it may also add an 1151M Image instruction chosen from the
    ''' product, sill, sash style, performance and panel count.
    ''' </summary>
    Private Sub Add_1151M_TeutonicSashFabbingPartsList(ByVal oWindow As AWindow, _
                                                       ByVal oAssembly As MultilevelBom, _
                                                       ByVal oPart As MultilevelBomPart)
        'get special instructions from customer
        Dim sProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)
        ' Contains matches substrings and is case-sensitive, so any product name holding one of
        ' these words gets nothing, not even an image instruction.
        If sProductName.Contains("Transom") Or sProductName.Contains("Studio") Or sProductName.Contains("Picture") Then Return
        Dim bUseInstruction As Boolean
        Dim DoorHeadHeight As Single
        ' The Performance answer is used only when choosing a Tilt-Slide Door image.
        Dim sDoorSash As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, _
                                                                                  "Performance", _
                                                                                  "Performance", _
                                                                                  True)
        ' The lock stile location comes from the assembly, and the orientation comes from the part
        ' itself; the later tests compare the part's description against both.
        Dim sPartOrient As String = GetInstructionValues(oAssembly.Instructions("Lock Stile Location"))
        Dim sAssyOrient As String = GetInstructionValues(oPart.Instructions("Part Orientation"))
        Dim sDoorHingeSide As String = ""
        Dim sSash As String = GetInstructionValues(oAssembly.Instructions("Sash Hinging"))
        Dim sWindowtype As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, _
                                                                                "Unit", _
                                                                                "Hinging", _
                                                                                False)
        ' DoorHeadHeight stays 0 when there is no parent windowset or no panel-count question, and
        ' 0 matches no Tilt-Slide Door case, so no image is picked for that product.
        DoorHeadHeight = 0.0
        ' A fixed sash leaves before both the fabbing instruction and the image logic.
        If sSash = "Fixed" Then
            Return
        End If
        If Not oWindow.ParentWindowset Is Nothing Then
            If Not oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") Is Nothing Then
                ' DoorHeadHeight holds the "Number of Panels Wide" float answer, and it selects
                ' case 2, 3 or 4 further down.
                DoorHeadHeight = oWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
            End If
        End If
        bUseInstruction = False
        ' For example, a horizontal part described "Top Rail" on an assembly whose lock stile is
        ' the Top Rail is flagged and gets "Bottom Hinge", the opposite end; the bottom case
        ' mirrors this.
        If sAssyOrient = "Horizontal" Then
            If oPart.Description.Contains("Top") And sPartOrient = "Top Rail" Then
                bUseInstruction = True
                sDoorHingeSide = "Bottom Hinge"
            End If
            If oPart.Description.Contains("Bottom") And sPartOrient = "Bottom Rail" Then
                bUseInstruction = True
                sDoorHingeSide = "Top Hinge"
            End If
        ElseIf sAssyOrient = "Vertical" Then
            ' For vertical parts other than Tilt-Slide Door, the stile matching the lock stile is
            ' flagged with the opposite hinge side. A secondary sash flags the stile on the side
            ' opposite its name without setting a hinge side, so sDoorHingeSide may still be
            ' empty.
            If sProductName <> "Tilt-Slide Door" Then
                If oPart.Description.Contains("Left") And sPartOrient = "Left Stile" Then
                    bUseInstruction = True
                    sDoorHingeSide = "Right Hinge"
                End If
                If oPart.Description.Contains("Right") And sPartOrient = "Right Stile" Then
                    bUseInstruction = True
                    sDoorHingeSide = "Left Hinge"
                End If
                If oPart.Description.Contains("Right") And sSash = "Secondary Left" Then
                    bUseInstruction = True
                End If
                If oPart.Description.Contains("Left") And sSash = "Secondary Right" Then
                    bUseInstruction = True
                End If
            Else
                ' Tilt-Slide Door flags only for these four Hinging codes, and it flags the stile
                ' opposite the active sash, e.g. a Left part when the sash is Active Right. No
                ' hinge side is set on this path.
                If sWindowtype = "FAAFR" Or sWindowtype = "FAAFL" Or sWindowtype = "AF" Or sWindowtype = "FA" Then
                    If oPart.Description.Contains("Left") And sSash = "Active Right" Then
                        bUseInstruction = True
                    ElseIf oPart.Description.Contains("Right") And sSash = "Active Left" Then
                        bUseInstruction = True
                    End If
                End If
            End If
        End If
        If bUseInstruction = True Then
            ' The instruction's value is copied from the part's Profile instruction.
            Dim oSpecialInstruction As New MultilevelBomInstruction("1151M - Teutonic Sash Fabbing Parts List", _
                            GetInstructionValues(oPart.Instructions("Profile")))
            oPart.Instructions.Add(oSpecialInstruction)
            ' Only the first flagged part of an assembly sets Hinging Location; later parts see it
            ' present and leave it unchanged.
            If oAssembly.Instructions("Hinging Location") Is Nothing Then
                AddNewAssemblyInstruction(oAssembly, "Hinging Location", sDoorHingeSide)
            End If
        End If
        ' Images are chosen only for dev-server users; on other servers only the fabbing
        ' instruction above can be added.
        Dim bOnDev As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(oWindow)
        If bOnDev = True Then
            Dim sSillType As String
            Dim sImageText As String = ""
            Dim sSashStyle As String
            ' The sill answer comes from the window's ParentWrapping, not the window itself.
            sSillType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, _
                                                                                  "Casing-Jambs-Trim", _
                                                                                  "Door Sill", _
                                                                                  True)
            sSashStyle = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, _
                                                                                  "Unit", "Sash Style", True)
            ' An image needs both a description containing "Sash" and a part flagged above.
            ' Otherwise sImageText stays "" and nothing is added.
            If oPart.Description.Contains("Sash") And bUseInstruction = True Then

                ' Product names are matched exactly here, unlike the substring test at the top.
                Select Case sProductName
                    Case "Entrance Door"
                        ' The ADA test runs first, so a sill answer containing both "ADA" and
                        ' "Aluminum" gets the ADA image. An empty sill answer takes the same image
                        ' as an aluminum sill.
                        If (sSash = "Primary Right" Or sSash = "Right") Then
                            If sSillType.Contains("ADA") = True Then
                                sImageText = "T118 EntDoor HL ADA Sill 541150R.jpg"
                            ElseIf sSillType.Contains("Aluminum") Or sSillType = "Frame all 4 Sides" Or sSillType = "" Then
                                sImageText = "T118 EntDoor HL ISV Alum Sill 541150R.jpg"
                            End If
                        ElseIf (sSash = "Primary Left" Or sSash = "Left") Then
                            If sSillType.Contains("ADA") = True Then
                                sImageText = "T118 EntDoor HR ADA Sill 541150L.jpg"
                            ElseIf sSillType.Contains("Aluminum") Or sSillType = "Frame all 4 Sides" Or sSillType = "" Then
                                sImageText = "T118 EntDoor HR ISV Alum Sill 541150L.jpg"
                            End If
                        End If
                    Case "Swinging Door"
                        ' The left-side and right-side checks are separate If blocks, but each
                        ' sSash value fits only one of them, so at most one image is assigned.
                        If (sSash = "Primary Left" Or sSash = "Left") Then
                            If sSillType.Contains("ADA") = True Then

                            ElseIf sSillType.Contains("Aluminum") Or sSillType = "Frame all 4 Sides" Or sSillType = "" Then

                                sImageText = "T118 Outswing HR ISV Left Stop 541150L.jpg"
                            End If

                        ElseIf (sSash = "Secondary Left") Then
                            If sSillType.Contains("ADA") = True Then

                            ElseIf sSillType.Contains("Aluminum") Or sSillType = "Frame all 4 Sides" Or sSillType = "" Then

                                sImageText = "T118 Outswing HL ISV Right Stop 541150 LessActive.jpg"
                            End If
                        End If
                        If (sSash = "Primary Right" Or sSash = "Right") Then
                            If sSillType.Contains("ADA") = True Then

                            ElseIf sSillType.Contains("Aluminum") Or sSillType = "Frame all 4 Sides" Or sSillType = "" Then

                                sImageText = "T118 Outswing HL ISV Right Stop 541150R.jpg"
                            End If
                        ElseIf (sSash = "Secondary Right") Then
                            If sSillType.Contains("ADA") = True Then

                            ElseIf sSillType.Contains("Aluminum") Or sSillType = "Frame all 4 Sides" Or sSillType = "" Then

                                sImageText = "T118 Outswing HR ISV Left Stop 541150 LessActive.jpg"
                            End If
                        End If
                    Case "Tilt-Turn"
                        ' Sash style is matched exactly. Any style other than these two leaves no
                        ' image.
                        If sSashStyle = "60mm Z Sash" Then
                            sImageText = "Z60 L and R 554051.jpg"
                        ElseIf sSashStyle = "94mm Z Sash" Then
                            sImageText = "T94 L and R 541170.jpg"
                        End If
                    Case "Hoppers"
                        If sSashStyle = "60mm Z Sash" Then
                            sImageText = "Z60 L and R 554051.jpg"
                        End If
                    Case "Tilt-Slide Door"
                        ' Select Case compares the Single numerically, so 2.0 matches Case 2,
                        ' while a value such as 2.5 matches no case.
                        Select Case DoorHeadHeight
                            Case 2
                                ' Every 74mm branch gives the same image, but only for Standard or
                                ' Commercial performance with a sash value containing Right or
                                ' Left.
                                If sSashStyle.Contains("74mm") Then
                                    If sDoorSash.Contains("Standard") Then
                                        If sSash.Contains("Right") Then
                                            sImageText = "Z74 L and R 554081.jpg"
                                        ElseIf sSash.Contains("Left") Then

                                            sImageText = "Z74 L and R 554081.jpg"

                                        End If
                                    ElseIf sDoorSash.Contains("Commercial") Then
                                        If sSash.Contains("Right") Then
                                            sImageText = "Z74 L and R 554081.jpg"
                                        ElseIf sSash.Contains("Left") Then
                                            sImageText = "Z74 L and R 554081.jpg"
                                        End If
                                    End If
                                ElseIf sSashStyle.Contains("98mm") Then
                                    ' With a 98mm sash, a right-side sash needs Impact or High
                                    ' Velocity performance, while a left-side sash also accepts
                                    ' Commercial.
                                    If sSash.Contains("Right") Then
                                        If sDoorSash.Contains("Impact") Or sDoorSash.Contains("High Velocity") Then
                                            sImageText = "Z98 L and R 541130.jpg"
                                        End If
                                    ElseIf sSash.Contains("Left") Then
                                        If sDoorSash.Contains("Commercial") Or sDoorSash.Contains("Impact") Or sDoorSash.Contains("High Velocity") Then
                                            sImageText = "Z98 L and R 541130.jpg"
                                        End If
                                    End If
                                End If
                            Case 3
                                ' Three and four panels ignore sash style and need only Standard
                                ' performance with a Right or Left sash.
                                If sDoorSash.Contains("Standard") Then
                                    If sSash.Contains("Right") Or sSash.Contains("Left") Then
                                        sImageText = "Z74 L and R 554081.jpg"
                                    End If
                                End If
                            Case 4
                                If sDoorSash.Contains("Standard") And (sSash.Contains("Right") Or sSash.Contains("Left")) Then
                                    sImageText = "Z74 L and R 554081.jpg"
                                End If
                        End Select


                End Select
            End If

            ' An empty sImageText means no rule matched, so no image instruction is created.
            If sImageText <> "" Then
                oPart.Instructions.Add(New MultilevelBomInstruction("1151M Image", sImageText))
            End If

        End If


    End Sub

    ''' <summary>
    ''' Adds the 1123M sub-assembly schedule to the given assembly. It then puts Applied Accessories
    ''' and Applied Jambs instructions on every top-level "Unit" entry of the window's bill of
    ''' materials. Component Part Kit units are skipped entirely.
    ''' </summary>
    Private Sub Add_1123M_SubAssemblyScheduleInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim sUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        If sUnitType = "Component Part Kit" Then Return

        Dim oSpecialInstruction As MultilevelBomInstruction = New MultilevelBomInstruction("1123M - Sub Assembly Schedule", "Teutonic Series Assembly")
        oAssembly.Instructions.Add(oSpecialInstruction)

        Dim sTrimType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
        Dim sApplyTrim As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories", True)
        Dim sApplyJamb As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied", True)
        Dim iProduct As String = CSSharedFunctions.CustomString("ReturnProductTreeName", Nothing, oWindow)

        ' The doubled quotes make the literal text "J" Channel with its quote marks, so only that
        ' exact trim answer is excluded.
        If sApplyTrim = "Yes" And Not sTrimType = """J"" Channel" Then
            Dim oInstruction As New MultilevelBomInstruction("Applied Accessories", "")
            oInstruction.Value = sTrimType

            ' One instruction object is created before the loop, so every entry named "Unit"
            ' receives that same object.
            For Each oMLBom As MultilevelBom In oWindow.MultiLevelBOM
                If oMLBom.Name = "Unit" Then oMLBom.Instructions.Add(oInstruction)

            Next
        End If

        If sApplyJamb = "Yes" Then
            Dim oInstruction As New MultilevelBomInstruction("Applied Jambs", "")
            oInstruction.Value = "Extension Jambs"

            For Each oMLBom As MultilevelBom In oWindow.MultiLevelBOM
                If oMLBom.Name = "Unit" Then oMLBom.Instructions.Add(oInstruction)

            Next
        End If

    End Sub

    ''' <summary>
    ''' Adds the Pull Glazing Tape note for loose-panel frames or sash-only units. It then places
    ''' the 1128M assembly schedule on frame, sash and T mull members under a Unit, or on a Mull
    ''' Components assembly and its children.
    ''' </summary>
    Private Sub Add_1128M_AssemblySchedule(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)
        Dim sUnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True)
        Dim sFrame = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Assembly", True)
        ' This note runs before the Glass Only and Screen Only early return, so those unit types
        ' can still get it.
        If sFrame = "Frame Setup - Panel(s) Loose" Or sUnitType = "Sash Only" Then
            Dim oSpecialInstruction As New MultilevelBomInstruction("Pull Glazing Tape", "Do Not Pull Glazing Tape in Stationary Panel")
            If sFrame = "Frame Setup - Panel(s) Loose" Then
                oAssembly.Instructions.Add(oSpecialInstruction)
            ElseIf sUnitType = "Sash Only" Then
                ' The note goes on the parent assembly, not the sash. Add runs once for each child
                ' sash whose Panel Operation is Fixed, so two fixed sashes add it twice.
                For Each oMLBom As MultilevelBom In oAssembly
                    If oMLBom.Name.Contains("Sash") Then
                        If Not oMLBom.Instructions("Panel Operation") Is Nothing Then
                            If oMLBom.Instructions("Panel Operation").Value = "Fixed" Then
                                oAssembly.Instructions.Add(oSpecialInstruction)
                            End If
                        End If
                    End If
                Next
            End If
        End If
        'dont add to glass only units
        If sUnitType = "Glass Only" Or sUnitType = "Screen Only" Then Return
        'dont add to stand alone glass sashes 
        If CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(oWindow) Then Return


        ' This single instance is shared by every frame and sash child it is added to. Each T
        ' mull, by contrast, gets its own new instance.
        Dim oInstruction As New MultilevelBomInstruction("1128M - Assembly Schedule", "Teutonic Assembly")

        If oAssembly.Name = "Unit" Then
            For Each oMLBom As MultilevelBom In oAssembly

                If oMLBom.Name.Contains("Frame") Or oMLBom.Name.Contains("Sash") Then
                    oMLBom.Instructions.Add(oInstruction)
                End If

                ' Each child is searched two levels deeper for Mull Post sub-assemblies whose
                ' members contain "T Mull", whether or not the child itself matched Frame or Sash.
                For Each oSubAssembly As MultilevelBom In oMLBom
                    If oSubAssembly.Name.Contains("Mull Post") Then
                        For Each oSub As MultilevelBom In oSubAssembly
                            Dim oInst As New MultilevelBomInstruction("1128M - Assembly Schedule", "Teutonic Assembly")
                            If oSub.Name.Contains("T Mull") Then
                                oSub.Instructions.Add(oInst)
                            End If

                        Next
                    End If
                Next
            Next
        ElseIf oAssembly.Name = "Mull Components" Then
            ' For Mull Components, both the assembly and each direct child receive the same
            ' instruction object.
            oAssembly.Instructions.Add(oInstruction)
            For Each oMLBom As MultilevelBom In oAssembly
                oMLBom.Instructions.Add(oInstruction)
            Next
        End If


    End Sub

    ''' <summary>
    ''' Builds a saw parts list value from the product sequence code plus suffixes for assembly and
    ''' member type. It adds that value and a saw loading order to the part.
    ''' </summary>
    Private Sub Add_1127M_SpecialsSawPartsListInstruction(ByVal oWindow As AWindow, _
                                                          ByVal oAssembly As MultilevelBom, _
                                                          ByVal oPart As MultilevelBomPart)
        Dim sProductLine As String = CSSharedFunctions.CustomString("ReturnProductSequenceCodeFrame", _
                                                        oWindow.ParentCommon, _
                                                        oWindow)
        Dim sBaseProductLine As String = ""

        'add whatever code we use for our product line
        sBaseProductLine = sBaseProductLine & sProductLine
        ' With a code of "T": a Head part becomes "T-Frame-Head/Sill", and a Left jamb becomes
        ' "T-Frame-Jambs". With a Thermally Broken Aluminum Sill, the Head becomes "T-Frame-Head"
        ' and the Sill part's value is cleared to "".
        If oAssembly.Name = "Frame" Then

            Dim sTrimType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Door Sill", True)
            sBaseProductLine = sBaseProductLine & "-Frame"
            ' Head and Sill are tested before Left and Right, so a description such as "Left Head"
            ' is treated as a head.
            If oPart.Description.Contains("Head") Or oPart.Description.Contains("Sill") Then
                If Not sTrimType = "Thermally Broken Aluminum Sill" Then
                    sBaseProductLine = sBaseProductLine & "-Head" & "/Sill"
                Else
                    sBaseProductLine = sBaseProductLine & "-Head"
                End If
            ElseIf oPart.Description.Contains("Left") Or oPart.Description.Contains("Right") Then
                sBaseProductLine = sBaseProductLine & "-Jambs"
            End If
            If oPart.Description.Contains("Sill") And sTrimType = "Thermally Broken Aluminum Sill" Then
                sBaseProductLine = ""
            End If
        ElseIf oAssembly.Name.Contains("Sash") Or oAssembly.Name.Contains("Panel") Then
            ' For example, "T" on a Panel assembly rail part gives "T-Sash-Rails". A part
            ' containing neither Rail nor Stile keeps "T-Sash".
            sBaseProductLine = sBaseProductLine & "-Sash"
            If oPart.Description.Contains("Rail") Then
                sBaseProductLine = sBaseProductLine & "-Rails"
            ElseIf oPart.Description.Contains("Stile") Then
                sBaseProductLine = sBaseProductLine & "-Stiles"
            End If
        End If

        Dim oSpecialInstruction As New MultilevelBomInstruction("1122M - Saw Parts List", _
                                    sBaseProductLine)
        ' The instruction is added even when its value is empty, for instance for the thermally
        ' broken sill.
        oPart.Instructions.Add(oSpecialInstruction)

        ' The order defaults to "1" and stays 1 for Sash and Panel assemblies. Frame is checked
        ' last, so a name containing both Sash and Frame ends up as "2".
        Dim oSpecialInstruction2 As New MultilevelBomInstruction("Saw Loading Order", "1")
        If oAssembly.Name.Contains("Sash") Then
            oSpecialInstruction2.Value = "1"
        End If
        If oAssembly.Name.Contains("Frame") Then
            oSpecialInstruction2.Value = "2"
        End If
        oPart.Instructions.Add(oSpecialInstruction2)
    End Sub

    ''' <summary>
    ''' Decides whether hung and slider sash parts get the 1045M saw parts list. The value comes
    ''' from the assembly's Cart Name, and the welder profile step runs afterward in every case.
    ''' </summary>
    Private Sub Add_1045M_HungSashSawPartsListInstruction(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart)
        Dim sProductName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, oWindow)

        Dim sUnitOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Reverse Operation", True)
        'verify there is a sash split  if so check its value
        Dim AddInstruction As Boolean
        Dim sSplit As String
        AddInstruction = True
        ' The Windquest exclusion is an If/ElseIf pair, so for those products the sash split is
        ' never examined.
        If oWindow.SeriesName.ToString() = "Windquest Series" And (sProductName = "Double Hung" Or sProductName = "Single Hung" Or sProductName = "Single Slider") Then
            AddInstruction = False
        ElseIf Not oWindow.Dimensions("Sash Split") Is Nothing Then
            If Not oWindow.Dimensions("Sash Split").CurrentAnswer Is Nothing Then
                sSplit = oWindow.Dimensions("Sash Split").CurrentAnswer.ToString()

                ' For example, "Even" or a split containing "1/3 - 1/3" keeps the instruction,
                ' while "2/3 - 1/3" on a Double Hung drops it. Single Hung, Single Slider and
                ' Picture Sliders keep it for any split.
                If sSplit <> "Even" And Not sSplit.Contains("1/3 - 1/3") And sProductName <> "Single Hung" And sProductName <> "Single Slider" And sProductName <> "Picture Sliders" Then
                    AddInstruction = False
                End If
            End If

        End If

        'Find the MBOM entry for the SPL parts list
        Dim oSpecialInstruction2 As New MultilevelBomInstruction("1045M - Hung Sash Saw Parts List", "")
        ' The saw parts list takes its value from the assembly's Cart Name. It is only added when
        ' AddInstruction is set and that name exists and is not empty.
        If Not oAssembly.Instructions("Cart Name") Is Nothing Then
            oSpecialInstruction2.Value = oAssembly.Instructions("Cart Name").Value
        End If
        If AddInstruction And Not oSpecialInstruction2.Value = "" Then
            oPart.Instructions.Add(oSpecialInstruction2)
        End If
        ' This call runs whether or not the saw parts list was added.
        AddWelderProfileInstruction(oWindow, oAssembly)

    End Sub


#End Region

#End Region


End Class
