' Builds bill-of-materials parts for one top-level window or door unit by walking the unit's
' multilevel BOM nodes and handing each node to the part builders that match its node name, its
' product name, its series and a few configuration answers. Before the loop it fetches the unit's
' configuration segments, then reads the product name and three unit-level answers once, and
' reuses them for every node. Frame, panel, sash and astragal nodes get paint first and then their
' product-specific builders. Jambliner, slider-track and unit nodes get builders without paint.
' The configuration segments go to the frame builders and to some sash, jambliner, track and
' transom astragal builders, while the panel builders and the door astragal builder receive only
' the unit and the node.
Imports System.Data.OleDb


Imports ZALDETIA.Shapes
Imports WeltaRia.VSAPKLibrary
Imports ZALDETIA.Components.Logic
Imports ZALDETIA.Components
Imports ZALDETIA.Components.GeometricHardware

Imports TormeVex

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Nothing is returned and the unit is not reassigned here; all work is done by the builders
    ''' called for each node.
    ''' </summary>
    Public Sub WoodWindowGeoBom(ByRef oWindow As AWindow)
        Dim bOnDevLocalServer As Boolean

        ' Read once up front, this flag is used only in the inswing casement and tilt-turn frame
        ' branch, together with the user name.
        bOnDevLocalServer = CC_IsUserOnDevServer(oWindow)

        Dim oConfigs2() As CompSegment

        ' Compared with one specific user name in that same branch; any other user, or that user
        ' off the development server, takes the older casement frame path.
        Dim sUserName As String = UserObject.UserName.ToString
        ' The configuration lookup takes a window list, so the single unit is wrapped in a
        ' one-element array at index 0 to build that list.
        Dim oWindowArray2(0) As AWindow
        oWindowArray2(0) = oWindow

        Dim oMLB As TormeVex.MultilevelBom
        Dim sTmpString As String

        ' A unit with any non-empty sub-unit name is skipped, so parts are created only for units
        ' whose sub-unit name is empty.
        If oWindow.SubUnitName <> "" Then
            Exit Sub
        End If


        ' The three boolean flags are passed as they stand; the one resulting segment array is
        ' shared by every builder call below that takes configurations.
        oConfigs2 = GetConfigurationsCompSegs_ADPTempWorkaround(New WindowList(oWindowArray2), False, False, True)

        ' With no configuration segments, no parts are created at all, not even paint, because
        ' this exit comes before the node list is built.
        If oConfigs2 Is Nothing Then
            Exit Sub
        End If


        Dim sWindowProductName As String
        Dim sSashMaterial As String
        Dim sFrameTypeValue As String
        Dim sModelValue As String


        ' The product name drives every inner Select below; a product name that matches none of a
        ' Select's cases adds nothing beyond the paint already added for that node.
        sWindowProductName = CustomString("ReturnWindowProductName", Nothing, oWindow)
        ' These unit-level answers are compared by exact equality later, except the steel test on
        ' sash material and one frame-type test, which use Contains.
        sSashMaterial = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Sash Material", True, "")
        sFrameTypeValue = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "")
        sModelValue = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")

        Dim oLst As ArrayList
        ' Each element is taken as a MultilevelBom in the loop, and only its name picks the outer
        ' case below.
        oLst = CreateMLBList(oWindow, Nothing)
        For Each oMLB In oLst
            sTmpString = oMLB.Name

            ' Node names must match these literals exactly; a name that is not listed, such as
            ' "Panel 17", gets neither paint nor parts.
            Select Case sTmpString
                ' For frame nodes paint is added first, then the frame parts chosen by product
                ' name.
                Case "Frame"
                    CreateBOMParts_Paint(oWindow, oMLB)

                    Select Case sWindowProductName
                        Case "Folding Door", "Folding Window"
                            CreateBOMParts_FoldingDoorFrame(oWindow, oMLB, oConfigs2)
                            CreateBOMParts_FoldingDoorSill(oWindow, oMLB, oConfigs2)
                        ' Both the patio door frame builder and its sidelite frame builder are
                        ' called for every sliding door name listed here.
                        Case "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"
                            CreateBOMParts_SlidingPatioDoorFrame(oWindow, oMLB, oConfigs2)
                            CreateBOMParts_SlidingPatioDoorFrame_Sidelite(oWindow, oMLB, oConfigs2)

                        Case "Multi Slide Door"
                            CreateBOMParts_MultiSlideDoorFrame(oWindow, oMLB, oConfigs2)

                        Case "Exterior Swinging Door", "Commercial Swinging Door"
                            ' Here the series string tested first (the first series) gets its own
                            ' frame only when the unit is not a complementary product; a
                            ' complementary unit of that series also fails the second series test,
                            ' so it ends in the generic exterior door frame.
                            If oWindow.SeriesName = "VistaLuxe Collection" AndAlso CC_IsComplementaryProducts(oWindow) = False Then
                                'VistaLuxe
                                CreateBOMParts_VistaLuxeExteriorDoor_Frame(oWindow, oMLB, oConfigs2)

                            ElseIf oWindow.SeriesName = "Vivante Windows and Doors" Then
                                'Vivante
                                CreateBOMParts_VivanteExteriorDoor_Frame(oWindow, oMLB, oConfigs2)

                            Else
                                'UID134
                                CreateBOMParts_ExteriorDoor_Frame(oWindow, oMLB, oConfigs2)
                            End If

                        Case "Pivot Door"
                            CreateBOMParts_PivotDoor_Frame(oWindow, oMLB, oConfigs2)

                        Case "Lift and Slide Door"
                            ' Only the second series gets a frame builder here; for any other
                            ' series a lift-and-slide frame node receives paint and nothing else.
                            If oWindow.SeriesName = "Vivante Windows and Doors" Then
                                CreateBOMParts_VivanteLiftSlideDoor_Frame(oWindow, oMLB, oConfigs2)
                            End If

                        ' Series checks run in order: the first series (non-complementary) splits
                        ' again on its direct-set test, the second series uses its casement frame,
                        ' and every other unit picks a frame by frame type.
                        Case "Casement", "Awnings", "Casement/Awning Picture", "Casement/Awning Transom", "Casement/Awning Corner Units"
                            If oWindow.SeriesName = "VistaLuxe Collection" AndAlso CC_IsComplementaryProducts(oWindow) = False Then
                                If CC_IsVistaLuxeCasementAwningDirectSet(oWindow) Then
                                    CreateBOMParts_VistaLuxeCasementAwningDirectSet_Frame(oWindow, oMLB, oConfigs2)
                                Else
                                    CreateBOMParts_VistaLuxeCasementAwning_Frame(oWindow, oMLB, oConfigs2)
                                End If

                            ElseIf oWindow.SeriesName = "Vivante Windows and Doors" Then
                                CreateBOMParts_VivanteCasement_Frame(oWindow, oMLB, oConfigs2)
                            Else
                                ' This is a substring test, so any frame type whose text includes
                                ' "Direct Set" builds the transom/studio/picture frame with the
                                ' product name; other frame types build the new casement frame.
                                If sFrameTypeValue.Contains("Direct Set") Then
                                    CreateBOMParts_TransomsStudioPicture_Frame_NEW(oWindow, oMLB, oConfigs2, sWindowProductName)
                                Else
                                    CreateBOMParts_CasementFrame_NEW(oWindow, oMLB, oConfigs2)
                                End If
                            End If

                        Case "Inswing Casement", "Tilt-Turn"
                            ' Both conditions must hold for the new casement frame, and And
                            ' evaluates both; otherwise the old casement frame is built and
                            ' casement stops are added after it.
                            If bOnDevLocalServer And sUserName = "devuser" Then
                                CreateBOMParts_CasementFrame_NEW(oWindow, oMLB, oConfigs2)
                            Else
                                CreateBOMParts_CasementFrame_OLD(oWindow, oMLB, oConfigs2)
                                CreateBOMParts_CasementStops(oWindow, oMLB, oConfigs2)
                            End If
                        Case "Direct Set", "Direct Set Corner Units"
                            ' Unlike the casement branch, no complementary check is made here, so
                            ' any first series unit uses its direct-set frame; units of neither
                            ' series get only paint.
                            If oWindow.SeriesName = "VistaLuxe Collection" Then
                                CreateBOMParts_VistaLuxeDirectSet_Frame(oWindow, oMLB, oConfigs2)
                            ElseIf oWindow.SeriesName = "Vivante Windows and Doors" Then
                                CreateBOMParts_VivanteDirectSet_Frame(oWindow, oMLB, oConfigs2)
                            End If

                        ' These four products share one frame builder with no series or answer
                        ' test.
                        Case "Double Hung", "Single Hung", "Pocket Window", "Sash Kits"

                            CreateBOMParts_DoubleHung_Frame(oWindow, oMLB, oConfigs2)
                        Case "French Casement"
                            If oWindow.SeriesName = "Vivante Windows and Doors" Then
                                CreateBOMParts_VivanteCasement_Frame(oWindow, oMLB, oConfigs2)
                            Else
                                CreateBOMParts_CasementFrame_NEW(oWindow, oMLB, oConfigs2)
                            End If
                        Case "Inswing French Casement"
                            CreateBOMParts_CasementFrame_OLD(oWindow, oMLB, oConfigs2)
                            CreateBOMParts_CasementStops(oWindow, oMLB, oConfigs2)
                        Case "Double/Single Hung Studio", "Double/Single Hung Transom", _
                         "Double Hung Studio", "Single Hung Studio"

                            If oWindow.SeriesName = "Vivante Windows and Doors" Then
                                CreateBOMParts_VivanteCasement_Frame(oWindow, oMLB, oConfigs2)
                            Else
                                CreateBOMParts_TransomsStudioPicture_Frame_NEW(oWindow, oMLB, oConfigs2, sWindowProductName)
                            End If

                        Case "Sliding Door Transom"
                            If oWindow.SeriesName = "Vivante Windows and Doors" Then
                                CreateBOMParts_VivanteCasement_Frame(oWindow, oMLB, oConfigs2)
                            Else
                                ' Example: frame type "Sash Set" with model "Match Push Out
                                ' Profile" builds the new casement frame; "Sash Set" with any
                                ' other model, or any other frame type, builds the
                                ' transom/studio/picture frame.
                                If sFrameTypeValue = "Sash Set" AndAlso (sModelValue = "Match Crank Out Profile" Or _
                                 sModelValue = "Match Push Out Profile") Then

                                    CreateBOMParts_CasementFrame_NEW(oWindow, oMLB, oConfigs2)
                                Else
                                    CreateBOMParts_TransomsStudioPicture_Frame_NEW(oWindow, oMLB, oConfigs2, sWindowProductName)
                                End If
                            End If

                        Case "Swinging Door Transom"
                            ' For a non-complementary first series unit, an exact "Direct Set"
                            ' frame type builds the direct-set frame and every other frame type
                            ' builds that series' exterior door frame; otherwise the four transom
                            ' checks are joined with Or, which calls all four every time.
                            If oWindow.SeriesName = "VistaLuxe Collection" AndAlso CC_IsComplementaryProducts(oWindow) = False Then
                                If sFrameTypeValue = "Direct Set" Then
                                    CreateBOMParts_VistaLuxeDirectSet_Frame(oWindow, oMLB, oConfigs2)
                                Else
                                    CreateBOMParts_VistaLuxeExteriorDoor_Frame(oWindow, oMLB, oConfigs2)
                                End If
                            ElseIf CC_IsUID134Transom(oWindow) Or CC_IsUID214Transom(oWindow) Or _
                              CC_IsVLID134Transom(oWindow) Or CC_IsVLID214Transom(oWindow) Then

                                ' A transom that passes any one of the four checks reuses the
                                ' exterior door frame builder.
                                CreateBOMParts_ExteriorDoor_Frame(oWindow, oMLB, oConfigs2)
                            Else
                                If sFrameTypeValue = "Sash Set" AndAlso (sModelValue = "Match Crank Out Profile" Or _
                                     sModelValue = "Match Push Out Profile") Then

                                    CreateBOMParts_CasementFrame_NEW(oWindow, oMLB, oConfigs2)
                                Else
                                    CreateBOMParts_TransomsStudioPicture_Frame_NEW(oWindow, oMLB, oConfigs2, sWindowProductName)
                                End If
                            End If


                        ' Only the exact model "Traditional" selects the traditional slider frame;
                        ' every other model, including an empty answer, builds the sliding window
                        ' frame.
                        Case "Single Sliding Window", "Double Sliding Window", "Triple Sliding Window", "Quad Sliding Window"
                            If sModelValue = "Traditional" Then
                                CreateBOMParts_Sliders_Frame(oWindow, oMLB, oConfigs2)
                            Else
                                CreateBOMParts_SlidingWindow_Frame(oWindow, oMLB, oConfigs2)

                            End If

                    End Select


                ' Twenty panel names are handled, "Panel 1" to "Panel 16" and "Construction Panel
                ' 1" to "Construction Panel 4"; none of the panel builders receives the
                ' configuration segments.
                Case "Panel 1", "Panel 2", "Panel 3", "Panel 4", "Panel 5", "Panel 6", "Panel 7", _
                "Panel 8", "Panel 9", "Panel 10", "Panel 11", "Panel 12", "Panel 13", "Panel 14", _
                "Panel 15", "Panel 16", "Construction Panel 1", "Construction Panel 2", "Construction Panel 3", _
                "Construction Panel 4"
                    CreateBOMParts_Paint(oWindow, oMLB)

                    ' Products in an empty case below, and any product not listed, get only the
                    ' paint added above for a panel node.
                    Select Case sWindowProductName
                        Case "Folding Door", "Folding Window", "Multi Slide Door"

                            CreateBOMParts_StileAndRailDoorPanels(oWindow, oMLB)
                            CreateBOMParts_ExteriorDoorGlazingBead(oWindow, oMLB)
                            CreateBOMParts_ExteriorDoorRaisedPanelRaisedMoulding(oWindow, oMLB)

                        Case "Exterior Swinging Door", "Commercial Swinging Door", "Pivot Door"

                            ' Sash material is tested before series, so a fiberglass door of any
                            ' series uses fiberglass panels and skips the glazing bead and raised
                            ' moulding builders.
                            If sSashMaterial = "Fiberglass" Then
                                CreateBOMParts_FiberglassDoorPanels(oWindow, oMLB)

                            ElseIf oWindow.SeriesName = "Vivante Windows and Doors" Then
                                ' The second series gets its own stile-and-rail panels and the
                                ' door glazing bead, but not the raised panel moulding that the
                                ' other branch adds.
                                CreateBOMParts_VivanteStileAndRailDoorPanels(oWindow, oMLB)
                                CreateBOMParts_ExteriorDoorGlazingBead(oWindow, oMLB)


                            Else
                                'UID134
                                CreateBOMParts_StileAndRailDoorPanels(oWindow, oMLB)
                                CreateBOMParts_ExteriorDoorGlazingBead(oWindow, oMLB)
                                CreateBOMParts_ExteriorDoorRaisedPanelRaisedMoulding(oWindow, oMLB)
                            End If
                        Case "Lift and Slide Door"

                        Case "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"

                            CreateBOMParts_StileAndRailDoorPanels(oWindow, oMLB)
                            CreateBOMParts_ExteriorDoorGlazingBead(oWindow, oMLB)
                            CreateBOMParts_ExteriorDoorRaisedPanelRaisedMoulding(oWindow, oMLB)

                        Case "Casement", "Awnings", "Inswing Casement", "Tilt-Turn", "Double Hung", "Single Hung", _
                        "Pocket Window", "Sash Kits", "French Casement", "Inswing French Casement", _
                        "Casement/Awning Picture", "Casement/Awning Transom", "Double/Single Hung Studio", "Double/Single Hung Transom", _
                        "Swinging Door Transom", "Sliding Door Transom", "Single Sliding Window", "Double Sliding Window", "Triple Sliding Window", "Quad Sliding Window"
                    End Select


                ' Twelve sash names are handled; "Casement/Awning Corner Units" has a frame case
                ' above but no sash case below, so its sash nodes get only paint.
                Case "Sash", "Sash - Left", "Sash - Right", "Sash - Center", "Sash - Center/Left", "Sash - Center/Right", "Sash - Top", "Sash - Bottom", _
                "Sash 1", "Sash 2", "Sash 3", "Sash 4"

                    CreateBOMParts_Paint(oWindow, oMLB)

                    Select Case sWindowProductName


                        Case "Folding Door", "Folding Window"
                            'this is for the sash on doors - and panels are ( sash parts)
                            CreateBOMParts_StileAndRailDoorPanels(oWindow, oMLB)
                            CreateBOMParts_ExteriorDoorGlazingBead(oWindow, oMLB)

                        Case "Exterior Swinging Door", "Commercial Swinging Door"

                        Case "Lift and Slide Door"

                        Case "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"

                            ' Sliding door sash nodes use the older patio door panel builder and
                            ' the general glazing bead, not the door glazing bead used for panel
                            ' nodes of the same product.
                            CreateBOMParts_SlidingPatioDoorPanels_Old(oWindow, oMLB)
                            CreateBOMParts_GlazingBead(oWindow, oMLB)

                        ' The series order matches the frame branch; the second series builds its
                        ' casement sash with no separate glazing bead call, while the other two
                        ' branches add glazing bead after the sash parts.
                        Case "Casement", "Awnings", "Casement/Awning Picture", "Casement/Awning Transom"
                            If oWindow.SeriesName = "VistaLuxe Collection" AndAlso CC_IsComplementaryProducts(oWindow) = False Then
                                CreateBOMParts_VistaLuxeCasementAwning_Sash(oWindow, oMLB, oConfigs2)
                                CreateBOMParts_GlazingBead(oWindow, oMLB)

                            ElseIf oWindow.SeriesName = "Vivante Windows and Doors" Then
                                CreateBOMParts_VivanteCasement_Sash(oWindow, oMLB, oConfigs2)
                            Else
                                CreateBOMParts_CasementSash_NEW(oWindow, oMLB, oConfigs2)
                                CreateBOMParts_GlazingBead(oWindow, oMLB)
                            End If
                        Case "Inswing Casement", "Tilt-Turn"
                        Case "Double Hung", "Single Hung", "Pocket Window", "Sash Kits"
                            ' Hung products build sash parts and then glazing bead, with no series
                            ' test.
                            CreateBOMParts_DoubleHung_Sash(oWindow, oMLB, oConfigs2)
                            CreateBOMParts_GlazingBead(oWindow, oMLB)

                        Case "French Casement", "Inswing French Casement"
                            If oWindow.SeriesName = "Vivante Windows and Doors" Then
                                CreateBOMParts_VivanteCasement_Sash(oWindow, oMLB, oConfigs2)
                            Else
                                CreateBOMParts_CasementSash_NEW(oWindow, oMLB, oConfigs2)
                                CreateBOMParts_GlazingBead(oWindow, oMLB)
                            End If

                        Case "Double/Single Hung Studio", "Double/Single Hung Transom", _
                        "Double Hung Studio", "Single Hung Studio", "Sliding Door Transom"

                            If oWindow.SeriesName = "Vivante Windows and Doors" Then
                                CreateBOMParts_VivanteCasement_Sash(oWindow, oMLB, oConfigs2)
                            Else
                                CreateBOMParts_TransomsStudioPicture_Sash(oWindow, oMLB, sWindowProductName)
                                'glazing bead splitting logic (GetopenCuts)
                                CreateBOMParts_GlazingBead(oWindow, oMLB)
                            End If
                        ' Unlike the casement sash branch, this first series test has no
                        ' complementary check.
                        Case "Swinging Door Transom"
                            'vistaluxe doors uses extruded glass beads, cannot be split
                            If oWindow.SeriesName = "VistaLuxe Collection" Then
                                CreateBOMParts_StileAndRailDoorPanels(oWindow, oMLB)
                                CreateBOMParts_ExteriorDoorGlazingBead(oWindow, oMLB)
                            Else
                                CreateBOMParts_TransomsStudioPicture_Sash(oWindow, oMLB, sWindowProductName)
                                'glazing bead splitting logic (GetopenCuts)
                                CreateBOMParts_GlazingBead(oWindow, oMLB)
                            End If
                        Case "Single Sliding Window", "Double Sliding Window", "Triple Sliding Window", "Quad Sliding Window"

                            ' Again only the exact model "Traditional" picks the traditional
                            ' slider sash; both branches add glazing bead after the sash parts.
                            If sModelValue = "Traditional" Then
                                CreateBOMParts_Sliders_Sash(oWindow, oMLB, oConfigs2)
                                CreateBOMParts_GlazingBead(oWindow, oMLB)
                            Else
                                CreateBOMParts_SlidingWindow_Sash(oWindow, oMLB, oConfigs2)
                                CreateBOMParts_GlazingBead(oWindow, oMLB)
                            End If

                    End Select
                ' Jambliner nodes get no paint; all three jambliner builders are called in this
                ' order for each of the four hung products.
                Case "Jambliner"
                    Select Case sWindowProductName
                        Case "Double Hung", "Single Hung", "Pocket Window", "Sash Kits"
                            CreateBOMParts_Hung_Jambliner(oWindow, oMLB, oConfigs2)
                            CreateBOMParts_PocketWindow_Jambliner(oWindow, oMLB, oConfigs2)
                            CreateBOMParts_MajestaDH_Jambliner(oWindow, oMLB, oConfigs2)
                    End Select

                ' Only double and triple sliding windows get track parts; track nodes of single
                ' and quad windows get nothing, and no paint is added for tracks.
                Case "Slider Window Tracks"
                    Select Case sWindowProductName
                        Case "Double Sliding Window", "Triple Sliding Window"
                            CreateBOMParts_Slider_Tracks(oWindow, oMLB, oConfigs2)
                    End Select

                ' Four astragal names are handled, each getting paint before any product-specific
                ' astragal parts.
                Case "Astragal", "Astragal 1", "Astragal 2", "Astragal 3"

                    CreateBOMParts_Paint(oWindow, oMLB)

                    Select Case sWindowProductName
                        Case "Folding Door", "Folding Window", "Multi Slide Door"
                            CreateBOMParts_DoorAstragals(oWindow, oMLB)

                        Case "Exterior Swinging Door", "Commercial Swinging Door" 'UID134
                            ' For swinging doors the second series adds no astragal parts here;
                            ' every other series uses the door astragal builder.
                            If oWindow.SeriesName = "Vivante Windows and Doors" Then

                            Else
                                CreateBOMParts_DoorAstragals(oWindow, oMLB)
                            End If


                        Case "Lift and Slide Door"

                        Case "Sliding Door", "SingleSlidingDoor", "DoubleSlidingDoor", "TripleSlidingDoor", "QuadSlidingDoor"

                        Case "Casement", "Awnings", "Inswing Casement", "Tilt-Turn", "Double Hung", "Single Hung", _
                        "Pocket Window", "Sash Kits", "French Casement", "Inswing French Casement"

                        Case "Casement/Awning Picture", "Casement/Awning Transom", "Double/Single Hung Studio", "Double/Single Hung Transom", _
                        "Swinging Door Transom", "Sliding Door Transom"
                            ' Transom and studio products pass the configuration segments and the
                            ' product name on to the transom astragal builder.
                            CreateBOMParts_TransomsAstragal(oWindow, oMLB, oConfigs2, sWindowProductName)

                        Case "Single Sliding Window", "Double Sliding Window", "Triple Sliding Window", "Quad Sliding Window"
                        Case Else
                            'may not have any parts
                    End Select

                    'steel door unit logic
                Case "Unit"
                    ' String.Contains is an ordinal, case-sensitive substring test, so any sash
                    ' material text including "Steel" adds the steel door unit parts; unit nodes
                    ' get no paint.
                    If sSashMaterial.Contains("Steel") Then
                        CreateBOMParts_SteelDoorUnits(oWindow, oMLB)
                    End If

            End Select

        Next


    End Sub

End Class
