Imports WeltaRia
Imports ZALDETIA.Controls.RenderControl
Imports ZALDETIA.Controls.RenderControl.Primes



Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

    ''' <summary>
    ''' Draws the unit in place of the generated drawing and reports True once a branch has produced
    ''' the final primes. Branches are tried in this order: multi-sash transom frames, entry, garden
    ''' and interior doors, other-shape units, the "Custom Panel Style w/ Glass" style, and then the
    ''' outlined picture box for parts, custom units and special-order items. False comes back when
    ''' no branch returned. That includes the Custom Panel Style w/ Glass branch, which only resizes
    ''' glass subunits.
    ''' </summary>
    Private Function DrawingOverriden(ByVal SourceWindow As Window) As Boolean

        '****************************************************************************************************
        ''This section is for using the Entry Doors Custom Panel Style & Interior Doors option set,
        ''instead of the preset Entry Door options for Product Type.
        ''It also handles Interior Bifold Doors, but not interior doors that are not bifold.

        Dim strDoorType As String
        Dim strDoorSwingType As String
        Dim strEntryDoorAlias As String
        Dim FoundEntryDoor As String
        Dim myEntryDoor As Parametric
        Dim UseImage As Boolean = False
        Dim blnImageFound As Boolean
        Try
            ' Any exception while reading the product type is swallowed. UseImage then stays False
            ' and strDoorType stays unset, so the unit is handled like a door that is neither
            ' entry nor garden.
            If InStr(SourceWindow.ProductType.ToString, "EntryDoor") > 0 Or _
                InStr(SourceWindow.ProductType.ToString, "GardenDoor") > 0 Then

                '----5/6/2018----
                'changes for Interior/Garden doors
                strDoorType = SourceWindow.ProductType.ToString
                ' UseImage gates the door branch together with the panel style. Entry and garden
                ' doors take that branch unless their style is "Custom Panel Style w/ Glass".
                ' Interior doors take it in either case.
                UseImage = True
                '----end----
            End If

        Catch ex As Exception
        End Try
        '----end remove----

        Dim CustomPanelStyle As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Panel Style", True)
        '****************************************************************************************************

        ''Units with several sashes in one transom frame are drawn by their own override functions.
        Dim strTransomSash As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Number of Sash in Transom Frame", True)
        ' Multi-sash transom frames are matched exactly on the back-end value and return at once,
        ' so no door, shape or picture-box branch runs for them.
        If strTransomSash = "2 Sash in 1 Frame" Then
            ' The override is named by strings, so renaming the target class or method is not
            ' caught when this file compiles.
            SourceWindow.LibraryObject.RunPKLibraryClassFunction(1013, "DrawingOverrideFunctions", "Draw2Sash1FrameProduct", New Object() {SourceWindow})
            Return True
        End If
        If strTransomSash = "3 Sash in 1 Frame" Then
            SourceWindow.LibraryObject.RunPKLibraryClassFunction(1013, "DrawingOverrideFunctions", "Draw3Sash1FrameProduct", New Object() {SourceWindow})
            Return True
        End If
        If strTransomSash = "4 Sash in 1 Frame" Then
            SourceWindow.LibraryObject.RunPKLibraryClassFunction(1013, "DrawingOverrideFunctions", "Draw4Sash1FrameProduct", New Object() {SourceWindow})
            Return True
        End If


        '''' <remarks>
        '''' Note:  This code block is to cover a debugging bug found in the Generated Script with regard to subunit numbers and prime drawing.  
        '''' At least a portion of the logic as written in the GeneratedScript region of this product is problematic when it comes to Operator assignments, and how it
        '''' relates to the algorithmic process of generating the DrawWindowLayers call at the end of the GeneratedScript process.
        '''' Because the user has this code entirely in their control, and because it is completely outside of the GeneratedScript, and because the GeneratedScript winds
        '''' up calling this region at the end of its process, for us, and for other programmers who will benefit from our example, this region is controlled as noted here.
        '''' As noted, there is presumptive logic for these draw commands, both by the logic writers in the GeneratedScript process, and also for the user Primes construction
        '''' process, itself.  In this case, for this unit, and for this code, we run into specific problems with regard to SubUnit numbers and prime draw sequences in conjunction with
        '''' the GeneratedScript code - because everything is ordered based on the SubUnit numbers like :
        '''' 1.1
        '''' 1.1.1
        '''' .
        '''' .
        '''' .
        '''' 1.2
        '''' 1.2.2
        '''' 1.2.3
        '''' 1.2.4
        '''' 1.2.5
        '''' 1.2.6
        '''' then
        '''' 1.3
        '''' and so on.
        '''' What this means is that based on a logic flow that will bring the correct drawing output, the prime calls must follow this same pattern as though you were to output the user Prime calls
        '''' while running into each subunit.  In our case, in the window itself, we wanted to output primes first, then output the layer containing the panel insert, then draw the pattern image on the
        '''' top layer.
        '''' Follow the rule the GenericScript Drawing process religiously with reference to the Subunit numbers, the levels of subunits, the order of the subunits in the Window.SubUnits collection, and
        '''' the way each affects the others.
        '''' </remarks>


   

        '****************************************************************************************************
        '** The next section deals with Non-Bifold Interior DOOR Construction.
        '****************************************************************************************************
        ''5/9/2018 - left this Interior Door code available for option use if desired.
        ''
        ''Deal with Interior doors that are also bifolds - primarily for its call to get bifold subunit 
        ''image names, etc., but, if we have already gotten the image names, no need to search again.
        If Drawing_UnitCheck(SourceWindow) And (UseImage And Not CustomPanelStyle = "Custom Panel Style w/ Glass" Or CSSharedFunctions.CC_IsInteriorDoor(SourceWindow)) Then
            '** also UseImage is False for Interior Door, ELSE is True.
            '****************************************************************************************************

            '''' <remarks>
            '''' if CGI+myQ,  build windows and glass contained in each window. BOTH should have subunit names containing "Glass".
            '''' </remarks>

            Dim strOperationVenting As String
            If SourceWindow.QuestionGroups("Unit Type") IsNot Nothing AndAlso SourceWindow.QuestionGroups("Unit Type").Questions("Operation / Venting") IsNot Nothing Then
                strOperationVenting = SourceWindow.QuestionGroups("Unit Type").Questions("Operation / Venting").CurrentStringValue
            End If

            If blnImageFound = False Then FoundEntryDoor = FindEntryDoorImageName(SourceWindow)


            '''' <remarks>
            '''' If we start drawing another prime set after this point, we must reset these again.
            '''' </remarks>
            SourceWindow.oPC.ClearPrimes()
            ' Only the window and its direct subunits are cleared here, and deeper subunits keep
            ' their primes. The picture-box branch below clears three levels.
            For Each AWin As Window In SourceWindow.SubUnits
                AWin.oPC.ClearPrimes()
            Next

            Dim strParaName As String = "EntryDoor"
            If InStr(SourceWindow.ProductType.ToString, ProductTypes.QuadDoor.ToString) > 0 Then
                If blnImageFound = True Then
                    strParaName = "QuadDoor"
                End If
            End If

            myEntryDoor = DataAccess.GetParametric(strParaName)

            '''' <remarks>
            '''' Create the Dimension Parameter, then
            '''' Call the DoorName from the Para, then
            '''' assign next a Filename to the parameter to be used.
            '''' </remarks>

            myEntryDoor = Drawing_AddDimensionParameters(SourceWindow, myEntryDoor)

            '****************************************************************************************************
            ''This section is for using the Entry Doors Custom Panel Style & Interior Doors option sets,
            ''instead of the preset Entry Door options for Product Type.

            ''Set startX & startY
            myEntryDoor.AddParameter("StartX", SourceWindow.StartX)
            myEntryDoor.AddParameter("StartY", SourceWindow.StartY)

            ' Facing is added only for Left or Right. Any other facing leaves the parameter unset.
            If SourceWindow.Facing = FacingTypes.Left Then
                myEntryDoor.AddParameter("Facing", "Left")
            ElseIf SourceWindow.Facing = FacingTypes.Right Then
                myEntryDoor.AddParameter("Facing", "Right")
            End If

            '**********************************

            '''' add new Panels Wide getfloat here after getting ParentWindowset sites.
            Dim npw As Single = 0
            Dim bifoldindoor As Boolean = False

            ' npw and the bifold flag are set only for interior doors. For entry and garden doors
            ' npw is still 0 here, so their alias comes from the product type name alone.
            If CSSharedFunctions.CC_IsInteriorDoor(SourceWindow) Then
                '''' <summary>
                '''' if the Unit IS an Interior Door, and the Unit Type is a Bifold, the number of panels wide should come from question, but
                '''' make sure you get the current control wide
                '''' </summary>
                '''' <remarks></remarks>
                If CSSharedFunctions.CC_IsInteriorBifoldDoor(SourceWindow) Then
                    bifoldindoor = True
                End If

                ' With no parent windowset or no "Number of Panels Wide" question, npw stays 0.
                If SourceWindow.ParentWindowset IsNot Nothing AndAlso SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                    npw = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                End If
            End If

            ''code was changed to accomodate interior doors which are <not> bifolds, and have Number of Panels Wide question values.
            If InStr(strDoorType, "Double") > 0 Or InStr(strDoorType, "GardenDoor") Or (npw = 2 And Not bifoldindoor) Or (npw = 4 And bifoldindoor) Then
                ' The order of these tests sets the precedence. A type name containing Double or
                ' GardenDoor, 2 non-bifold panels, or 4 bifold panels all map to Double before
                ' Triple and Quad are tested, so a 4-panel bifold is drawn as Double. Units whose
                ' product type holds neither EntryDoor nor GardenDoor leave strDoorType unset.
                ' InStr on Nothing returns 0, so those units are sorted by npw alone. The
                ' GardenDoor test uses the InStr position directly as a Boolean, so any nonzero
                ' position counts as a match.
                strEntryDoorAlias = "Double"
            ElseIf InStr(strDoorType, "Triple") > 0 Then
                strEntryDoorAlias = "Triple"
            ElseIf InStr(strDoorType, "Quad") > 0 Or npw = 4 And Not bifoldindoor Then
                ' And binds tighter than Or, so this reads as Quad in the type name, or 4 panels
                ' on a door that is not a bifold.
                strEntryDoorAlias = "Quad"
            ElseIf InStr(strDoorType, "SideLite") > 0 Then
                strEntryDoorAlias = "Sidelight"
            Else
                strEntryDoorAlias = "Single"
            End If


            '**********************************************************************************************************
            ''Added to make this function produce door images
            '''' set Door Type Para to "Single s or "Double" for the appropriate images wanted.
            ''QuadDoor, non-entry:  strEntryDoorAlias = "Double" (& "Quad = False")
            ''DoubleDoor, non-Entry strEntryDoorAlrias = "Double" (over-rides "Single")
            ''SingleDoor, non-Entry by default sets strEntryDoorAlias = "Single"

            myEntryDoor.AddParameter("Door Type", strEntryDoorAlias)
            '**********************************************************************************************************

            If Len(FoundEntryDoor) > 0 Then
                myEntryDoor.AddParameter("Pattern Image Name", FoundEntryDoor)
                myEntryDoor.AddParameter("Pattern Image Name 1", FoundEntryDoor)
            Else
                myEntryDoor.AddParameter("Pattern Image Name", "\\d.jpg")
                myEntryDoor.AddParameter("Pattern Image Name 1", "\\d.jpg")
            End If

            '********************3/17/2014 - for the interior door, 
            myEntryDoor.AddParameter("Door Type", "Single")
            '********************

            '''' Swing
            Dim myEntryDoorSwing As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit Type", "Swing Orientation", False)
            If InStr(strDoorSwingType, "Inswing") > 0 Then myEntryDoorSwing = "Inswing"
            If InStr(strDoorSwingType, "Outswing") > 0 Then myEntryDoorSwing = "Outswing"
            myEntryDoor.AddParameter("Swing", myEntryDoorSwing)

            '''' Frame/Sashes
            '''' Do not change FrameSideThickness as it is used to offset the 
            '''' frame position so that it overlaps the size of the panel wall
            myEntryDoor.AddParameter("Left Side", 0.25F)
            myEntryDoor.AddParameter("Right Side", 0.25F)
            myEntryDoor.AddParameter("Frame Side Thickness", 0.25F)
            myEntryDoor.AddParameter("Frame Head Thickness", 0.25F)
            myEntryDoor.AddParameter("Frame Sill Thickness", 0.25F)
            myEntryDoor.AddParameter("Common Side Thickness", 0.25F)

            ' Only the Sidelight, Single and Double aliases get Operation parameters. Triple and
            ' Quad add none here.
            Select Case strEntryDoorAlias
                Case "Sidelite", "Sidelight"
                    myEntryDoor.AddParameter("Operation 1", "None")
                Case "Single"
                    myEntryDoor.AddParameter("Operation 1", "None")
                Case "Double"
                    myEntryDoor.AddParameter("Operation 2", "None")
                    myEntryDoor.AddParameter("Operation 1", "None")
            End Select

            If Not IsNothing(myEntryDoor) AndAlso Not IsNothing(myEntryDoor) Then
                Dim layers As New ArrayList
                ' The window's panes are handed to the parametric before drawing. Afterwards the
                ' glass step below reads myEntryDoor.glass back as its starting list.
                myEntryDoor.glass = SourceWindow.glass
                ' DrawMeLayers returns the primes and fills the passed list with layers. Primes
                ' are added before layers, matching the order the remarks above require: primes
                ' first, then the panel-insert layer, then the pattern image on top.
                Dim temp As ArrayList = myEntryDoor.DrawMeLayers(layers)
                For Each obj As Object In temp
                    SourceWindow.oPC.AddPrime(obj)
                Next
                For Each obj As Object In layers
                    SourceWindow.oPC.AddLayer(obj)
                Next
                '****************************************************************************************************
                ''end Interior Bifold Door Construction.
                '****************************************************************************************************


                '****************************************************************************************************
                ''Add in code here to cover Fiberglass custom panels/glass.

                '''' add+initialize subunit lists here, not order dependent
                Dim glasslist As GlassList = myEntryDoor.glass

                Dim strSashMaterial As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", False)
                ' The material match is exact, so a value that merely contains "Fiberglass" is not
                ' treated as Fiberglass.
                If strSashMaterial = "Fiberglass" Then

                    ''Override PO values here
                    Dim blnIsNewKDoorPanel As Boolean = CSSharedFunctions.CC_IsNewKDoorPanels(SourceWindow)
                    Dim blnIsCGyMyQ As Boolean = CSSharedFunctions.CC_IsCGImyQ(SourceWindow)

                    ''' if the Unit IS an Interior Door, and the Unit Type is a Bifold, the number of panels wide should come from question, but
                    ''' make sure you get the current control wide
                    If SourceWindow.ParentWindowset IsNot Nothing AndAlso SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide") IsNot Nothing Then
                        ' This is read again for every Fiberglass unit, not only interior doors,
                        ' so the pane counts below follow the layout question when it exists.
                        ' Without it, npw keeps its earlier value, which is 0 for anything but an
                        ' interior door. With npw 0 the rebuild loops add nothing, the list ends
                        ' empty, and the Count > 0 guards skip the drawing loops.
                        npw = SourceWindow.ParentWindowset.LayoutQuestions("Number of Panels Wide").CurrentFloatValue
                    End If

                    ''This Function runs on a 'current' basis so that both Glass Size & Glass Type Components always return a value
                    ''  based on 'current' options and answers in the Option Set Questions list.
                    Dim strGlassSize As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Size", False)
                    Dim strGlassType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass", False)

                    ' Only the fixed-glass mode 1 branch draws with this shape. The CGI branch and
                    ' the other-models branch pass Rectangle explicitly. Style "70" gives a half
                    ' circle without legs, "OG93" and "81" give an oval, and everything else stays
                    ' a rectangle.
                    Dim wtGlass As WindowTypes = WindowTypes.Rectangle


                    Select Case CustomPanelStyle
                        Case "70"
                            wtGlass = WindowTypes.HalfCircle_NoLegs
                        Case "OG93", "81"
                            ''4/14/2016 - adding 81 impostor door.
                            ''6/15/2016 - simplified construction by combining OG93 & ASL-DS

                            wtGlass = WindowTypes.Oval
                    End Select

                    ''initialize these BEFORE getting glass size and type value checks
                    Dim SubUnitGlassWidth As Single = 0
                    Dim SubUnitGlassHeight As Single = 0

                    ''Override PO values here
                    ''    1. Override if neither custom (Not blnCGyMyQ and Not blnKdoorPanel)
                    ''    2. Override if blnCGyMyQ or blnKDoorPanel and (glass size is Milenix type or glass size is Custom Decorative type)
                    '''' add code for CGI+myQ into the if statement

                    If strGlassSize.Contains(" x ") And Not strGlassType = "" And (
                            (Not blnIsNewKDoorPanel And Not blnIsCGyMyQ) Or ((blnIsNewKDoorPanel Or blnIsCGyMyQ) And
                                (strGlassSize.Contains("Milenix Glass") Or strGlassSize.Contains("Custom Decorative Glass"))
                            )
                        ) And Not CustomPanelStyle.Contains("Custom") Then


                        ' The outer test guarantees " x " is present, so both elements exist. The
                        ' limit of 2 keeps any later " x " inside the height part. Example:
                        ' "Custom Decorative Glass 22 x 36" splits into "Custom Decorative Glass
                        ' 22" and "36", and the prefix is then stripped from the first part.
                        Dim strGlassArray() As String = Split(strGlassSize, " x ", 2)
                        If strGlassArray(0).Contains("Milenix Glass ") Then
                            strGlassArray(0) = Replace(strGlassArray(0), "Milenix Glass ", "")
                        End If

                        If strGlassArray(0).Contains("Custom Decorative Glass ") Then
                            strGlassArray(0) = Replace(strGlassArray(0), "Custom Decorative Glass ", "")
                        End If

                        SubUnitGlassWidth = CommonConstants.Frac2Num(strGlassArray(0))
                        SubUnitGlassHeight = CommonConstants.Frac2Num(strGlassArray(1))

                        ' This point is reached only when the size holds " x ", the glass type is
                        ' not empty, and the style does not contain "Custom". For CGI and new
                        ' panel units the size must also carry one of the two decorative prefixes
                        ' stripped above. When that test fails, the Else further down empties the
                        ' list.
                        If blnIsCGyMyQ Then
                            ''For a horizontal CGI order, the parent unit will have a single glass subunit. it does not need to be resized
                            ''and recreated - it's already the correct size, the only difference is that rather than drawing a single piece of
                            ''glass, it needs to draw 'n' number of smaller pieces, which represent the 'n' number of horizontal-sliding glass
                            ''Since the number of individual horizontal glasses is defined in the UI, and is not immediately reflected in
                            ''the parent unit's "Number of Pieces of Glass Required", a brute force check must be made to validate the
                            ''number of glass subunits against the 'Number of Panels wide' question in the parent unit.

                            ''if glasslist does not contains c0rrect number of glass objects, rebuild it here.
                            If glasslist.Count <> npw Then
                                ' A count mismatch replaces every pane with a new Glass object,
                                ' dropping whatever the parametric had set on them. When the count
                                ' already matches, the existing objects are kept and handed to
                                ' MaintainGlass.
                                glasslist = New GlassList()
                                For i As Integer = 1 To npw
                                    glasslist.Add(New Glass())
                                Next
                            End If

                            ' This centers one pane in each panel's share of the width. Example:
                            ' Width 72, npw 2 and pane width 22 give (36 - 22) / 2 = 7. The pane
                            ' bottom sits 6 above the unit bottom: Height 80 and pane height 36
                            ' give 80 - 36 - 6 = 38.
                            Dim xOffset As Single = (((SourceWindow.Width / npw) - SubUnitGlassWidth) / 2)
                            Dim yOffset As Single = SourceWindow.Height - SubUnitGlassHeight - 6

                            If Not glasslist Is Nothing AndAlso glasslist.Count > 0 Then
                                Dim curX As Single = xOffset
                                ''no need for counter here, just increment our 'curX' position
                                For Each aGlass As Glass In glasslist
                                    ' The outer rectangle sits at the computed spot and the inner
                                    ' one is inset 0.5 on every side. Example: a 22 x 36 pane at
                                    ' (7, 38) gets an inner rectangle at (7.5, 38.5) sized 21 x
                                    ' 35. Both are offset by the unit's StartX and StartY.
                                    MaintainGlass(aGlass, _
                                                  SourceWindow.StartX + curX, SourceWindow.StartY + yOffset, _
                                                  SubUnitGlassWidth, SubUnitGlassHeight, _
                                                  SourceWindow.StartX + curX + 0.5, SourceWindow.StartY + yOffset + 0.5, _
                                                  SubUnitGlassWidth - 1, SubUnitGlassHeight - 1, _
                                                  WindowTypes.Rectangle)

                                    ' The step is two gaps plus one pane, which equals one panel
                                    ' width. With the numbers above, panes land at 7 and 43, each
                                    ' centered in its 36-wide panel.
                                    curX += (xOffset * 2) + SubUnitGlassWidth
                                Next
                            End If

                        ElseIf blnIsNewKDoorPanel Then


                            'query the database, if we find a Primary Glass determined by the AttrValue and 
                            'the Attr3 being the glass type, get the second value after ::
                            'Two values: "IsFixedGlass::UnitSizeFromEdgeToEdge"
                            'One value : "IsFixedGlass"
                            Dim tableGlass As DataTable = Nothing
                            Dim rowGlass As DataRow = Nothing
                            Dim sources As DataTable = Nothing
                            Dim glassFixed As Single = 0.0

                            ' Matches rows whose Attr3 contains the full glass size text and whose
                            ' AttrValue starts with the panel style followed by "::". Apostrophes
                            ' in both values are doubled so each value stays inside its SQL string
                            ' literal.
                            Dim strSQLGlass As String = "SELECT Attr3 FROM Attributes WHERE "
                            strSQLGlass &= "Attr3 like '%" & Replace(strGlassSize, "'", "''") & "%'"
                            strSQLGlass &= " AND AttrValue like '" & Replace(CustomPanelStyle, "'", "''") & "::%'"
                            strSQLGlass &= " AND GroupID = 359"

                            Call FillAttributeDataset(strSQLGlass, tableGlass)

                            For Each rowGlass In tableGlass.Rows
                                Dim strAttributeValue As String = rowGlass("Attr3").ToString()
                                Dim strAttributeArray() As String = Split(strAttributeValue, "::")
                                ' A row qualifies only with at least four "::"-separated parts,
                                ' and its third part is the fixed-glass mode. Example:
                                ' "a::b::2::c" gives 2, two panes per panel. The first qualifying
                                ' row wins. If no row qualifies, glassFixed stays 0 and neither
                                ' branch below touches the list. A non-numeric third part makes
                                ' CSng raise a conversion error.
                                If UBound(strAttributeArray) > 2 Then
                                    glassFixed = CSng(strAttributeArray(2))
                                    Exit For
                                End If
                            Next

                            '''' special code for KOM

                            If glassFixed = 1 Then
                                '''' special code for AG25
                                ''if glasslist does not contains c0rrect number of glass objects, rebuild it here.
                                If glasslist.Count <> npw Then
                                    glasslist = New GlassList()
                                    For i As Integer = 1 To npw
                                        glasslist.Add(New Glass())
                                    Next
                                End If

                                Dim xOffset As Single = (((SourceWindow.Width / npw) - SubUnitGlassWidth) / 2)

                                Dim yOffset As Single
                                '''' <summary>
                                '''' special code for KOM - we CANNOT combine this with ASL-DS, below, because spaces are required for ASL-DS
                                '''' </summary>
                                '''' <remarks></remarks>
                                If CustomPanelStyle = "ASL-DS" Then
                                    ' Only this style is centered vertically. Example: Height 80
                                    ' and pane height 36 give 22 above and 22 below. Every other
                                    ' style keeps the pane 6 above the bottom.
                                    yOffset = ((SourceWindow.Height - SubUnitGlassHeight) / 2)
                                Else
                                    yOffset = SourceWindow.Height - SubUnitGlassHeight - 6
                                End If


                                If Not glasslist Is Nothing AndAlso glasslist.Count > 0 Then
                                    Dim curX As Single = xOffset
                                    ''no need for counter here, just increment our 'curX' position
                                    For Each aGlass As Glass In glasslist
                                        MaintainGlass(aGlass, _
                                                      SourceWindow.StartX + curX, SourceWindow.StartY + yOffset, _
                                                      SubUnitGlassWidth, SubUnitGlassHeight, _
                                                      SourceWindow.StartX + curX + 0.5, SourceWindow.StartY + yOffset + 0.5, _
                                                      SubUnitGlassWidth - 1, SubUnitGlassHeight - 1, _
                                                      wtGlass)

                                        curX += (xOffset * 2) + SubUnitGlassWidth
                                    Next
                                End If

                            ElseIf glassFixed = 2 Then
                                '''' special code for AG25-45
                                ''if glasslist does not contains c0rrect number of glass objects, rebuild it here.
                                If glasslist.Count <> 2 * npw Then
                                    ' Mode 2 draws two panes per panel, so the list must hold 2 *
                                    ' npw panes, for example 4 for two panels.
                                    glasslist = New GlassList()
                                    For i As Integer = 1 To 2 * npw
                                        glasslist.Add(New Glass())
                                    Next
                                End If

                                ' Each panel holds two panes with three equal gaps: before,
                                ' between and after. Example: Width 72, npw 2 and pane width 10
                                ' give (36 - 20) / 3 ≈ 5.33.
                                Dim xOffset As Single = (((SourceWindow.Width / npw) - (SubUnitGlassWidth * 2)) / 3)
                                Dim yOffset As Single = SourceWindow.Height - SubUnitGlassHeight - 6

                                If Not glasslist Is Nothing AndAlso glasslist.Count > 0 Then
                                    Dim curX As Single = xOffset
                                    Dim glassCount As Integer = 1
                                    For Each aGlass As Glass In glasslist
                                        MaintainGlass(aGlass, _
                                                      SourceWindow.StartX + curX, SourceWindow.StartY + yOffset, _
                                                      SubUnitGlassWidth, SubUnitGlassHeight, _
                                                      SourceWindow.StartX + curX + 0.5, SourceWindow.StartY + yOffset + 0.5, _
                                                      SubUnitGlassWidth - 1, SubUnitGlassHeight - 1, _
                                                      wtGlass)
                                        ' Steps 1 and 3 advance one gap plus a pane, which stays
                                        ' inside a panel. Step 2 advances two gaps plus a pane,
                                        ' which crosses into the next panel. With the numbers
                                        ' above, panes start at 5.33, 20.67, 41.33 (36 + 5.33) and
                                        ' 56.67.
                                        Select Case glassCount
                                            Case 1, 3
                                                curX += xOffset + SubUnitGlassWidth
                                            Case 2
                                                curX += (xOffset * 2) + SubUnitGlassWidth
                                        End Select
                                        glassCount += 1
                                    Next
                                End If

                            End If

                        ElseIf Not blnIsNewKDoorPanel Then
                            '''' for all other models with Fiberglass, build panel inserts
                            '''' <summary>
                            '''' for all other models with fiberglass, build panel inserts - base code inserted by toolkit, here
                            '''' </summary>
                            '''' <remarks></remarks>

                            Select Case CustomPanelStyle
                                '''' special code for FE-117, FEW-121 - there are other screens, but these are the only ones which have fiberglass panels
                                ''    at this time (8/2016)
                                '''' special code for AG25 models
                                Case "FE-111", "FEW-111", "FE-119", "FEW-119"
                                    ''if glasslist does not contains c0rrect number of glass objects, rebuild it here.

                                    If glasslist.Count <> 2 * npw Then
                                        ' These styles also carry two panes per panel and use the
                                        ' same three-gap spacing as mode 2 above, always as
                                        ' rectangles.
                                        glasslist = New GlassList()
                                        For i As Integer = 1 To 2 * npw
                                            glasslist.Add(New Glass())
                                        Next
                                    End If

                                    Dim xOffset As Single = (((SourceWindow.Width / npw) - (SubUnitGlassWidth * 2)) / 3)

                                    Dim yOffset As Single = SourceWindow.Height - SubUnitGlassHeight - 6

                                    If Not glasslist Is Nothing AndAlso glasslist.Count > 0 Then
                                        Dim curX As Single = xOffset
                                        Dim glassCount As Integer = 1
                                        For Each aGlass As Glass In glasslist
                                            MaintainGlass(aGlass, _
                                                          SourceWindow.StartX + curX, SourceWindow.StartY + yOffset, _
                                                          SubUnitGlassWidth, SubUnitGlassHeight, _
                                                          SourceWindow.StartX + curX + 0.5, SourceWindow.StartY + yOffset + 0.5, _
                                                          SubUnitGlassWidth - 1, SubUnitGlassHeight - 1, _
                                                          WindowTypes.Rectangle)
                                            Select Case glassCount
                                                Case 1, 3
                                                    curX += xOffset + SubUnitGlassWidth
                                                Case 2
                                                    curX += (xOffset * 2) + SubUnitGlassWidth
                                            End Select
                                            glassCount += 1
                                        Next
                                    End If

                                '''' for all other models with 1 glass in the window
                                Case "ASL-DS", "F-20", "F-29", "FE-117", "FE-120", "FE-121", "FESL-120", "FESL-124", "FEW-117", "FEW-120", "FEW-121", "FEWSL-120", "FEWSL-124", _
                                     "FSL-29", "FSL-29W", "FW-20", "FW-29", "FWSL-29", "FWSL-29W", "FL-400", "FLW-400"
                                    ''if glasslist does not contains c0rrect number of glass objects, rebuild it here.

                                    If glasslist.Count <> npw Then
                                        ' One pane per panel, spaced like the CGI branch. This
                                        ' branch is reached for every unit that is neither CGI nor
                                        ' a new panel unit.
                                        glasslist = New GlassList()
                                        For i As Integer = 1 To npw
                                            glasslist.Add(New Glass())
                                        Next
                                    End If

                                    Dim xOffset As Single = (((SourceWindow.Width / npw) - SubUnitGlassWidth) / 2)
                                    Dim yOffset As Single

                                    '''' <summary>
                                    '''' special code for KOM - we CANNOT combine this with ASL-DS, below, because spaces are required for ASL-DS
                                    '''' </summary>
                                    '''' <remarks></remarks>
                                    If CustomPanelStyle = "ASL-DS" Then
                                        yOffset = ((SourceWindow.Height - SubUnitGlassHeight) / 2)
                                    Else
                                        yOffset = SourceWindow.Height - SubUnitGlassHeight - 6
                                    End If


                                    If Not glasslist Is Nothing AndAlso glasslist.Count > 0 Then
                                        Dim curX As Single = xOffset
                                        ''no need for counter here, just increment our 'curX' position
                                        For Each aGlass As Glass In glasslist
                                            MaintainGlass(aGlass, _
                                                          SourceWindow.StartX + curX, SourceWindow.StartY + yOffset, _
                                                          SubUnitGlassWidth, SubUnitGlassHeight, _
                                                          SourceWindow.StartX + curX + 0.5, SourceWindow.StartY + yOffset + 0.5, _
                                                          SubUnitGlassWidth - 1, SubUnitGlassHeight - 1, _
                                                          WindowTypes.Rectangle)

                                            curX += (xOffset * 2) + SubUnitGlassWidth
                                        Next
                                    End If

                                Case Else
                                    ''if our CustomPanelStyle does not match any known, and/or expected values, and we have Custom Panel Style w/Glass selected (this else bracket)
                                    ''then make sure the glasslist remains/is empty, regardless of value
                                    If Not glasslist.Count = 0 Then
                                        ' An unlisted style empties the list, so no pane is drawn
                                        ' and no subunit is resized below.
                                        glasslist = New GlassList
                                    End If

                            End Select

                        End If

                    Else
                        ''once we move on to something other than Fiberglass, if the glasslist contains value ... reinit to count = 0?
                        If Not glasslist.Count = 0 Then
                            ' Reached while still inside Fiberglass whenever the glass-size test
                            ' above fails. Examples are a size without " x ", an empty glass type,
                            ' a style containing "Custom", or a CGI or new panel size without a
                            ' decorative prefix. The list is emptied so no pane is drawn.
                            glasslist = New GlassList
                        End If
                    End If

                    If Not SourceWindow.Grillepattern Is Nothing Then
                        '''' <summary>
                        '''' If the GrillePattern is not null, make sure it has glass initialized.  If the number of glass objects and the SubUnitsCount are Different ..
                        '''' </summary>
                        '''' <remarks>
                        '''' SourceWindow.Grillepattern.Initialize is recursive.
                        '''' Once the engine builds the subunits, we change the grillepatternglass so that each subunit has an instance of Grillepattern Glass and 
                        '''' every Glass object has a subunit(glass) to contain it. 
                        '''' </remarks>
                        If Not glasslist.Count = SourceWindow.Grillepattern.glass.Count Then
                            ' The grille pattern is rebuilt only when its pane count differs from
                            ' the list. While the flag is set, any nested pass through here skips
                            ' the rebuild, which keeps the recursive Initialize from starting
                            ' another round.
                            If Not _PatternInitializeRunning Then   'added a flag to kick out the pattern initialization
                                _PatternInitializeRunning = True
                                SourceWindow.Grillepattern.Initialize() ' If changes were made to the shape, and width/height, remove the patterns, and draw the patterns again.    
                                ' The list is attached after Initialize and before DrawMe, so
                                ' DrawMe draws against the rebuilt panes.
                                SourceWindow.Grillepattern.glass = glasslist ''for these, originally an H-Q
                                SourceWindow.Grillepattern.DrawMe()
                                _PatternInitializeRunning = False
                            End If
                        End If
                    End If

                ElseIf strSashMaterial.Contains("Steel") Then
                    ' Any material containing "Steel" empties the list. Materials that are neither
                    ' Fiberglass nor Steel keep myEntryDoor.glass as it stood after DrawMeLayers.
                    glasslist = New GlassList      ''clear out the glasslist, just to be sure
                End If

                ' Every sash material ends here, so the window always takes the list decided
                ' above.
                SourceWindow.glass = glasslist

                If strSashMaterial = "Fiberglass" And Not SourceWindow.glass Is Nothing Then
                    ' Subunit sizes are copied from the panes only when the subunit count equals
                    ' the pane count. Otherwise every subunit keeps its size.
                    For j As Integer = 0 To SourceWindow.glass.Count - 1
                        '''' <summary>
                        '''' by now, the width/height of the glasssize should have been determined and set in SourceWindow.glass(j).Height/Width..
                        '''' </summary>
                        '''' <remarks></remarks>
                        If SourceWindow.SubUnits.Count = SourceWindow.glass.Count Then
                            '''' <summary>
                            '''' update the subunit size from the glass(size)
                            '''' </summary>
                            '''' <remarks></remarks>
                            SharedLibrary.UpdateSubUnitFromGlass(SourceWindow.SubUnits(j), SourceWindow.glass(j))
                        End If
                    Next
                End If

                '****************************************************************************************************
                ''end Fiberglass Construction, Interior & Interior Bifold Door Construction.
                '****************************************************************************************************

                Return True
            End If

        ElseIf CSSharedFunctions.CC_IsOtherShape(SourceWindow) Then

            SourceWindow.oPC.ClearPrimes()

            If True Then
                For Each AWin As Window In SourceWindow.SubUnits
                    AWin.oPC.ClearPrimes()
                Next

                ' Other-shape units always use the EntryDoor parametric as a single door with no
                ' operation, whatever the product type.
                Dim strParaName As String = "EntryDoor"

                myEntryDoor = DataAccess.GetParametric(strParaName)

                myEntryDoor = Drawing_AddDimensionParameters(SourceWindow, myEntryDoor)

                '****************************************************************************************************
                ''This section is for using the Entry Doors Custom Panel Style & Interior Doors option sets,
                ''instead of the preset Entry Door options for Product Type.

                ''Set startX & startY
                myEntryDoor.AddParameter("StartX", SourceWindow.StartX)
                myEntryDoor.AddParameter("StartY", SourceWindow.StartY)

                '********************3/17/2014 - for the interior door, 
                strEntryDoorAlias = "Single"
                myEntryDoor.AddParameter("Door Type", strEntryDoorAlias)
                '********************

                myEntryDoor.AddParameter("Pattern Image Name", "\\d.jpg")
                myEntryDoor.AddParameter("Pattern Image Name 1", "\\d.jpg")

                myEntryDoor.AddParameter("Door Type", "Single")


                myEntryDoor.AddParameter("Left Side", 0.25F)
                myEntryDoor.AddParameter("Right Side", 0.25F)
                myEntryDoor.AddParameter("Frame Side Thickness", 0.25F)
                myEntryDoor.AddParameter("Frame Head Thickness", 0.25F)
                myEntryDoor.AddParameter("Frame Sill Thickness", 0.25F)
                myEntryDoor.AddParameter("Common Side Thickness", 0.25F)

                myEntryDoor.AddParameter("Operation 1", "None")

                If Not IsNothing(myEntryDoor) AndAlso Not IsNothing(myEntryDoor) Then
                    Dim layers As New ArrayList
                    myEntryDoor.glass = SourceWindow.glass
                    Dim temp As ArrayList = myEntryDoor.DrawMeLayers(layers)
                    For Each obj As Object In temp
                        SourceWindow.oPC.AddPrime(obj)
                    Next
                    For Each obj As Object In layers
                        SourceWindow.oPC.AddLayer(obj)
                    Next
                End If
                '****************************************************************************************************
                ''end Interior Bifold Door Construction.
                '****************************************************************************************************

                If Not SourceWindow.Grillepattern Is Nothing Then
                    '''' <summary>
                    '''' ADJUST GLASS ALLOWANCE HERE
                    '''' </summary>
                    '''' <remarks></remarks>
                    Dim strTotalNumPiecesOfGlass As String = ""
                    ' The count is read as text. The > 0 test converts it to a number, so a
                    ' non-numeric answer raises a conversion error rather than being skipped.
                    strTotalNumPiecesOfGlass = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Item Information", "Number of Pieces of Glass Required", True)
                    Dim iGlassCount As Integer = 0
                    If Not strTotalNumPiecesOfGlass = "" AndAlso strTotalNumPiecesOfGlass > 0 Then
                        iGlassCount = CommonConstants.Frac2Num(strTotalNumPiecesOfGlass)
                    End If

                    Dim widesp As New GlassList()
                    ''No longer required since we will always rebuild the Glass List for OtherShape
                    If (SourceWindow.glass.Count = iGlassCount) And 0 Then
                        widesp = SourceWindow.glass
                    Else
                        ' The list is rebuilt from the piece count on every pass. A count of 0
                        ' leaves it empty, and the loop below then draws nothing.
                        For j As Integer = 1 To iGlassCount
                            widesp.Add(New Glass)
                        Next
                    End If


                    Dim strGlassShape As String = ""

                    Dim dblGlassWidth As Single = 0
                    Dim dblGlassHeight As Single = 0
                    Dim dblGlassShortSide As Single = 0
                    Dim dblGlassHeadLength As Single = 0
                    Dim dblGlassRadius As Single = 0
                    Dim dblMinorRadius As Single = 0
                    Dim dblMajorRadius As Single = 0

                    Dim dblRoofPitchRise As Single = 0
                    Dim dblRoofPitchRun As Single = 0

                    Dim ctr As Integer = 0
                    Dim gct As Integer = 0

                    Dim wtGlass As WindowTypes

                    ' The shape and size variables live outside the loop. A pane whose subunit
                    ' lacks a question keeps the value read for the previous pane. Panes beyond
                    ' the subunit count keep the last shape and size read.
                    For Each aGlass As Glass In widesp

                        If SourceWindow.SubUnits.Count >= gct + 1 AndAlso _
                         Not SourceWindow.SubUnits(gct).QuestionGroups("Glass") Is Nothing Then

                            If Not SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Glass Shape") Is Nothing Then _
                                strGlassShape = SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Glass Shape").CurrentStringValue
                            If Not SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Glass Width") Is Nothing Then
                                dblGlassWidth = SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Glass Width").CurrentFloatValue
                            End If
                            If Not SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Glass Height") Is Nothing Then
                                dblGlassHeight = SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Glass Height").CurrentFloatValue
                            End If
                            If Not SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Glass Short Side") Is Nothing Then
                                dblGlassShortSide = SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Glass Short Side").CurrentFloatValue
                            End If
                            If Not SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Glass Head Length") Is Nothing Then
                                dblGlassHeadLength = SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Glass Head Length").CurrentFloatValue
                            End If
                            If Not SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Glass Radius") Is Nothing Then
                                dblGlassRadius = SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Glass Radius").CurrentFloatValue
                            End If
                            If Not SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Glass Minor Radius") Is Nothing Then
                                dblMinorRadius = SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Glass Minor Radius").CurrentFloatValue
                            End If
                            If Not SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Glass Major Radius") Is Nothing Then
                                dblMajorRadius = SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Glass Major Radius").CurrentFloatValue
                            End If
                            If Not SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Roof Pitch Entry") Is Nothing Then
                                If SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Roof Pitch Entry").CurrentStringValue = "Yes" Then
                                    If Not SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Roof Pitch Rise") Is Nothing Then _
                                    dblRoofPitchRise = SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Roof Pitch Rise").CurrentFloatValue
                                    If Not SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Roof Pitch Run") Is Nothing Then _
                                    dblRoofPitchRun = SourceWindow.SubUnits(gct).QuestionGroups("Glass").Questions("Roof Pitch Run").CurrentFloatValue
                                End If
                            End If

                            '''' Move this code completely to Drawing which is the last event
                            If strGlassShape = "Rectangle" Or strGlassShape = "Undecided" Then
                                ' "Undecided" is drawn as a rectangle, while shape text not listed
                                ' here becomes WindowTypes.Undecided. For example, a misspelled
                                ' shape name does not fall back to a rectangle.
                                wtGlass = WindowTypes.Rectangle
                            ElseIf strGlassShape = "Segment" Then
                                wtGlass = WindowTypes.Segment
                            ElseIf strGlassShape = "Segment w/o Legs" Then
                                wtGlass = WindowTypes.Segment_NoLegs

                            ElseIf strGlassShape = "Quarter Segment" Then
                                wtGlass = WindowTypes.QuarterSegment
                            ElseIf strGlassShape = "Quarter Segment w/o Legs" Then
                                wtGlass = WindowTypes.QuarterSegment_NoLegs

                            ElseIf strGlassShape = "Half Circle" Then
                                wtGlass = WindowTypes.HalfCircle
                            ElseIf strGlassShape = "Half Circle w/o Legs" Then
                                wtGlass = WindowTypes.HalfCircle_NoLegs

                            ElseIf strGlassShape = "Quarter Circle" Then
                                wtGlass = WindowTypes.QuarterCircle
                            ElseIf strGlassShape = "Quarter Circle w/o Legs" Then
                                wtGlass = WindowTypes.QuarterCircle_NoLegs

                            ElseIf strGlassShape = "Elliptical" Then
                                wtGlass = WindowTypes.Ellipse
                            ElseIf strGlassShape = "Elliptical w/o Legs" Then
                                wtGlass = WindowTypes.EllipseNoLegs
                            ElseIf strGlassShape = "Gothic" Then
                                wtGlass = WindowTypes.GothicArch
                            ElseIf strGlassShape = "Gothic w/o Legs" Then
                                wtGlass = WindowTypes.GothicArch_NoLegs
                            ElseIf strGlassShape = "Full Circle" Then
                                wtGlass = WindowTypes.Circle

                            ElseIf strGlassShape = "Oval" Then
                                wtGlass = WindowTypes.Oval

                            ElseIf strGlassShape = "Pentoid" Then
                                wtGlass = WindowTypes.Pentoid
                            ElseIf strGlassShape = "Trapezoid" Then
                                wtGlass = WindowTypes.Trapezoid
                            ElseIf strGlassShape = "Right Triangle" Then
                                wtGlass = WindowTypes.RightTriangle
                            ElseIf strGlassShape = "Isosceles Triangle" Then
                                wtGlass = WindowTypes.Triangle

                            ElseIf strGlassShape = "Octagon" Then
                                wtGlass = WindowTypes.Octagon
                            ElseIf strGlassShape = "Clipped Corner" Then
                                wtGlass = WindowTypes.SingleClippedCorner
                            ElseIf strGlassShape = "Double Clipped Corner" Then
                                wtGlass = WindowTypes.DoubleClippedCorner
                            Else
                                wtGlass = WindowTypes.Undecided
                            End If

                            aGlass.GlassShape = wtGlass
                            aGlass.Width = dblGlassWidth
                            aGlass.Height = dblGlassHeight

                        End If

                        '''' Find location in the grillepattern so it draws on glass location....
                        Dim dblPatternStartX As Single
                        Dim dblPatternStartY As Single
                        ' ctr advances by 2, so pane k starts at 2k times the pane size on both
                        ' axes. Example: 20 x 30 panes start at (0, 0), (40, 60) and (80, 120), a
                        ' diagonal with one pane-size gap each way. These positions carry no
                        ' StartX or StartY offset.
                        dblPatternStartX = dblGlassWidth * ctr
                        dblPatternStartY = dblGlassHeight * ctr

                        MaintainGlass(aGlass, _
                                      dblPatternStartX, dblPatternStartY, _
                                      dblGlassWidth, dblGlassHeight, _
                                      dblPatternStartX + 0.5, dblPatternStartY + 0.5, _
                                      dblGlassWidth - 1, dblGlassHeight - 1, _
                                      wtGlass)
                        ctr = ctr + 2
                        gct = gct + 1
                    Next

                    SourceWindow.glass = widesp

                    For j As Integer = 0 To SourceWindow.glass.Count - 1
                        If SourceWindow.SubUnits.Count = SourceWindow.glass.Count Then
                            '''' update the subunit size from the glass(size)
                            SharedLibrary.UpdateSubUnitFromGlass(SourceWindow.SubUnits(j), SourceWindow.glass(j))
                        End If
                    Next

                End If
            End If

            ' Returns True for every other-shape unit, including one with no grille pattern. In
            ' that case only the door primes are drawn and the glass list is left as it was.
            Return True

        ElseIf CustomPanelStyle = "Custom Panel Style w/ Glass" Then
            ' This branch is reached only when the door branch did not run and the unit is not an
            ' other shape. It writes shape and size straight onto the glass subunit windows and
            ' does not return. The unit then goes on to the picture-box test and otherwise ends
            ' with False.
            If Not SourceWindow.Grillepattern Is Nothing Then

                Dim strGlassShape As String = ""
                Dim dblGlassWidth As Single = 0
                Dim dblGlassHeight As Single = 0
                Dim dblGlassShortSide As Single = 0
                Dim dblGlassHeadLength As Single = 0
                Dim dblGlassRadius As Single = 0
                Dim dblMinorRadius As Single = 0
                Dim dblMajorRadius As Single = 0

                Dim dblRoofPitchRise As Single = 0
                Dim dblRoofPitchRun As Single = 0

                Dim ctr As Integer = 0
                Dim gct As Integer = 0

                Dim wtGlass As WindowTypes

                '''' <summary>
                '''' Collect the entire list of glass subunits.  Normally, if we are kicking out an update for these types,
                ''' the assumption is that we are running this at the UNIT level, picking up all of the subunits as subunit 
                ''' objects.  But if we are OTHERSHAPE at the UNIT level, the value will be returned as '1.1.1'.
                '' Knowing this, we MUST be ready to handle these subshapes and Guides in the Accessories below.

                '' ..so these 'vGlassList' objects handle the subunits permutations of this question.
                '' Cause the collections do not catch them all.
                '''' </summary>
                '''' <remarks></remarks>
                Dim vGlassSubUnitsList As New WindowList
                For Each j As Window In CommonConstants.FindSubUnits(SourceWindow, "Glass")
                    vGlassSubUnitsList.Add(j)
                Next

                For Each j As Window In vGlassSubUnitsList

                    ' As in the other-shape loop, a subunit missing a question keeps the value
                    ' from the subunit before it. Example: a subunit with no Glass Height question
                    ' takes the previous height.
                    If Not j.QuestionGroups("Glass") Is Nothing Then

                        If Not j.QuestionGroups("Glass").Questions("Glass Shape") Is Nothing Then _
                            strGlassShape = j.QuestionGroups("Glass").Questions("Glass Shape").CurrentStringValue
                        If Not j.QuestionGroups("Glass").Questions("Glass Width") Is Nothing Then
                            dblGlassWidth = j.QuestionGroups("Glass").Questions("Glass Width").CurrentFloatValue
                        End If
                        If Not j.QuestionGroups("Glass").Questions("Glass Height") Is Nothing Then
                            dblGlassHeight = j.QuestionGroups("Glass").Questions("Glass Height").CurrentFloatValue
                        End If
                        If Not j.QuestionGroups("Glass").Questions("Glass Short Side") Is Nothing Then
                            dblGlassShortSide = j.QuestionGroups("Glass").Questions("Glass Short Side").CurrentFloatValue
                        End If
                        If Not j.QuestionGroups("Glass").Questions("Glass Head Length") Is Nothing Then
                            dblGlassHeadLength = j.QuestionGroups("Glass").Questions("Glass Head Length").CurrentFloatValue
                        End If
                        If Not j.QuestionGroups("Glass").Questions("Glass Radius") Is Nothing Then
                            dblGlassRadius = j.QuestionGroups("Glass").Questions("Glass Radius").CurrentFloatValue
                        End If
                        If Not j.QuestionGroups("Glass").Questions("Glass Minor Radius") Is Nothing Then
                            dblMinorRadius = j.QuestionGroups("Glass").Questions("Glass Minor Radius").CurrentFloatValue
                        End If
                        If Not j.QuestionGroups("Glass").Questions("Glass Major Radius") Is Nothing Then
                            dblMajorRadius = j.QuestionGroups("Glass").Questions("Glass Major Radius").CurrentFloatValue
                        End If
                        If Not j.QuestionGroups("Glass").Questions("Roof Pitch Entry") Is Nothing Then
                            If j.QuestionGroups("Glass").Questions("Roof Pitch Entry").CurrentStringValue = "Yes" Then
                                If Not j.QuestionGroups("Glass").Questions("Roof Pitch Rise") Is Nothing Then _
                                dblRoofPitchRise = j.QuestionGroups("Glass").Questions("Roof Pitch Rise").CurrentFloatValue
                                If Not j.QuestionGroups("Glass").Questions("Roof Pitch Run") Is Nothing Then _
                                dblRoofPitchRun = j.QuestionGroups("Glass").Questions("Roof Pitch Run").CurrentFloatValue
                            End If
                        End If


                        If strGlassShape = "Rectangle" Or strGlassShape = "Undecided" Then
                            wtGlass = WindowTypes.Rectangle
                        ElseIf strGlassShape = "Segment" Then
                            wtGlass = WindowTypes.Segment
                        ElseIf strGlassShape = "Segment w/o Legs" Then
                            wtGlass = WindowTypes.Segment_NoLegs

                        ElseIf strGlassShape = "Quarter Segment" Then
                            wtGlass = WindowTypes.QuarterSegment
                        ElseIf strGlassShape = "Quarter Segment w/o Legs" Then
                            wtGlass = WindowTypes.QuarterSegment_NoLegs

                        ElseIf strGlassShape = "Half Circle" Then
                            wtGlass = WindowTypes.HalfCircle
                        ElseIf strGlassShape = "Half Circle w/o Legs" Then
                            wtGlass = WindowTypes.HalfCircle_NoLegs

                        ElseIf strGlassShape = "Quarter Circle" Then
                            wtGlass = WindowTypes.QuarterCircle
                        ElseIf strGlassShape = "Quarter Circle w/o Legs" Then
                            wtGlass = WindowTypes.QuarterCircle_NoLegs

                        ElseIf strGlassShape = "Elliptical" Then
                            wtGlass = WindowTypes.Ellipse
                        ElseIf strGlassShape = "Elliptical w/o Legs" Then
                            wtGlass = WindowTypes.EllipseNoLegs
                        ElseIf strGlassShape = "Gothic" Then
                            wtGlass = WindowTypes.GothicArch
                        ElseIf strGlassShape = "Gothic w/o Legs" Then
                            wtGlass = WindowTypes.GothicArch_NoLegs
                        ElseIf strGlassShape = "Full Circle" Then
                            wtGlass = WindowTypes.Circle

                        ElseIf strGlassShape = "Oval" Then
                            wtGlass = WindowTypes.Oval

                        ElseIf strGlassShape = "Pentoid" Then
                            wtGlass = WindowTypes.Pentoid
                        ElseIf strGlassShape = "Trapezoid" Then
                            wtGlass = WindowTypes.Trapezoid
                        ElseIf strGlassShape = "Right Triangle" Then
                            wtGlass = WindowTypes.RightTriangle
                        ElseIf strGlassShape = "Isosceles Triangle" Then
                            wtGlass = WindowTypes.Triangle

                        ElseIf strGlassShape = "Octagon" Then
                            wtGlass = WindowTypes.Octagon
                        ElseIf strGlassShape = "Clipped Corner" Then
                            wtGlass = WindowTypes.SingleClippedCorner
                        ElseIf strGlassShape = "Double Clipped Corner" Then
                            wtGlass = WindowTypes.DoubleClippedCorner
                        Else
                            wtGlass = WindowTypes.Undecided
                        End If

                        ' The shape is set on the subunit window itself, and no Glass object or
                        ' MaintainGlass call is involved.
                        j.Shape = wtGlass
                        j.Width = dblGlassWidth
                        j.Height = dblGlassHeight
                    End If
                Next
            End If
        Else
            If CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(SourceWindow) Then

            End If

        End If

        '''' <remarks>
        '''' Find the product images which have been added to this product/model
        '''' </remarks>

        If CSSharedFunctions.CC_IsOtherMilenixItem(SourceWindow) Or CSSharedFunctions.CC_IsOtherMilenixPart(SourceWindow) Or CSSharedFunctions.CC_IsSpecialOrderItem(SourceWindow) Or CSSharedFunctions.CC_IsCustomUnit(SourceWindow) Or _
            (CSSharedFunctions.CC_IsComponentPartsOtherComponent(SourceWindow) And CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True) = "Component Part Kit") Or _
            CSSharedFunctions.CC_IsTestItem(SourceWindow) Or _
            CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(SourceWindow) Or _
            CSSharedFunctions.CC_IsStandAloneComponentPartsVinylExtrusion(SourceWindow) Or _
            (CSSharedFunctions.CC_IsStandAloneComponentParts(SourceWindow) And Not (CSSharedFunctions.CC_IsStandAloneComponentPartsGlass(SourceWindow) Or _
                CSSharedFunctions.CC_IsStandAloneComponentPartsScreen(SourceWindow) Or CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(SourceWindow))) Then

            '''' <remarks>
            ''' Notice we are using a drawregion to draw the outline space with four lines instead of an addrectangle.
            ''' The reason is that once the block is drawn, it will not shift or re-arrange side to side.  We eliminate
            ''' accidental clicks on the block and keep this product selected in the window if the selected-window
            ''' was and is kept the same as this product.  This kept the window selected, since each additional draw
            ''' condition will otherwise unselect the window.
            ''' </remarks>
            SourceWindow.oPC.ClearPrimes()
            ' Clears the window and three levels of subunits below it. Primes on any deeper level
            ' stay.
            For Each win As AWindow In SourceWindow.SubUnits
                win.oPC.ClearPrimes()
                For Each win2 As AWindow In win.SubUnits
                    win2.oPC.ClearPrimes()
                    For Each win3 As AWindow In win2.SubUnits
                        win3.oPC.ClearPrimes()
                    Next
                Next
            Next

            ' Declared As Object, so AddLine and SetImage below are resolved at run time. A
            ' misspelled member fails only when its branch runs.
            Dim aRectangle As Object = New DrawRegion  '' as Me covered the product being drawn, used the PT Solution instead of ModelCoveredPrime
            ' The kinds listed here skip the fixed 50 x 50 square because their branches below
            ' draw an outline sized from the image. The other-part kind gets an outline only
            ' inside its by-part-number path. Without a part number it carries just the image.
            If Not CSSharedFunctions.CC_IsOtherMilenixPart(SourceWindow) And _
                Not CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(SourceWindow) And _
                Not CSSharedFunctions.CC_IsStandAloneComponentPartsWindowWeatherstrip(SourceWindow) And _
                Not CSSharedFunctions.CC_IsStandAloneComponentPartsDoorWeatherstrip(SourceWindow) And _
                Not CSSharedFunctions.CC_IsStandAloneComponentPartsVinylExtrusion(SourceWindow) Then
                ' The four lines trace a closed 50 x 50 square: (0,0) to (0,50) to (50,50) to
                ' (50,0) and back to (0,0).
                aRectangle.AddLine(0, 0, 0, 50)
                aRectangle.AddLine(0, 50, 50, 50)
                aRectangle.AddLine(50, 50, 50, 0)
                aRectangle.AddLine(50, 0, 0, 0)
            End If

            ' The checks are tried in this order and the first match chooses the image. A unit
            ' matching several kinds takes the earliest one.
            If CSSharedFunctions.CC_IsOtherMilenixItem(SourceWindow) Then
                ' A series name containing the alternate series text switches to the alternate
                ' image.
                If Not SourceWindow.SeriesName.Contains("Vivante") Then
                    aRectangle.SetImage("\\QA\Milenix\Images\General\OtherMilenixItem.gif")
                Else
                    aRectangle.SetImage("\\QA\Milenix\Images\General\OtherVivanteItem.gif")
                End If

            ElseIf CSSharedFunctions.CC_IsSpecialOrderItem(SourceWindow) Then
                aRectangle.SetImage("\\Product Tree\SpecialOrderItem.gif")

            ElseIf CSSharedFunctions.CC_IsOtherMilenixPart(SourceWindow) Then

                '''' <summary>
                '''' If the global part options cannot be found, then check based on current documented Naming Convention for part numbers for models.
                '''' </summary>
                '''' <remarks></remarks>
                Dim strImageFileName As String = "\\QA\Milenix\Images\General\NoImage.jpg"
                ' Two paths are kept in step. The relative name goes to SetImage, and the
                ' file-system path under the current directory is used for the existence check and
                ' for reading the size. Both depend on the process working directory.
                Dim strImageFileNameOSpath As String = CurDir.ToString & "\Configurators\PP\Images\QA\Milenix\Images\General\NoImage.jpg"
                If Not SourceWindow.SeriesName.Contains("Vivante") Then
                    strImageFileName = "\\QA\Milenix\Images\General\OtherMilenixPart.gif"
                    strImageFileNameOSpath = CurDir.ToString & "\Configurators\PP\Images\QA\Milenix\Images\General\OtherMilenixPart.gif"
                Else
                    strImageFileName = "\\QA\Milenix\Images\General\OtherVivantePart.gif"
                    strImageFileNameOSpath = CurDir.ToString & "\Configurators\PP\Images\QA\Milenix\Images\General\OtherVivantePart.gif"
                End If

                ' Part-number units restart from the no-image default, which discards the
                ' series-based image chosen above.
                If CSSharedFunctions.CC_IsByPartNumber(SourceWindow) Then
                    strImageFileName = "\\QA\Milenix\Images\General\NoImage.jpg"
                    strImageFileNameOSpath = CurDir.ToString & "\Configurators\PP\Images\QA\Milenix\Images\General\NoImage.jpg"
                    If Not SourceWindow.QuestionGroups("Part") Is Nothing AndAlso _
                        Not SourceWindow.QuestionGroups("Part").Questions("Part Number") Is Nothing AndAlso _
                         Not SourceWindow.QuestionGroups("Part").Questions("Part Number").CurrentStringValue Is Nothing Then

                        Dim strPartNumber As String = SourceWindow.QuestionGroups("Part").Questions("Part Number").CurrentStringValue.ToString
                        ' Lookup order is jpg, then png in the parts folder, then jpg, then png in
                        ' the pk1 folder. The first file found wins. If none exists, the no-image
                        ' default stays. An empty part number simply finds no file.
                        If My.Computer.FileSystem.FileExists((CurDir.ToString & "\Configurators\PP\Images\QA\Milenix\Images\Parts\" & strPartNumber & ".jpg")) Then
                            strImageFileName = "\\QA\Milenix\Images\Parts\" & strPartNumber & ".jpg"
                            strImageFileNameOSpath = CurDir.ToString & "\Configurators\PP\Images\QA\Milenix\Images\Parts\" & strPartNumber & ".jpg"
                        ElseIf My.Computer.FileSystem.FileExists((CurDir.ToString & "\Configurators\PP\Images\QA\Milenix\Images\Parts\" & strPartNumber & ".png")) Then
                            strImageFileName = "\\QA\Milenix\Images\Parts\" & strPartNumber & ".png"
                            strImageFileNameOSpath = CurDir.ToString & "\Configurators\PP\Images\QA\Milenix\Images\Parts\" & strPartNumber & ".png"
                        ElseIf My.Computer.FileSystem.FileExists((CurDir.ToString & "\Configurators\PT\PT1\pk1\Images\" & strPartNumber & ".jpg")) Then
                            strImageFileName = "\..\..\PT\PT1\pk1\Images\" & strPartNumber & ".jpg"
                            strImageFileNameOSpath = CurDir.ToString & "\Configurators\PT\PT1\pk1\Images\" & strPartNumber & ".jpg"
                        ElseIf My.Computer.FileSystem.FileExists((CurDir.ToString & "\Configurators\PT\PT1\pk1\Images\" & strPartNumber & ".png")) Then
                            strImageFileName = "\..\..\PT\PT1\pk1\Images\" & strPartNumber & ".png"
                            strImageFileNameOSpath = CurDir.ToString & "\Configurators\PT\PT1\pk1\Images\" & strPartNumber & ".png"
                        End If

                        ' The file is read into memory before decoding, so the image on disk is
                        ' not held open. Width and Height are read inside the Using block while
                        ' the stream is still open.
                        If My.Computer.FileSystem.FileExists(strImageFileNameOSpath) Then
                            Dim ImageWidth As Single
                            Dim ImageHeight As Single
                            Dim fileData As Byte() = System.IO.File.ReadAllBytes((strImageFileNameOSpath))
                            Using stream As New System.IO.MemoryStream(fileData)
                                Dim cInnerlineImage As System.Drawing.Image
                                ' validateImageData is False, so only what is needed for the
                                ' header size is checked, not the full image data.
                                cInnerlineImage = System.Drawing.Image.FromStream(stream, useEmbeddedColorManagement:=False, validateImageData:=False)
                                If Not cInnerlineImage Is Nothing Then
                                    ImageWidth = cInnerlineImage.Width
                                    ImageHeight = cInnerlineImage.Height
                                    cInnerlineImage.Dispose()
                                End If
                            End Using

                            Dim cWidthFactor As Single = 1
                            ' The outline keeps the image's aspect ratio with the short side at
                            ' 50. Example: a 300 x 150 image gives a factor of 2 and a 100 x 50
                            ' box. A 150 x 300 image gives a 50 x 100 box. A square image takes
                            ' the Else branch with a factor of 1, giving 50 x 50.
                            If ImageWidth > ImageHeight Then
                                ''changing width to the set multiple of 50
                                cWidthFactor = (ImageWidth / ImageHeight)
                                aRectangle.AddLine(0, 0, 0, 50)
                                aRectangle.AddLine(0, 50, (50 * cWidthFactor), 50)
                                aRectangle.AddLine((50 * cWidthFactor), 50, (50 * cWidthFactor), 0)
                                aRectangle.AddLine((50 * cWidthFactor), 0, 0, 0)
                            Else
                                ''changing height to the set multiple of 50
                                cWidthFactor = (ImageHeight / ImageWidth)
                                aRectangle.AddLine(0, 0, 0, (50 * cWidthFactor))
                                aRectangle.AddLine(0, (50 * cWidthFactor), 50, (50 * cWidthFactor))
                                aRectangle.AddLine(50, (50 * cWidthFactor), 50, 0)
                                aRectangle.AddLine(50, 0, 0, 0)
                            End If

                        Else
                            ' Without a file on disk the fixed 50 x 50 square is drawn, and
                            ' SetImage below still receives the chosen name.
                            aRectangle.AddLine(0, 0, 0, 50)
                            aRectangle.AddLine(0, 50, 50, 50)
                            aRectangle.AddLine(50, 50, 50, 0)
                            aRectangle.AddLine(50, 0, 0, 0)
                        End If

                    End If
                End If

                aRectangle.SetImage(strImageFileName)

            ElseIf CSSharedFunctions.CC_IsCustomUnit(SourceWindow) Then
                If Not SourceWindow.SeriesName.Contains("Vivante") Then
                    aRectangle.SetImage("\\QA\Milenix\Images\General\CustomUnit.gif")
                Else
                    aRectangle.SetImage("\\QA\Milenix\Images\General\CustomVivanteUnit.gif")
                End If

            ElseIf CSSharedFunctions.CC_IsComponentPartsOtherComponent(SourceWindow) Then
                aRectangle.SetImage("\\QA\Milenix\Images\Components\OtherMilenixComponent.gif")
            ElseIf CSSharedFunctions.CC_IsTestWoodPart(SourceWindow) Then
                aRectangle.SetImage("\\QA\Milenix\Images\General\TestWoodPart.gif")
            ElseIf CSSharedFunctions.CC_IsTestExtrusionPart(SourceWindow) Then
                aRectangle.SetImage("\\QA\Milenix\Images\General\TestExtrusionPart.gif")
            ElseIf CSSharedFunctions.CC_IsStandAloneComponentPartsCoilStock(SourceWindow) Then
                aRectangle.SetImage("\\QA\Milenix\Images\General\CoilStock.gif")
            ElseIf CSSharedFunctions.CC_IsStandAloneComponentPartsClips(SourceWindow) Then
                aRectangle.SetImage("\\QA\Milenix\Images\General\Clips.gif")
            ElseIf CSSharedFunctions.CC_IsStandAloneComponentPartsSilicone(SourceWindow) Then
                aRectangle.SetImage("\\QA\Milenix\Images\General\Silicone.gif")
            ElseIf CSSharedFunctions.CC_IsStandAloneComponentPartsSealants(SourceWindow) Then
                aRectangle.SetImage("\\QA\Milenix\Images\General\Sealants.gif")
            ElseIf CSSharedFunctions.CC_IsStandAloneComponentPartsScrews(SourceWindow) Then
                aRectangle.SetImage("\\QA\Milenix\Images\General\Screws.gif")
            ElseIf CSSharedFunctions.CC_IsStandAloneComponentPartsAstragal(SourceWindow) Then
                aRectangle.SetImage("\\QA\Milenix\Images\General\Astragal.gif")
            ElseIf CSSharedFunctions.CC_IsStandAloneComponentPartsStain(SourceWindow) Then
                aRectangle.SetImage("\\QA\Milenix\Images\General\PaintStain.gif")
            ElseIf CSSharedFunctions.CC_IsStandAloneComponentPartsWoodPart(SourceWindow) Then
                aRectangle.SetImage("\\QA\Milenix\Images\General\WoodPart.gif")
            ElseIf CSSharedFunctions.CC_IsStandAloneComponentPartsWindowWeatherstrip(SourceWindow) Or _
                CSSharedFunctions.CC_IsStandAloneComponentPartsDoorWeatherstrip(SourceWindow) Then
                '''' Conditions for Component_Parts_Profile_List_Hybrid
                If Not SourceWindow.QuestionGroups("Component Parts") Is Nothing Then
                    If Not SourceWindow.QuestionGroups("Component Parts").Questions("Component Profile") Is Nothing AndAlso _
                          Not SourceWindow.QuestionGroups("Component Parts").Questions("Component Profile").CurrentAnswer Is Nothing Then
                        ' HelpImage is a name relative to the PP Images folder. It gets the "\\"
                        ' prefix only when passed to SetImage below.
                        Dim strImageFileName As String = SourceWindow.QuestionGroups("Component Parts").Questions("Component Profile").CurrentAnswer.HelpImage.ToString
                        Dim strImageFileNameOSpath = CurDir.ToString & "\Configurators\PP\Images\" & strImageFileName
                        If My.Computer.FileSystem.FileExists((strImageFileNameOSpath)) Then
                            Dim ImageWidth As Single
                            Dim ImageHeight As Single

                            Dim fileData As Byte() = System.IO.File.ReadAllBytes((strImageFileNameOSpath))
                            Using stream As New System.IO.MemoryStream(fileData)
                                Dim cInnerlineImage As System.Drawing.Image
                                cInnerlineImage = System.Drawing.Image.FromStream(stream, useEmbeddedColorManagement:=False, validateImageData:=False)
                                If Not cInnerlineImage Is Nothing Then
                                    ImageWidth = cInnerlineImage.Width
                                    ImageHeight = cInnerlineImage.Height
                                    cInnerlineImage.Dispose()
                                End If
                            End Using

                            Dim cWidthFactor As Single = 1
                            If ImageWidth > ImageHeight Then
                                ''changing width to the set multiple of 50
                                cWidthFactor = (ImageWidth / ImageHeight)
                                aRectangle.AddLine(0, 0, 0, 50)
                                aRectangle.AddLine(0, 50, (50 * cWidthFactor), 50)
                                aRectangle.AddLine((50 * cWidthFactor), 50, (50 * cWidthFactor), 0)
                                aRectangle.AddLine((50 * cWidthFactor), 0, 0, 0)
                            Else
                                ''changing height to the set multiple of 50
                                cWidthFactor = (ImageHeight / ImageWidth)
                                aRectangle.AddLine(0, 0, 0, (50 * cWidthFactor))
                                aRectangle.AddLine(0, (50 * cWidthFactor), 50, (50 * cWidthFactor))
                                aRectangle.AddLine(50, (50 * cWidthFactor), 50, 0)
                                aRectangle.AddLine(50, 0, 0, 0)
                            End If

                        Else
                            aRectangle.AddLine(0, 0, 0, 50)
                            aRectangle.AddLine(0, 50, 50, 50)
                            aRectangle.AddLine(50, 50, 50, 0)
                            aRectangle.AddLine(50, 0, 0, 0)
                        End If

                        ' SetImage runs even when the file check failed, so the box shows the
                        ' answer's help image name either way.
                        aRectangle.SetImage("\\" & strImageFileName)
                    End If
                End If

            ElseIf CSSharedFunctions.CC_IsStandAloneComponentPartsAluminumExtrusion(SourceWindow) Then
                '''' Conditions for Component_Parts_Profile_List_Hybrid
                If Not SourceWindow.QuestionGroups("Extrusion Component Parts") Is Nothing Then
                    If Not SourceWindow.QuestionGroups("Extrusion Component Parts").Questions("Component Profile") Is Nothing AndAlso _
                        Not SourceWindow.QuestionGroups("Extrusion Component Parts").Questions("Component Profile").CurrentAnswer Is Nothing Then

                        Dim strImageFileName As String = SourceWindow.QuestionGroups("Extrusion Component Parts").Questions("Component Profile").CurrentAnswer.HelpImage.ToString
                        Dim strImageFileNameOSpath = CurDir.ToString & "\Configurators\PP\Images\" & strImageFileName
                        If My.Computer.FileSystem.FileExists((strImageFileNameOSpath)) Then
                            Dim ImageWidth As Single
                            Dim ImageHeight As Single

                            Dim fileData As Byte() = System.IO.File.ReadAllBytes((strImageFileNameOSpath))
                            Using stream As New System.IO.MemoryStream(fileData)
                                Dim cInnerlineImage As System.Drawing.Image
                                cInnerlineImage = System.Drawing.Image.FromStream(stream, useEmbeddedColorManagement:=False, validateImageData:=False)
                                If Not cInnerlineImage Is Nothing Then
                                    ImageWidth = cInnerlineImage.Width
                                    ImageHeight = cInnerlineImage.Height
                                    cInnerlineImage.Dispose()
                                End If
                            End Using

                            Dim cWidthFactor As Single = 1
                            If ImageWidth > ImageHeight Then
                                ''changing width to the set multiple of 50
                                cWidthFactor = (ImageWidth / ImageHeight)
                                aRectangle.AddLine(0, 0, 0, 50)
                                aRectangle.AddLine(0, 50, (50 * cWidthFactor), 50)
                                aRectangle.AddLine((50 * cWidthFactor), 50, (50 * cWidthFactor), 0)
                                aRectangle.AddLine((50 * cWidthFactor), 0, 0, 0)
                            Else
                                ''changing height to the set multiple of 50
                                cWidthFactor = (ImageHeight / ImageWidth)
                                aRectangle.AddLine(0, 0, 0, (50 * cWidthFactor))
                                aRectangle.AddLine(0, (50 * cWidthFactor), 50, (50 * cWidthFactor))
                                aRectangle.AddLine(50, (50 * cWidthFactor), 50, 0)
                                aRectangle.AddLine(50, 0, 0, 0)
                            End If

                        Else

                            aRectangle.AddLine(0, 0, 0, 50)
                            aRectangle.AddLine(0, 50, 50, 50)
                            aRectangle.AddLine(50, 50, 50, 0)
                            aRectangle.AddLine(50, 0, 0, 0)

                        End If
                        aRectangle.SetImage("\\" & strImageFileName)
                    End If
                End If
            ElseIf CSSharedFunctions.CC_IsStandAloneComponentPartsVinylExtrusion(SourceWindow) Then

                Dim strImageFileName As String = ""
                Dim strImageFileNameOSpath As String = ""
                ''determines if selected component part + kit, or multiple component part kits for our component parts profile image.
                Dim strCPQA As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Vinyl Extrusion Component Parts", "Component Profile Entry Type", True)
                ' "Select Profile from List" takes the answer's help image. Any other entry type
                ' searches by the typed profile entry first and then by the part number.
                If strCPQA = "Select Profile from List" Then
                    '''' Used to be the only condition, but you have to be able to shift back and forth, not just down the list.
                    ''2. Conditions for Component_Parts_Profile_List
                    ''3. Conditions for Components_Parts_Profile_List_Hybrid

                    '''' need to get both the strImageFileName AND the strImageFileNameOSpath here.
                    If Not SourceWindow.QuestionGroups("Vinyl Extrusion Component Parts") Is Nothing Then
                        If Not SourceWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Component Profile") Is Nothing AndAlso _
                              Not SourceWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Component Profile").CurrentAnswer Is Nothing Then
                            strImageFileName = SourceWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Component Profile").CurrentAnswer.HelpImage.ToString
                            strImageFileNameOSpath = CurDir.ToString & "\Configurators\PP\Images\" & strImageFileName
                        End If
                    End If

                Else
                    '''' First, set all string values to empty
                    '''' Second, get the component profile entry and the vinyl extrusion part number (the model part number)
                    Dim strCPAN As String = ""
                    Dim strPart As String = ""
                    If Not SourceWindow.QuestionGroups("Vinyl Extrusion Component Parts") Is Nothing AndAlso _
                        Not SourceWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Part Number") Is Nothing AndAlso _
                         Not SourceWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Part Number").CurrentStringValue Is Nothing Then
                        strPart = SourceWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Part Number").CurrentStringValue.ToString
                    End If

                    If Not SourceWindow.QuestionGroups("Vinyl Extrusion Component Parts") Is Nothing AndAlso _
                        Not SourceWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Component Profile Entry") Is Nothing AndAlso _
                         Not SourceWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Component Profile Entry").CurrentStringValue Is Nothing Then
                        strCPAN = SourceWindow.QuestionGroups("Vinyl Extrusion Component Parts").Questions("Component Profile Entry").CurrentStringValue.ToString
                    End If

                    '''' 1.  For .jpg and .png, get image form list directly  
                    If My.Computer.FileSystem.FileExists((CurDir.ToString & "\Configurators\PP\Images\QA\Milenix\Images\Components\" & strCPAN & ".jpg")) Then
                        strImageFileName = "\\QA\Milenix\Images\Components\" & strCPAN & ".jpg"
                        strImageFileNameOSpath = CurDir.ToString & "\Configurators\PP\Images\QA\Milenix\Images\Components\" & strCPAN & ".jpg"

                    ElseIf My.Computer.FileSystem.FileExists((CurDir.ToString & "\Configurators\PP\Images\QA\Milenix\Images\Components\" & strCPAN & ".png")) Then
                        strImageFileName = "\\QA\Milenix\Images\Components\" & strCPAN & ".png"
                        strImageFileNameOSpath = CurDir.ToString & "\Configurators\PP\Images\QA\Milenix\Images\Components\" & strCPAN & ".png"

                    ElseIf My.Computer.FileSystem.FileExists((CurDir.ToString & "\Configurators\PT\PT1\pk1\Images\" & strCPAN & ".jpg")) Then
                        strImageFileName = "\..\..\PT\PT1\pk1\Images\" & strCPAN & ".jpg"
                        strImageFileNameOSpath = CurDir.ToString & "\Configurators\PT\PT1\pk1\Images\" & strCPAN & ".jpg"


                    ElseIf My.Computer.FileSystem.FileExists((CurDir.ToString & "\Configurators\PT\PT1\pk1\Images\" & strCPAN & ".png")) Then
                        strImageFileName = "\..\..\PT\PT1\pk1\Images\" & strCPAN & ".png"
                        strImageFileNameOSpath = CurDir.ToString & "\Configurators\PT\PT1\pk1\Images\" & strCPAN & ".png"

                    ElseIf My.Computer.FileSystem.FileExists((CurDir.ToString & "\Configurators\PP\Images\QA\Milenix\Images\Parts\" & strPart & ".jpg")) Then
                        strImageFileName = "\\QA\Milenix\Images\Parts\" & strPart & ".jpg"
                        strImageFileNameOSpath = CurDir.ToString & "\Configurators\PP\Images\QA\Milenix\Images\Parts\" & strPart & ".jpg"

                    ElseIf My.Computer.FileSystem.FileExists((CurDir.ToString & "\Configurators\PP\Images\QA\Milenix\Images\Parts\" & strPart & ".png")) Then
                        strImageFileName = "\\QA\Milenix\Images\Parts\" & strPart & ".png"
                        strImageFileNameOSpath = CurDir.ToString & "\Configurators\PP\Images\QA\Milenix\Images\Parts\" & strPart & ".png"

                    ElseIf My.Computer.FileSystem.FileExists((CurDir.ToString & "\Configurators\PT\PT1\pk1\Images\" & strPart & ".jpg")) Then
                        strImageFileName = "\..\..\PT\PT1\pk1\Images\" & strPart & ".jpg"
                        strImageFileNameOSpath = CurDir.ToString & "\Configurators\PT\PT1\pk1\Images\" & strPart & ".jpg"

                    ElseIf My.Computer.FileSystem.FileExists((CurDir.ToString & "\Configurators\PT\PT1\pk1\Images\" & strPart & ".png")) Then
                        strImageFileName = "\..\..\PT\PT1\pk1\Images\" & strPart & ".png"
                        strImageFileNameOSpath = CurDir.ToString & "\Configurators\PT\PT1\pk1\Images\" & strPart & ".png"

                    End If
                End If

                ' When nothing was found the path is empty, the existence check fails, and the
                ' fixed 50 x 50 square is drawn.
                If My.Computer.FileSystem.FileExists((strImageFileNameOSpath)) Then
                    Dim ImageWidth As Single
                    Dim ImageHeight As Single
                    Dim fileData As Byte() = System.IO.File.ReadAllBytes((strImageFileNameOSpath))
                    Using stream As New System.IO.MemoryStream(fileData)
                        Dim cInnerlineImage As System.Drawing.Image
                        cInnerlineImage = System.Drawing.Image.FromStream(stream, useEmbeddedColorManagement:=False, validateImageData:=False)
                        If Not cInnerlineImage Is Nothing Then
                            ImageWidth = cInnerlineImage.Width
                            ImageHeight = cInnerlineImage.Height
                            cInnerlineImage.Dispose()
                        End If
                    End Using

                    Dim cWidthFactor As Single = 1
                    If ImageWidth > ImageHeight Then
                        ''changing width to the set multiple of 50
                        cWidthFactor = (ImageWidth / ImageHeight)
                        aRectangle.AddLine(0, 0, 0, 50)
                        aRectangle.AddLine(0, 50, (50 * cWidthFactor), 50)
                        aRectangle.AddLine((50 * cWidthFactor), 50, (50 * cWidthFactor), 0)
                        aRectangle.AddLine((50 * cWidthFactor), 0, 0, 0)
                    Else
                        ''changing height to the set multiple of 50
                        cWidthFactor = (ImageHeight / ImageWidth)
                        aRectangle.AddLine(0, 0, 0, (50 * cWidthFactor))
                        aRectangle.AddLine(0, (50 * cWidthFactor), 50, (50 * cWidthFactor))
                        aRectangle.AddLine(50, (50 * cWidthFactor), 50, 0)
                        aRectangle.AddLine(50, 0, 0, 0)
                    End If
                Else

                    aRectangle.AddLine(0, 0, 0, 50)
                    aRectangle.AddLine(0, 50, 50, 50)
                    aRectangle.AddLine(50, 50, 50, 0)
                    aRectangle.AddLine(50, 0, 0, 0)

                End If
                aRectangle.SetImage(If(strImageFileName.StartsWith("\"), strImageFileName, "\\" & strImageFileName))

            End If


            '''' It is necessary to use the LayerContainer here instead of the AddPrime as for some reason, if the Drawregion
            '''' glitches and has some weird lines added to it, the changes which follow make the product visible.
            Dim l1 As New LayerContainer("Pattern Images")
            ' The region goes into its own "Pattern Images" layer rather than straight into the
            ' primes, as the remark above explains.
            l1.AddPrime(aRectangle)
            SourceWindow.oPC.oLayers.Add(l1)

            Return True

        End If

        ' False means no branch here produced the final drawing for this unit.
        Return False

    End Function

End Class
