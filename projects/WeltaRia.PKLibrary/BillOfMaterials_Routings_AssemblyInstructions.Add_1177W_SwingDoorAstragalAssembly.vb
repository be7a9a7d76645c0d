' These routines walk a window's multilevel bill of materials and attach text instructions to its
' assemblies and parts through AddNewAssemblyInstruction and AddNewPartInstruction. The 1195W and
' 1201W routines give each recognised assembly a numbered header and stamp its parts with that
' header plus a sort key and a running index. The 1196W routine decides, part by part, whether a
' part goes to vinyl fabrication, and if so adds a route code to the assembly. Each of these three
' routines calls itself for every child assembly, so one call on the top assembly covers the whole
' tree. The only shared state is the BOM objects that the instructions are written onto.
Imports System.Windows.Forms
Imports WeltaRia
Imports TormeVex
Imports TormeVex.MultilevelBom
Imports TormeVex.Scheduling
Imports TormeVex.CommonFunctions
Imports System.Data.SqlClient
Imports ZALDETIA.DataAccessInterface

Imports System.Math
Imports System.Reflection

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

#Region "Assembly Instructions 1000W - 1999W"

#Region "1177W - Swing Door Astragal Assembly"
    ''' <summary>
    ''' Tags one astragal part with a material group taken from its "Part Class" instruction. The
    ''' leading number makes metal sort before wood and wood before anything else. A part with no
    ''' "Part Class" instruction gets no 1177W instruction, because sText stays empty.
    ''' </summary>
    Private Sub Add_1177W_SwingDoorAstragalAssembly(ByVal oWindow As AWindow, ByRef oAstragalPart As MultilevelBomPart)

        Dim sText As String = ""

        ' This guard is needed because .Value is read next; without it, a part lacking the class
        ' instruction would throw.
        If Not oAstragalPart.Instructions("Part Class") Is Nothing Then
            If oAstragalPart.Instructions("Part Class").Value = "Aluminum Extrusion" Then
                sText = "10 Metal"
            ElseIf oAstragalPart.Instructions("Part Class").Value = "Wood Part" Then
                sText = "20 Wood"
            Else
                ' Any other class value, including an empty one, falls into this group.
                sText = "30 Other"
            End If

        End If

        If sText <> "" Then
            Me.AddNewPartInstruction(oAstragalPart, "1177W - Swing Door Astragal Assembly", sText)
        End If

    End Sub
#End Region

#Region "1195W - Double Hung Transom Assembly"

    ''' <summary>
    ''' Writes a 1195W header on each recognised assembly and stamps each qualifying part with it,
    ''' then recurses into every child assembly. The number that starts the header orders the
    ''' sections when sorted as text: 10 frame, 20 sash, 25 glass, 30 jambliner, 50 exterior casing,
    ''' 60 extension jambs, 70 mull. Children are visited even when this assembly got no header, so
    ''' unrecognised wrapper assemblies still let their children be tagged.
    ''' </summary>
    Private Sub Add_1195W_DoubleHungTransomAssembly(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        Dim sSashOSMWidth As String = ""
        Dim sSashOSMHeight As String = ""
        Dim sGlassOSM As String = ""
        Dim sText As String = ""
        Dim sBoxDims As String = GetInstructionValues(oAssembly.Instructions("Box Size"))
        Dim sProductType As String = oWindow.VisualIndicator
        Dim sType As String = ""
        Dim sJambliner As String = ""
        Dim sCasingAccTrimType As String = ""
        Dim sCasingAccWidth As String = ""
        Dim sCasingAccHeight As String = ""
        Dim sJambDepth As String = ""

        ' The order of the tests matters. A name containing both "Frame" and "Sash" takes the
        ' frame branch, and "Jambliner" only matches when no earlier test did.
        If oAssembly.Name.Contains("Frame") Then
            sText = "10 Frame - Frame Size " & sBoxDims
        ElseIf oAssembly.Name.Contains("Sash") Then
            sSashOSMWidth = GetInstructionValues(oAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
            sSashOSMHeight = GetInstructionValues(oAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
            ' For example, "Upper Sash" with OSM width w and height h gives "20 Upper Sash - Sash
            ' OSM w X h".
            sText = "20 " & oAssembly.Name & " - Sash OSM " & sSashOSMWidth & " X " & sSashOSMHeight
        ElseIf oAssembly.Name.StartsWith("Glass") Then
            sGlassOSM = GetInstructionValues(oAssembly.Instructions("Glass OSM"))
            sText = "25 Unit " & sProductType & " - " & oAssembly.Name & " - Glass Outside Measurement " & sGlassOSM
        ElseIf oAssembly.Name.Contains("Jambliner") Then
            sText = "30 " & oAssembly.Name
        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Then

            'Get Type
            sCasingAccTrimType = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
            sText = "50 " & oAssembly.Name & " -  " & sCasingAccTrimType

            'Get Width
            sCasingAccWidth = GetInstructionValues(oAssembly.Instructions("Overall Unit Dimension Width (Fractional Inches)"))
            'Get Height
            sCasingAccHeight = GetInstructionValues(oAssembly.Instructions("Overall Unit Dimension Height (Fractional Inches)"))
            ' The result reads like "50 Exterior Casing/Accessories -  T, Overall Unit Dimension:
            ' W X H", keeping the two spaces after the dash.
            sText &= ", Overall Unit Dimension: " & sCasingAccWidth & " X " & sCasingAccHeight

        ElseIf oAssembly.Name = "Extension Jambs" Then
            'Need to check to see if relevant as part or the lack of at the unit level
            sJambDepth = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)

            sText = "60 " & oAssembly.Name & " -  " & sJambDepth
        ElseIf oAssembly.Name.StartsWith("Mull") Then
            sText = "70 " & oAssembly.Name
        End If

        ' Parts are tagged only when the assembly got a header, so an unrecognised assembly leaves
        ' its own parts untouched.
        If sText <> "" Then
            Me.AddNewAssemblyInstruction(oAssembly, "1195W - Double Hung Transom Assembly", sText)
            ' The counter restarts at 0 for each assembly, so "Sort Parts" is an index among this
            ' assembly's tagged parts, in the order Parts yields them. Skipped parts use no
            ' number.
            Dim nPartCount As Integer = 0

            'With Reinforcement/Hardware/Corbels 
            For Each oPart As MultilevelBomPart In oAssembly.Parts
                ' Labor and overhead entries are excluded by ID and receive no instructions.
                If Not oPart.ID = "Bradedor Labor" And Not oPart.ID = "Bradedor Overhead" Then

                    Dim sProfile As String = GetInstructionValues(oPart.Instructions("Profile"))
                    ' Parts with profile "BPT" are skipped before anything is written, so they
                    ' also get no sort index.
                    If sProfile = "BPT" Then
                        Continue For
                    End If

                    ' The key groups parts by assembly category, then by profile. A part with
                    ' profile P gets "A-Frame-P" in "Frame" and "D-Mull Components-P" in "Mull 2",
                    ' so all mulls sort together. A part with no Profile instruction gets just
                    ' "F", which sorts after every category.
                    Dim sSort As String = ""
                    If Not oPart.Instructions("Profile") Is Nothing Then
                        ' This is an exact match, unlike the header test Contains("Frame"), so an
                        ' assembly such as "Sash Frame" sorts under "E-".
                        If oAssembly.Name = "Frame" Then
                            sSort &= "A-" & oAssembly.Name
                        ElseIf oAssembly.Name.Contains("Extension Jamb") Then
                            sSort &= "B-" & oAssembly.Name
                        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Or oAssembly.Name = "Interior Casing/Accessories" Then
                            sSort &= "C-" & oAssembly.Name
                        ElseIf oAssembly.Name.Contains("Mull ") Then
                            sSort &= "D-" & "Mull Components"
                        Else
                            sSort &= "E-" & oAssembly.Name
                        End If
                        sSort &= "-" & oPart.Instructions("Profile").Value
                    ElseIf oPart.Instructions("Profile") Is Nothing Then
                        sSort &= "F"
                    End If
                    Me.AddNewPartInstruction(oPart, "Part Type Sort", sSort)
                    Me.AddNewPartInstruction(oPart, "Sort Parts", nPartCount)
                    nPartCount += 1
                    Me.AddNewPartInstruction(oPart, "1195W - Double Hung Transom Assembly", sText)
                End If
            Next
        End If

        ' Enumerating the MultilevelBom itself yields its child assemblies. The recursion stops at
        ' assemblies that have none.
        For Each oAssy As MultilevelBom In oAssembly
            'if the assembly has subassemblies call this function again to add those.
            Add_1195W_DoubleHungTransomAssembly(oWindow, oAssy)
        Next

    End Sub

#End Region

#Region "1196W - Vinyl Fabrication Parts List"
    ''' <summary>
    ''' Decides per part whether it goes on the vinyl fabrication list, in stages where later ones
    ''' can override earlier ones. First a profile rule, or a bin-location check for other profiles,
    ''' sets the flag and label. Next, door production lines veto it unless the part is a
    ''' replacement glazing bead. Last, routing workstation attributes can force it either way.
    ''' Flagged parts get list, label, releasing-view and orientation instructions, the assembly
    ''' gets the "Bradedor Vinyl Fab" route code once, and then child assemblies are processed.
    ''' </summary>
    Public Sub Add_1196W_VinylFabricationPartsList(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        Dim bCustomSize As Boolean
        Dim bAddTo1196W As Boolean
        Dim breplacementitem As Boolean
        Dim bComponentImpostor As Boolean
        Dim sProfile As String
        Dim sCutLength As String
        Dim sPartType As String
        Dim sPartLength As String
        Dim sVinylFabLabel As String = ""
        Dim sUnitType As String = ""
        Dim sComponentPartType As String = ""
        Dim sNewVinylFabLabel As String = ""
        Dim nGlassHt As Single = 0.0
        Dim sCasingAccTrimType As String = ""
        Dim sSpecies As String = ""
        Dim sSterlingExtensionJamb As String = ""
        Dim sGlassType As String = ""
        Dim sType As String = ""
        Dim sMasterSize As String = ""
        Dim sOrientation As String = ""
        Dim sWindowHeight As String = ""
        Dim sWindowWidth As String = ""
        Dim sCustomWidth As String = ""
        Dim sCustomHeight As String = ""
        Dim sSearchText As String = ""
        Dim sPart As String = ""
        Dim aOrientation As String = ""
        Dim oDataTable As DataTable = Nothing
        Dim oDataRow As DataRow = Nothing
        Dim oWindowGlass As Window = Nothing
        Dim oWorkstations As Workstation = Nothing
        Dim bShippingLoose As Boolean
        Dim oRemoveRouteCode As MultilevelBomInstruction

        For Each oPart As MultilevelBomPart In oAssembly.Parts

            ''Get the profile for filtering purposes.
            sProfile = GetInstructionValues(oPart.Instructions("Profile"))

            ''Grabbing the Part information for the part level filtering.
            ''Grabbing cut length and part length for imposter assignment.
            sCutLength = GetInstructionValues(oPart.Instructions("Cut Length"))
            sPartLength = GetInstructionValues(oPart.Instructions("Part Length"))
            sPart = GetInstructionValues(oPart.Instructions("Part Type"))

            ' The flag, label and replacement marker are reset for each part, so one part's
            ' decision never carries into the next.
            bAddTo1196W = False
            sVinylFabLabel = ""
            ' sType and bComponentImpostor depend only on the window, so they are the same on
            ' every pass of the loop.
            sType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
            bComponentImpostor = CC_IsStandAloneComponentPartsWoodPart(oWindow)
            breplacementitem = False

            '*****SPECIFIC PARTS.*******
            Select Case sProfile
                '//R1.3.2182 
                Case "B5078", "B5154", "B5801", "B5802", "B5804", "B5805", "B5806"
                    bAddTo1196W = True
                    ' Profiles grouped in one Case share the label written later into both the
                    ' list and label instructions.
                    sVinylFabLabel = "2044"

                Case "B5079", "B5091"
                    bAddTo1196W = True
                    sVinylFabLabel = "2045"
                Case "B5113"
                    bAddTo1196W = True
                    sVinylFabLabel = "2044/0650"
                Case "B5313"
                    bAddTo1196W = True
                    sVinylFabLabel = "2044/0648"
                Case "B5134"
                    Dim sJambLinerHeight As Single = 0.0
                    sSpecies = GetInstructionValues(oAssembly.Instructions("Interior Species"))
                    sGlassType = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Jambliner Cover")
                    ' A non-Sterling model takes its height from "Lower Glass", a Sterling model
                    ' from "Upper Glass". If several subunits match, the last one wins; if none
                    ' match, the height stays 0.
                    For Each oWindowGlass In CommonConstants.FindSubUnits(oWindow, "Glass")
                        If Not sType.Contains("Sterling") And oWindowGlass.SubUnitName = "Lower Glass" Then
                            sJambLinerHeight = oWindowGlass.Height
                        ElseIf sType.Contains("Sterling") And oWindowGlass.SubUnitName = "Upper Glass" Then
                            sJambLinerHeight = oWindowGlass.Height
                        End If
                    Next
                    ' And binds tighter than Or, so this reads (height > 40 And (Pine Or White
                    ' Vinyl)) Or not Pine. Any non-Pine species qualifies. For Pine the inner Or
                    ' is already true, so only the height counts: 38 is not flagged, 42 gets
                    ' "2044".
                    If sJambLinerHeight > 40 And (sSpecies.Contains("Pine") Or sGlassType = "White Vinyl") Or sSpecies.Contains("Pine") = False Then
                        bAddTo1196W = True
                        sVinylFabLabel = "2044"
                    End If
                Case "B5248"
                    'Figure out if the unit is a Complete Unit or a Component Part
                    sUnitType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type")

                    Dim narrowCategory As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Item")

                    ' A complete unit with a non-empty replacement item takes that value as its
                    ' unit type, so it can match "Component Part Kit" below.
                    If sUnitType = "Complete Unit" And narrowCategory.Length > 0 Then
                        sUnitType = narrowCategory
                    End If

                    If sUnitType = "Component Part Kit" Or bComponentImpostor Then
                        sComponentPartType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type")
                        ' A stand-alone wood component is always treated as a glazing bead,
                        ' whatever component part type was answered.
                        If bComponentImpostor = True Then
                            sComponentPartType = "Glazing Bead"
                        End If

                        Select Case sComponentPartType
                            Case "Glazing Bead"
                                ' breplacementitem exempts this part from the door production-line
                                ' veto below. Other component types leave the flag false and the
                                ' label empty.
                                breplacementitem = True
                                bAddTo1196W = True
                                sVinylFabLabel = "2268"

                            Case Else

                        End Select
                    End If
                Case "B5828"
                    bAddTo1196W = True
                    sVinylFabLabel = "2044"

                Case Else

                    '****Imposter Part****
                    oDataTable = BOM_GetFieldsFromItemMasters(LibraryObject, oPart.ID, New String() {"BinLocation"})

                    If Not oDataTable Is Nothing Then
                        For Each oDataRow In oDataTable.Rows
                            If Not oDataRow Is Nothing Then
                                ' DBNull is checked first because Contains on a DBNull value would
                                ' fail.
                                If Not IsDBNull(oDataRow("BinLocation")) AndAlso Not oDataRow("BinLocation") Is Nothing Then
                                    If oDataRow("BinLocation").Contains("VFAB") Or oDataRow("BinLocation").Contains("LNL1") Then
                                        bAddTo1196W = True
                                        sVinylFabLabel = "N/A"
                                        Exit For
                                    End If
                                End If
                            End If
                        Next
                        ' The table is disposed only when the lookup returned one.
                        oDataTable.Dispose()
                    End If

            End Select

            ' Door production lines veto the list for every part except replacement glazing beads.
            ' The routing rules below can still reverse this veto.
            If breplacementitem = False Then

                '****Head Checking****
                Dim oProductioLine As String = GetProductionLine_Units_Wood(oWindow, "Unit")

                Select Case oProductioLine

                    Case "Exterior Door Assembly", "MultiSlide Door Assembly"
                        bAddTo1196W = False
                    Case "Folding Door Assembly", "Sliding Patio Door Assembly"
                        bAddTo1196W = False
                End Select
            End If

            ' Each workstation on the assembly's routing is looked up under "452" with the part's
            ' profile. Lookup text other than the two handled phrases leaves the flag as it is.
            ' When several workstations match, the last one processed decides.
            For Each oWorkstations In oAssembly.Routing

                Dim sLookupAttributeWorkstation As String = ""
                sLookupAttributeWorkstation = CommonConstants.PK_LookupAttribute(oWindow, "452", sProfile, oWorkstations.Name, "-")

                'Handling for Custom Size
                'routing to for custom proudcts only
                'check to see if glazing beads or pocket strips are for sheet goods or not.
                If sLookupAttributeWorkstation = "Route to Vinyl Fab if Custom Size" Then

                    ''We need to check to see if the product is custom or not.
                    If Not oWindow.Dimensions("Call Width") Is Nothing AndAlso Not oWindow.Dimensions("Call Width").CurrentAnswer Is Nothing AndAlso oWindow.Dimensions("Call Width").Visible = True _
                        AndAlso Not oWindow.Dimensions("Call Height") Is Nothing AndAlso Not oWindow.Dimensions("Call Height").CurrentAnswer Is Nothing AndAlso oWindow.Dimensions("Call Height").Visible = True Then
                        sCustomWidth = oWindow.Dimensions("Call Width").CurrentAnswer.DisplayName
                        sCustomHeight = oWindow.Dimensions("Call Height").CurrentAnswer.DisplayName

                        ''We need to check for orientation
                        aOrientation = GetInstructionValues(oPart.Instructions("Part Orientation"))
                        ' Only the listed orientations are decided here; any other orientation, or
                        ' none, keeps the earlier flag. For example, a "Sill" part is flagged when
                        ' Call Width is "Custom" and unflagged for a standard width, even if its
                        ' profile matched above.
                        Select Case aOrientation
                            Case "Horizontal", "Head", "Sill"
                                If sCustomWidth = "Custom" Then
                                    bAddTo1196W = True
                                Else
                                    bAddTo1196W = False
                                End If
                            Case "Vertical", "LeftSide", "RightSide"
                                If sCustomHeight = "Custom" Then
                                    bAddTo1196W = True
                                Else
                                    bAddTo1196W = False
                                End If
                        End Select
                    End If

                ElseIf sLookupAttributeWorkstation = "Route to Vinyl Fab if Ship Loose" Then

                    bShippingLoose = False
                    ' Any instruction whose name starts with "Ship Loose" or "Field Mull" counts,
                    ' and the search stops at the first hit.
                    For Each oInstruction As MultilevelBomInstruction In oPart.Instructions
                        If oInstruction.Name.StartsWith("Ship Loose") Or oInstruction.Name.StartsWith("Field Mull") Then
                            bShippingLoose = True
                            Exit For
                        End If
                    Next

                    ''We need to check to see if shipping loose
                    If bShippingLoose = True Or CC_IsStandAloneComponentPartsScreen(oWindow) Then
                        bAddTo1196W = True
                    Else
                        bAddTo1196W = False
                    End If
                End If
            Next

            ' The label can still be empty here when only a routing rule set the flag, and that
            ' empty label is written as it is.
            If bAddTo1196W = True Then
                'Flag the parts with the instruction that will allow the parts to show up within the part list designed for Vinyl Fab.
                '1283W - Vinyl Fabrication Parts + Label
                'This addition allows the parts to be added for Creation and also calculates the right label that needs to be applied on the product based on original instructions.
                Me.AddNewPartInstruction(oPart, "1196W - Vinyl Fabrication Parts List", sVinylFabLabel)
                Me.AddNewPartInstruction(oPart, "1283W - Vinyl Fabrication Parts Label", sVinylFabLabel)

                ''Set a special releasing view for this milestone.
                Me.AddNewPartInstruction(oPart, "Releasing View", "2126W - Vinyl Fabrication")

                sOrientation = ""
                ' Parts labelled "N/A" by the bin-location rule get no Orientation. Otherwise the
                ' default is Horizontal. With no Part Orientation, a description containing "Left"
                ' or "Right" makes it Vertical. Otherwise an orientation containing "Side" (such
                ' as "LeftSide") or equal to "Vertical" does, while "Head" stays Horizontal.
                If Not sVinylFabLabel = "N/A" Then
                    sOrientation = "Horizontal"
                    Dim sPartOrientation As String = GetInstructionValues(oPart.Instructions("Part Orientation"))
                    If sPartOrientation = "" Then
                        If oPart.Description.Contains("Left") Or oPart.Description.Contains("Right") Then
                            sOrientation = "Vertical"
                        End If
                    ElseIf sPartOrientation.Contains("Side") Or sPartOrientation = "Vertical" Then
                        sOrientation = "Vertical"
                    End If
                    Me.AddNewPartInstruction(oPart, "Orientation", sOrientation)
                End If

                'With the assembly add the profile for the routing specific purpose only.
                Me.AddNewAssemblyInstruction(oAssembly, "Profile", sProfile)

                'Check to see if the routing code already exists on the assembly.
                If BOM_CheckRouteCodeExist(oAssembly, "Bradedor Vinyl Fab") = False Then

                    ' The existence check means the route code is added once per assembly, however
                    ' many parts are flagged. Later parts in this loop then also see this
                    ' workstation when scanning the routing.
                    BOM_AddRouteCodes(oAssembly.Routing, "Bradedor Vinyl Fab", 211, 0, 0)

                    Dim nLeadTimeBradedorFirstRoute As Integer = 2 'Should remain static.
                    ' The lead time is written only together with the new route code, so it too
                    ' appears once per assembly.
                    Me.AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Vinyl Fab", nLeadTimeBradedorFirstRoute)

                End If

            End If
        Next

        ' Child assemblies are processed after all of this assembly's parts, and each child gets
        ' its own route-code check.
        For Each oChildAssembly As MultilevelBom In oAssembly
            'For recursivness purposes this function is going to take upon itself to loop its self within this function
            'and thus will also add the vinyl fab instruction parts onto the assembly instructions to put them in the right place within the routing procedures.
            Add_1196W_VinylFabricationPartsList(oWindow, oChildAssembly)
        Next

    End Sub
#End Region

#Region "1201W - Double Hung Sash Assembly"

    ''' <summary>
    ''' Works like the 1195W routine, but sash, hardware and glass assemblies take their header from
    ''' a parent assembly whose name contains "Sash". Nested pieces therefore share that sash's name
    ''' and OSM dimensions under prefix 20. The assembly itself receives only "Unit
    ''' &lt;indicator&gt;", while its parts receive the full header text.
    ''' </summary>
    Private Sub Add_1201W_DoubleHungSashAssembly(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom)

        Dim sSashOSMWidth As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Width (Fractional Inches)"))
        Dim sSashOSMHeight As String = GetInstructionValues(oAssembly.Instructions("Sash OSM Height (Fractional Inches)"))
        Dim sGlassOSM As String = GetInstructionValues(oAssembly.Instructions("Glass OSM"))
        Dim sText As String = ""
        Dim sBoxDims As String = GetInstructionValues(oAssembly.Instructions("Box Size"))
        Dim sProductType As String = oWindow.VisualIndicator
        Dim sType As String = ""
        Dim sJambliner As String = ""
        Dim sCasingAccTrimType As String = ""
        Dim sCasingAccWidth As String = ""
        Dim sCasingAccHeight As String = ""
        Dim sJambDepth As String = ""
        Dim oParentSash As MultilevelBom
        Dim oParentGlass As MultilevelBom


        If oAssembly.Name.Contains("Frame") Then
            sText = "10 Frame - Frame Size " & sBoxDims
        ElseIf oAssembly.Name.Contains("Sash") Or oAssembly.Name = "Hardware" Then
            ' Only a parent whose name contains "Sash" supplies the header. Any other parent, or
            ' no parent, falls through to the fallback below.
            oParentSash = CSSharedFunctions.BOM_GetParentAssembly(DirectCast(oWindow.ParentCommon, VSACommon), oAssembly)
            If Not oParentSash Is Nothing Then
                If oParentSash.Name.Contains("Sash") Then
                    sSashOSMWidth = GetInstructionValues(oParentSash.Instructions("Sash OSM Width (Fractional Inches)"))
                    sSashOSMHeight = GetInstructionValues(oParentSash.Instructions("Sash OSM Height (Fractional Inches)"))
                    sText = "20 " & oParentSash.Name & " - Unit " & sProductType & " - Sash OSM " & sSashOSMWidth & " X " & sSashOSMHeight
                End If
            End If

            ' The fallback uses this assembly's own name and the OSM values read at the top, which
            ' are empty if those instructions are absent.
            If sText = "" Then
                sText = "20 " & oAssembly.Name & " - Unit " & sProductType & " - Sash OSM " & sSashOSMWidth & " X " & sSashOSMHeight
            End If

        ElseIf oAssembly.Name.StartsWith("Glass") Then
            oParentGlass = CSSharedFunctions.BOM_GetParentAssembly(DirectCast(oWindow.ParentCommon, VSACommon), oAssembly)
            If Not oParentGlass Is Nothing Then
                If oParentGlass.Name.Contains("Sash") Then
                    sSashOSMWidth = GetInstructionValues(oParentGlass.Instructions("Sash OSM Width (Fractional Inches)"))
                    sSashOSMHeight = GetInstructionValues(oParentGlass.Instructions("Sash OSM Height (Fractional Inches)"))
                    sText = "20 " & oParentGlass.Name & " - Unit " & sProductType & " - Sash OSM " & sSashOSMWidth & " X " & sSashOSMHeight
                End If
            End If

            ' Glass with no sash parent gets a header without OSM dimensions.
            If sText = "" Then
                sText = "20 " & oAssembly.Name & " - Unit " & sProductType
            End If

        ElseIf oAssembly.Name.Contains("Jambliner") Then
            sText = "25 " & oAssembly.Name
        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Then

            'Get Type
            sCasingAccTrimType = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
            sText = "50 " & oAssembly.Name & " -  " & sCasingAccTrimType

            'Get Width
            sCasingAccWidth = GetInstructionValues(oAssembly.Instructions("Overall Unit Dimension Width (Fractional Inches)"))
            'Get Height
            sCasingAccHeight = GetInstructionValues(oAssembly.Instructions("Overall Unit Dimension Height (Fractional Inches)"))
            sText &= ", Overall Unit Dimension: " & sCasingAccWidth & " X " & sCasingAccHeight

        ElseIf oAssembly.Name = "Extension Jambs" Then
            'Need to check to see if relevant as part or the lack of at the unit level
            sJambDepth = GetQuestionCurrentBackEndValue(oWindow.ParentWrapping, "Casing-Jambs-Trim", "Jamb Depth", True)

            sText = "60 " & oAssembly.Name & " -  " & sJambDepth
        ElseIf oAssembly.Name.StartsWith("Mull") Then
            sText = "70 " & oAssembly.Name
        ElseIf oAssembly.Name.Contains("PDL") Then
            ' "PDL" is reached only when no earlier name test matched.
            sText = "80 " & oAssembly.Name
        End If

        If sText <> "" Then
            Me.AddNewAssemblyInstruction(oAssembly, "1201W - Double Hung Sash Assembly", "Unit " & oWindow.VisualIndicator.ToString)
            Dim nPartCount As Integer = 0

            'With Reinforcement/Hardware/Corbels 
            For Each oPart As MultilevelBomPart In oAssembly.Parts

                Dim sProfile As String = GetInstructionValues(oPart.Instructions("Profile"))
                Dim sPartType As String = GetInstructionValues(oPart.Instructions("Part Type"))

                ' Parts with profile "BPT" and sash lift handles are skipped entirely and use no
                ' sort index.
                If sProfile = "BPT" Or sPartType = "Sash Lift Handle" Then
                    Continue For
                ElseIf Not oPart.Instructions("1201W - Double Hung Sash Assembly") Is Nothing Then
                    Continue For
                ElseIf Not oPart.ID = "Bradedor Labor" And Not oPart.ID = "Bradedor Overhead" Then

                    Dim sSort As String = ""
                    If Not oPart.Instructions("Profile") Is Nothing Then
                        If oAssembly.Name = "Frame" Then
                            sSort &= "A-" & oAssembly.Name
                        ElseIf oAssembly.Name.Contains("Extension Jamb") Then
                            sSort &= "B-" & oAssembly.Name
                        ElseIf oAssembly.Name = "Exterior Casing/Accessories" Or oAssembly.Name = "Interior Casing/Accessories" Then
                            sSort &= "C-" & oAssembly.Name
                        ElseIf oAssembly.Name.Contains("Mull ") Then
                            sSort &= "D-" & "Mull Components"
                        Else
                            sSort &= "E-" & oAssembly.Name
                        End If
                        sSort &= "-" & oPart.Instructions("Profile").Value
                    ElseIf oPart.Instructions("Profile") Is Nothing Then
                        sSort &= "F"
                    End If
                    Me.AddNewPartInstruction(oPart, "Part Type Sort", sSort)
                    Me.AddNewPartInstruction(oPart, "Sort Parts", nPartCount)
                    nPartCount += 1
                    ' Parts store the full header, unlike the assembly instruction written above.
                    Me.AddNewPartInstruction(oPart, "1201W - Double Hung Sash Assembly", sText)
                End If
            Next
        End If

        For Each oAssy As MultilevelBom In oAssembly
            'if the assembly has subassemblies call this function again to add those.
            Add_1201W_DoubleHungSashAssembly(oWindow, oAssy)
        Next

    End Sub

#End Region

#End Region

End Class
