' Writes production routing onto the MultilevelBom trees of a configured wood window or door
' order: department route codes, Releasing View and other assembly instructions, labor and
' overhead parts, and capacity data. One method does this in two passes. The first goes over the
' levels of each window's BOM with their children and grandchildren; the second goes over the
' top-level wrapping assemblies in Common.MultiLevelBOM. The passes share three things: the
' sub-mull group of the first window, the warehoused direct-set flag, and the grille string. The
' grille string holds a Releasing View collected in the first pass and given to any wrapping still
' without one.
Imports TormeVex

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "Bradedor Specific Code"

    ''' <summary>
    ''' Two passes. The first walks every window and every level of its multi-level BOM. It routes
    ''' each level's frame assembly by the unit's production line and adds labor, overhead and
    ''' capacity items. It then routes each child by name (Frame, sash or panel, jambliner,
    ''' accessory pack, storm combination, screen, glass) and each glass, PDL bar or grille
    ''' grandchild. The second pass routes each top-level wrapping assembly in Common.MultiLevelBOM
    ''' by its wrapping line. Common.Windows must hold at least one window, since window 0 is read
    ''' unconditionally at 21 and for all wrapping answers. Route codes are only ever added, except
    ''' at 870.
    ''' </summary>
    Public Sub AssignWorkCenterRoutingCodesToAssemblies_WoodProducts(ByVal Common As VSACommon)


        'add to each assembly where it is being made routing, department code, and assembly instructions

        Dim smg As MullHelpers.SubMullGroup
        ' Carries a Releasing View text across windows and levels. The first pass copies the
        ' frame's view into it when the first wrapping assembly's production line equals the unit
        ' line. Several screen and grille branches overwrite it, so the last write over all
        ' windows wins. It is read when a Component Part Kit level puts a view on
        ' Common.MultiLevelBOM(0). It is read again at the very end, where any wrapping assembly
        ' still lacking a Releasing View receives it. If nothing sets it, both places write the
        ' empty starting value.
        Dim grille As String = ""

        ' Computed from window 0 and shared by every window and both passes. Its Mulls count
        ' decides where a Capacity Labor Points of 1 goes: onto each non-VistaLuxe frame when
        ' there are no mulls, or onto the Mull Components wrapping in the second pass when there
        ' are some. CheckIfGeometricWrapping and CheckIfRadiusWrapping read it in the second pass.
        ' Its WIDs list is scanned there for non-complementary VistaLuxe windows when radius sills
        ' are routed.
        smg = MullHelpers.GetSMGFromWindow(Common.Windows(0))
        ' Set True once any window's product name is Direct Set Corner Units and never cleared
        ' afterwards. A single such window therefore makes the second pass route every casing,
        ' jamb, sill, mull or packaging wrapping, even one that was judged not to ship loose.
        Dim isDirectSetUnitWarehoused As Boolean = False

        ' Windows are walked in list order, and the answers below are fetched again from window i
        ' for every level j. All levels of one window therefore see the same answers. LaborPoints
        ' restarts at 0 and the sash production line is reset from the unit line at the start of
        ' each level.
        For i As Integer = 0 To Common.Windows.Count - 1
            ' For every j, frameAssembly is element j, so the frame routing, labor, overhead,
            ' capacity and expensed-part steps below run once on each level's own assembly,
            ' whose children are walked at 491.
            For j As Integer = 0 To Common.Windows(i).MultiLevelBOM.Count - 1
                Dim frameAssembly As MultilevelBom
                Dim frameAssemblyRouting As ArrayList
                ' frameAssembly is level j of window i's BOM. Its Routing list is kept in
                ' frameAssemblyRouting, and three groups of routes go through that list: the frame
                ' master routes, the display route, and the later sash and screen branches that
                ' reroute the whole level.
                frameAssembly = Common.Windows(i).MultiLevelBOM(j)
                frameAssemblyRouting = frameAssembly.Routing
                ' Series is compared with VistaLuxe Collection in the radius frame and radius door
                ' sill branches and in the transom sash test. A VistaLuxe unit keeps its normal
                ' sash production line instead of the attribute-table transom line.
                Dim Series = Common.Windows(i).SeriesName.ToString

                ' Paired with Series in the sill branches. A VistaLuxe Collection unit that is not
                ' a complementary product gets the VistaLuxe door sill route and view. Any other
                ' radius door sill gets swing door sill routing instead.
                Dim isComplementaryProducts As String = CC_IsComplementaryProducts(Common.Windows(i))

                ' The product tree name decides many branches. Some tests need the exact text
                ' French Casement, Double Hung, Single Hung, Sash Kits or Screen; others only need
                ' it to contain Studio or Transom. Changing a tree's name therefore changes which
                ' branch runs for every unit of that tree.
                Dim returnProductTreeName As String = CustomString("ReturnProductTreeName", Nothing, Common.Windows(i))
                ' isRadiusHead and isGeometric decide two things. They choose whether a Tilt-Turn
                ' frame without a run BOM goes to Specialties or to the Radius and Direct Set
                ' master. They also choose whether a double hung or radius screen that is not a
                ' half screen takes the Bradedor Screen route.
                Dim isRadiusHead As Boolean = CC_IsRadiusHead(Common.Windows(i))
                Dim isGeometric As Boolean = CC_IsGeometric(Common.Windows(i))
                ' A radius-in-square-out unit looks up separate production lines for its sashes
                ' and its glass instead of reusing the unit line. For its double hung top sash and
                ' its glass under each sash, the lookup keys are Sash, Top Sash and Bottom Sash.
                Dim isRadiusSquareOut As Boolean = CC_IsRadiusInSquareOut(Common.Windows(i))

                ' The grille application is matched exactly against Performance Divided Lites,
                ' Wood Removable and True Divided Lites in the grandchild loop. The match decides
                ' how PDL bars and wood grille bars are routed. Any other value leaves those
                ' grandchildren with no grille route at all.
                Dim grilleAppBackEndValue As String = GetGrilleAppBackEndValue(Common.Windows(i).Grilleapp)
                Dim isFieldService As Boolean

                Dim LaborPoints As Single = 0

                Dim MPA As New MultilevelBomInstruction("Minutes Per Assembly", "")
                Dim MPU As New MultilevelBomInstruction("MPU Units", 1)

                Dim PlantCodeUnit_Wood_Production_Line As String
                Dim isOneWide As Boolean
                Dim isThreeWide As Boolean

                Dim HINGING As String

                Dim ComponentPartType As String

                Dim unitSubType As String
                Dim unitType As String
                Dim sideliteOperation As String
                Dim returnWindowProductName As String

                Dim isUserOnDevServer As Boolean
                Dim isUserOnTestserver As Boolean

                Dim COMPPARTS As Boolean

                Dim displayUnit As String
                Dim SERIAL As String

                Dim PlantCodeSash_Wood_Production_Line As String

                Dim isSashKit As Boolean

                Dim jambLinerBackEndValue As String
                Dim shipSashLooseBackEndValue As String

                Dim isFieldServse As Boolean
                Dim isInswingCasement As Boolean
                Dim isInswingFrenchCasement As Boolean

                Dim isTiltTurn As Boolean
                Dim isLiftAndSlide As Boolean
                Dim isOwClassic As Boolean

                Dim replacementItem As String

                ' The unit production line is the main switch of each level. It selects the frame
                ' master route, the Frame child route, the screen route and several capacity
                ' branches. Its text is matched exactly against case labels such as Double Hung
                ' Assembly or Casement Push Out Assembly. A name matching no label falls to Case
                ' Else in the frame and screen steps and gets no route in the Frame child step.
                PlantCodeUnit_Wood_Production_Line = GetProductionLine_Units_Wood(Common.Windows(i), "Unit")
                returnWindowProductName = CustomString("ReturnWindowProductName", Nothing, Common.Windows(i))
                ' Component Part Type, Unit Type and Sub Unit Type come from the Unit group and
                ' are adjusted below. unitType can be replaced by a replacement item or forced to
                ' Glass Only. An empty component part type falls back to the replacement question.
                ComponentPartType = GetQuestionCurrentBackEndValue(Common.Windows(i), "Unit", "Component Part Type")
                unitType = GetQuestionCurrentBackEndValue(Common.Windows(i), "Unit", "Unit Type")
                unitSubType = GetQuestionCurrentBackEndValue(Common.Windows(i), "Unit", "Sub Unit Type")
                ' Only its Venting substring is tested, in the exterior door screen branch. A
                ' venting sidelite with a swinging screen gets the Bradedor Screen route and the
                ' casement swing screen view; otherwise a wood swinging screen goes to the swing
                ' door assembly.
                sideliteOperation = GetQuestionCurrentBackEndValue(Common.Windows(i), "Unit", "Sidelite Operation")
                isOneWide = CC_IsOneWide(Common.Windows(i))
                isThreeWide = CC_IsThreeWide(Common.Windows(i))
                HINGING = GetQuestionCurrentBackEndValue(Common.Windows(i), "Unit", "Hinging")

                ' The integration ID becomes SERIAL, or empty when the client info or its ID is
                ' missing. A SERIAL of exactly TEST suppresses capacity data unless the user is on
                ' the dev server. For example, TEST on the test server adds none and TEST on the
                ' dev server adds it. Any other ID, empty included, adds it wherever a branch
                ' computes capacity.
                If Not Common.Windows(i).clientInfo Is Nothing AndAlso Not Common.Windows(i).clientInfo.IntegrationID Is Nothing Then
                    SERIAL = Common.Windows(i).clientInfo.IntegrationID
                Else
                    SERIAL = ""
                End If

                ' The dev flag opens the capacity gate for TEST serials. Either server flag
                ' enables the extra double hung master route that a mull-before-paint frame gives
                ' its sashes in the double hung sash step.
                isUserOnDevServer = CC_IsUserOnDevServer(Common.Windows(i))
                isUserOnTestserver = CC_IsUserOnTestServer(Common.Windows(i))

                COMPPARTS = CC_IsComponentPartsPDLKit(Common.Windows(i))

                ' Read from window 0's parent wrapping, not from window i, so every window and
                ' level takes the same display routing decision here.
                displayUnit = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Display Unit")

                ' A sash kit takes the double hung loose-sash route in the radius and double hung
                ' sash steps, and in the matching glass and PDL steps, just as a Sash Only unit
                ' does.
                isSashKit = CC_IsSashKit(Common.Windows(i))

                ' Only the double hung frame branch reads this value. A Sash Only unit of sub type
                ' All whose jambliner answer is neither empty nor No Jambliner goes to the full
                ' double hung master instead of the loose-sash master.
                jambLinerBackEndValue = GetQuestionCurrentBackEndValue(Common.Windows(i), "Hardware-Accessories", "Jambliner")

                ' isFieldService blocks the jambliner case in the double hung frame branch. In the
                ' stand-alone screen branch it lets a wood swinging screen take the casement swing
                ' screen view even when the component product is neither casement nor awning.
                isFieldService = CC_IsFieldService(Common.Windows(i))
                ' When CC_RunBOM is False, an inswing casement or inswing French casement sends
                ' the frame and its glass to the Specialties master instead of the normal casement
                ' routes.
                isInswingCasement = CC_IsInswingCasement(Common.Windows(i))
                isInswingFrenchCasement = CC_IsInswingFrenchCasement(Common.Windows(i))

                isTiltTurn = CC_IsTiltTurn(Common.Windows(i))
                isLiftAndSlide = CC_IsLiftandSlide(Common.Windows(i))
                ' isOwClassic together with CC_RunBOM False sends a double hung frame and its
                ' glass to the Specialties master in place of the double hung routes.
                isOwClassic = CC_IsOWClassic(Common.Windows(i))


                shipSashLooseBackEndValue = GetQuestionCurrentBackEndValue(Common.Windows(i), "Unit", "Ship Sash Loose")

                ' Compared with VistaLuxe AL for glass-only units. A match gives the frame the
                ' VistaLuxe AL master and its view.
                Dim glassDPRating = GetQuestionCurrentBackEndValue(Common.Windows(i), "Component Parts", "Minimum DP Rating For Glass")

                ' The model text is also searched for Push Out in every casement chain. A casement
                ' whose model contains Push Out therefore takes the push-out routes even when its
                ' production line is plain Casement Assembly.
                Dim ProductCode As String

                ' The model is read from window i, so ProductCode, every Push Out test and
                ' isFieldServse follow each window's own model. isFieldServse
                ' is True only on an exact model match and is separate from isFieldService at 112,
                ' which comes from CC_IsFieldService. The two drive different branches and are not
                ' interchangeable.
                ProductCode = GetQuestionCurrentBackEndValue(Common.Windows(i), "Unit", "Model", False)

                isFieldServse = False

                If ProductCode = "Complementary Forgent - Wood" Then
                    isFieldServse = True
                End If

                ' In each casement chain this flag is tested after any Sash Only check and before
                ' the French Casement and Push Out tests.
                Dim isCasementUltraSingleBox As Boolean = CC_IsCasementUltraSingleBox(Common.Windows(i))

                ' A replacement item of Glass Only, Screen Only, Sash Only or Grille Only replaces
                ' the unit type for the rest of the level. For example, replacement Screen Only
                ' turns a Double Hung unit type into Screen Only, so the frame routing gate below
                ' skips it. An empty item, Complete Unit or any other value leaves the Unit Type
                ' answer in place.
                replacementItem = GetQuestionCurrentBackEndValue(Common.Windows(i), "Unit", "Replacement Item")

                If replacementItem.Length > 0 And Not replacementItem = "Complete Unit" Then
                    Select Case replacementItem
                        Case "Glass Only", "Screen Only", "Sash Only", "Grille Only"
                            unitType = replacementItem
                        Case Else
                            'do nothing
                    End Select
                End If


                'if this code is running on a standalone Glass Comp then change unit type to 'Glass Only'
                If CC_IsStandAloneComponentPartsGlass(Common.Windows(i)) Then
                    unitType = "Glass Only"
                End If

                ' The sash line starts as the unit line. Only radius-in-square-out units look up a
                ' separate Sash line here; the sash step below may still change it for transoms,
                ' top sashes and CGImyQ units.
                PlantCodeSash_Wood_Production_Line = PlantCodeUnit_Wood_Production_Line
                If isRadiusSquareOut Then
                    PlantCodeSash_Wood_Production_Line = GetProductionLine_Units_Wood(Common.Windows(i), "Sash")
                End If

                ' Tested on every level of every window, so the flag is already decided before the
                ' second pass reads it.
                If returnWindowProductName = "Direct Set Corner Units" Then isDirectSetUnitWarehoused = True

                ' When Component Part Type is empty, the Replacement Component Part Type answer is
                ' used. The PDL Kit and Glazing Bead tests further down then still see a value.
                If ComponentPartType = "" Then
                    ComponentPartType = GetQuestionCurrentBackEndValue(Common.Windows(i), "Unit", "Replacement Component Part Type")
                End If

                ' A Radius Blind Stop/Casing answer of Yes changes three routes. With Heritage
                ' Series, the radius frame takes the double hung master. A radius Frame child
                ' takes the double hung and radius sub-assembly codes instead of the radius
                ' assembly code. With Ultra Series, a double hung Frame child also gets the radius
                ' sub-assembly code.
                Dim radiusBlindStop As String = GetQuestionCurrentBackEndValue(Common.Windows(i), "Unit", "Radius Blind Stop/Casing")
                ' Frame routing and frame capacity information are skipped for glass-only,
                ' screen-only and grille-only units and for PDL kits. A PDL kit still gets its
                ' Releasing View in the next branch; the other three get nothing at this point.
                If Not unitType = "Glass Only" And Not unitType = "Screen Only" And Not ComponentPartType = "PDL Kit" And Not unitType = "Grille Only" Then
                    Select Case PlantCodeUnit_Wood_Production_Line

                        Case "Folding Door Assembly"
                            ' Each plain case adds the line's master route and a Releasing View to
                            ' the frame, then passes that view to
                            ' AddAssembyInstructionToAllSubassemblies for the level's children.
                            ' The lookup of Releasing View by name relies on the view having just
                            ' been added.
                            BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Folding Door Master Assembly", 85, 0, 0)
                            Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2027W - Bradedor Folding Door")
                            AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))

                        Case "Sliding Patio Door Assembly"
                            ' Complementary Forgent models differ from other sliding patio doors
                            ' only in the Releasing View. Both take master route 86.
                            If isFieldServse = True Then
                                BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Sliding Patio Master", 86, 0, 0)
                                Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2142W - Bradedor Sliding Patio Door Forgent Complementary")
                                AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                            Else
                                BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Sliding Patio Master", 86, 0, 0)
                                Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2034W - Bradedor Sliding Patio Door")
                                AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                            End If

                        Case "MultiSlide Door Assembly"
                            'do script stuff
                            If CC_RunBOM(Common.Windows(i)) = False Then
                                BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor MultiSlide Door Master Assembly", 99, 0, 0)
                                Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2045W - Bradedor Multi Slide Door")
                                AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))

                            Else
                                If unitType = "Sill Only" Or replacementItem = "Sill Only" Then
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2091W - Bundling")
                                    AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))

                                Else
                                    BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor MultiSlide Door Master Assembly", 99, 0, 0)
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2045W - Bradedor Multi Slide Door")
                                    AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                                End If
                            End If
                        Case "Exterior Door Assembly"
                            ' Astragal Only is found as a substring of the unit type.
                            ' isFieldServse swaps each view for its complementary variant, while
                            ' the master route 92 stays the same in both branches.
                            If isFieldServse = True Then
                                BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Swing Door Master", 92, 0, 0)
                                If unitType.Contains("Astragal Only") Then
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2143W - Bradedor Swing Door Astragals Forgent Complementary")
                                Else
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2145W - Bradedor Swing Door Forgent Complementary")
                                End If

                                AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                            Else
                                BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Swing Door Master", 92, 0, 0)
                                If unitType.Contains("Astragal Only") Then
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2061W - Bradedor Swing Door Astragals")
                                Else
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2059W - Bradedor Swing Door")
                                End If
                                AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                            End If

                        Case "Fort Collins Window and Door Assembly"
                            ' Fort Collins units take their own master and view with no further
                            ' conditions, and their Frame children are routed under the same Fort
                            ' Collins department.
                            BOM_AddRouteCodes(frameAssemblyRouting, "Fort Collins Master", 132, 0, 0)
                            Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2201F - Fort Collins")
                            AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))

                        Case "Swing Door Transom Assembly"
                            ' The transom master is added before the view is chosen, so
                            ' complementary and standard transoms both get route 113 and differ
                            ' only in the view.
                            BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Door Transom Master", 113, 0, 0)
                            If isFieldServse = True Then
                                Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2147W - Bradedor Swing Door Forgent Complementary")
                                AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                            Else
                                Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2060W - Swing Door Transoms")
                                AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                            End If


                        Case "VistaLuxe Door Assembly"
                            ' VistaLuxe door frames always take master 96 and the door view. A
                            ' panel-only CGImyQ unit also gets the door assembly route 178 on the
                            ' frame itself.
                            BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor VistaLuxe Door Master", 96, 0, 0)
                            Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2094W - VistaLuxe Doors")
                            AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))

                            If CC_IsCGImyQPanelOnly(Common.Windows(i)) = True Then
                                BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor VistaLuxe Door Assembly", 178, 0, 0)
                            End If

                        Case "VistaLuxe Window Assembly"
                            BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor VistaLuxe Window Master", 97, 0, 0)
                            Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2052W - VistaLuxe Windows")
                            AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))


                        Case "Bradedor VistaLuxe Oversized"
                            ' The oversized line is routed exactly like a VistaLuxe window frame,
                            ' with the same master and view, and shares the VistaLuxe window case
                            ' in the later steps.
                            BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor VistaLuxe Window Master", 97, 0, 0)
                            Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2052W - VistaLuxe Windows")
                            AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))

                        Case "Radius and Direct Set Assembly"
                            ' The tests run in order. A bottom loose sash goes to the double hung
                            ' loose-sash master. A blind-stop Heritage Series unit goes to the
                            ' double hung master. Anything that is not Sash Only goes to the
                            ' radius master. A Sash Only unit with another sub type gets no frame
                            ' route here and may receive one from the sash step.
                            If unitType = "Sash Only" And unitSubType = "Bottom" Then
                                BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Double Hung Loose Sash Master", 203, 0, 0)
                                Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2120W - Double Hung Loose Sash")
                                AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                            ElseIf radiusBlindStop = "Yes" And Common.Windows(i).SeriesName = "Heritage Series" Then
                                BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Double Hung Master", 126, 0, 0)
                                Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2077W - Bradedor Double Hung")
                                AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                            ElseIf Not unitType = "Sash Only" Then
                                BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Radius and Direct Set Master", 90, 0, 0)
                                Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2066W - Radius and Direct Sets")
                                AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                            End If


                        Case "Radius Door Assembly"
                            ' Radius doors take master 168 and the radius door view here. Their
                            ' sills and astragals are routed in the Frame child step.
                            BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Radius Door Master", 168, 0, 0)
                            Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2103W - Bradedor Radius Doors")
                            AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))

                        Case "Casement Assembly", "Casement Push Out Assembly"
                            ' CC_RunBOM False together with an inswing or inswing French casement
                            ' sends the frame to Specialties. Every other casement goes through
                            ' the ordered chain below.
                            If CC_RunBOM(Common.Windows(i)) = False And (isInswingCasement = True Or isInswingFrenchCasement = True) Then
                                BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Specialties Master", 1000156, 0, 0)
                                Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2182W - Specialties")
                            Else
                                ' Order matters. A French casement ordered as Sash Only takes the
                                ' loose-sash route, and an ultra single box whose model contains
                                ' Push Out still takes the ultra route. French Casement and Push
                                ' Out masters differ, but both use the 2176W view.
                                If unitType = "Sash Only" Then
                                    BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Casement Loose Sash Master", 212, 0, 0)
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2163W - Bradedor Casement Loose Sash")
                                ElseIf isCasementUltraSingleBox Then
                                    BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Casement Ultra Single Box Master", 214, 0, 0)
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2164W - Bradedor Casement Ultra Single Box")
                                ElseIf returnProductTreeName = "French Casement" Then
                                    BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor French Casement Master", 227, 0, 0)
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2176W - Push Out and French Casements")

                                ElseIf ProductCode.Contains("Push Out") Then
                                    BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Push Out Casement Master", 225, 0, 0)
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2176W - Push Out and French Casements")
                                Else
                                    BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Casement Master", 124, 0, 0)
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2079W - Bradedor Casements")
                                End If
                            End If

                            ' This comes after the If so that both the Specialties branch and the
                            ' normal branches pass their view down. Every branch above adds a
                            ' Releasing View, so the lookup finds one.
                            AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                        Case "Double Hung Assembly"
                            ' With no run BOM, an OW Classic double hung goes to Specialties.
                            ' Every other double hung frame takes one of the double hung masters
                            ' below.
                            If CC_RunBOM(Common.Windows(i)) = False And isOwClassic = True Then
                                BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Specialties Master", 1000156, 0, 0)
                                Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2182W - Specialties")
                            Else
                                ' Example: unit type Sash Only, sub type All, jambliner White, not
                                ' field service. This first test passes and the frame gets master
                                ' 126 with view 2077W. With jambliner No Jambliner the second test
                                ' applies, and unless the tree name contains Studio the frame gets
                                ' loose-sash master 203.
                                If unitType = "Sash Only" And unitSubType = "All" And jambLinerBackEndValue <> "No Jambliner" And jambLinerBackEndValue <> "" And isFieldService = False Then
                                    BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Double Hung Master", 126, 0, 0)
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2077W - Bradedor Double Hung")
                                ElseIf unitType = "Sash Only" And Not returnProductTreeName.Contains("Studio") Then
                                    BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Double Hung Loose Sash Master", 203, 0, 0)
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2120W - Double Hung Loose Sash")

                                ElseIf unitType = "Combination Only" Then

                                    ' Combination-only double hungs share master 126 but take the
                                    ' combos view. Their Storm Window Combination children are
                                    ' routed in their own branch below.
                                    BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Double Hung Master", 126, 0, 0)
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2127W - Bradedor Double Hung Combos")

                                Else
                                    BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Double Hung Master", 126, 0, 0)
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2077W - Bradedor Double Hung")
                                End If
                            End If
                            AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))

                        Case "Sliding Window Assembly"
                            ' A sliding window whose product tree is Screen gets no frame route or
                            ' view here. Its screen child is routed in the screen step.
                            If Not returnProductTreeName = "Screen" Then
                                BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Sliding Window Master", 204, 0, 0)
                                Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2131W - Bradedor Sliding Window")
                                AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                            End If

                        Case "Tilt-Turn Assembly"
                            ' Only units without a run BOM are routed here: plain tilt-turns go to
                            ' Specialties, and radius or geometric ones go to the radius master.
                            ' With a run BOM the frame gets nothing. In neither case is the view
                            ' passed to the children.
                            If CC_RunBOM(Common.Windows(i)) = False And isRadiusHead = False And isGeometric = False Then
                                BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Specialties Master", 1000156, 0, 0)
                                Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2182W - Specialties")
                            ElseIf CC_RunBOM(Common.Windows(i)) = False And (isRadiusHead = True Or isGeometric = True) Then
                                BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Radius and Direct Set Master", 90, 0, 0)
                                Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2066W - Radius and Direct Sets")
                            End If

                        Case "KKRON Prep"
                            ' KKRON Prep frames take route 122. The Frame child, sash children and
                            ' glass of the same level are routed to the same department further
                            ' down.
                            BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor KKRON Prep", 122, 0, 0)
                            Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "??? - Bradedor KKRON Prep")
                            AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))

                        Case "VistaLuxe AL Assembly"
                            ' VistaLuxe AL frames take master 1000176 and the AL view. Their
                            ' screen children are routed to the same master in the screen step.
                            BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor VistaLuxe AL Master", 1000176, 0, 0)
                            Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2197 - VistaLuxe AL Releasing View")
                            AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))

                        Case Else

                            ' Lines with no case of their own go here. Without a run BOM they go
                            ' to Specialties, without passing the view to children.
                            If CC_RunBOM(Common.Windows(i)) = False Then
                                BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Specialties Master", 1000156, 0, 0)
                                Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2182W - Specialties")
                            Else
                                ' A custom unit goes to the general master 66. Otherwise only the
                                ' Bradedor PDL line is routed, also to master 66 but with a PDL
                                ' view. Any other unmatched line leaves the frame with no route
                                ' and no view.
                                If CC_IsCustomUnit(Common.Windows(i)) = True Then
                                    BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Master Assembly", 66, 0, 0)
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "????W - Bradedor Master")
                                    AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                                Else
                                    If PlantCodeUnit_Wood_Production_Line = "Bradedor PDL" Then
                                        BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Master Assembly", 66, 0, 0)
                                        If isFieldServse = True Then
                                            Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2141W - Bradedor Loose PDL Forgent Complementary")
                                        Else
                                            Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2037W - Bradedor Loose PDL")
                                        End If

                                        AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                                    End If
                                End If
                            End If


                    End Select

                    ' Capacity Information for the lead-time estimate is computed on the frame
                    ' after its master route has been chosen. Its value object comes from
                    ' AddLaborAssemblyInstructionsCapacityInfo for this level.
                    If SERIAL <> "TEST" Or isUserOnDevServer = True Then
                        'add instruction for the Leadtime estimation on ProductionBoard
                        Dim objValue = Me.AddLaborAssemblyInstructionsCapacityInfo(Common, frameAssembly)
                        Dim prIns As New MultilevelBomInstruction("Capacity Information", objValue)
                        frameAssembly.Instructions.Add(prIns)
                    End If

                ElseIf ComponentPartType = "PDL Kit" Then
                    ' A PDL kit gets only a Releasing View, complementary or standard, passed to
                    ' its children. No master route is added for it.
                    If isFieldServse = True Then
                        Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2141W - Bradedor Loose PDL Forgent Complementary")
                    Else
                        Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2037W - Bradedor Loose PDL")
                    End If

                    AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))

                ElseIf unitType = "Grille Only" Then
                    'do nothing
                End If


                Dim ItemRouteDisplays As String
                ' A Route to Displays answer of Yes in the Internal Use group forces display
                ' routing even when the display unit answer is empty or No.
                ItemRouteDisplays = GetQuestionCurrentBackEndValue(Common.Windows(i), "Internal Use", "Route to Displays")

                ' And binds tighter than Or. The display route applies when the display answer is
                ' something other than No, empty or Display Unit Only, or when Route to Displays
                ' is Yes. Add_1232K_DisplayShippingLabel then runs once for every level that
                ' qualifies, across all windows.
                If displayUnit <> "No" And displayUnit <> "" And displayUnit <> "Display Unit Only" Or ItemRouteDisplays = "Yes" Then
                    BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Displays", 146, 0, 0)

                    Me.Add_1232K_DisplayShippingLabel(Common)

                End If

                ' Glass-only door glass supplied by Bradedor is routed as a swing door: the frame
                ' gets master 92 and the swing door view, passed to its children.
                If unitType = "Glass Only" And CC_CreateDoorGlass_BradedorSupply(Common.Windows(i)) = True Then
                    BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Swing Door Master", 92, 0, 0)
                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2059W - Bradedor Swing Door")
                    AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                End If

                'Creates a Stock Skylight Routing Card if we are configuring a Glass Only Component Part and that glass is VistaLuxe AL.
                If unitType = "Glass Only" And glassDPRating = "VistaLuxe AL" Then
                    BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor VistaLuxe AL Master", 1000176, 0, 0)
                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2197 - VistaLuxe AL Releasing View")
                    AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                End If

                Dim FrameAssemblyInstruction As MultilevelBomInstruction
                Dim LaborPartFrameAssembly As MultilevelBomPart
                Dim OverheadPartFrameAssembly As MultilevelBomPart


                'show total hours for assembly on frame head of JaWs
                LaborPoints = AddLaborAssemblyInstructionsBradedor(Common, frameAssembly)

                ' The same labor figure becomes the Labor instruction and the quantity of both the
                ' labor part and the overhead part. For example, 2.5 points gives Labor 2.5,
                ' Bradedor Labor 2.5 and Bradedor Overhead 2.5. This runs for every level that
                ' reaches it, including the glass-only and screen-only levels skipped by the
                ' routing gate.
                FrameAssemblyInstruction = New MultilevelBomInstruction("Labor", LaborPoints)
                frameAssembly.Instructions.Add(FrameAssemblyInstruction)
                LaborPartFrameAssembly = New MultilevelBomPart("Bradedor Labor", LaborPoints)
                frameAssembly.Parts.Add(LaborPartFrameAssembly)
                OverheadPartFrameAssembly = New MultilevelBomPart("Bradedor Overhead", LaborPoints)
                frameAssembly.Parts.Add(OverheadPartFrameAssembly)


                ' VistaLuxe window and oversized frames use the labor figure as capacity. Other
                ' frames get a fixed 1 only when the first window's sub-mull group has no mulls;
                ' mulled groups get their capacity on the Mull Components wrapping in the second
                ' pass.
                If PlantCodeUnit_Wood_Production_Line = "VistaLuxe Window Assembly" Or PlantCodeUnit_Wood_Production_Line = "Bradedor VistaLuxe Oversized" Then
                    Dim instructionObject = New MultilevelBomInstruction("Capacity Labor Points", LaborPoints)
                    frameAssembly.Instructions.Add(instructionObject)
                Else
                    If smg.Mulls.Count = 0 Then
                        Dim instructionObject = New MultilevelBomInstruction("Capacity Labor Points", 1)
                        frameAssembly.Instructions.Add(instructionObject)
                    End If
                End If

                'Adds releasing view assembly instruction from Unit to subassemblies.  At the time it happens in the top level bom to allow a routing code to 
                'be added first so without the "SubunitInfo" Assembly Instruction it would not flow into Automerge
                If Common.MultiLevelBOM.Count > 0 Then
                    Dim ProductionMPU As String
                    ' Only the first wrapping's production line is checked. When it equals this
                    ' unit's line, grille takes the frame's Releasing View, so a wrapping with no
                    ' view of its own can inherit it at the end of the second pass.
                    ProductionMPU = GetProductionLine_Wrapping_Wood(Common, Common.MultiLevelBOM(0))
                    If ProductionMPU = PlantCodeUnit_Wood_Production_Line Then

                        grille = GetInstructionValues(frameAssembly.Instructions("Releasing View"))

                    End If
                End If

                Dim ExteriorFinishFrameHead As String
                Dim ExteriorSashFinishFrameHead As String
                Dim InteriorFinishFrameHead As String
                Dim InteriorSashFinishFrameHead As String
                Dim ExteriorSashColorFrameHead As String
                Dim InteriorSashColorFrameHead As String

                ExteriorFinishFrameHead = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Frame Finish")
                ExteriorSashFinishFrameHead = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Sash Finish")
                InteriorFinishFrameHead = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Interior Frame Finish")
                InteriorSashFinishFrameHead = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Interior Sash Finish")

                ExteriorSashColorFrameHead = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Sash Color")
                InteriorSashColorFrameHead = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Interior Sash Color")

                'Add releasing call for PDL after software is in place
                'put new releasing view here for existing software issue
                If unitType = "Component Part Kit" Then
                    ' A Component Part Kit copies grille onto the first wrapping; grille is empty
                    ' unless an earlier level or window set it. Continue For then skips this
                    ' level's children and the folding-door expensed part and moves on to the next
                    ' level. Only the Radius and Direct Set line falls through, so its Glazing
                    ' Bead sash routing below can run.
                    If Common.MultiLevelBOM.Count > 0 Then
                        Me.AddNewAssemblyInstruction(Common.MultiLevelBOM(0), "Releasing View", grille)
                    End If
                    If Not PlantCodeUnit_Wood_Production_Line = "Radius and Direct Set Assembly" Then
                        Continue For
                    End If
                End If

                'For Each subassembly
                For Each SubAssembly As MultilevelBom In Common.Windows(i).MultiLevelBOM(j)

                    Dim SubAssemblyRouting As ArrayList

                    SubAssemblyRouting = SubAssembly.Routing

                    ' Each child's Value is set to 1 and its DrawingReferenceID to 0 before any
                    ' routing, whatever branch follows. Wrapping assemblies get the same reset in
                    ' the second pass.
                    SubAssembly.Value = 1
                    SubAssembly.DrawingReferenceID = 0

                    Dim subassemblyName As String
                    subassemblyName = SubAssembly.Name
                    ' These flags mark a screen child built around a part with ID
                    ' Screen-RiteScreen or Screen-Quanex. Such screens miss the fallback Bradedor
                    ' Screen routes in the sliding window, casement and default screen branches.
                    ' After the screen Select they get the Purchasing route 107 and a purchased
                    ' leadtime instead.
                    Dim containsScreenFrame As Boolean = False
                    Dim containsQuanexScreenFrame As Boolean = False

                    For Each CurrentPart As MultilevelBomPart In SubAssembly.Parts
                        If CurrentPart.ID = "Screen-RiteScreen" Then
                            containsScreenFrame = True
                        End If
                        If CurrentPart.ID = "Screen-Quanex" Then
                            containsQuanexScreenFrame = True
                        End If
                    Next


                    'routing for Frame (Head of JAW)
                    If subassemblyName = "Frame" Then


                        ' Frame children are routed by the unit line. Lines not listed here, such
                        ' as Tilt-Turn or VistaLuxe AL, leave the Frame child without a route.
                        Select Case PlantCodeUnit_Wood_Production_Line

                            ' The frame and any grandchild named exactly Sill share the folding
                            ' door assembly route 65. Other grandchildren are left unrouted here.
                            Case "Folding Door Assembly"
                                'frames
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Folding Door Assembly", 65, 0, 0)
                                For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly
                                    Dim RoutingFrames As ArrayList
                                    RoutingFrames = CurrentSubAssembly_Frame_Zoom1.Routing

                                    'Sills
                                    If CurrentSubAssembly_Frame_Zoom1.Name = "Sill" Then
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor Folding Door Assembly", 65, 0, 0)
                                    End If

                                Next

                            Case "Sliding Patio Door Assembly"
                                'frames
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Sliding Patio Assembly", 78, 0, 0)

                                ' Sliding patio frames get their own Capacity Labor Points and
                                ' Capacity Information, computed on the Frame child, under the
                                ' same TEST serial gate as the level. LaborPoints is overwritten
                                ' here, after the frame's Labor instruction has already used it.
                                If SERIAL <> "TEST" Or isUserOnDevServer = True Then
                                    'add instruction for the Leadtime estimation on ProductionBoard
                                    LaborPoints = Me.AddLaborAssemblyInstructionsBradedor(Common, SubAssembly)
                                    Dim prIns As New MultilevelBomInstruction("Capacity Labor Points", LaborPoints)
                                    SubAssembly.Instructions.Add(prIns)

                                    Dim objValue = Me.AddLaborAssemblyInstructionsCapacityInfo(Common, SubAssembly)
                                    Dim prIns2 As New MultilevelBomInstruction("Capacity Information", objValue)
                                    SubAssembly.Instructions.Add(prIns2)
                                End If

                                For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly

                                    Dim RoutingFrames As ArrayList
                                    RoutingFrames = CurrentSubAssembly_Frame_Zoom1.Routing

                                    'Sills
                                    If CurrentSubAssembly_Frame_Zoom1.Name = "Sill" Then
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor Sliding Patio Assembly", 78, 0, 0)
                                    End If

                                Next

                            Case "MultiSlide Door Assembly"
                                ' Multi-slide Frame children take route 98 only; their sills are
                                ' not routed separately here.
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor MultiSlide Door", 98, 0, 0)

                            Case "Radius and Direct Set Assembly"
                                ' With a blind stop, the Frame child takes the double hung
                                ' assembly code and the radius sub-assembly code, and its
                                ' grandchildren are not walked. Without one, the Frame child and
                                ' its sills and mull posts take the radius assembly code.
                                If radiusBlindStop = "Yes" Then
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Double Hung Assembly", 116, 0, 0)
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Radius and Direct Set Sub Assembly", 127, 0, 0)
                                Else
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Radius and Direct Set Assembly", 89, 0, 0)
                                    For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly
                                        Dim RoutingFrames As ArrayList
                                        RoutingFrames = CurrentSubAssembly_Frame_Zoom1.Routing

                                        'Sills and MullPosts
                                        If CurrentSubAssembly_Frame_Zoom1.Name = "Sill" Or CurrentSubAssembly_Frame_Zoom1.Name.StartsWith("Mull Post") Then
                                            BOM_AddRouteCodes(RoutingFrames, "Bradedor Radius and Direct Set Assembly", 89, 0, 0)
                                            If Series = "VistaLuxe Collection" And isComplementaryProducts = False Then
                                                BOM_AddRouteCodes(RoutingFrames, "Bradedor VistaLuxe Door Sills", 197, 0, 0)
                                                Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2124W - VistaLuxe Door Sills")
                                            End If

                                        End If
                                    Next
                                End If

                            Case "Radius Door Assembly"
                                'frames
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Radius Door Assembly", 169, 0, 0)
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Radius Door Sub Assembly", 187, 0, 0)
                                For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly

                                    Dim RoutingFrames As ArrayList
                                    RoutingFrames = CurrentSubAssembly_Frame_Zoom1.Routing

                                    'Sills
                                    If CurrentSubAssembly_Frame_Zoom1.Name = "Sill" Then
                                        ' Radius door sills get the radius door code plus a sill
                                        ' route. VistaLuxe non-complementary units use the
                                        ' VistaLuxe sill route and view. Others use swing door
                                        ' sills, with the full door view unless the unit is Sill
                                        ' Only, which takes the sill view.
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor Radius Door Assembly", 169, 0, 0)
                                        If Not (Series = "VistaLuxe Collection" And isComplementaryProducts = False) Then
                                            BOM_AddRouteCodes(RoutingFrames, "Bradedor Swing Door Sills", 110, 0, 0)

                                            If unitType <> "Sill Only" Then
                                                Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2103W - Bradedor Radius Doors")
                                            Else
                                                Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2062W - Bradedor Swing Door Sills")
                                            End If
                                        Else
                                            BOM_AddRouteCodes(RoutingFrames, "Bradedor VistaLuxe Door Sills", 197, 0, 0)
                                            Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2124W - VistaLuxe Door Sills")
                                        End If
                                    ElseIf CurrentSubAssembly_Frame_Zoom1.Name.Contains("Astragal") Then
                                        ' Any grandchild whose name contains Astragal gets the
                                        ' radius door code, the swing door astragal route and the
                                        ' astragal view, whatever the unit type.
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor Radius Door Assembly", 169, 0, 0)
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor Swing Door Astragals", 156, 0, 0)
                                        Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2061W - Bradedor Swing Door Astragals")

                                    End If

                                Next


                            Case "Fort Collins Window and Door Assembly"
                                'frames
                                BOM_AddRouteCodes(SubAssemblyRouting, "Fort Collins Assembly and Finaling", 133, 0, 0)
                                For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly

                                    Dim RoutingFrames As ArrayList
                                    RoutingFrames = CurrentSubAssembly_Frame_Zoom1.Routing

                                    'Sills
                                    If CurrentSubAssembly_Frame_Zoom1.Name = "Sill" Then
                                        BOM_AddRouteCodes(RoutingFrames, "Fort Collins Assembly and Finaling", 133, 0, 0)
                                    End If

                                Next


                            Case "Exterior Door Assembly"
                                'frames
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Swing Door Assembly", 91, 0, 0)

                                ' Swing door frames carry their own capacity data under the same
                                ' TEST serial gate. LaborPoints is overwritten on the Frame child
                                ' after the frame's labor items were written.
                                If SERIAL <> "TEST" Or isUserOnDevServer = True Then
                                    LaborPoints = Me.AddLaborAssemblyInstructionsBradedor(Common, SubAssembly)
                                    Dim prIns As New MultilevelBomInstruction("Capacity Labor Points", LaborPoints)
                                    SubAssembly.Instructions.Add(prIns)

                                    Dim objValue = Me.AddLaborAssemblyInstructionsCapacityInfo(Common, SubAssembly)
                                    Dim prIns2 As New MultilevelBomInstruction("Capacity Information", objValue)
                                    SubAssembly.Instructions.Add(prIns2)
                                End If

                                For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly

                                    Dim RoutingFrames As ArrayList
                                    RoutingFrames = CurrentSubAssembly_Frame_Zoom1.Routing

                                    'Sills
                                    If CurrentSubAssembly_Frame_Zoom1.Name = "Sill" Then
                                        ' Every swing door sill gets route 110. Within a whole
                                        ' door the sill takes the door's view; only a Sill Only
                                        ' unit gets a sill view, complementary or standard.
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor Swing Door Sills", 110, 0, 0)
                                        If unitType <> "Sill Only" Then
                                            Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2059W - Bradedor Swing Door")
                                        ElseIf isFieldServse = True Then
                                            Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2146W - Bradedor Swing Door Sills Forgent Complementary")
                                        Else
                                            Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2062W - Bradedor Swing Door Sills")
                                        End If

                                    ElseIf CurrentSubAssembly_Frame_Zoom1.Name.Contains("Astragal") Then
                                        ' Astragal Only is again a substring test on the unit
                                        ' type. Within a whole door the astragal takes the door
                                        ' view.
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor Swing Door Astragals", 156, 0, 0)
                                        If unitType.Contains("Astragal Only") = False Then
                                            Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2059W - Bradedor Swing Door")
                                        Else
                                            If isFieldServse = True Then
                                                Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2143W - Bradedor Swing Door Astragals Forgent Complementary")
                                            Else
                                                Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2061W - Bradedor Swing Door Astragals")
                                            End If
                                        End If
                                    End If

                                Next

                            Case "Swing Door Transom Assembly"
                                ' Transom Frame children route only their astragal grandchildren.
                                ' Here the Astragal Only test is an exact match of the unit type,
                                ' not a substring test.
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Door Transom Assembly", 112, 0, 0)


                                For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly

                                    Dim RoutingFrames As ArrayList
                                    RoutingFrames = CurrentSubAssembly_Frame_Zoom1.Routing

                                    If CurrentSubAssembly_Frame_Zoom1.Name.Contains("Astragal") Then
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor Swing Door Astragals", 156, 0, 0)
                                        If unitType <> "Astragal Only" Then
                                            Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2060W - Swing Door Transoms")
                                        Else
                                            If isFieldServse = True Then
                                                Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2143W - Bradedor Swing Door Astragals Forgent Complementary")
                                            Else
                                                Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2061W - Bradedor Swing Door Astragals")
                                            End If
                                        End If
                                    End If
                                Next

                            Case "VistaLuxe Door Assembly"
                                ' VistaLuxe door Frame children take route 178. Sills get the
                                ' VistaLuxe sill route and view, and grandchildren whose names
                                ' start with Astragal get 178.
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor VistaLuxe Door Assembly", 178, 0, 0)
                                For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly
                                    Dim RoutingFrames As ArrayList
                                    RoutingFrames = CurrentSubAssembly_Frame_Zoom1.Routing

                                    'Sills
                                    If CurrentSubAssembly_Frame_Zoom1.Name = "Sill" Then
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor VistaLuxe Door Sills", 197, 0, 0)
                                        Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2124W - VistaLuxe Door Sills")
                                    ElseIf CurrentSubAssembly_Frame_Zoom1.Name.StartsWith("Astragal") Then
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor VistaLuxe Door Assembly", 178, 0, 0)
                                    End If


                                Next

                                ' Frame-only VistaLuxe doors carry capacity data on the Frame
                                ' child. The production line test repeats the case label, so only
                                ' the unit type and the serial gate decide.
                                If PlantCodeUnit_Wood_Production_Line = "VistaLuxe Door Assembly" And unitType = "Frame Only" Then

                                    If SERIAL <> "TEST" Or isUserOnDevServer = True Then
                                        'add instruction for the Leadtime estimation on ProductionBoard
                                        LaborPoints = Me.AddLaborAssemblyInstructionsBradedor(Common, SubAssembly)
                                        Dim prIns As New MultilevelBomInstruction("Capacity Labor Points", LaborPoints)
                                        SubAssembly.Instructions.Add(prIns)

                                        Dim objValue = Me.AddLaborAssemblyInstructionsCapacityInfo(Common, SubAssembly)
                                        Dim prIns2 As New MultilevelBomInstruction("Capacity Information", objValue)
                                        SubAssembly.Instructions.Add(prIns2)
                                    End If
                                End If

                            Case "VistaLuxe Window Assembly", "Bradedor VistaLuxe Oversized"
                                ' VistaLuxe window and oversized Frame children take route 179,
                                ' and their sills get the VistaLuxe sill route and view.
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor VistaLuxe Window Assembly", 179, 0, 0)
                                For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly
                                    Dim RoutingFrames As ArrayList
                                    RoutingFrames = CurrentSubAssembly_Frame_Zoom1.Routing

                                    'Sills
                                    If CurrentSubAssembly_Frame_Zoom1.Name = "Sill" Then
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor VistaLuxe Door Sills", 197, 0, 0)
                                        Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2124W - VistaLuxe Door Sills")
                                    End If
                                Next

                            Case "Double Hung Assembly"
                                'frames
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Double Hung Assembly", 116, 0, 0)

                                If radiusBlindStop = "Yes" And Common.Windows(i).SeriesName = "Ultra Series" Then
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Radius and Direct Set Sub Assembly", 127, 0, 0)
                                End If


                            Case "Sliding Window Assembly"
                                'frames
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Sliding Window Assembly", 202, 0, 0)

                            Case "Casement Assembly", "Casement Push Out Assembly"
                                'frames

                                If isCasementUltraSingleBox Then
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Casement Ultra Single Box Assembly", 215, 0, 0)
                                Else
                                    If returnProductTreeName = "French Casement" Then
                                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor French Casement Assembly", 228, 0, 0)
                                    Else
                                        If ProductCode.Contains("Push Out") Then
                                            BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Push Out Casement Assembly", 226, 0, 0)
                                            For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly

                                                'Mull Posts
                                                If CurrentSubAssembly_Frame_Zoom1.Name.Contains("Mull Post") Then
                                                    Dim RoutingFrames As ArrayList
                                                    RoutingFrames = CurrentSubAssembly_Frame_Zoom1.Routing
                                                    BOM_AddRouteCodes(RoutingFrames, "Bradedor Push Out Casement Assembly", 226, 0, 0)
                                                End If
                                            Next
                                        Else

                                            BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Casement Assembly", 115, 0, 0)
                                            For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly

                                                'Mull Posts
                                                If CurrentSubAssembly_Frame_Zoom1.Name.Contains("Mull Post") Then
                                                    Dim RoutingFrames As ArrayList
                                                    RoutingFrames = CurrentSubAssembly_Frame_Zoom1.Routing
                                                    BOM_AddRouteCodes(RoutingFrames, "Bradedor Casement Assembly", 115, 0, 0)
                                                End If
                                            Next
                                        End If
                                    End If
                                End If

                            Case "KKRON Prep"
                                ' KKRON Prep Frame children take route 122 with no grandchild
                                ' routing.
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor KKRON Prep", 122, 0, 0)

                        End Select

                    ElseIf subassemblyName.Contains("Sash") Or subassemblyName.Contains("Panel") Then

                        'routing for sash
                        If returnProductTreeName.Contains("Transom") And Not Series = "VistaLuxe Collection" Then
                            ' Transom trees outside the VistaLuxe Collection read their sash line
                            ' from the attribute table. These reassignments persist for the rest
                            ' of the level, so later sash children and the PDL bar routing also
                            ' use the changed line.
                            PlantCodeSash_Wood_Production_Line = GetTransomWorkCenterFromAttributeTable(Common.Windows(i), "Sash")
                        End If

                        If returnProductTreeName = "Double Hung" And subassemblyName = "Sash - Top" And isRadiusSquareOut = True Then
                            ' A double hung radius-in-square-out top sash gets its own Top Sash
                            ' line; otherwise a CGImyQ unit looks up its Sash line. When neither
                            ' applies, the line from earlier in the level stands.
                            PlantCodeSash_Wood_Production_Line = GetProductionLine_Units_Wood(Common.Windows(i), "Top Sash")
                        ElseIf CC_IsCGImyQ(Common.Windows(i)) Then
                            PlantCodeSash_Wood_Production_Line = GetProductionLine_Units_Wood(Common.Windows(i), "Sash")
                        End If

                        ' Sash and panel children are routed by the sash line. There is no Case
                        ' Else, so an unmatched line leaves the child without a route.
                        Select Case PlantCodeSash_Wood_Production_Line

                            Case "Folding Door Assembly"
                                'frames
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Folding Door Assembly", 65, 0, 0)
                                For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly

                                    Dim RoutingFrames As ArrayList
                                    RoutingFrames = CurrentSubAssembly_Frame_Zoom1.Routing

                                    'Sills
                                    If CurrentSubAssembly_Frame_Zoom1.Name = "Astragal" Then
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor Folding Door Assembly", 65, 0, 0)
                                    End If

                                Next

                            Case "Sliding Patio Door Assembly"
                                'frames
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Sliding Patio Assembly", 78, 0, 0)

                                If unitType = "Sash Only" And (SERIAL <> "TEST" Or isUserOnDevServer = True) Then
                                    LaborPoints = Me.AddLaborAssemblyInstructionsBradedor(Common, SubAssembly)
                                    Dim prIns As New MultilevelBomInstruction("Capacity Labor Points", LaborPoints)
                                    SubAssembly.Instructions.Add(prIns)

                                    Dim objValue = Me.AddLaborAssemblyInstructionsCapacityInfo(Common, SubAssembly)
                                    Dim prIns2 As New MultilevelBomInstruction("Capacity Information", objValue)
                                    SubAssembly.Instructions.Add(prIns2)
                                End If

                            Case "MultiSlide Door Assembly"
                                'frames
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor MultiSlide Door", 98, 0, 0)
                                For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly

                                    Dim RoutingFrames As ArrayList
                                    RoutingFrames = CurrentSubAssembly_Frame_Zoom1.Routing

                                    'Sills
                                    If CurrentSubAssembly_Frame_Zoom1.Name = "Astragal" Then
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor MultiSlide Door", 98, 0, 0)
                                    End If

                                Next

                            Case "Radius and Direct Set Assembly"

                                ' This applies only to the Sash - Bottom child of double hung,
                                ' single hung or sash kit trees; every other radius sash goes to
                                ' the radius assembly branch below.
                                If (returnProductTreeName = "Double Hung" Or returnProductTreeName = "Single Hung" Or returnProductTreeName = "Sash Kits") And subassemblyName = "Sash - Bottom" Then
                                    If isSashKit = True Or unitType = "Sash Only" Then
                                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Double Hung Loose Sash", 195, 0, 0)
                                        Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2120W - Double Hung Loose Sash")

                                        If unitType = "Sash Only" And unitSubType <> "Top" Then
                                            ' Clearing drops whatever the frame step put on the
                                            ' level, so the frame ends with only the loose-sash
                                            ' master. Example: a Sash Only, sub type All,
                                            ' blind-stop Heritage Series unit got master 126 from
                                            ' the frame step. Here 126 is removed and 203 added,
                                            ' and the loose-sash view goes on the frame and on the
                                            ' first wrapping.
                                            frameAssemblyRouting.Clear()
                                            BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Double Hung Loose Sash Master", 203, 0, 0)
                                            Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2120W - Double Hung Loose Sash")
                                            If Common.MultiLevelBOM.Count > 0 Then
                                                Me.AddNewAssemblyInstruction(Common.MultiLevelBOM(0), "Releasing View", "2120W - Double Hung Loose Sash")
                                            End If
                                        End If

                                    Else
                                        ' A full double hung bottom sash on the radius line takes
                                        ' the double hung sash assembly route, the double hung
                                        ' view and the double hung master 126 on the sash itself.
                                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Double Hung Sash Assembly", 201, 0, 0)
                                        Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2077W - Bradedor Double Hung")

                                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Double Hung Master", 126, 0, 0)
                                    End If

                                Else
                                    ' Other radius sashes take the radius assembly code and view,
                                    ' and pass the view on to their own children.
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Radius and Direct Set Assembly", 89, 0, 0)
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2066W - Radius and Direct Sets")
                                    AddAssembyInstructionToAllSubassemblies(SubAssembly, SubAssembly.Instructions("Releasing View"))
                                    ' Three extra cases follow. A Sash Only unit also puts the
                                    ' radius master and view on the frame. A radius-in-square-out
                                    ' sash carries master 90 itself. A Glazing Bead component part
                                    ' kit adds master 90 to the frame.
                                    If unitType = "Sash Only" Then
                                        BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Radius and Direct Set Master", 90, 0, 0)
                                        Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2066W - Radius and Direct Sets")
                                        AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))

                                    ElseIf isRadiusSquareOut = True Then
                                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Radius and Direct Set Master", 90, 0, 0)
                                    ElseIf unitType = "Component Part Kit" AndAlso ComponentPartType = "Glazing Bead" Then
                                        BOM_AddRouteCodes(frameAssemblyRouting, "Bradedor Radius and Direct Set Master", 90, 0, 0)
                                    End If
                                End If

                            Case "Radius Door Assembly"
                                'frames
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Radius Door Assembly", 169, 0, 0)
                                For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly
                                    Dim RoutingFrames As ArrayList
                                    RoutingFrames = CurrentSubAssembly_Frame_Zoom1.Routing

                                    If CurrentSubAssembly_Frame_Zoom1.Name.Contains("Astragal") Then
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor Radius Door Assembly", 169, 0, 0)
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor Swing Door Astragals", 156, 0, 0)
                                        Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2061W - Bradedor Swing Door Astragals")
                                    End If
                                Next

                            Case "Fort Collins Window and Door Assembly"
                                ' Fort Collins sashes take route 133 with no extra routing.
                                BOM_AddRouteCodes(SubAssemblyRouting, "Fort Collins Assembly and Finaling", 133, 0, 0)

                            Case "Exterior Door Assembly"
                                ' Swing door panels take route 91. They carry capacity data only
                                ' when the unit is Sash Only and the serial gate opens.
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Swing Door Assembly", 91, 0, 0)

                                If unitType = "Sash Only" And (SERIAL <> "TEST" Or isUserOnDevServer = True) Then
                                    LaborPoints = Me.AddLaborAssemblyInstructionsBradedor(Common, SubAssembly)
                                    Dim prIns As New MultilevelBomInstruction("Capacity Labor Points", LaborPoints)
                                    SubAssembly.Instructions.Add(prIns)

                                    Dim objValue = Me.AddLaborAssemblyInstructionsCapacityInfo(Common, SubAssembly)
                                    Dim prIns2 As New MultilevelBomInstruction("Capacity Information", objValue)
                                    SubAssembly.Instructions.Add(prIns2)
                                End If

                                If ExteriorSashColorFrameHead = "" Then
                                    ExteriorSashColorFrameHead = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Color")
                                End If

                                'routing for Astragals
                                For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly

                                    Dim RoutingFrames As ArrayList
                                    RoutingFrames = CurrentSubAssembly_Frame_Zoom1.Routing

                                    ' Astragal grandchildren get route 156. An exact Astragal Only
                                    ' unit type selects the astragal view, complementary or
                                    ' standard; anything else takes the door view.
                                    If CurrentSubAssembly_Frame_Zoom1.Name.Contains("Astragal") Then
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor Swing Door Astragals", 156, 0, 0)
                                        If unitType <> "Astragal Only" Then
                                            Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2059W - Bradedor Swing Door")
                                        Else
                                            If isFieldServse = True Then
                                                Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2143W - Bradedor Swing Door Astragals Forgent Complementary")
                                            Else
                                                Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2061W - Bradedor Swing Door Astragals")
                                            End If
                                        End If
                                    End If
                                Next

                            Case "Swing Door Transom Assembly"
                                ' A transom sash gets route 112 and the transom view. When the
                                ' unit itself is on the double hung line, it also takes the
                                ' transom master 113.
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Door Transom Assembly", 112, 0, 0)
                                Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2060W - Swing Door Transoms")

                                If PlantCodeUnit_Wood_Production_Line = "Double Hung Assembly" Then
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Door Transom Master", 113, 0, 0)
                                End If

                            Case "VistaLuxe Door Assembly"
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor VistaLuxe Door Assembly", 178, 0, 0)

                                ' Capacity data here needs either the unit line or the adjusted
                                ' sash line to be VistaLuxe Door Assembly, plus the serial gate.
                                If (PlantCodeUnit_Wood_Production_Line = "VistaLuxe Door Assembly" Or PlantCodeSash_Wood_Production_Line = "VistaLuxe Door Assembly") And (SERIAL <> "TEST" Or isUserOnDevServer = True) Then
                                    LaborPoints = Me.AddLaborAssemblyInstructionsBradedor(Common, SubAssembly)
                                    Dim prIns As New MultilevelBomInstruction("Capacity Labor Points", LaborPoints)
                                    SubAssembly.Instructions.Add(prIns)

                                    Dim objValue = Me.AddLaborAssemblyInstructionsCapacityInfo(Common, SubAssembly)
                                    Dim prIns2 As New MultilevelBomInstruction("Capacity Information", objValue)
                                    SubAssembly.Instructions.Add(prIns2)
                                End If

                                For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly
                                    Dim RoutingFrames As ArrayList
                                    RoutingFrames = CurrentSubAssembly_Frame_Zoom1.Routing

                                    If CurrentSubAssembly_Frame_Zoom1.Name.StartsWith("Astragal") Then
                                        BOM_AddRouteCodes(RoutingFrames, "Bradedor VistaLuxe Door Assembly", 178, 0, 0)
                                    End If

                                Next

                                ' A CGImyQ panel gets the door view. Unless the unit is
                                ' panel-only, it also takes master 96 and a 1016W - Shipping Label
                                ' instruction whose value is the door view. Panel-only units got
                                ' route 178 on the frame instead.
                                If CC_IsCGImyQ(Common.Windows(i)) Then
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2094W - VistaLuxe Doors")
                                    If CC_IsCGImyQPanelOnly(Common.Windows(i)) = False Then
                                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor VistaLuxe Door Master", 96, 0, 0)
                                        Me.AddNewAssemblyInstruction(SubAssembly, "1016W - Shipping Label", "2094W - VistaLuxe Doors")
                                    End If
                                End If

                            Case "VistaLuxe Window Assembly", "Bradedor VistaLuxe Oversized"
                                ' VistaLuxe window and oversized sashes take route 179 only.
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor VistaLuxe Window Assembly", 179, 0, 0)

                            Case "Double Hung Assembly"

                                ' And binds tighter than Or, so a sash kit takes the loose-sash
                                ' branch whatever its tree name. The Studio exclusion applies only
                                ' to Sash Only units.
                                If isSashKit = True Or unitType = "Sash Only" And Not returnProductTreeName.Contains("Studio") Then
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Double Hung Loose Sash", 195, 0, 0)
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2120W - Double Hung Loose Sash")

                                    ' Hardware grandchildren take the double hung assembly code
                                    ' and the loose-sash view, so their Hardware assembly can be
                                    ' printed with the sash.
                                    For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly
                                        If CurrentSubAssembly_Frame_Zoom1.Name = "Hardware" Then
                                            Dim RoutingHardware As ArrayList
                                            RoutingHardware = CurrentSubAssembly_Frame_Zoom1.Routing

                                            'add Dept codes for the Hardware assembly for printing from JAWS.
                                            'Changes Objects = production line object in Windows = wood for Double Hung

                                            BOM_AddRouteCodes(RoutingHardware, "Bradedor Double Hung Assembly", 116, 0, 0)

                                            Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2120W - Double Hung Loose Sash")

                                        End If
                                    Next
                                Else

                                    ' A frame that is mulled before paint adds the double hung
                                    ' master to each sash, but only for users on the dev or test
                                    ' server.
                                    If CheckIfMullBeforePaintFrame(Common.Windows(i)) = True And (isUserOnDevServer = True Or isUserOnTestserver = True) Then
                                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Double Hung Master", 126, 0, 0)
                                    End If

                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Double Hung Sash Assembly", 201, 0, 0)
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2077W - Bradedor Double Hung")

                                    ' As in the loose-sash branch, Hardware grandchildren take the
                                    ' double hung assembly code, here with the full double hung
                                    ' view.
                                    For Each CurrentSubAssembly_Frame_Zoom1 As MultilevelBom In SubAssembly

                                        'add Dept codes for the Hardware assembly for printing from JAWS.
                                        'Changes Objects = production line object in Windows = wood for Double Hung
                                        If CurrentSubAssembly_Frame_Zoom1.Name = "Hardware" Then
                                            Dim RoutingHardware As ArrayList
                                            RoutingHardware = CurrentSubAssembly_Frame_Zoom1.Routing

                                            BOM_AddRouteCodes(RoutingHardware, "Bradedor Double Hung Assembly", 116, 0, 0)

                                            Me.AddNewAssemblyInstruction(CurrentSubAssembly_Frame_Zoom1, "Releasing View", "2077W - Bradedor Double Hung")

                                        End If
                                    Next
                                End If

                            Case "Sliding Window Assembly"
                                ' Sliding window sashes take route 202 with no extra routing.
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Sliding Window Assembly", 202, 0, 0)

                            Case "Casement Assembly", "Casement Push Out Assembly"
                                'frames
                                If unitType = "Sash Only" Then
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Casement Loose Sash Assembly", 213, 0, 0)
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2163W - Bradedor Casement Loose Sash")
                                ElseIf isCasementUltraSingleBox Then
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Casement Ultra Single Box Assembly", 215, 0, 0)
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2164W - Bradedor Casement Ultra Single Box")
                                ElseIf returnProductTreeName = "French Casement" Then
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor French Casement Assembly", 228, 0, 0)
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2176W - Push Out and French Casements")
                                ElseIf ProductCode.Contains("Push Out") Then
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Push Out Casement Assembly", 226, 0, 0)
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2176W - Push Out and French Casements")
                                Else
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Casement Assembly", 115, 0, 0)
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2079W - Bradedor Casements")
                                End If

                            Case "KKRON Prep"
                                ' KKRON Prep sashes take route 122.
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor KKRON Prep", 122, 0, 0)

                        End Select

                    ElseIf subassemblyName = "Jambliner" Or subassemblyName = "Slider Window Tracks" Then

                        ' A jambliner or slider track on an arch-shaped window is routed to double
                        ' hung; any other shape goes to the radius assembly, each with its
                        ' matching view.
                        If Common.Windows(i).Shape = WindowTypes.Arch Then
                            BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Double Hung Assembly", 116, 0, 0)
                            Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2077W - Bradedor Double Hung")
                        Else
                            BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Radius and Direct Set Assembly", 89, 0, 0)
                            Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2066W - Radius and Direct Sets")
                        End If

                    ElseIf subassemblyName = "Accessory Pack" Then

                        'PRTG2972
                        If Common.Windows(i).Shape = WindowTypes.Arch Then
                            ' An accessory pack on an arch gets both double hung codes and the
                            ' double hung view. On any other shape it gets both radius codes and
                            ' the radius view.
                            BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Double Hung Assembly", 116, 0, 0)
                            BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Double Hung Master", 126, 0, 0)
                            Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2077W - Bradedor Double Hung")
                        Else
                            BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Radius and Direct Set Master", 90, 0, 0)
                            BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Radius and Direct Set Assembly", 89, 0, 0)
                            Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2066W - Radius and Direct Sets")
                        End If

                    ElseIf subassemblyName = "Storm Window Combination" Then
                        ' The combination, each of its direct children and every glass grandchild
                        ' get the combos route and view. Glass also gets the glass department and
                        ' schedule calendar.
                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Double Hung Combos", 200, 0, 0)
                        Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2127W - Bradedor Double Hung Combos")
                        For Each frameOrSash As MultilevelBom In SubAssembly
                            Dim RoutingFrames As ArrayList
                            RoutingFrames = frameOrSash.Routing
                            BOM_AddRouteCodes(RoutingFrames, "Bradedor Double Hung Combos", 200, 0, 0)
                            Me.AddNewAssemblyInstruction(frameOrSash, "Releasing View", "2127W - Bradedor Double Hung Combos")
                            For Each FrameComponent As MultilevelBom In frameOrSash
                                If FrameComponent.Name.Contains("Glass") Then
                                    Dim RoutingComponent As ArrayList
                                    RoutingComponent = FrameComponent.Routing
                                    BOM_AddRouteCodes(RoutingComponent, "Bradedor Double Hung Combos", 200, 0, 0)
                                    BOM_AddRouteCodes(RoutingComponent, "Bradedor Glass", 72, 0, 0)
                                    Me.AddNewAssemblyInstruction(FrameComponent, "Schedule Calendar", "Bradedor Glass")
                                    Me.AddNewAssemblyInstruction(FrameComponent, "Releasing View", "2127W - Bradedor Double Hung Combos")
                                End If
                            Next
                        Next

                    ElseIf subassemblyName.Contains("Screen") Then

                        ' Screens are routed by the unit line, not the sash line.
                        Select Case PlantCodeUnit_Wood_Production_Line

                            Case "VistaLuxe AL Assembly"
                                ' VistaLuxe AL screens take the AL master and view and pass the
                                ' view to their own children.
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor VistaLuxe AL Master", 1000176, 0, 0)
                                Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2197 - VistaLuxe AL Releasing View")
                                AddAssembyInstructionToAllSubassemblies(SubAssembly, SubAssembly.Instructions("Releasing View"))
                            Case "Folding Door Assembly"
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Folding Door Assembly", 65, 0, 0)
                            Case "MultiSlide Door Assembly"
                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor MultiSlide Door", 98, 0, 0)
                            ' Sliding patio screens are left without a route here. Only a
                            ' purchased frame adds the purchasing route after this Select.
                            Case "Sliding Patio Door Assembly"

                            Case "Double Hung Assembly", "Radius and Direct Set Assembly"
                                Dim scrnType As String
                                Dim scrnAppliedType As String

                                ' Screen type and applied answers are read from instructions
                                ' already present on the screen child. Missing instructions go
                                ' through GetInstructionValues like any other.
                                scrnType = GetInstructionValues(SubAssembly.Instructions("Screen"))
                                scrnAppliedType = GetInstructionValues(SubAssembly.Instructions("Screen(s) Applied"))

                                ' Radius or geometric units with any screen other than a half
                                ' screen take the Bradedor Screen route and calendar. Unless the
                                ' unit is Screen Only, they also take the radius assembly code.
                                If (isRadiusHead = True Or isGeometric = True) And scrnType <> "Half Screen" Then
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Screen", 81, 0, 0)
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Schedule Calendar", "Bradedor Screen")

                                    Dim IsMilenixSupplied As String

                                    ' Only the text True in a Milenix Supplied instruction adds
                                    ' the screen assembly view.
                                    IsMilenixSupplied = GetInstructionValues(SubAssembly.Instructions("Milenix Supplied"))
                                    If IsMilenixSupplied = "True" Then
                                        Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2076W - Screen Assembly")
                                    End If

                                    If unitType <> "Screen Only" Then
                                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Radius and Direct Set Assembly", 89, 0, 0)
                                    End If

                                ElseIf scrnType = "Retractable Screen" And (scrnAppliedType = "No" Or unitType = "Screen Only") Then
                                    ' A retractable screen that is not applied, or is ordered
                                    ' alone, is bundled. It gets the bundling route, view and
                                    ' return department on the screen and on every part.
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Bundling", 147, 0, 0)
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2091W - Bundling")

                                    Me.AddNewAssemblyInstruction(SubAssembly, "Return Department", "Bradedor Bundling")

                                    For Each part As MultilevelBomPart In SubAssembly.Parts
                                        ' Every part gets the bundling parts list entry.
                                        ' Ship-loose parts are listed with a 90 - prefix, so a
                                        ' description of Screen Kit becomes 90 - Screen Kit.
                                        ' Screen-only parts use the bare description on the
                                        ' order-loose list.
                                        Me.AddNewPartInstruction(part, "1206W - Bundling Parts List", "Retractable Screen")
                                        If scrnAppliedType = "No" Then
                                            Me.AddNewPartInstruction(part, "1207W - Ship Loose Parts List", "90 - " & part.Description)
                                        ElseIf unitType = "Screen Only" Then
                                            Me.AddNewPartInstruction(part, "1208W - Order Loose Parts List", part.Description)
                                        End If

                                        ' Parts without a Color instruction are passed over by the
                                        ' Nothing test. A Primed Latex color adds the 1320W label
                                        ' with the part's description.
                                        If Not (part.Instructions("Color") Is Nothing) And (scrnAppliedType = "No" Or unitType = "Screen Only") Then
                                            Dim BL As String = (part.Instructions("Color").Value = "Primed Latex")
                                            If BL Then
                                                Me.AddNewPartInstruction(part, "1320W - Primed Latex Label", part.Description)
                                            End If
                                        End If

                                        Me.AddNewPartInstruction(part, "Return Department", "Bradedor Bundling")

                                        If part.ID = "Screen-Genius" Then
                                            Me.AddNewPartInstruction(part, "EDI Product Line", "Bradedor Bundling")
                                        End If

                                    Next

                                ElseIf scrnType = "Retractable Screen" And scrnAppliedType = "Yes" Then
                                    ' An applied retractable screen is built on the double hung
                                    ' line. The screen and its parts take the double hung assembly
                                    ' code, view and return department, and Screen-Genius parts
                                    ' get the matching EDI line.
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Double Hung Assembly", 116, 0, 0)
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2077W - Bradedor Double Hung")
                                    For Each part As MultilevelBomPart In SubAssembly.Parts

                                        Me.AddNewPartInstruction(part, "Return Department", "Bradedor Double Hung Assembly")

                                        If part.ID = "Screen-Genius" Then
                                            Me.AddNewPartInstruction(part, "EDI Product Line", "Bradedor Double Hung Assembly")
                                        End If

                                    Next

                                End If
                            Case "Sliding Window Assembly"
                                Dim scrnType As String
                                Dim scrnAppliedType As String

                                scrnType = GetInstructionValues(SubAssembly.Instructions("Screen"))

                                ' Retractable sliding window screens take route 202, and their
                                ' parts get return department and EDI line. A not-applied,
                                ' stand-alone or screen-only one also gets the sliding window
                                ' master and view.
                                If scrnType = "Retractable Screen" Then
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Sliding Window Assembly", 202, 0, 0)

                                    For Each part As MultilevelBomPart In SubAssembly.Parts
                                        Me.AddNewPartInstruction(part, "Return Department", "Bradedor Sliding Window Assembly")

                                        If part.ID = "Screen-Genius" Then
                                            Me.AddNewPartInstruction(part, "EDI Product Line", "Bradedor Sliding Window Assembly")
                                        End If

                                    Next
                                    scrnAppliedType = GetInstructionValues(SubAssembly.Instructions("Screen(s) Applied"))

                                    If scrnAppliedType = "No" Or CC_IsStandAloneComponentPartsScreen(Common.Windows(i)) Or unitType = "Screen Only" Then

                                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Sliding Window Master", 204, 0, 0)
                                        Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2131W - Bradedor Sliding Window")
                                    End If

                                ElseIf (containsScreenFrame = False And containsQuanexScreenFrame = False) Then
                                    ' A non-retractable screen without a purchased frame is made
                                    ' in the screen department, with its calendar and the screen
                                    ' assembly view.
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Screen", 81, 0, 0)

                                    Me.AddNewAssemblyInstruction(SubAssembly, "Schedule Calendar", "Bradedor Screen")
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2076W - Screen Assembly")
                                End If


                            ' Only the Casement Assembly line uses this branch. A Casement Push
                            ' Out Assembly line falls through to Case Else.
                            Case "Casement Assembly"

                                Dim scrnType As String
                                Dim scrnAppliedType As String

                                scrnType = GetInstructionValues(SubAssembly.Instructions("Screen"))
                                scrnAppliedType = GetInstructionValues(SubAssembly.Instructions("Screen(s) Applied"))

                                If scrnType = "Swinging Screen" Then
                                    'check if it's an inswing unit and do something
                                    Dim WoodScreen As Boolean = CC_IsWoodScreen(Common.Windows(i))

                                    ' A screen-only wood swinging screen puts the casement swing
                                    ' screen view on the first wrapping and on the frame, and
                                    ' passes it down. Within a unit, a wood swinging screen
                                    ' instead takes the casement chain route and the view on the
                                    ' screen itself.
                                    If WoodScreen = True And unitType = "Screen Only" Then
                                        If Common.MultiLevelBOM.Count > 0 Then
                                            Me.AddNewAssemblyInstruction(Common.MultiLevelBOM(0), "Releasing View", "2167W - Casement Swing Screen")
                                        End If
                                        Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2167W - Casement Swing Screen")
                                        AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                                    ElseIf WoodScreen = True Then
                                        If isCasementUltraSingleBox Then
                                            BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Casement Ultra Single Box Assembly", 215, 0, 0)
                                        Else
                                            If returnProductTreeName = "French Casement" Then
                                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor French Casement Assembly", 228, 0, 0)
                                            ElseIf ProductCode.Contains("Push Out") Then
                                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Push Out Casement Assembly", 226, 0, 0)
                                            Else
                                                BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Casement Assembly", 115, 0, 0)
                                            End If
                                        End If

                                        Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2167W - Casement Swing Screen")
                                        AddAssembyInstructionToAllSubassemblies(SubAssembly, SubAssembly.Instructions("Releasing View"))
                                    End If
                                    ' Every swinging screen on this line ends with the Bradedor
                                    ' Screen route and calendar, wood or not.
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Screen", 81, 0, 0)
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Schedule Calendar", "Bradedor Screen")

                                ElseIf scrnType = "Retractable Screen" And (scrnAppliedType = "No" Or unitType = "Screen Only") Then
                                    ' This is the same bundling treatment as on the double hung
                                    ' line, part by part.
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Bundling", 147, 0, 0)
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2091W - Bundling")
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Return Department", "Bradedor Bundling")

                                    For Each part As MultilevelBomPart In SubAssembly.Parts
                                        Me.AddNewPartInstruction(part, "1206W - Bundling Parts List", "Retractable Screen")
                                        If scrnAppliedType = "No" Then
                                            Me.AddNewPartInstruction(part, "1207W - Ship Loose Parts List", "90 - " & part.Description)
                                        ElseIf unitType = "Screen Only" Then
                                            Me.AddNewPartInstruction(part, "1208W - Order Loose Parts List", part.Description)
                                        End If

                                        If Not (part.Instructions("Color") Is Nothing) And (scrnAppliedType = "No" Or unitType = "Screen Only") Then
                                            Dim BL As String = (part.Instructions("Color").Value = "Primed Latex")
                                            If BL Then
                                                Me.AddNewPartInstruction(part, "1320W - Primed Latex Label", part.Description)
                                            End If
                                        End If

                                        Me.AddNewPartInstruction(part, "Return Department", "Bradedor Bundling")

                                        If part.ID = "Screen-Genius" Then
                                            Me.AddNewPartInstruction(part, "EDI Product Line", "Bradedor Bundling")
                                        End If

                                    Next

                                ElseIf scrnType = "Retractable Screen" And scrnAppliedType = "Yes" Then
                                    ' An applied retractable screen takes the route and return
                                    ' department of the casement type from the usual chain.
                                    If isCasementUltraSingleBox Then
                                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Casement Ultra Single Box Assembly", 215, 0, 0)
                                        Me.AddNewAssemblyInstruction(SubAssembly, "Return Department", "Bradedor Casement Ultra Single Box Assembly")
                                    Else
                                        If returnProductTreeName = "French Casement" Then
                                            BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor French Casement Assembly", 228, 0, 0)
                                            Me.AddNewAssemblyInstruction(SubAssembly, "Return Department", "Bradedor French Casement Assembly")
                                        ElseIf ProductCode.Contains("Push Out") Then
                                            BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Push Out Casement Assembly", 226, 0, 0)
                                            Me.AddNewAssemblyInstruction(SubAssembly, "Return Department", "Bradedor Push Out Casement Assembly")
                                        Else
                                            BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Casement Assembly", 115, 0, 0)
                                            Me.AddNewAssemblyInstruction(SubAssembly, "Return Department", "Bradedor Casement Assembly")
                                        End If
                                    End If

                                    ' Every part takes Casement Assembly as its return department
                                    ' and EDI line, even when the screen went to the ultra single
                                    ' box, French or push-out department.
                                    For Each part As MultilevelBomPart In SubAssembly.Parts
                                        Me.AddNewPartInstruction(part, "Return Department", "Bradedor Casement Assembly")

                                        If part.ID = "Screen-Genius" Then
                                            Me.AddNewPartInstruction(part, "EDI Product Line", "Bradedor Casement Assembly")
                                        End If

                                    Next

                                ElseIf (containsScreenFrame = False And containsQuanexScreenFrame = False) Then
                                    BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Screen", 81, 0, 0)
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Schedule Calendar", "Bradedor Screen")
                                    Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2076W - Screen Assembly")


                                End If


                            Case Else


                                Dim scrnType As String

                                ' Units that are neither stand-alone screens nor screen-only take
                                ' the first branch; the others take the Else branch, which also
                                ' rewrites the frame's view and grille.
                                scrnType = GetInstructionValues(SubAssembly.Instructions("Screen"))
                                If Not CC_IsStandAloneComponentPartsScreen(Common.Windows(i)) AndAlso unitType <> "Screen Only" Then

                                    ' A swinging screen on an exterior door without a venting
                                    ' sidelite goes to the swing door assembly when it is a wood
                                    ' screen; a non-wood one gets no route here.
                                    If PlantCodeUnit_Wood_Production_Line = "Exterior Door Assembly" And (scrnType = "Swinging Screen" And Not sideliteOperation.Contains("Venting")) Then
                                        'check if it's an inswing unit and do something
                                        Dim WoodScreen As Boolean = CC_IsWoodScreen(Common.Windows(i))
                                        If WoodScreen = True Then
                                            BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Swing Door Assembly", 91, 0, 0)

                                        End If

                                    ElseIf PlantCodeUnit_Wood_Production_Line = "Exterior Door Assembly" And (scrnType = "Swinging Screen" And sideliteOperation.Contains("Venting")) Then

                                        ' A venting sidelite's swinging screen takes the screen
                                        ' department route and the casement swing screen view,
                                        ' with no calendar entry.
                                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Screen", 81, 0, 0)
                                        Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2167W - Casement Swing Screen")
                                    ElseIf (containsScreenFrame = False And containsQuanexScreenFrame = False) And scrnType <> "Pleated Retractable Sliding Screen" Then
                                        ' Any other screen without a purchased frame, except a
                                        ' pleated retractable sliding screen, goes to the screen
                                        ' department with its calendar. The Milenix Supplied
                                        ' answer decides whether the screen assembly view is
                                        ' added.
                                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Screen", 81, 0, 0)
                                        Me.AddNewAssemblyInstruction(SubAssembly, "Schedule Calendar", "Bradedor Screen")
                                        Dim IsMilenixSupplied As String

                                        IsMilenixSupplied = GetInstructionValues(SubAssembly.Instructions("Milenix Supplied"))
                                        If IsMilenixSupplied = "True" Then
                                            Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2076W - Screen Assembly")
                                            If unitType = "Screen Only" Then
                                                grille = "2076W - Screen Assembly"
                                            End If

                                        End If
                                    End If
                                Else

                                    Dim componentProduct As String
                                    ' The Component Product answer is read only for the swinging
                                    ' screen test below.
                                    componentProduct = CommonConstants.GetQuestionCurrentBackEndValue(Common.Windows(i), "Component Parts", "Component Product")
                                    If scrnType = "Retractable Screen" Then
                                        ' A stand-alone retractable screen is bundled. Both the
                                        ' screen and the frame take the Bundling view, and grille
                                        ' becomes that view for any wrapping without one.
                                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Bundling", 147, 0, 0)
                                        Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2091W - Bundling")
                                        Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2091W - Bundling")
                                        grille = "2091W - Bundling"
                                        Me.AddNewAssemblyInstruction(SubAssembly, "Return Department", "Bradedor Bundling")

                                        For Each part As MultilevelBomPart In SubAssembly.Parts
                                            Me.AddNewPartInstruction(part, "1206W - Bundling Parts List", "Retractable Screen")
                                            Me.AddNewPartInstruction(part, "1208W - Order Loose Parts List", part.Description)
                                            If Not (part.Instructions("Color") Is Nothing) Then
                                                Dim BL As String = (part.Instructions("Color").Value = "Primed Latex")

                                                If BL Then
                                                    Me.AddNewPartInstruction(part, "1320W - Primed Latex Label", part.Description)
                                                End If
                                            End If
                                            Me.AddNewPartInstruction(part, "Return Department", "Bradedor Bundling")

                                            If part.ID = "Screen-Genius" Then
                                                Me.AddNewPartInstruction(part, "EDI Product Line", "Bradedor Bundling")
                                            End If

                                        Next

                                    ElseIf scrnType = "Swinging Screen" And (componentProduct.Contains("Casement") Or componentProduct.Contains("Awning") Or unitType = "Screen Only" Or isFieldService = True) And CC_IsWoodScreen(Common.Windows(i)) Then
                                        'check if it's an inswing unit and do something
                                        If Common.MultiLevelBOM.Count > 0 Then
                                            ' A wood swinging screen for a casement or awning
                                            ' component, a screen-only order or a field service
                                            ' unit sets the casement swing screen view on the
                                            ' first wrapping and on the frame. The view is passed
                                            ' down and also stored in grille.
                                            Me.AddNewAssemblyInstruction(Common.MultiLevelBOM(0), "Releasing View", "2167W - Casement Swing Screen")
                                        End If
                                        Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2167W - Casement Swing Screen")
                                        AddAssembyInstructionToAllSubassemblies(frameAssembly, frameAssembly.Instructions("Releasing View"))
                                        grille = "2167W - Casement Swing Screen"
                                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Screen", 81, 0, 0)
                                        Me.AddNewAssemblyInstruction(SubAssembly, "Schedule Calendar", "Bradedor Screen")

                                    ElseIf scrnType.Contains("Wrap") Then
                                        ' Wrap screens go to the screen department and put the
                                        ' screen assembly view on both the screen and the frame.
                                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Screen", 81, 0, 0)
                                        Me.AddNewAssemblyInstruction(SubAssembly, "Schedule Calendar", "Bradedor Screen")
                                        Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2076W - Screen Assembly")
                                        Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2076W - Screen Assembly")
                                        grille = "2076W - Screen Assembly"
                                    ElseIf containsScreenFrame = False And containsQuanexScreenFrame = False Then
                                        ' A stand-alone screen without a purchased frame gets the
                                        ' screen department route, calendar and view on the screen
                                        ' and the frame.
                                        BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Screen", 81, 0, 0)
                                        Me.AddNewAssemblyInstruction(SubAssembly, "Schedule Calendar", "Bradedor Screen")
                                        Me.AddNewAssemblyInstruction(SubAssembly, "Releasing View", "2076W - Screen Assembly")
                                        Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "2076W - Screen Assembly")
                                        grille = "2076W - Screen Assembly"
                                    Else
                                        ' A purchased screen frame in a stand-alone or screen-only
                                        ' unit gets no screen department route. The frame's view
                                        ' and grille become Loose Screen.
                                        Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "Loose Screen")
                                        grille = "Loose Screen"
                                    End If
                                End If

                        End Select

                        ' Screens built on a purchased RiteScreen or Quanex frame get Purchasing
                        ' route 107, whatever branch ran above. Each part without a Purchased
                        ' Leadtime gets the value from GetScreenLeadtimeValue, and parts that
                        ' already have one keep it.
                        If containsScreenFrame = True Or containsQuanexScreenFrame = True Then
                            Dim screenColor As String
                            screenColor = GetSpeciesFinishColorDescription(Common.Windows(i), "Screen", "", True).Color

                            Dim extColor As String
                            Dim matchAllExtColors As String
                            extColor = GetQuestionCurrentBackEndValue(Common.Windows(i), "Species-Finish-Color", "Exterior Color")
                            matchAllExtColors = GetQuestionCurrentBackEndValue(Common.Windows(i), "Species-Finish-Color", "Match All Exterior Colors")

                            Dim screenProductCode As String
                            screenProductCode = CustomString("ReturnScreenProductCode", Nothing, Common.Windows(0))
                            screenProductCode = Microsoft.VisualBasic.Right(screenProductCode, 2)
                            Dim NTarray() As String
                            NTarray = Split(screenColor, " - ")
                            If NTarray IsNot Nothing Then
                                screenColor = NTarray(0)
                            End If
                            Dim screenLeadtime As Integer
                            screenLeadtime = GetScreenLeadtimeValue(Common.Windows(i))
                            BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Purchasing", 107, 0, 0)

                            For Each part As MultilevelBomPart In SubAssembly.Parts
                                If part.Instructions("Purchased Leadtime") Is Nothing Then
                                    part.Instructions.Add(New MultilevelBomInstruction("Purchased Leadtime", screenLeadtime))
                                End If
                            Next

                        End If

                    ElseIf SubAssembly.Name = "Glass" Then
                        ' Only a stand-alone glass component routes its Glass child to the glass
                        ' department here. Glass grandchildren are handled in the loop below.
                        If CC_IsStandAloneComponentPartsGlass(Common.Windows(i)) Then
                            BOM_AddRouteCodes(SubAssemblyRouting, "Bradedor Glass", 72, 0, 0)
                            Me.AddNewAssemblyInstruction(SubAssembly, "Schedule Calendar", "Bradedor Glass")
                        End If

                    End If

                    ' Every grandchild of every child is checked, whatever the child's name.
                    ' Glass, PDL bars and grille bars are recognised by their own names.
                    For Each CurrentPart As MultilevelBom In SubAssembly

                        Dim PartRouting As ArrayList
                        PartRouting = CurrentPart.Routing

                        ' The result of CheckIfGrillesAssembledInRadiusDepartment for this
                        ' grandchild decides three things: radius PDL route 176, skipping PDL
                        ' route 76, and sending wood grille bars to the radius wood grille route
                        ' 172.
                        Dim containsScreenFrame_Grille As Boolean = CheckIfGrillesAssembledInRadiusDepartment(Common, Common.Windows(i), CurrentPart)

                        If CurrentPart.Name = "Glass" Then

                            ' The glass production line is looked up by a key that defaults to
                            ' Glass. Radius-in-square-out glass under Sash - Top uses Top Sash and
                            ' under Sash - Bottom uses Bottom Sash; CGImyQ glass uses Sash.
                            Dim BomProductLine As String = "Glass"

                            If isRadiusSquareOut Then
                                If SubAssembly.Name = "Sash - Top" Then BomProductLine = "Top Sash"
                                If SubAssembly.Name = "Sash - Bottom" Then BomProductLine = "Bottom Sash"
                            ElseIf CC_IsCGImyQ(Common.Windows(i)) Then
                                BomProductLine = "Sash"
                            End If

                            Dim ProductlineUnit_Glass As String
                            ProductlineUnit_Glass = GetProductionLine_Units_Wood(Common.Windows(i), BomProductLine)

                            'Added for JIRA332
                            BOM_AddRouteCodes(PartRouting, "Bradedor Glass", 72, 0, 0)
                            Me.AddNewAssemblyInstruction(CurrentPart, "Schedule Calendar", "Bradedor Glass")

                            If unitType <> "Glass Only" Then
                                ' There is no Case Else, so glass on an unlisted line keeps only
                                ' the glass department route.
                                Select Case ProductlineUnit_Glass

                                    Case "Folding Door Assembly"
                                        BOM_AddRouteCodes(PartRouting, "Bradedor Folding Door Assembly", 65, 0, 0)

                                    Case "Sliding Patio Door Assembly"
                                        'frames
                                        BOM_AddRouteCodes(PartRouting, "Bradedor Sliding Patio Assembly", 78, 0, 0)

                                    Case "MultiSlide Door Assembly"
                                        If CC_RunBOM(Common.Windows(i)) = False Then
                                            BOM_AddRouteCodes(PartRouting, "Bradedor MultiSlide Door", 98, 0, 0)
                                        Else
                                            BOM_AddRouteCodes(PartRouting, "Bradedor MultiSlide Door", 98, 0, 0)
                                        End If

                                    Case "VistaLuxe Door Assembly"
                                        BOM_AddRouteCodes(PartRouting, "Bradedor VistaLuxe Door Assembly", 178, 0, 0)
                                        ' VistaLuxe door glass also takes the door view, and
                                        ' transom glass takes the transom view.
                                        Me.AddNewAssemblyInstruction(CurrentPart, "Releasing View", "2094W - VistaLuxe Doors")

                                    Case "VistaLuxe Window Assembly", "Bradedor VistaLuxe Oversized"
                                        BOM_AddRouteCodes(PartRouting, "Bradedor VistaLuxe Window Assembly", 179, 0, 0)

                                    Case "Exterior Door Assembly"
                                        BOM_AddRouteCodes(PartRouting, "Bradedor Swing Door Assembly", 91, 0, 0)

                                    Case "Swing Door Transom Assembly"
                                        BOM_AddRouteCodes(PartRouting, "Bradedor Door Transom Assembly", 112, 0, 0)
                                        Me.AddNewAssemblyInstruction(CurrentPart, "Releasing View", "2060W - Swing Door Transoms")

                                    Case "Radius and Direct Set Assembly"
                                        ' Corner units with loose glass keep only the glass route.
                                        ' Other radius glass follows the same bottom-sash rule as
                                        ' radius sashes.
                                        If (CC_IsCornerUnitWithLooseGlass(Common.Windows(i)) = False) Then
                                            If (returnProductTreeName = "Double Hung" Or returnProductTreeName = "Single Hung" Or returnProductTreeName = "Sash Kits") And subassemblyName = "Sash - Bottom" Then
                                                If isSashKit = True Or unitType = "Sash Only" Then
                                                    BOM_AddRouteCodes(PartRouting, "Bradedor Double Hung Loose Sash", 195, 0, 0)
                                                    Me.AddNewAssemblyInstruction(CurrentPart, "Releasing View", "2120W - Double Hung Loose Sash")

                                                Else
                                                    BOM_AddRouteCodes(PartRouting, "Bradedor Double Hung Sash Assembly", 201, 0, 0)
                                                    Me.AddNewAssemblyInstruction(CurrentPart, "Releasing View", "2077W - Bradedor Double Hung")
                                                End If

                                            Else
                                                BOM_AddRouteCodes(PartRouting, "Bradedor Radius and Direct Set Assembly", 89, 0, 0)

                                            End If

                                        End If
                                    Case "Radius Door Assembly"
                                        BOM_AddRouteCodes(PartRouting, "Bradedor Radius Door Assembly", 169, 0, 0)

                                    Case "Double Hung Assembly"
                                        ' With no run BOM, OW Classic glass goes to Specialties.
                                        ' Otherwise the same And-before-Or rule as the double hung
                                        ' sash picks loose sash or sash assembly.
                                        If CC_RunBOM(Common.Windows(i)) = False And isOwClassic = True Then
                                            BOM_AddRouteCodes(PartRouting, "Bradedor Specialties Master", 1000156, 0, 0)
                                        Else
                                            If isSashKit = True Or unitType = "Sash Only" And Not returnProductTreeName.Contains("Studio") Then
                                                BOM_AddRouteCodes(PartRouting, "Bradedor Double Hung Loose Sash", 195, 0, 0)
                                                Me.AddNewAssemblyInstruction(CurrentPart, "Releasing View", "2120W - Double Hung Loose Sash")
                                            Else
                                                BOM_AddRouteCodes(PartRouting, "Bradedor Double Hung Sash Assembly", 201, 0, 0)
                                            End If
                                        End If

                                    Case "Sliding Window Assembly"
                                        BOM_AddRouteCodes(PartRouting, "Bradedor Sliding Window Assembly", 202, 0, 0)

                                    ' Only Casement Assembly is listed, so glass on a Casement
                                    ' Push Out Assembly line keeps just the glass route. The
                                    ' model's Push Out test can still pick the push-out code here.
                                    Case "Casement Assembly"
                                        If CC_RunBOM(Common.Windows(i)) = False And (isInswingCasement = True Or isInswingFrenchCasement = True) Then
                                            BOM_AddRouteCodes(PartRouting, "Bradedor Specialties Master", 1000156, 0, 0)
                                        Else
                                            If unitType = "Sash Only" Then
                                                BOM_AddRouteCodes(PartRouting, "Bradedor Casement Loose Sash Assembly", 213, 0, 0)
                                            ElseIf isCasementUltraSingleBox Then
                                                BOM_AddRouteCodes(PartRouting, "Bradedor Casement Ultra Single Box Assembly", 215, 0, 0)
                                            ElseIf returnProductTreeName = "French Casement" Then
                                                BOM_AddRouteCodes(PartRouting, "Bradedor French Casement Assembly", 228, 0, 0)
                                            ElseIf ProductCode.Contains("Push Out") Then
                                                BOM_AddRouteCodes(PartRouting, "Bradedor Push Out Casement Assembly", 226, 0, 0)
                                            Else
                                                BOM_AddRouteCodes(PartRouting, "Bradedor Casement Assembly", 115, 0, 0)
                                            End If
                                        End If
                                    Case "Tilt-Turn Assembly"
                                        ' Tilt-turn glass is routed to Specialties only when there
                                        ' is no run BOM.
                                        If CC_RunBOM(Common.Windows(i)) = False Then
                                            BOM_AddRouteCodes(PartRouting, "Bradedor Specialties Master", 1000156, 0, 0)
                                        End If

                                    Case "KKRON Prep"
                                        BOM_AddRouteCodes(PartRouting, "Bradedor KKRON Prep", 122, 0, 0)

                                End Select
                            End If

                            'routes and assembly instructions for grilles
                        ElseIf CurrentPart.Name.Contains("PDL Bars") And grilleAppBackEndValue = "Performance Divided Lites" Then

                            ' PDL bars follow the sash line, including any change made while
                            ' routing sash children of this level, not the glass production line.
                            Select Case PlantCodeSash_Wood_Production_Line
                                Case "Folding Door Assembly"
                                    BOM_AddRouteCodes(PartRouting, "Bradedor Folding Door Assembly", 65, 0, 0)
                                Case "Fort Collins Window and Door Assembly"
                                    BOM_AddRouteCodes(PartRouting, "Fort Collins Assembly and Finaling", 133, 0, 0)
                                Case "Sliding Patio Door Assembly"
                                    BOM_AddRouteCodes(PartRouting, "Bradedor Sliding Patio Assembly", 78, 0, 0)
                                Case "MultiSlide Door Assembly"
                                    BOM_AddRouteCodes(PartRouting, "Bradedor MultiSlide Door", 98, 0, 0)
                                Case "VistaLuxe Window Assembly", "Bradedor VistaLuxe Oversized"
                                    BOM_AddRouteCodes(PartRouting, "Bradedor VistaLuxe Window Assembly", 179, 0, 0)
                                Case "VistaLuxe Door Assembly"
                                    BOM_AddRouteCodes(PartRouting, "Bradedor VistaLuxe Door Assembly", 178, 0, 0)

                                Case "Exterior Door Assembly"
                                    BOM_AddRouteCodes(PartRouting, "Bradedor Swing Door Assembly", 91, 0, 0)
                                Case "Swing Door Transom Assembly"
                                    BOM_AddRouteCodes(PartRouting, "Bradedor Door Transom Assembly", 112, 0, 0)
                                    Me.AddNewAssemblyInstruction(CurrentPart, "Releasing View", "2060W - Swing Door Transoms")
                                Case "Radius and Direct Set Assembly"
                                    ' Bottom-sash PDL bars follow the loose-sash or sash-assembly
                                    ' split. Other radius PDL bars go to the radius PDL route when
                                    ' grilles are assembled in the radius department, and to the
                                    ' radius assembly otherwise.
                                    If (returnProductTreeName = "Double Hung" Or returnProductTreeName = "Single Hung" Or returnProductTreeName = "Sash Kits") And subassemblyName = "Sash - Bottom" Then
                                        If isSashKit = True Or unitType = "Sash Only" Then
                                            BOM_AddRouteCodes(PartRouting, "Bradedor Double Hung Loose Sash", 195, 0, 0)
                                            Me.AddNewAssemblyInstruction(CurrentPart, "Releasing View", "2120W - Double Hung Loose Sash")
                                        Else
                                            BOM_AddRouteCodes(PartRouting, "Bradedor Double Hung Sash Assembly", 201, 0, 0)
                                            Me.AddNewAssemblyInstruction(CurrentPart, "Releasing View", "2077W - Bradedor Double Hung")
                                        End If
                                    ElseIf containsScreenFrame_Grille = True Then
                                        BOM_AddRouteCodes(PartRouting, "Bradedor Radius PDL", 176, 0, 0)

                                    Else
                                        BOM_AddRouteCodes(PartRouting, "Bradedor Radius and Direct Set Assembly", 89, 0, 0)
                                    End If
                                Case "Radius Door Assembly"
                                    BOM_AddRouteCodes(PartRouting, "Bradedor Radius Door Assembly", 169, 0, 0)
                                Case "Double Hung Assembly"
                                    If isSashKit = True Or unitType = "Sash Only" And Not returnProductTreeName.Contains("Studio") Then
                                        BOM_AddRouteCodes(PartRouting, "Bradedor Double Hung Loose Sash", 195, 0, 0)
                                        Me.AddNewAssemblyInstruction(CurrentPart, "Releasing View", "2120W - Double Hung Loose Sash")
                                    Else
                                        BOM_AddRouteCodes(PartRouting, "Bradedor Double Hung Sash Assembly", 201, 0, 0)
                                    End If
                                Case "Sliding Window Assembly"
                                    BOM_AddRouteCodes(PartRouting, "Bradedor Sliding Window Assembly", 202, 0, 0)

                                    ' Sliding window PDL bars add a view for each part that has a
                                    ' Part Class. A Wood Part class gives the sliding window view,
                                    ' and any other class gives the double hung view.
                                    For Each part As MultilevelBomPart In CurrentPart.Parts
                                        If Not (part.Instructions("Part Class") Is Nothing) Then
                                            If part.Instructions("Part Class").Value = "Wood Part" Then
                                                Me.AddNewAssemblyInstruction(CurrentPart, "Releasing View", "2131W - Bradedor Sliding Window")
                                            Else
                                                Me.AddNewAssemblyInstruction(CurrentPart, "Releasing View", "2077W - Bradedor Double Hung")
                                            End If

                                        End If
                                    Next


                                Case "Casement Assembly"
                                    If unitType = "Sash Only" Then
                                        BOM_AddRouteCodes(PartRouting, "Bradedor Casement Loose Sash Assembly", 213, 0, 0)
                                    ElseIf isCasementUltraSingleBox Then
                                        BOM_AddRouteCodes(PartRouting, "Bradedor Casement Ultra Single Box Assembly", 215, 0, 0)
                                    ElseIf returnProductTreeName = "French Casement" Then
                                        BOM_AddRouteCodes(PartRouting, "Bradedor French Casement Assembly", 228, 0, 0)
                                    ElseIf ProductCode.Contains("Push Out") Then
                                        BOM_AddRouteCodes(PartRouting, "Bradedor Push Out Casement Assembly", 226, 0, 0)
                                    Else
                                        BOM_AddRouteCodes(PartRouting, "Bradedor Casement Assembly", 115, 0, 0)
                                    End If
                                Case "KKRON Prep"
                                    BOM_AddRouteCodes(PartRouting, "Bradedor KKRON Prep", 122, 0, 0)
                            End Select

                            ' A PVCPDLBarGrid part marks a PDL kit. It then always gets CNC Router
                            ' route 83, and also PDL route 76 unless the grilles go to the radius
                            ' department.
                            Dim PDLKitVar As Boolean = False

                            For Each CurrentPart_PDLBarGrid As MultilevelBomPart In CurrentPart.Parts
                                If CurrentPart_PDLBarGrid.ID = "PVCPDLBarGrid" Then
                                    PDLKitVar = True
                                End If
                            Next

                            If PDLKitVar Then

                                If (Not containsScreenFrame_Grille) Then
                                    BOM_AddRouteCodes(PartRouting, "Bradedor PDL", 76, 0, 0)
                                End If
                                BOM_AddRouteCodes(PartRouting, "CNC Router", 83, 0, 0)
                            End If


                            'routing for grilles
                            'route all the grilles the same
                        ElseIf (CurrentPart.Name.Contains("Grille Bars") Or CurrentPart.Name.Contains("Wood Removable Bars")) And grilleAppBackEndValue = "Wood Removable" _
                        And containsScreenFrame_Grille = False Then

                            ' Wood removable grille bars go to the wood grille department with a
                            ' loose grilles view, unless CheckIfAssemblyContainsSpecialOrderGrille
                            ' reports a special-order grille. Grille-only units also set this view
                            ' on the frame and in grille.
                            Dim CheckForCustomGrillesAssembledInPDLDepartment As Boolean = CheckIfAssemblyContainsSpecialOrderGrille(Common, CurrentPart)
                            If CheckForCustomGrillesAssembledInPDLDepartment = False Then
                                BOM_AddRouteCodes(PartRouting, "Bradedor Wood Grilles", 80, 0, 0)
                                Me.AddNewAssemblyInstruction(CurrentPart, "Releasing View", "Loose Wood Removable Grilles")
                                If unitType = "Grille Only" Then
                                    Me.AddNewAssemblyInstruction(frameAssembly, "Releasing View", "Loose Wood Removable Grilles")
                                    grille = "Loose Wood Removable Grilles"
                                End If
                            End If

                        ElseIf containsScreenFrame_Grille = True And (CurrentPart.Name.Contains("Grille Bars") Or CurrentPart.Name.Contains("Wood Removable Bars")) AndAlso (grilleAppBackEndValue = "Wood Removable" _
                      Or grilleAppBackEndValue = "Performance Divided Lites" Or grilleAppBackEndValue = "True Divided Lites") Then

                            ' Grille bars assembled in the radius department take route 172 for
                            ' any of the three grille applications, with no view.
                            BOM_AddRouteCodes(PartRouting, "Bradedor Radius Wood Grilles", 172, 0, 0)

                        End If

                    Next

                Next

                ' Folding door and folding window levels get one ExpensedParts-FoldingDoor part,
                ' quantity 1.0, on the frame.
                Select Case returnProductTreeName
                    Case "Folding Door", "Folding Window"
                        Dim mbp4 As New MultilevelBomPart("ExpensedParts-FoldingDoor", 1.0F)
                        frameAssembly.Parts.Add(mbp4)
                End Select

            Next

        Next

        Dim FrameAssemblySSDCCounter As Integer
        ' The second pass walks each top-level wrapping assembly in Common.MultiLevelBOM. The
        ' answers below are read from the first window, so every wrapping follows it.
        For FrameAssemblySSDCCounter = 0 To Common.MultiLevelBOM.Count - 1
            Dim LaborPointsInstruction As MultilevelBomInstruction
            Dim currentAssembly = Common.MultiLevelBOM(FrameAssemblySSDCCounter)
            Dim ProductName = Common.MultiLevelBOM(FrameAssemblySSDCCounter).Name
            Dim routing = Common.MultiLevelBOM(FrameAssemblySSDCCounter).Routing

            Dim ProductlineUnit_Wrapping As String
            ProductlineUnit_Wrapping = GetProductionLine_Wrapping_Wood(Common, Common.MultiLevelBOM(FrameAssemblySSDCCounter))

            'using CC Questions
            Dim LaborPointsWrapping As Single = 0

            Dim ExteriorFinishing As String
            Dim InteriorFinishing As String
            Dim ExtensionJambFinish As String
            Dim ExtensionJambHeadSeatBoard As String
            Dim Exterior_Accessories As String
            Dim Apply_Ext_Cas_Acc As String
            Dim Interior_Accessories As String
            Dim Apply_Int_Cas_Acc As String
            Dim Jambs_Applied As String
            Dim Pro_Unit_Options_Carpentry_Display As String
            Dim isOneWide As Boolean
            Dim SeriesName As String
            Dim UnitOptions_Carpentry_HorzMullConnection As String
            Dim UnitOptions_Carpentry_VerticalMullConnection As String
            Dim Jambs_HorzMullIdentifier As String
            Dim Jambs_VertMullIdentifier As String
            Dim isGeometricWrapping As Boolean
            Dim isRadiusWrapping As Boolean
            Dim isMultiSlide As Boolean
            Dim returnProductTree As String
            Dim ProductCode As String
            Dim isCasementUltraSingleBox As Boolean

            ExteriorFinishing = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Exterior Coating")
            InteriorFinishing = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Interior Finish")
            ExtensionJambFinish = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb Finish")
            ExtensionJambHeadSeatBoard = GetQuestionCurrentBackEndValue(Common.Windows(0), "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Finish")
            Exterior_Accessories = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories")
            Apply_Ext_Cas_Acc = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Exterior Casing/Accessories")
            Interior_Accessories = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories")
            Apply_Int_Cas_Acc = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Apply Interior Casing/Accessories")
            Jambs_Applied = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Jambs Applied")
            Pro_Unit_Options_Carpentry_Display = GetQuestionCurrentBackEndValue(Common.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Display Unit")
            isOneWide = CC_IsOneWide(Common.Windows(0))
            SeriesName = Common.Windows(0).SeriesName.ToString
            ' Spread Mull on either mull connection raises the Mull Components labor from 0.25 to
            ' 1.
            UnitOptions_Carpentry_HorzMullConnection = GetQuestionCurrentBackEndValue(Common.Windows(0), "Horzizontal Mull", "Connection")
            UnitOptions_Carpentry_VerticalMullConnection = GetQuestionCurrentBackEndValue(Common.Windows(0), "Vertical Mull", "Connection")
            Jambs_HorzMullIdentifier = GetQuestionCurrentBackEndValue(Common.Windows(0), "Horzizontal Mull", "Type")
            Jambs_VertMullIdentifier = GetQuestionCurrentBackEndValue(Common.Windows(0), "Vertical Mull", "Type")
            isGeometricWrapping = CheckIfGeometricWrapping(smg)
            isRadiusWrapping = CheckIfRadiusWrapping(smg)
            isMultiSlide = CC_IsMultiSlide(Common.Windows(0))
            returnProductTree = CustomString("ReturnProductTreeName", Nothing, Common.Windows(0))
            ' The casement chain for wrappings uses the first window's model and ultra single box
            ' flag. The Push Out and French tests also apply there to mull children.
            ProductCode = GetQuestionCurrentBackEndValue(Common.Windows(0), "Unit", "Model", False)
            isCasementUltraSingleBox = CC_IsCasementUltraSingleBox(Common.Windows(0))

            'code to add Disp upgrade to Wraping Instruction for added Exterior Jamb Upgrades
            If Not ExtensionJambFinish = "" And Not ExtensionJambFinish = "Unfinished" Or _
                Not ExtensionJambHeadSeatBoard = "" And Not ExtensionJambHeadSeatBoard = "Unfinished" Then

                InteriorFinishing = "Yes"
            End If

            ' Value and DrawingReferenceID are reset on each wrapping, as on the first-pass
            ' children.
            Common.MultiLevelBOM(FrameAssemblySSDCCounter).Value = 1
            Common.MultiLevelBOM(FrameAssemblySSDCCounter).DrawingReferenceID = 0

            'RouteCodes need to be updated with new Bradedor codes as they are determined and 
            'an assembly function mapped to them on the BOM machine

            Dim JamsSJParam As String
            ' Product names are normalised for the Select. Any name containing Extension Jamb
            ' becomes Extension Jambs, and any containing Sill followed by a space becomes Sill;
            ' the second test runs last, so it wins. For example, Sill Extender becomes Sill,
            ' while a plain Sill already matches.
            JamsSJParam = ProductName
            If ProductName.Contains("Extension Jamb") Then JamsSJParam = "Extension Jambs"
            If ProductName.Contains("Sill ") Then JamsSJParam = "Sill"

            Select Case JamsSJParam
                Case "Exterior Casing/Accessories", "Interior Casing/Accessories", "Extension Jambs", "Sill", "Mull Components", "Exterior Packaging"

                    Dim noShipLoose As Boolean = False
                    ' Extension jambs that are not applied and are not geometric, radius or
                    ' multi-slide wrappings do not ship loose. A Jambs Applied answer of Component
                    ' Back-Order marks any wrapping in this group as not shipping loose, because
                    ' of the Or outside the parentheses.
                    If JamsSJParam = "Extension Jambs" And (Jambs_Applied = "No" And isGeometricWrapping = False And _
                        isRadiusWrapping = False And isMultiSlide = False) Or (Jambs_Applied = "Component Back-Order") Then
                        noShipLoose = True
                    End If
                    ' Exterior casing counts as not shipping loose when every part is marked Ship
                    ' Loose or Loose Vinyl Accessories, and also when it has no parts. One part
                    ' with neither flag keeps it shippable.
                    If JamsSJParam = "Exterior Casing/Accessories" Then
                        Dim noLooseVinylAcc As Boolean = False
                        For Each Accessories As MultilevelBomPart In currentAssembly.Parts
                            If Not GetInstructionValues(Accessories.Instructions("Ship Loose")) = "Yes" And Not GetInstructionValues(Accessories.Instructions("Loose Vinyl Accessories")) = "Yes" Then
                                noLooseVinylAcc = True
                            End If
                        Next
                        If noLooseVinylAcc = False Then noShipLoose = True
                    End If

                    ' Interior casing that is not applied, or is back-ordered, does not ship
                    ' loose.
                    If JamsSJParam = "Interior Casing/Accessories" And (Apply_Int_Cas_Acc = "No" Or Apply_Int_Cas_Acc = "Component Back-Order") Then
                        noShipLoose = True
                    End If
                    ' A wrapping is routed when any of these holds: it ships loose, a direct-set
                    ' unit is warehoused, its line is radius or radius door, or it is a Bay or Bow
                    ' tree with jambs not applied. And binds tighter than Or, so the jamb test
                    ' limits only the Bay and Bow case.
                    If (Not noShipLoose) Or isDirectSetUnitWarehoused = True Or ProductlineUnit_Wrapping = "Radius and Direct Set Assembly" Or _
                            ProductlineUnit_Wrapping = "Radius Door Assembly" Or (returnProductTree.Contains("Bay") Or returnProductTree.Contains("Bow")) And (Jambs_Applied = "No") Then
                        Select Case ProductlineUnit_Wrapping

                            Case "Folding Door Assembly"
                                'frames
                                BOM_AddRouteCodes(routing, "Bradedor Folding Door Assembly", 65, 0, 0)


                            Case "Sliding Patio Door Assembly"
                                ' Sliding patio wrappings take route 78. Their children take it
                                ' too, except for Mull Components, whose children are routed in
                                ' the mull step below.
                                BOM_AddRouteCodes(routing, "Bradedor Sliding Patio Assembly", 78, 0, 0)
                                If Not ProductName = "Mull Components" Then
                                    For Each CurrentSubAssembly_SP As MultilevelBom In Common.MultiLevelBOM(FrameAssemblySSDCCounter)
                                        Dim RoutingSP As ArrayList
                                        RoutingSP = CurrentSubAssembly_SP.Routing
                                        BOM_AddRouteCodes(RoutingSP, "Bradedor Sliding Patio Assembly", 78, 0, 0)
                                    Next
                                End If

                            Case "MultiSlide Door Assembly"

                                BOM_AddRouteCodes(routing, "Bradedor MultiSlide Door", 98, 0, 0)

                            Case "VistaLuxe Door Assembly"
                                ' The wrapping's own route needs at least one part. Its children
                                ' are routed regardless, with sill wrappings taking the VistaLuxe
                                ' sill route instead of the door route.
                                If (currentAssembly.Parts.Count > 0) Then
                                    If (JamsSJParam = "Sill") Then
                                        BOM_AddRouteCodes(routing, "Bradedor VistaLuxe Door Sills", 197, 0, 0)
                                    Else
                                        BOM_AddRouteCodes(routing, "Bradedor VistaLuxe Door Assembly", 178, 0, 0)
                                    End If
                                End If

                                If Not ProductName = "Mull Components" Then

                                    For Each CurrentSubAssembly_CGI As MultilevelBom In Common.MultiLevelBOM(FrameAssemblySSDCCounter)
                                        Dim RoutingVLD As ArrayList
                                        RoutingVLD = CurrentSubAssembly_CGI.Routing

                                        If (JamsSJParam = "Sill") Then
                                            BOM_AddRouteCodes(RoutingVLD, "Bradedor VistaLuxe Door Sills", 197, 0, 0)
                                        Else
                                            BOM_AddRouteCodes(RoutingVLD, "Bradedor VistaLuxe Door Assembly", 178, 0, 0)
                                        End If


                                    Next
                                End If

                            Case "VistaLuxe Window Assembly", "Bradedor VistaLuxe Oversized"
                                ' VistaLuxe window wrappings with parts take route 179, and sills
                                ' add the VistaLuxe sill route. Children of non-mull wrappings get
                                ' the same pair.
                                If (currentAssembly.Parts.Count > 0) Then
                                    BOM_AddRouteCodes(routing, "Bradedor VistaLuxe Window Assembly", 179, 0, 0)
                                    If (JamsSJParam = "Sill") Then
                                        BOM_AddRouteCodes(routing, "Bradedor VistaLuxe Door Sills", 197, 0, 0)
                                    End If
                                End If

                                If Not ProductName = "Mull Components" Then

                                    For Each CurrentSubAssembly_CGI As MultilevelBom In Common.MultiLevelBOM(FrameAssemblySSDCCounter)
                                        Dim RoutingCGI As ArrayList
                                        RoutingCGI = CurrentSubAssembly_CGI.Routing

                                        BOM_AddRouteCodes(RoutingCGI, "Bradedor VistaLuxe Window Assembly", 179, 0, 0)
                                        If (JamsSJParam = "Sill") Then
                                            BOM_AddRouteCodes(RoutingCGI, "Bradedor VistaLuxe Door Sills", 197, 0, 0)
                                        End If
                                    Next
                                End If

                            Case "Fort Collins Window and Door Assembly"
                                BOM_AddRouteCodes(routing, "Fort Collins Assembly and Finaling", 133, 0, 0)

                            Case "Exterior Door Assembly"
                                ' Swing door wrappings with parts take route 91; sills take the
                                ' sill route 110 as well. Children of non-mull wrappings follow
                                ' the same rule.
                                If (currentAssembly.Parts.Count > 0) Then
                                    If (JamsSJParam <> "Sill") Then
                                        BOM_AddRouteCodes(routing, "Bradedor Swing Door Assembly", 91, 0, 0)
                                    Else
                                        BOM_AddRouteCodes(routing, "Bradedor Swing Door Sills", 110, 0, 0)
                                        BOM_AddRouteCodes(routing, "Bradedor Swing Door Assembly", 91, 0, 0)
                                    End If
                                End If

                                If Not ProductName = "Mull Components" Then

                                    For Each CurrentSubAssembly_CGI As MultilevelBom In Common.MultiLevelBOM(FrameAssemblySSDCCounter)
                                        Dim RoutingCGI As ArrayList
                                        RoutingCGI = CurrentSubAssembly_CGI.Routing
                                        If (JamsSJParam <> "Sill") Then
                                            BOM_AddRouteCodes(RoutingCGI, "Bradedor Swing Door Assembly", 91, 0, 0)
                                        Else
                                            BOM_AddRouteCodes(RoutingCGI, "Bradedor Swing Door Sills", 110, 0, 0)
                                            BOM_AddRouteCodes(RoutingCGI, "Bradedor Swing Door Assembly", 91, 0, 0)
                                        End If
                                    Next

                                End If

                            Case "Swing Door Transom Assembly"
                                ' Transom wrappings with parts take route 112 and the transom
                                ' view. Children of non-mull wrappings take them too.
                                If (currentAssembly.Parts.Count > 0) Then
                                    BOM_AddRouteCodes(routing, "Bradedor Door Transom Assembly", 112, 0, 0)
                                    Me.AddNewAssemblyInstruction(currentAssembly, "Releasing View", "2060W - Swing Door Transoms")
                                End If
                                If Not ProductName = "Mull Components" Then

                                    For Each CurrentSubAssembly_CGI As MultilevelBom In Common.MultiLevelBOM(FrameAssemblySSDCCounter)
                                        Dim RoutingCGI As ArrayList
                                        RoutingCGI = CurrentSubAssembly_CGI.Routing

                                        BOM_AddRouteCodes(RoutingCGI, "Bradedor Door Transom Assembly", 112, 0, 0)
                                        Me.AddNewAssemblyInstruction(CurrentSubAssembly_CGI, "Releasing View", "2060W - Swing Door Transoms")
                                    Next
                                End If

                            Case "Radius and Direct Set Assembly"

                                ' Radius wrappings take the radius code and view. Their children
                                ' are routed unless the wrapping is Mull Components that ships
                                ' loose; a not-shipping-loose mull wrapping still routes them.
                                BOM_AddRouteCodes(routing, "Bradedor Radius and Direct Set Assembly", 89, 0, 0)
                                Me.AddNewAssemblyInstruction(Common.MultiLevelBOM(FrameAssemblySSDCCounter), "Releasing View", "2066W - Radius and Direct Sets")

                                If Not ProductName = "Mull Components" Or noShipLoose = True Then
                                    Dim cc_Vista As Boolean = False
                                    ' cc_Vista is True when any window in the first window's
                                    ' sub-mull group is a non-complementary VistaLuxe Collection
                                    ' unit. Radius sill wrappings and their children then also get
                                    ' the VistaLuxe sill route.
                                    If Not smg Is Nothing Then
                                        For Each win1 As AWindow In smg.WIDs
                                            If win1.SeriesName = "VistaLuxe Collection" AndAlso Not CC_IsComplementaryProducts(win1) Then
                                                cc_Vista = True
                                            End If
                                        Next
                                    End If
                                    If JamsSJParam = "Sill" And cc_Vista = True Then
                                        BOM_AddRouteCodes(routing, "Bradedor VistaLuxe Door Sills", 197, 0, 0)
                                        Me.AddNewAssemblyInstruction(currentAssembly, "Releasing View", "2124W - VistaLuxe Door Sills")
                                    End If
                                    For Each CurrentSubAssembly_RadSq As MultilevelBom In Common.MultiLevelBOM(FrameAssemblySSDCCounter)

                                        Dim RoutingRad As ArrayList
                                        RoutingRad = CurrentSubAssembly_RadSq.Routing

                                        BOM_AddRouteCodes(RoutingRad, "Bradedor Radius and Direct Set Assembly", 89, 0, 0)
                                        Me.AddNewAssemblyInstruction(CurrentSubAssembly_RadSq, "Releasing View", "2066W - Radius and Direct Sets")
                                        If JamsSJParam = "Sill" And cc_Vista = True Then
                                            BOM_AddRouteCodes(RoutingRad, "Bradedor VistaLuxe Door Sills", 197, 0, 0)
                                        End If
                                    Next
                                End If

                            Case "Radius Door Assembly"
                                ' Radius door wrappings take route 169. A wrapping whose name
                                ' contains Sill adds the sill route, and casings or extension
                                ' jambs add the radius door sub-assembly code.
                                BOM_AddRouteCodes(routing, "Bradedor Radius Door Assembly", 169, 0, 0)

                                If Common.MultiLevelBOM(FrameAssemblySSDCCounter).Name.Contains("Sill") Then
                                    BOM_AddRouteCodes(routing, "Bradedor Swing Door Sills", 110, 0, 0)
                                End If

                                If JamsSJParam = "Exterior Casing/Accessories" Or JamsSJParam = "Interior Casing/Accessories" Or JamsSJParam = "Extension Jambs" Then
                                    BOM_AddRouteCodes(routing, "Bradedor Radius Door Sub Assembly", 187, 0, 0)
                                End If

                            Case "Double Hung Assembly"
                                ' Double hung and sliding window wrappings route themselves, and
                                ' their children when the wrapping is not Mull Components.
                                BOM_AddRouteCodes(routing, "Bradedor Double Hung Assembly", 116, 0, 0)
                                If Not ProductName = "Mull Components" Then

                                    For Each CurrentSubAssembly_DH As MultilevelBom In Common.MultiLevelBOM(FrameAssemblySSDCCounter)
                                        Dim RoutingDH As ArrayList
                                        RoutingDH = CurrentSubAssembly_DH.Routing
                                        BOM_AddRouteCodes(RoutingDH, "Bradedor Double Hung Assembly", 116, 0, 0)
                                    Next
                                End If

                            Case "Sliding Window Assembly"
                                BOM_AddRouteCodes(routing, "Bradedor Sliding Window Assembly", 202, 0, 0)
                                If Not ProductName = "Mull Components" Then

                                    For Each CurrentSubAssembly_SW As MultilevelBom In Common.MultiLevelBOM(FrameAssemblySSDCCounter)
                                        Dim RoutingSW As ArrayList
                                        RoutingSW = CurrentSubAssembly_SW.Routing
                                        BOM_AddRouteCodes(RoutingSW, "Bradedor Sliding Window Assembly", 202, 0, 0)
                                    Next
                                End If

                            Case "Casement Assembly", "Casement Push Out Assembly"
                                ' Mull Components wrappings on casement lines get nothing in this
                                ' Select. Other casement wrappings and their children take one
                                ' route from the first window's casement chain.
                                If Not ProductName = "Mull Components" Then
                                    If isCasementUltraSingleBox Then
                                        BOM_AddRouteCodes(routing, "Bradedor Casement Ultra Single Box Assembly", 215, 0, 0)

                                        For Each CurrentSubAssembly_C As MultilevelBom In Common.MultiLevelBOM(FrameAssemblySSDCCounter)
                                            Dim RoutingC As ArrayList
                                            RoutingC = CurrentSubAssembly_C.Routing
                                            BOM_AddRouteCodes(RoutingC, "Bradedor Casement Ultra Single Box Assembly", 215, 0, 0)
                                        Next
                                    ElseIf returnProductTree = "French Casement" Then
                                        BOM_AddRouteCodes(routing, "Bradedor French Casement Assembly", 228, 0, 0)

                                        For Each CurrentSubAssembly_C As MultilevelBom In Common.MultiLevelBOM(FrameAssemblySSDCCounter)
                                            Dim RoutingC As ArrayList
                                            RoutingC = CurrentSubAssembly_C.Routing
                                            BOM_AddRouteCodes(RoutingC, "Bradedor French Casement Assembly", 228, 0, 0)
                                        Next
                                    ElseIf ProductCode.Contains("Push Out") Then
                                        BOM_AddRouteCodes(routing, "Bradedor Push Out Casement Assembly", 226, 0, 0)

                                        For Each CurrentSubAssembly_C As MultilevelBom In Common.MultiLevelBOM(FrameAssemblySSDCCounter)
                                            Dim RoutingC As ArrayList
                                            RoutingC = CurrentSubAssembly_C.Routing
                                            BOM_AddRouteCodes(RoutingC, "Bradedor Push Out Casement Assembly", 226, 0, 0)
                                        Next
                                    Else
                                        BOM_AddRouteCodes(routing, "Bradedor Casement Assembly", 115, 0, 0)

                                        For Each CurrentSubAssembly_C As MultilevelBom In Common.MultiLevelBOM(FrameAssemblySSDCCounter)
                                            Dim RoutingC As ArrayList
                                            RoutingC = CurrentSubAssembly_C.Routing
                                            BOM_AddRouteCodes(RoutingC, "Bradedor Casement Assembly", 115, 0, 0)
                                        Next
                                    End If
                                End If

                            Case "KKRON Prep"
                                ' KKRON Prep wrappings take route 122, passed to children of
                                ' non-mull wrappings.
                                BOM_AddRouteCodes(routing, "Bradedor KKRON Prep", 122, 0, 0)
                                If Not ProductName = "Mull Components" Then
                                    For Each CurrentSubAssembly_KP As MultilevelBom In Common.MultiLevelBOM(FrameAssemblySSDCCounter)
                                        Dim RoutingKP As ArrayList
                                        RoutingKP = CurrentSubAssembly_KP.Routing
                                        BOM_AddRouteCodes(RoutingKP, "Bradedor KKRON Prep", 122, 0, 0)
                                    Next
                                End If

                        End Select

                        'routing for mull components
                        If ProductName = "Mull Components" Then
                            ' Each child of the Mull Components wrapping is routed by its own
                            ' wrapping production line, not by the parent's. Several lines also
                            ' add their view to the child.
                            For Each CurrentSubAssembly As MultilevelBom In Common.MultiLevelBOM(FrameAssemblySSDCCounter)
                                Dim RoutingMullComp As ArrayList
                                RoutingMullComp = CurrentSubAssembly.Routing

                                Dim ProductlineUnit_Mull_End As String
                                ProductlineUnit_Mull_End = GetProductionLine_Wrapping_Wood(Common, CurrentSubAssembly)

                                Select Case ProductlineUnit_Mull_End
                                    Case "Folding Door Assembly"
                                        BOM_AddRouteCodes(RoutingMullComp, "Bradedor Folding Door Assembly", 65, 0, 0)
                                    Case "Sliding Patio Door Assembly"
                                        BOM_AddRouteCodes(RoutingMullComp, "Bradedor Sliding Patio Assembly", 78, 0, 0)
                                    Case "MultiSlide Door Assembly"
                                        BOM_AddRouteCodes(RoutingMullComp, "Bradedor MultiSlide Door", 98, 0, 0)
                                    Case "VistaLuxe Door Assembly"
                                        BOM_AddRouteCodes(RoutingMullComp, "Bradedor VistaLuxe Door Assembly", 178, 0, 0)
                                    Case "VistaLuxe Window Assembly", "Bradedor VistaLuxe Oversized"
                                        BOM_AddRouteCodes(RoutingMullComp, "Bradedor VistaLuxe Window Assembly", 179, 0, 0)
                                        ' A VistaLuxe window mull child also puts the VistaLuxe
                                        ' window view on the first wrapping.
                                        Me.AddNewAssemblyInstruction(CurrentSubAssembly, "Releasing View", "2052W - VistaLuxe Windows")
                                        If Common.MultiLevelBOM.Count > 0 Then
                                            Me.AddNewAssemblyInstruction(Common.MultiLevelBOM(0), "Releasing View", "2052W - VistaLuxe Windows")
                                        End If
                                    Case "Fort Collins Window and Door Assembly"
                                        BOM_AddRouteCodes(RoutingMullComp, "Fort Collins Assembly and Finaling", 133, 0, 0)
                                    Case "Exterior Door Assembly"
                                        BOM_AddRouteCodes(RoutingMullComp, "Bradedor Swing Door Assembly", 91, 0, 0)
                                    Case "Swing Door Transom Assembly"
                                        BOM_AddRouteCodes(RoutingMullComp, "Bradedor Door Transom Assembly", 112, 0, 0)
                                    Case "Radius and Direct Set Assembly"
                                        BOM_AddRouteCodes(RoutingMullComp, "Bradedor Radius and Direct Set Assembly", 89, 0, 0)
                                        Me.AddNewAssemblyInstruction(CurrentSubAssembly, "Releasing View", "2066W - Radius and Direct Sets")
                                    Case "Radius Door Assembly"
                                        BOM_AddRouteCodes(RoutingMullComp, "Bradedor Radius Door Assembly", 169, 0, 0)
                                        Me.AddNewAssemblyInstruction(CurrentSubAssembly, "Releasing View", "2103W - Bradedor Radius Doors")
                                    Case "Double Hung Assembly"
                                        BOM_AddRouteCodes(RoutingMullComp, "Bradedor Double Hung Assembly", 116, 0, 0)
                                        Me.AddNewAssemblyInstruction(CurrentSubAssembly, "Releasing View", "2077W - Bradedor Double Hung")
                                    Case "Sliding Window Assembly"
                                        BOM_AddRouteCodes(RoutingMullComp, "Bradedor Sliding Window Assembly", 202, 0, 0)
                                        Me.AddNewAssemblyInstruction(CurrentSubAssembly, "Releasing View", "2131W - Bradedor Sliding Window")
                                    Case "Casement Assembly", "Casement Push Out Assembly"
                                        ' Casement mull children follow the French and Push Out
                                        ' tests only. There is no ultra single box case here.
                                        If returnProductTree = "French Casement" Then
                                            BOM_AddRouteCodes(RoutingMullComp, "Bradedor French Casement Assembly", 228, 0, 0)
                                            Me.AddNewAssemblyInstruction(CurrentSubAssembly, "Releasing View", "2176W - Push Out and French Casements")
                                        ElseIf ProductCode.Contains("Push Out") Then
                                            BOM_AddRouteCodes(RoutingMullComp, "Bradedor Push Out Casement Assembly", 226, 0, 0)
                                            Me.AddNewAssemblyInstruction(CurrentSubAssembly, "Releasing View", "2176W - Push Out and French Casements")
                                        Else
                                            BOM_AddRouteCodes(RoutingMullComp, "Bradedor Casement Assembly", 115, 0, 0)
                                            Me.AddNewAssemblyInstruction(CurrentSubAssembly, "Releasing View", "2079W - Bradedor Casements")
                                        End If
                                    Case "KKRON Prep"
                                        BOM_AddRouteCodes(RoutingMullComp, "Bradedor KKRON Prep", 122, 0, 0)
                                End Select
                            Next
                        End If


                    End If

                    ' Wrapping labor is built from fixed increments. Example: an Exterior
                    ' Casing/Accessories wrapping that has exterior and interior casing applied,
                    ' with J in the exterior answer and interior casing other than None, gets 0.21
                    ' + 0.13 + 0.12 = 0.46. Other names in this group, such as Sill, stay at 0.
                    LaborPointsWrapping = 0

                    If ProductName = "Exterior Casing/Accessories" Then
                        LaborPointsWrapping = LaborPointsWrapping + 0.21
                    End If

                    ' The J test is a case-sensitive substring test. An applied casing without a
                    ' J, other than No Casing, adds 0.2 instead of 0.13.
                    If Apply_Ext_Cas_Acc = "Yes" And Exterior_Accessories.Contains("J") And ProductName = "Exterior Casing/Accessories" Then
                        LaborPointsWrapping = LaborPointsWrapping + 0.13
                    ElseIf Apply_Ext_Cas_Acc = "Yes" And Not Exterior_Accessories = "No Casing" And ProductName = "Exterior Casing/Accessories" Then
                        LaborPointsWrapping = LaborPointsWrapping + 0.2
                    End If

                    If Apply_Int_Cas_Acc = "Yes" And Not Interior_Accessories = "None" And Not Exterior_Accessories = "No Casing" And ProductName = "Exterior Casing/Accessories" Then
                        LaborPointsWrapping = LaborPointsWrapping + 0.12
                    End If

                    If (UnitOptions_Carpentry_HorzMullConnection = "Spread Mull" Or UnitOptions_Carpentry_VerticalMullConnection = "Spread Mull") And ProductName = "Mull Components" Then
                        LaborPointsWrapping = LaborPointsWrapping + 1
                    ElseIf ProductName = "Mull Components" Then
                        LaborPointsWrapping = LaborPointsWrapping + 0.25
                    End If

                    ' Not applies only to the first comparison, so labor items are added for every
                    ' wrapping line except VistaLuxe Door Assembly, including wrappings whose
                    ' labor is 0.
                    If Not ProductlineUnit_Wrapping = "VistaLuxe Door Assembly" Or ProductlineUnit_Wrapping = "VistaLuxe Window Assembly" Or ProductlineUnit_Wrapping = "Bradedor VistaLuxe Oversized" Then

                        LaborPointsInstruction = New MultilevelBomInstruction("Labor", LaborPointsWrapping)
                        currentAssembly.Instructions.Add(LaborPointsInstruction)

                        Dim LaborPartVistaLuxe As New MultilevelBomPart("Bradedor Labor", LaborPointsWrapping)
                        currentAssembly.Parts.Add(LaborPartVistaLuxe)

                        Dim OverheadPartVistaLuxe As New MultilevelBomPart("Bradedor Overhead", LaborPointsWrapping)
                        currentAssembly.Parts.Add(OverheadPartVistaLuxe)


                        ' Mulled groups get their capacity of 1 here, which matches the frame step
                        ' giving 1 only to unmulled frames.
                        If smg.Mulls.Count > 0 And ProductName = "Mull Components" Then

                            Dim temp As New MultilevelBomInstruction("Capacity Labor Points", 1)
                            currentAssembly.Instructions.Add(temp)

                        End If

                    End If

                Case "Accessory Pack"
                    ' Accessory packs get only a route for folding door, multi-slide, VistaLuxe
                    ' door or VistaLuxe window lines. They get no labor.
                    If ProductlineUnit_Wrapping = "Folding Door Assembly" Then
                        BOM_AddRouteCodes(routing, "Bradedor Folding Door Assembly", 65, 0, 0)
                    ElseIf ProductlineUnit_Wrapping = "MultiSlide Door Assembly" Then
                        BOM_AddRouteCodes(routing, "Bradedor MultiSlide Door", 98, 0, 0)
                    ElseIf ProductlineUnit_Wrapping = "VistaLuxe Door Assembly" Then
                        BOM_AddRouteCodes(routing, "Bradedor VistaLuxe Door Assembly", 178, 0, 0)
                    ElseIf ProductlineUnit_Wrapping = "VistaLuxe Window Assembly" Or ProductlineUnit_Wrapping = "Bradedor VistaLuxe Oversized" Then
                        BOM_AddRouteCodes(routing, "Bradedor VistaLuxe Window Assembly", 179, 0, 0)
                    End If

                Case "Bow/Bay Accessories"
                    ' Bow/Bay Accessories get a fixed 4 labor points, written as the Labor
                    ' instruction and as both the labor and overhead part quantities.
                    LaborPointsWrapping = 4
                    LaborPointsInstruction = New MultilevelBomInstruction("Labor", LaborPointsWrapping)
                    currentAssembly.Instructions.Add(LaborPointsInstruction)

                    Dim LaborPartBowBay As New MultilevelBomPart("Bradedor Labor", LaborPointsWrapping)
                    currentAssembly.Parts.Add(LaborPartBowBay)

                    Dim OverheadPartBowBay As New MultilevelBomPart("Bradedor Overhead", LaborPointsWrapping)
                    currentAssembly.Parts.Add(OverheadPartBowBay)

            End Select

            ' Any wrapping still without a Releasing View takes grille and passes it to its
            ' children. This is the only place grille reaches wrappings that had no view of their
            ' own.
            If currentAssembly.Instructions("Releasing View") Is Nothing Then
                Me.AddNewAssemblyInstruction(currentAssembly, "Releasing View", grille)
                AddAssembyInstructionToAllSubassemblies(currentAssembly, currentAssembly.Instructions("Releasing View"))
            End If

        Next


    End Sub

#End Region


End Class
