' Walks a multilevel bill of materials for one window. For each metal extrusion part that reaches
' double hung cutting, it records the cart, cutting machine and parts-list views that handle the
' part, adds route codes with lead times, and writes machine-specific coded settings onto the
' part. Production line, series, frame model, performance and screen answers are read from the
' window's questions, and each part is classified by its profile, part class and parent assembly
' name. After the parts loop the method calls itself for each child assembly, so the tree below
' the starting assembly is processed depth first unless an Exit Sub ends the call earlier. Option
' Strict Off lets the code pass numbers where strings are expected and test a string length
' directly as a condition.
Option Strict Off
Option Explicit On

Imports System.Runtime.InteropServices
Imports System
Imports System.Collections
Imports System.Linq
Imports System.Reflection
Imports WeltaRia
Imports WeltaRia.StringTable
Imports TormeVex
Imports WeltaRia.VSAPKLibrary
Imports VB = Microsoft.VisualBasic

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits WeltaRia.VSAPKLibrary


#Region "Class Variables"
#End Region

#Region "Assembly Functions"

    ''' <summary>
    ''' Any Exit Sub inside the parts loop leaves the whole call, not just the current part. The
    ''' remaining parts of this assembly and all of its child assemblies are then skipped. This
    ''' happens for the excluded profiles, retractable screen parts, BHDDH reinforcement plates,
    ''' parts with a Radius instruction, and stand-alone extrusions whose default cutting machine is
    ''' not a double hung one.
    ''' </summary>
    Private Sub Add_1209W_DoubleHungMetalCutting(ByVal oWindow As WeltaRia.AWindow, ByVal oAssembly As MultilevelBom)
        Dim sProductionLine As String = GetProductionLine_Units_Wood(oWindow, "Unit")
        Dim sExtrusionComponentParts As String = GetQuestionCurrentBackEndValue(oWindow, "Extrusion Component Parts", "Which Piece")
        ' The product name drives the per-series overrides further down, and a stand-alone
        ' retractable screen can replace it below.
        Dim sSeries As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim sFrameType As String = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        ' True only when the series is VistaLuxe Collection and the product is one of the four
        ' sliding window names; it later forces the chop saw for sliding windows.
        Dim bVistaSliding As Boolean = oWindow.SeriesName.ToString = "VistaLuxe Collection" And (sSeries = "Single Sliding Window" Or sSeries = "Double Sliding Window" Or sSeries = "Triple Sliding Window" Or sSeries = "Quad Sliding Window")
        Dim bVistaSlidingAssembly As Boolean = bVistaSliding
        Dim bStandAloneExtrusion As Boolean = CC_IsStandAloneComponentPartsAluminumExtrusion(oWindow)
        Dim bStandAloneScreen As Boolean = CC_IsStandAloneComponentPartsScreen(oWindow)
        Dim bAllowed As Boolean

        ' Only units on the double hung, sliding window or radius and direct set lines are
        ' handled, except that a stand-alone aluminum extrusion order bypasses this gate.
        If Not (sProductionLine = "Double Hung Assembly" Or sProductionLine = "Sliding Window Assembly" Or sProductionLine = "Radius and Direct Set Assembly" Or bStandAloneExtrusion) Then Exit Sub
        ' This check runs on every recursive call too, so an assembly whose name contains PDL, and
        ' everything beneath it, is never visited.
        If oAssembly.Name.Contains("PDL") Then Exit Sub

        bAllowed = True

        'Component Parts variable
        If bStandAloneScreen = True Then
            ' For a stand-alone retractable screen the series comes from the component product
            ' instead. For example, "Double Sliding Window Retractable Screen" becomes "Double
            ' Sliding Window", which then matches the sliding case that forces the chop saw.
            Dim sStandAlone As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Component Product")
            If sStandAlone.EndsWith(" Sliding Window Retractable Screen") = True Then
                sSeries = sStandAlone.Replace(" Retractable Screen", "")
            End If
        End If

        'sash variables
        Dim sPartType As String
        Dim sPartTypeName As String
        Dim sProfile As String
        Dim sCutLength As String
        Dim sPartLength As String
        Dim sPartTypeSort As String

        'Frame variables
        Dim sExteriorColor As String
        Dim sColor As String
        Dim bExtrusionException As Boolean
        Dim sPartEndCut2 As String
        Dim sPartEndPunch1 As String
        Dim sDefaultCart As String
        Dim sDefaultCartType As String
        Dim oPartBom As MultilevelBomPart
        Dim sPartOrientation As String
        Dim sScreenType As String
        Dim oQG As WeltaRia.QuestionGroup
        Dim oQuestion As WeltaRia.Question
        Dim bLeftSash As Boolean
        Dim bRightSash As Boolean
        Dim bLeftMull As Boolean
        Dim bRightMull As Boolean
        Dim bScreenChannel As Boolean
        Dim dblTempValues() As Object
        Dim fMullCode As Single
        Dim sMullDescription As String
        Dim fWindowCount As Single
        Dim sIndicator As String
        Dim sEndCut1 As String
        Dim sEndCut2 As String
        Dim sPunch1 As String
        Dim sPunch2 As String
        Dim sHolePunch As String
        Dim sPerformance As String
        Dim bNosingWScreenChannel As Boolean

        If bAllowed Then
            For Each oPartBom In oAssembly.Parts
                ' Per-part values are re-read at the top of every pass, so orientation changes
                ' made later for one part do not carry over to the next.
                sPartType = Me.GetInstructionValues(oPartBom.Instructions.ItemByID("Part Class"))
                sProfile = Me.GetInstructionValues(oPartBom.Instructions.ItemByID("Profile"))
                sPartOrientation = Me.GetInstructionValues(oPartBom.Instructions.ItemByID("Part Orientation"))
                sCutLength = Me.GetInstructionValues(oPartBom.Instructions.ItemByID("Cut Length"))
                sPartLength = Me.GetInstructionValues(oPartBom.Instructions.ItemByID("Part Length"))
                sPartTypeSort = Me.GetInstructionValues(oPartBom.Instructions.ItemByID("Part Type Sort"))
                sPartTypeName = Me.GetInstructionValues(oPartBom.Instructions.ItemByID("Part Type"))

                ' A part with no orientation of its own takes one from the Which Piece answer by
                ' keyword, tested in the order Left, Right, Head. "Left Jamb" gives LeftSide, and
                ' an answer with none of these words leaves the orientation empty. Only when there
                ' is no Which Piece answer do the listed sill profiles fall back to Sill.
                If sPartOrientation = "" And sExtrusionComponentParts <> "" Then
                    If sExtrusionComponentParts.Contains("Left") = True Then
                        sPartOrientation = "LeftSide"
                    ElseIf sExtrusionComponentParts.Contains("Right") = True Then
                        sPartOrientation = "RightSide"
                    ElseIf sExtrusionComponentParts.Contains("Head") = True Then
                        sPartOrientation = "Head"
                    End If
                ElseIf sPartOrientation = "" And (sProfile = "B5159" Or sProfile = "B5160" Or sProfile = "BU309" Or sProfile = "BU310" Or sProfile = "BU321" Or sProfile = "BU349") Then
                    sPartOrientation = "Sill"
                End If

                ' These profiles end the entire call the moment they are met, including for the
                ' parts and child assemblies not yet visited.
                Select Case sProfile
                    Case "M1773", "M1873", "B1060", "B1062", "B0218"
                        Exit Sub

                End Select

                sDefaultCart = Me.GetInstructionValues(oPartBom.Instructions.ItemByID("Default Cutting Machine"))
                ' The default cutting machine matters here only for stand-alone extrusions; these
                ' must name a double hung machine or the whole call ends.
                If bStandAloneExtrusion = True And sDefaultCart.Contains("Double Hung") = False Then Exit Sub

                ' Presence alone counts: a part carrying a Radius instruction, whatever its value,
                ' ends the call.
                If Not oPartBom.Instructions.ItemByID("Radius") Is Nothing Then Exit Sub

                ' Reset for every part. Only aluminum extrusions and the listed profiles get cart,
                ' route and machine instructions; every other part falls through to the end of the
                ' loop untouched.
                bExtrusionException = False
                If sPartType = "Aluminum Extrusion" Then
                    bExtrusionException = True
                ElseIf (sProfile = "B5181" Or sProfile = "B5159" Or sProfile = "B5160" Or sProfile = "BU343" Or sProfile = "BU370" Or sProfile = "BU333" Or sProfile = "B0213" Or sProfile = "B0208") Then
                    bExtrusionException = True
                End If

                If bExtrusionException = True Then
                    'add cell assignments
                    sDefaultCartType = ""
                    ' These are the second and third keys of lookup 390 below. They stay "-",
                    ' except that BU346, BU364 and BU365 use the part orientation, such as
                    ' "LeftSide", as the end cut key.
                    sPartEndCut2 = "-"
                    If sProfile = "BU346" Or sProfile = "BU364" Or sProfile = "BU365" Then sPartEndCut2 = sPartOrientation
                    sPartEndPunch1 = "-"
                    Dim oRoutes As ArrayList = oAssembly.Routing
                    ' The cart is chosen from the parent of the current assembly, not from the
                    ' assembly itself. The checks run in order, so a parent named Frame wins over
                    ' a studio sash profile, and a parent matching none of them adds no Cart Name.
                    Dim oCartAssembly As MultilevelBom = BOM_GetParentAssembly(oWindow.ParentCommon, oAssembly)

                    If oCartAssembly.Name = "Frame" Then
                        AddNewAssemblyInstruction(oAssembly, "Cart Name", "Frame")

                    ElseIf oCartAssembly.Name = "Jambliner" Then
                        AddNewAssemblyInstruction(oAssembly, "Cart Name", "Jambliner")
                    ElseIf (sProfile = "BU321" Or sProfile = "BU322" Or sProfile = "BU030" Or sProfile = "BU031" Or sProfile = "B0030" Or sProfile = "B0031") Then
                        AddNewAssemblyInstruction(oAssembly, "Cart Name", "Studio Sash")
                    ElseIf oCartAssembly.Name.Contains("Sash") = True Then
                        AddNewAssemblyInstruction(oAssembly, "Cart Name", "Sash")
                    End If

                    ' The machine comes from lookup 390, keyed by profile, end cut and punch, and
                    ' the series cases below may overwrite it. An empty result means the generic
                    ' cutting list further down is not added.
                    sDefaultCartType = CommonConstants.PK_LookupAttribute(oWindow, "390", sProfile, sPartEndCut2, sPartEndPunch1)
                    Select Case sSeries
                        Case "Single Sliding Window", "Double Sliding Window", "Triple Sliding Window", "Quad Sliding Window"
                            ' The chop saw value matches none of the machine cases below and is
                            ' neither Systematix nor Progressive. Such parts get only their branch
                            ' lists and no coded machine settings.
                            If sFrameType = "#916" Or bVistaSlidingAssembly = True Or bStandAloneScreen = True Then sDefaultCartType = "Cut/Fab Chop Saw"
                            ' Retractable screen profiles in an assembly whose name starts with
                            ' Screen go to the retractable screen list, route 206 and a lead time
                            ' of 8. The call then ends, so later parts get no assignments.
                            If oCartAssembly.Name.StartsWith("Screen") And (sProfile = "B1073" Or sProfile = "B1076" Or sProfile = "B1077") Then
                                AddNewPartInstruction(oPartBom, "1302W - Retractable Screen Parts List", sDefaultCartType)
                                BOM_AddRouteCodes(oRoutes, "Bradedor Retractable Screens", 206, 0, 0)
                                AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Retractable Screens", 8)
                                AddNewPartInstruction(oPartBom, "1367W - Cut Before Paint Purchase Order Parts List", "True") 'If this part is cut and shipped directly to us, then we do not want it to be painted.
                                Exit Sub
                            End If

                        Case "Double Hung", "Single Hung", "Double/Single Hung Studio", "Double Hung Studio", "Single Hung Studio"
                            ' Majesta frames force the chop saw for the hung series, the same way
                            ' #916 does for sliding windows.
                            If sFrameType = "Majesta" Then sDefaultCartType = "Cut/Fab Chop Saw"
                            ' A BHDDH reinforcement plate is routed only to panel pressing (route
                            ' 158), and the call ends before any cutting list is assigned.
                            If sPartTypeName = "Reinforcement Plate" And sProfile = "BHDDH" Then
                                BOM_AddRouteCodes(oRoutes, "Bradedor Panel Pressing", 158, 0, 0)
                                AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Panel Pressing", 2)
                                Exit Sub
                            End If

                    End Select

                    ' Only these five machines get a dedicated 400x parts list; any other value,
                    ' including an empty one, adds nothing here.
                    Select Case sDefaultCartType
                        Case "Systematix 325"
                            AddNewPartInstruction(oPartBom, "4001W - Systematix 325", "Systematix 325")
                        Case "Systematix 326"
                            AddNewPartInstruction(oPartBom, "4002W - Systematix 326", "Systematix 326")
                        Case "Systematix 327"
                            AddNewPartInstruction(oPartBom, "4003W - Systematix 327", "Systematix 327")
                        Case "Progressive Horizontal"
                            AddNewPartInstruction(oPartBom, "4004W - Progressive Horizontal", "Progressive Horizontal")
                        Case "Progressive Vertical"
                            AddNewPartInstruction(oPartBom, "4005W - Progressive Vertical", "Progressive Vertical")

                    End Select

                    ' And binds tighter than Or, so B0208 qualifies on its own. B5181, B5159 and
                    ' B5160 also need the part ID to equal the profile or the item master field to
                    ' read Natural. A B5159 part with a different ID and any other field value
                    ' falls through to the later branches.
                    If (sProfile = "B5181" Or sProfile = "B5159" Or sProfile = "B5160") And (oPartBom.ID = sProfile Or GetInstructionValues(oPartBom.Instructions.ItemByID("Lookup_ItemMasters_Field2")) = "Natural") Or sProfile = "B0208" Then
                        'add cell assignments
                        'Frame Record cutting
                        AddNewPartInstruction(oPartBom, "1220W - Double Hung Advance Cutting Parts List", sDefaultCartType)
                        ' Record cutting is written to both the part and the assembly. The
                        ' assembly also gets the advance paint release view, which the rebar
                        ' branch below does not add.
                        AddNewAssemblyInstruction(oAssembly, "1220W - Double Hung Advance Cutting Parts List", sDefaultCartType)
                        AddNewPartInstruction(oPartBom, "Releasing View", "2088W - Double Hung Advance Cutting Parts List")
                        'add route code
                        BOM_AddRouteCodes(oRoutes, "Bradedor Double Hung Advance Cutting", 151, 0, 0)
                        AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Double Hung Advance Cutting", 2)
                        'add cell assignments
                        'Sash Cart cutting
                        AddNewPartInstruction(oPartBom, "1218W - Double Hung Metal Cart Parts List", sDefaultCartType)
                        AddNewAssemblyInstruction(oAssembly, "Paint Releasing View", "2117W - Double Hung Advance Paint Release")


                    ElseIf sProfile = "BU343" And (oPartBom.ID = sProfile Or sCutLength <> sPartLength) Or sProfile = "BU370" Or sProfile = "BU333" Then
                        'add cell assignments
                        'Frame Rebar cutting
                        AddNewPartInstruction(oPartBom, "1221W - Double Hung Advance Rebar Parts List", sDefaultCartType)
                        ' This branch is reached for BU370 and BU333 unconditionally. For BU343 it
                        ' needs the part ID to equal the profile or the cut length to differ from
                        ' the part length. The lengths are compared as strings, so "36" and "36.0"
                        ' count as different.
                        AddNewAssemblyInstruction(oAssembly, "1221W - Double Hung Advance Rebar Parts List", sDefaultCartType)
                        AddNewPartInstruction(oPartBom, "Releasing View", "2088W - Double Hung Advance Cutting Parts List")
                        'add route code
                        BOM_AddRouteCodes(oRoutes, "Bradedor Double Hung Advance Cutting", 151, 0, 0)
                        AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Double Hung Advance Cutting", 2)
                        'add cell assignments
                        'Sash Cart cutting
                        AddNewPartInstruction(oPartBom, "1218W - Double Hung Metal Cart Parts List", sDefaultCartType)

                    ElseIf oCartAssembly.Name.Contains("Combination") = True Or oCartAssembly.Name.Contains("Insert") = True Then
                        'add cell assignments
                        'Combo Cart cutting
                        AddNewPartInstruction(oPartBom, "1300W - Double Hung Combo Cutting Parts List", "Saw Machine Cell")
                        ' Combo and insert carts always go to the saw machine cell. B1300 to B1304
                        ' are fabbed on the Tiger Stop, B1306 to B1310 manually, and any other
                        ' profile gets no fabbing list.
                        If sProfile = "B1300" Or sProfile = "B1301" Or sProfile = "B1302" Or sProfile = "B1303" Or sProfile = "B1304" Then

                            AddNewPartInstruction(oPartBom, "1301W - Double Hung Combo Fabbing Parts List", "Tiger Stop")
                        ElseIf sProfile = "B1306" Or sProfile = "B1307" Or sProfile = "B1308" Or sProfile = "B1309" Or sProfile = "B1310" Then
                            AddNewPartInstruction(oPartBom, "1301W - Double Hung Combo Fabbing Parts List", "Manual")
                        End If

                    ElseIf sProfile = "B0213" Then
                        'add cell assignments
                        'Double Hung Screen Track cutting
                        AddNewPartInstruction(oPartBom, "1275W - Sliding Window Sill Parts List", sDefaultCartType)
                        'add route code
                        BOM_AddRouteCodes(oRoutes, "Bradedor Double Hung Cutting", 148, 0, 0)
                        ' B0213 screen track uses the sliding window sill list but the double hung
                        ' cutting route 148, the same route the generic branch uses.
                        AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Double Hung Cutting", 2)
                    ElseIf sPartTypeName.Contains("Cladding") = True Then
                        'add cell assignments
                        'Roll Form
                        AddNewPartInstruction(oPartBom, "1296W - Roll Form Tenoning Parts List", "Roll Form Cladding Tenoning")
                        ' Cladding is decided by the part type name and always goes to the roll
                        ' form tenoning cell, whatever machine the lookup returned.
                        AddNewPartInstruction(oPartBom, "1269W - Tenoning Part Label", "Roll Form Cladding Tenoning")
                        BOM_AddRouteCodes(oRoutes, "Bradedor Double Hung Roll Form Cladding", 207, 0, 0)
                        AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Roll Form Cladding", 2)
                    ElseIf Not sDefaultCartType = "" Then
                        'add generic sash cutting
                        AddNewPartInstruction(oPartBom, "1209W - Double Hung Cutting Parts List", sDefaultCartType)
                        'Sash OS cutting
                        AddNewPartInstruction(oPartBom, "1218W - Double Hung Metal Cart Parts List", sDefaultCartType)
                        AddNewPartInstruction(oPartBom, "Releasing View", "2101W - Double Hung Metal")
                        ' The frame metal cart label is only for assemblies whose own name lacks
                        ' Sash, unlike the Cart Name choice above, which looks at the parent.
                        ' Stand-alone extrusions never get the label.
                        If oAssembly.Name.Contains("Sash") = False And bStandAloneExtrusion = False Then
                            'add metal cart label
                            AddNewPartInstruction(oPartBom, "1284W - Double Hung Frame Metal Cart Label", sDefaultCartType)
                        End If
                        'add route code
                        BOM_AddRouteCodes(oRoutes, "Bradedor Double Hung Cutting", 148, 0, 0)
                        AddNewAssemblyInstruction(oAssembly, "Leadtime Bradedor Double Hung Cutting", 2)
                    End If

                    'cut pieces needing 1 saw2 table
                    Dim sFinishType As String

                    ' Saw Part Type is written only if the part lacks one. Both jamb orientations
                    ' collapse to Side, while Head, Sill or an empty orientation are copied as
                    ' they are.
                    If oPartBom.Instructions.ItemByID("Saw Part Type") Is Nothing Then
                        Dim sSawPartType As String = sPartOrientation
                        If sPartOrientation = "LeftSide" Or sPartOrientation = "RightSide" Then sSawPartType = "Side"
                        AddNewPartInstruction(oPartBom, "Saw Part Type", sSawPartType)


                    End If

                    'add Color
                    sColor = GetInstructionValues(oPartBom.Instructions.ItemByID("Color"))
                    sFinishType = GetInstructionValues(oPartBom.Instructions.ItemByID("Finish Type"))
                    ' An anodized finish prefixes the color, so Bronze becomes "Anodized Bronze";
                    ' the Custom test below still finds the word anywhere in the text.
                    If sFinishType = "Anodized" Then sColor = sFinishType & " " & sColor

                    If sColor.Contains("Custom") Then

                        Dim sCustomCode As String = ""

                        ' The custom code stays empty when the group or question is missing or the
                        ' answer has no characters.
                        oQG = oWindow.QuestionGroups.ItemByID("Species-Finish-Color")
                        If Not oQG Is Nothing Then
                            oQuestion = oQG.Questions.ItemByID("Custom Exterior Color Code - Sash")
                            If Not oQuestion Is Nothing Then
                                ' With Option Strict Off the length itself is the condition: any
                                ' non-zero length counts as True.
                                If oQuestion.CurrentStringValue.Length Then
                                    sCustomCode = oQuestion.CurrentStringValue
                                End If
                            End If
                        End If
                        'Sash Color
                        sExteriorColor = GetSpeciesFinishColorDescription(oWindow, "Sash", "Exterior", True).DW_Color
                        ' The sash exterior color's own Custom prefix is stripped so it is not
                        ' doubled. A code of "C12" with "Custom Sage" gives "Custom C12 Sage",
                        ' while an empty code leaves two spaces between the words.
                        If sExteriorColor.StartsWith("Custom ") Then
                            sExteriorColor = sExteriorColor.Replace("Custom ", "")
                        End If


                        sColor = "Custom" & " " & sCustomCode & " " & sExteriorColor

                    End If

                    ' Systematix machines get coded casing, performance, screen and mull settings,
                    ' and Progressive machines get end cut and punch settings. Any other machine
                    ' gets neither.
                    If sDefaultCartType.Contains("Systematix") = True Then
                        bLeftSash = False
                        bRightSash = False
                        bLeftMull = False
                        bRightMull = False
                        bScreenChannel = False
                        ' The library call takes its arguments as one Object array. Slot 0 carries
                        ' the window and slots 1 to 5 start False. The flags are read back from
                        ' the same slots afterwards, so the slot order written here and read below
                        ' must stay in step.
                        ReDim dblTempValues(5)
                        dblTempValues(0) = oWindow
                        dblTempValues(1) = bScreenChannel
                        dblTempValues(2) = bLeftSash
                        dblTempValues(3) = bLeftMull
                        dblTempValues(4) = bRightSash
                        dblTempValues(5) = bRightMull

                        LibraryObject.RunPKLibraryClassFunction(1026, "BillOfMaterials_Frame_Sash", "GetUltraDHBeveledSillHelpers", dblTempValues)
                        bScreenChannel = CType(dblTempValues(1), Boolean)
                        bLeftSash = CType(dblTempValues(2), Boolean)
                        bLeftMull = CType(dblTempValues(3), Boolean)
                        bRightSash = CType(dblTempValues(4), Boolean)
                        bRightMull = CType(dblTempValues(5), Boolean)

                        ' Casing is coded 0 without a screen channel and 1 with one.
                        If bScreenChannel = False Then
                            AddNewPartInstruction(oPartBom, "Exterior Casing (Coded)", 0)
                            AddNewPartInstruction(oPartBom, "Exterior Casing", "No Casing")
                        Else
                            AddNewPartInstruction(oPartBom, "Exterior Casing (Coded)", 1)
                            AddNewPartInstruction(oPartBom, "Exterior Casing", "Casing")
                        End If

                        'Performance
                        sPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
                        ' Only the exact answer Standard Performance codes 0; every other answer,
                        ' including an empty one, codes 1.
                        If sPerformance = "Standard Performance" Then
                            AddNewPartInstruction(oPartBom, "Performance (Coded)", 0)
                            AddNewPartInstruction(oPartBom, "Performance", "Standard Performance")
                        Else
                            AddNewPartInstruction(oPartBom, "Performance (Coded)", 1)
                            AddNewPartInstruction(oPartBom, "Performance", "Non-Standard Performance")
                        End If

                        'Build Screen Lable
                        sScreenType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen")
                        bNosingWScreenChannel = CC_IsDHNosingWithScreenChannel(oWindow)
                        ' The screen cases are tried in order and the first match wins: nosing
                        ' with screen channel, Traditional jambs still getting a screen (manual
                        ' punch), no-prep or Sterling heads, then Full, then Half. An answer
                        ' matching none of them adds no screen instructions.
                        If bNosingWScreenChannel = True Then
                            AddNewPartInstruction(oPartBom, "Screen (Coded)", 0)
                            AddNewPartInstruction(oPartBom, "Screen", "No Screen")
                        ElseIf sFrameType = "Traditional" And (sPartOrientation = "LeftSide" Or sPartOrientation = "RightSide") And sScreenType <> "No Screen - No Prep" Then
                            AddNewPartInstruction(oPartBom, "Screen (Coded)", 0)
                            AddNewPartInstruction(oPartBom, "Screen", "Manual Screen Punch")
                        ElseIf sScreenType = "No Screen - No Prep" Or sFrameType.Contains("Sterling") = True And sPartOrientation = "Head" Then
                            ' And binds tighter than Or, so this case covers No Screen - No Prep
                            ' for any part, or a Head on a frame model containing Sterling
                            ' whatever the screen answer.
                            AddNewPartInstruction(oPartBom, "Screen (Coded)", 0)
                            AddNewPartInstruction(oPartBom, "Screen", "No Screen")
                        ElseIf sScreenType.Contains("Full") Then
                            AddNewPartInstruction(oPartBom, "Screen (Coded)", 1)
                            AddNewPartInstruction(oPartBom, "Screen", "Full")
                        ElseIf sScreenType.Contains("Half") Then
                            AddNewPartInstruction(oPartBom, "Screen (Coded)", 2)
                            AddNewPartInstruction(oPartBom, "Screen", "Half")
                        End If

                        'Build Mull lable
                        fMullCode = 0
                        ' The three checks below are mutually exclusive. No sash flag but a mull
                        ' flag gives 1 Left Mull; a sash flag with no mull gives 2 Right Mull;
                        ' both give 3 Center Mull; neither keeps 0 No Mull. For example,
                        ' bRightSash True with bLeftMull True gives 3.
                        sMullDescription = "No Mull"
                        sIndicator = oWindow.VisualIndicator
                        fWindowCount = oWindow.ParentCommon.Windows.Count

                        If bLeftSash = False And bRightSash = False Then
                            If bLeftMull = True Or bRightMull = True Then
                                fMullCode = 1
                                sMullDescription = "Left Mull"

                            End If
                        End If

                        If bLeftSash = True Or bRightSash = True Then
                            If bLeftMull = False And bRightMull = False Then
                                fMullCode = 2
                                sMullDescription = "Right Mull"

                            End If
                        End If

                        If bLeftSash = True Or bRightSash = True Then
                            If bLeftMull = True Or bRightMull = True Then
                                fMullCode = 3
                                sMullDescription = "Center Mull"

                            End If
                        End If
                        AddNewPartInstruction(oPartBom, "Mull (Coded)", fMullCode)
                        AddNewPartInstruction(oPartBom, "Mull", sMullDescription)

                    ElseIf sDefaultCartType.Contains("Progressive") = True Then
                        ' And binds tighter than Or, so a Top Checkrail description always gets
                        ' the Top prefix. Otherwise the part needs a Top sort, a Sill description
                        ' and no Interlock. Sort "Top Sash" with description "Sill Cap" and
                        ' orientation "Sill" becomes "Top Sill".
                        If oPartBom.Description.Contains("Top Checkrail") = True Or sPartTypeSort.Contains("Top") = True And oPartBom.Description.Contains("Sill") = True And oPartBom.Description.Contains("Interlock") = False Then
                            sPartOrientation = "Top " & sPartOrientation
                        End If
                        ' Side orientations take the Top or Bottom word from the sort: "Bottom
                        ' Sash" with LeftSide gives "Bottom LeftSide". The resulting text is the
                        ' orientation key for lookup 426 below.
                        If sPartTypeSort.Contains("Top") = True And sPartOrientation.Contains("Side") = True Then
                            sPartOrientation = "Top " & sPartOrientation
                        End If
                        If sPartTypeSort.Contains("Bottom") = True And sPartOrientation.Contains("Side") = True Then
                            sPartOrientation = "Bottom " & sPartOrientation
                        End If
                        ' An empty orientation is passed as "-" to the lookups.
                        If sPartOrientation = "" Then sPartOrientation = "-"
                        sEndCut1 = CommonConstants.PK_LookupAttribute(oWindow, "426", sProfile, sPartOrientation, "End Cut 1")
                        ' Each lookup 426 result is written twice, coded and plain. A missing cut
                        ' angle defaults to 90, and a missing punch or hole setting defaults to 0.
                        If sEndCut1 = "" Then sEndCut1 = "90"
                        AddNewPartInstruction(oPartBom, "End Cut 1 (Coded)", sEndCut1) '115706
                        AddNewPartInstruction(oPartBom, "End Cut 1", sEndCut1) '115706
                        sEndCut2 = CommonConstants.PK_LookupAttribute(oWindow, "426", sProfile, sPartOrientation, "End Cut 2")
                        If sEndCut2 = "" Then sEndCut2 = "90"
                        AddNewPartInstruction(oPartBom, "End Cut 2 (Coded)", sEndCut2) '115706
                        AddNewPartInstruction(oPartBom, "End Cut 2", sEndCut2) '115706
                        sPunch1 = CommonConstants.PK_LookupAttribute(oWindow, "426", sProfile, sPartOrientation, "End Punch 1")
                        If sPunch1 = "" Then sPunch1 = "0"
                        AddNewPartInstruction(oPartBom, "End Punch 1 (Coded)", sPunch1)
                        AddNewPartInstruction(oPartBom, "End Punch 1", sPunch1)
                        sPunch2 = CommonConstants.PK_LookupAttribute(oWindow, "426", sProfile, sPartOrientation, "End Punch 2")
                        If sPunch2 = "" Then sPunch2 = "0"
                        AddNewPartInstruction(oPartBom, "End Punch 2 (Coded)", sPunch2)
                        AddNewPartInstruction(oPartBom, "End Punch 2", sPunch2)
                        sHolePunch = CommonConstants.PK_LookupAttribute(oWindow, "426", sProfile, sPartOrientation, "Hole Punch")
                        If sHolePunch = "" Then sHolePunch = "0"
                        AddNewPartInstruction(oPartBom, "Hole Punch (Coded)", sHolePunch)
                        AddNewPartInstruction(oPartBom, "Hole Punch", sHolePunch)

                    End If
                End If
            Next
        End If

        ' Recursion runs after the parts loop, once per child assembly, with the same window. Each
        ' child passes the production line and PDL gates again, and an Exit Sub inside a child's
        ' call stops only that child's branch before this loop moves on.
        For Each oCartBom As MultilevelBom In oAssembly
            Add_1209W_DoubleHungMetalCutting(oWindow, oCartBom)
        Next
    End Sub

#End Region

End Class
