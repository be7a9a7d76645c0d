' Adds loose hardware parts to a multilevel bill of materials for one window, driven by answers
' read from that window's question set. Each private routine reads its answers with
' GetQuestionCurrentBackEndValue, builds a MultilevelBomInstructionList, and creates parts on a
' node of the passed-in bom through CreatePartByLookup or CreatePartWithInstructionsFromList. The
' Marvel and swinging-screen routines put fixed part numbers on the "Frame" or "Screen" child
' node. The two Vivante routines walk every child node and parse colon-delimited strings from
' ReturnVivanteHardwareString and ReturnVivanteHandleString. Each routine shares one instruction
' list across all its part calls and only appends to it, so the order of Add calls decides which
' instructions each part receives.
Option Explicit On

Imports System.Math
Imports TormeVex
Imports ZALDETIA.ClassLibrary
Imports WeltaRia
Imports WeltaRia.PKLibrary.BillOfMaterials_Base
Imports WeltaRia.PKLibrary.BillOfMaterials_UPC_Elite
Imports WeltaRia.PKLibrary.BillOfMaterials_Window
Partial Public Class BillOfMaterials_Hardware_Misc
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Adds up to four Marvel accessory parts to the Frame node, only for a complete unit, each
    ''' with the quantity the user entered. Each of the four blocks repeats one pattern: read the
    ''' count, keep it only if numeric, and create the part when it is above zero. For example, a
    ''' Marvel RF Receivers answer of "2" yields part 5150400 with quantity 2, while a blank answer
    ''' leaves quantity at 0 and skips that part.
    ''' </summary>
    Private Sub Hardware_MarvelHardwareKit(ByVal SourceWindow As WeltaRia.Window, _
                                            ByVal oMLB As MultilevelBom)
        Dim oFrame As MultilevelBom = oMLB.Item("Frame")
        ' Without a Frame child there is nowhere to hang the parts, so the routine returns before
        ' reading any answers.
        If oFrame Is Nothing Then Exit Sub

        Dim oMLBList As New MultilevelBomInstructionList
        Dim quantity As Single = 0
        ' Compared exactly with "Complete Unit" below; any other answer, including blank, skips
        ' the whole body and adds nothing.
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type")
        ' The sequence code is computed once and passed to every part created below.
        Dim strSeqCode As String = CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)

        'only if complete unit
        If strUnitType = "Complete Unit" Then
            Dim strMarvelWallSwitches As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", _
                                            "Marvel Wall Switches")
            ' Reset before each read so a value from the previous accessory can never carry over
            ' when this answer is not numeric.
            quantity = 0
            If IsNumeric(strMarvelWallSwitches) Then
                ' Conversion runs only after IsNumeric accepts the text, so Frac2Num is never
                ' handed a blank answer.
                quantity = Frac2Num(strMarvelWallSwitches)
            End If
            If quantity > 0 Then
                ' The instruction is appended, never replaced, so the list gains one "Loose Marvel
                ' Hardware Kit" entry for each accessory created, and later parts receive every
                ' entry added so far.
                oMLBList.Add(New MultilevelBomInstruction("Loose Marvel Hardware Kit", "Yes"))
                CreatePartByLookup(oFrame, "Hardware", "", _
                                        "5147990", "Marvel Wall Switch", quantity, _
                                        "", "Marvel Wall Switch", strSeqCode, oMLBList, Nothing)
            End If

            ' Each remaining accessory block repeats the same read, gate and create steps with its
            ' own question text and part number.
            Dim strMarvelRFReceivers As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", _
                                            "Marvel RF Receivers")
            quantity = 0
            If IsNumeric(strMarvelRFReceivers) Then
                quantity = Frac2Num(strMarvelRFReceivers)
            End If
            If quantity > 0 Then
                oMLBList.Add(New MultilevelBomInstruction("Loose Marvel Hardware Kit", "Yes"))
                CreatePartByLookup(oFrame, "Hardware", "", _
                                        "5150400", "Marvel RF Receiver", quantity, _
                                        "", "Marvel RF Receiver", strSeqCode, oMLBList, Nothing)
            End If

            Dim strMarvelHandheldRemotes As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", _
                                            "Marvel Handheld Remotes")
            quantity = 0
            If IsNumeric(strMarvelHandheldRemotes) Then
                quantity = Frac2Num(strMarvelHandheldRemotes)
            End If
            If quantity > 0 Then
                oMLBList.Add(New MultilevelBomInstruction("Loose Marvel Hardware Kit", "Yes"))
                CreatePartByLookup(oFrame, "Hardware", "", _
                                        "5150600", "Marvel Handheld Remote", quantity, _
                                        "", "Marvel Handheld Remote", strSeqCode, oMLBList, Nothing)
            End If

            Dim strMarvelRainSensors As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", _
                                            "Marvel Rain Sensors")
            quantity = 0
            If IsNumeric(strMarvelRainSensors) Then
                quantity = Frac2Num(strMarvelRainSensors)
            End If
            If quantity > 0 Then
                oMLBList.Add(New MultilevelBomInstruction("Loose Marvel Hardware Kit", "Yes"))
                CreatePartByLookup(oFrame, "Hardware", "", _
                                        "5150660", "Marvel Rain Sensor", quantity, _
                                        "", "Marvel Rain Sensor", strSeqCode, oMLBList, Nothing)
            End If

        End If

    End Sub

    ''' <summary>
    ''' Adds a strike and hinges to the Screen node when the Screen answer is "Swinging Screen",
    ''' choosing part numbers by hardware color. Only "Natural Brass", "Oil Rubbed" and "Satin
    ''' Nickel" are matched; any other color, or an empty one after the fallback, adds no parts. The
    ''' hinge count depends on the value from ReturnScreenOSMH.
    ''' </summary>
    Private Sub Hardware_WoodSwingingScreens(ByVal SourceWindow As WeltaRia.Window, _
                                            ByVal oMLB As MultilevelBom)
        ' The Screen child receives every part this routine creates.
        Dim oScreen As MultilevelBom = oMLB.Item("Screen")
        ' OSMH is read before the screen type is known and is used only to choose the hinge count.
        Dim OSMH As Single = CustomValue("ReturnScreenOSMH", SourceWindow.ParentCommon, SourceWindow)
        Dim strScrnHrdwrColor, strHrdwrColor, strScreen As String
        Dim quantity As Single
        strScrnHrdwrColor = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", _
                                            "Screen Hardware Color")
        strHrdwrColor = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", _
                                            "Hardware Color")
        strScreen = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen")
        quantity = 1

        Dim oMLBList As New MultilevelBomInstructionList
        Dim strSeqCode As String = CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)

        ' A blank general Hardware Color falls back to the Screen Hardware Color answer, so the
        ' screen-specific answer matters only when the general one is empty.
        If strHrdwrColor = "" Then strHrdwrColor = strScrnHrdwrColor
        If strScreen = "Swinging Screen" Then
            ' Added before the strike calls, so the strike parts carry the "Latch" component name.
            oMLBList.Add(New MultilevelBomInstruction("Component Part Name", "Latch"))
            ' No Case Else, so an unmatched color creates no strike and the routine continues to
            ' the hinge step.
            Select Case strHrdwrColor
                Case "Natural Brass"
                    CreatePartByLookup(oScreen, "Hardware", "", _
                                        "5138660", "Strike", 1, _
                                        "", "Strike", strSeqCode, oMLBList, Nothing)
                Case "Oil Rubbed"
                    CreatePartByLookup(oScreen, "Hardware", "", _
                                        "5138680", "Strike", 1, _
                                        "", "Strike", strSeqCode, oMLBList, Nothing)
                Case "Satin Nickel"
                    CreatePartByLookup(oScreen, "Hardware", "", _
                                        "5138700", "Strike", 1, _
                                        "", "Strike", strSeqCode, oMLBList, Nothing)
            End Select

            ' Appended after "Latch", so the hinge parts receive both component name entries, with
            ' "Hinge" last in the list.
            oMLBList.Add(New MultilevelBomInstruction("Component Part Name", "Hinge"))
            quantity = 2
            ' Two hinges up to and including 50.75, three above it: an OSMH of 50.75 gives 2, an
            ' OSMH of 51 gives 3.
            If OSMH > 50.75 Then quantity = 3
            Select Case strHrdwrColor
                Case "Natural Brass"
                    CreatePartByLookup(oScreen, "Hardware", "", _
                                        "5149520", "Hinge", quantity, _
                                        "", "Hinge", strSeqCode, oMLBList, Nothing)
                Case "Oil Rubbed"
                    CreatePartByLookup(oScreen, "Hardware", "", _
                                        "5149880", "Hinge", quantity, _
                                        "", "Hinge", strSeqCode, oMLBList, Nothing)
                Case "Satin Nickel"
                    CreatePartByLookup(oScreen, "Hardware", "", _
                                        "5149960", "Hinge", quantity, _
                                        "", "Hinge", strSeqCode, oMLBList, Nothing)
            End Select
        End If

    End Sub

    ''' <summary>
    ''' Adds Vivante casement hardware to every child node of the unit assembly, skipping units
    ''' whose Hinging answer is "S" or "SS". For each node it reads a list of five-field records for
    ''' general parts and a list of three-field records for handle sets. Handle sets are mapped from
    ''' their vendor part number to an internal part number and flagged as special order.
    ''' </summary>
    Private Sub Hardware_VivanteCasement(ByVal SourceWindow As WeltaRia.Window, ByVal oUnitAssembly As MultilevelBom)
        ' One list serves all nodes and is never cleared, so each part created later also receives
        ' the handle instructions added for earlier parts and nodes.
        Dim ml As New MultilevelBomInstructionList

        Dim strHinging As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")
        Dim strSeqLoc As String = CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)
        ' The exit comes after the sequence code is computed but before any node is visited, so
        ' skipped units get no parts at all.
        If strHinging = "S" Or strHinging = "SS" Then Exit Sub

        For Each onode As MultilevelBom In oUnitAssembly
            ' Both strings are looked up by node name; an empty string means that node has no
            ' parts of that kind, and its block is skipped.
            Dim strListForAssy As String = ReturnVivanteHardwareString(SourceWindow.ParentCommon, SourceWindow, onode.Name)
            Dim strHardwareForAssy As String = ReturnVivanteHandleString(SourceWindow.ParentCommon, SourceWindow, onode.Name)
            Dim strVivanteVendorPart As String = ""

            If strListForAssy <> "" Then
                ' The string must hold whole records; a field count that is not a multiple of five
                ' makes StrParts(i + 3) index past the end and throw.
                Dim StrParts() As String = Split(strListForAssy, ":")
                Dim i As Integer
                ' Step 5 moves one record at a time, reading only the first four fields and
                ' skipping the fifth. For "A:B:2:V:X" the loop runs once with i = 0.
                For i = 0 To UBound(StrParts) Step 5
                    Dim strDescription As String = StrParts(i)
                    Dim strPartNum As String = StrParts(i + 1)
                    Dim sngQty As String = StrParts(i + 2)
                    Dim strVendor As String = StrParts(i + 3)

                    ' The third field is converted with CType, so a non-numeric quantity throws
                    ' InvalidCastException and stops the routine.
                    CreatePartByLookup(onode, "Hardware", "", _
                                                strDescription, strPartNum, CType(sngQty, Single), _
                                    "", strVendor, strSeqLoc, ml, Nothing)
                Next i
            End If

            If strHardwareForAssy <> "" Then
                Dim StrParts() As String = Split(strHardwareForAssy, ":")
                Dim i As Integer
                ' Handle records have three fields: vendor part number, a numeric value used as
                ' price and cost, and quantity.
                For i = 0 To UBound(StrParts) Step 3
                    ' Cleared on each pass so an unmatched vendor number does not inherit the
                    ' previous record's part number; it then reaches
                    ' CreatePartWithInstructionsFromList as an empty string.
                    strVivanteVendorPart = ""
                    Dim strVPN As String = StrParts(i)
                    Dim strDescription As String = StrParts(i + 1)
                    Dim sngQty As String = StrParts(i + 2)
                    ' Exact string match from each supported vendor part number to the internal
                    ' part number used for the bom.
                    Select Case strVPN
                        Case "MPW-A100-L-95-S3"
                            strVivanteVendorPart = "5166040"
                        Case "MPW-A100-L-11-S3"
                            strVivanteVendorPart = "5166050"
                        Case "MPW-A100-L-16-S3"
                            strVivanteVendorPart = "5166060"
                        Case "MPW-100-L-95-S3"
                            strVivanteVendorPart = "5166070"
                        Case "MPW-100-L-11-S3"
                            strVivanteVendorPart = "5166080"
                        Case "MPW-100-L-16-S3"
                            strVivanteVendorPart = "5166090"
                        Case "MPW-A100-L-95-W3"
                            strVivanteVendorPart = "5166100"
                        Case "MPW-A100-L-11-W3"
                            strVivanteVendorPart = "5166110"
                        Case "MPW-A100-L-16-W3"
                            strVivanteVendorPart = "5166120"
                        Case "MPW-100-L-95-W3"
                            strVivanteVendorPart = "5166130"
                        Case "MPW-100-L-11-W3"
                            strVivanteVendorPart = "5166140"
                        Case "MPW-100-L-16-W3"
                            strVivanteVendorPart = "5166150"
                        Case "MPW-A100-L-95-SP"
                            strVivanteVendorPart = "5166160"
                        Case "MPW-A100-L-11-SP"
                            strVivanteVendorPart = "5166170"
                        Case "MPW-A100-L-16-SP"
                            strVivanteVendorPart = "5166180"
                        Case "MPW-100-L-95-SP"
                            strVivanteVendorPart = "5166190"
                        Case "MPW-100-L-11-SP"
                            strVivanteVendorPart = "5166200"
                        Case "MPW-100-L-16-SP"
                            strVivanteVendorPart = "5166210"
                        Case "MPW-A100-L-95-WP"
                            strVivanteVendorPart = "5166220"
                        Case "MPW-A100-L-11-WP"
                            strVivanteVendorPart = "5166230"
                        Case "MPW-A100-L-16-WP"
                            strVivanteVendorPart = "5166240"
                        Case "MPW-100-L-95-WP"
                            strVivanteVendorPart = "5166250"
                        Case "MPW-100-L-11-WP"
                            strVivanteVendorPart = "5166260"
                        Case "MPW-100-L-16-WP"
                            strVivanteVendorPart = "5166270"
                    End Select

                    Dim oPart As New MultilevelBomPart
                    ' These nine instructions describe the purchased set and are appended to the
                    ' shared list before the part is created, so this part sees them along with
                    ' everything added earlier.
                    ml.Add(New MultilevelBomInstruction("Vendor Part Number", strVPN))
                    ' The record's quantity travels as an instruction, while
                    ' CreatePartWithInstructionsFromList below is given a fixed 1.
                    ml.Add(New MultilevelBomInstruction("Quantity", CType(sngQty, Single)))
                    ml.Add(New MultilevelBomInstruction("PurchaseDescription", "Handle & Escutcheon Set"))
                    ml.Add(New MultilevelBomInstruction("Purchase Lead Time", 84))
                    ' The second field, held in strDescription, is converted to Single and used
                    ' for both Price and Cost, so it must be numeric or CType throws.
                    ml.Add(New MultilevelBomInstruction("Price", CType(strDescription, Single)))
                    ml.Add(New MultilevelBomInstruction("Cost", CType(strDescription, Single)))
                    ml.Add(New MultilevelBomInstruction("Part Type", "Handle Set"))
                    ml.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
                    ml.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))
                    ' The returned part replaces the one created above, and the next two lines act
                    ' on the returned part.
                    oPart = CreatePartWithInstructionsFromList(onode, strVivanteVendorPart, "Handle & Escutcheon Set", 1, ml)
                    ' Only the casement routine attaches this parts-list instruction; the doors
                    ' routine does not.
                    AddNewPartInstruction(oPart, "1297F - Vivante Hardware Parts List", oPart.Description)
                    oPart.SpecialOrder = True
                Next i
            End If

        Next onode

    End Sub

    ''' <summary>
    ''' Adds Vivante door hardware to every child node of the unit assembly, following the casement
    ''' routine's pattern with a different field order and vendor table. Hinge parts are marked
    ''' loose when the Apply Hinges answer is "No". Exterior status from CC_IsExteriorDoor only
    ''' affects the early exit.
    ''' </summary>
    Private Sub Hardware_VivanteDoors(ByVal SourceWindow As WeltaRia.Window, ByVal oUnitAssembly As MultilevelBom)
        Dim ml As New MultilevelBomInstructionList

        Dim doorType As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")
        Dim strHinges As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Apply Hinges")
        Dim strSeqLoc As String = CustomString("ReturnProductSequenceCodeFrame", SourceWindow.ParentCommon, SourceWindow)
        ' Read before the exit test because it takes part in that test.
        Dim doorExt As Boolean = CC_IsExteriorDoor(SourceWindow)

        ' And binds tighter than Or, so this reads as doorType = "S" Or (doorType = "SS" And
        ' doorExt = False): any "S" unit exits, while an "SS" unit exits only when it is not an
        ' exterior door.
        If doorType = "S" Or doorType = "SS" And doorExt = False Then Exit Sub

        ' Separate out the Parts and the Hardware fields
        For Each onode As MultilevelBom In oUnitAssembly
            Dim strHardwareAssy As String = onode.Name
            ' Both strings are looked up by node name, so each child node can carry its own
            ' hardware.
            Dim strListForAssy As String = ReturnVivanteHardwareString(SourceWindow.ParentCommon, SourceWindow, strHardwareAssy)
            Dim strHardwareForAssy As String = ReturnVivanteHandleString(SourceWindow.ParentCommon, SourceWindow, strHardwareAssy)
            Dim strVivanteVendorPart As String = ""

            ' Add the hinges and Other Hardware
            If strListForAssy <> "" Then
                Dim StrParts() As String = Split(strListForAssy, ":")

                Dim i As Integer
                ' Five-field records again, but here the part number comes first and the
                ' description second; the fifth field is not read, and a partial final record
                ' throws when StrParts(i + 3) is out of range.
                For i = 0 To UBound(StrParts) Step 5
                    Dim strPartNum As String = StrParts(i)
                    Dim strDescription As String = StrParts(i + 1)
                    Dim sngQty As String = StrParts(i + 2)
                    Dim strVendor As String = StrParts(i + 3)
                    ' Contains is case-sensitive, so only descriptions with "Hinge" written this
                    ' way qualify. Once added, "Loose Hinges" stays in the shared list, so every
                    ' later part on every node receives it too.
                    If strDescription.Contains("Hinge") And strHinges = "No" Then
                        ml.Add(New MultilevelBomInstruction("Loose Hinges", "Yes"))
                    End If
                    ' The quantity field is converted with CType and throws InvalidCastException
                    ' on non-numeric text.
                    CreatePartByLookup(onode, "Hardware", "", strPartNum, strDescription, _
                                            CType(sngQty, Single), "", strVendor, strSeqLoc, ml, Nothing)

                Next i
            End If

            If strHardwareForAssy <> "" Then
                Dim StrParts() As String = Split(strHardwareForAssy, ":")

                Dim i As Integer
                ' Three-field handle records: vendor part number, a numeric price and cost value,
                ' and quantity.
                For i = 0 To UBound(StrParts) Step 3
                    ' Cleared on each pass so an unmatched vendor number leaves the internal part
                    ' number empty instead of reusing the previous one.
                    strVivanteVendorPart = ""
                    Dim strVPN As String = StrParts(i)
                    Dim strDescription As String = StrParts(i + 1)
                    Dim sngQty As String = StrParts(i + 2)
                    ' Exact string match against the door handle vendor numbers, including the PF
                    ' variants; unmatched numbers leave the internal part number empty.
                    Select Case strVPN
                        Case "CMP-US-A811-L-105-S3"
                            strVivanteVendorPart = "5165800"
                        Case "CMP-US-A811-L-111-S3"
                            strVivanteVendorPart = "5165810"
                        Case "CMP-US-A811-L-116-S3"
                            strVivanteVendorPart = "5165820"
                        Case "CMP-US-811-L-105-S3"
                            strVivanteVendorPart = "5165830"
                        Case "CMP-US-811-L-111-S3"
                            strVivanteVendorPart = "5165840"
                        Case "CMP-US-811-L-116-S3"
                            strVivanteVendorPart = "5165850"
                        Case "CMP-US-A811-L-105-W3"
                            strVivanteVendorPart = "5165860"
                        Case "CMP-US-A811-L-111-W3"
                            strVivanteVendorPart = "5165870"
                        Case "CMP-US-A811-L-116-W3"
                            strVivanteVendorPart = "5165880"
                        Case "CMP-US-811-L-105-W3"
                            strVivanteVendorPart = "5165890"
                        Case "CMP-US-811-L-111-W3"
                            strVivanteVendorPart = "5165900"
                        Case "CMP-US-811-L-116-W3"
                            strVivanteVendorPart = "5165910"
                        Case "CMP-US-A811-L-105-SP"
                            strVivanteVendorPart = "5165920"
                        Case "CMP-US-A811-L-111-SP"
                            strVivanteVendorPart = "5165930"
                        Case "CMP-US-A811-L-116-SP"
                            strVivanteVendorPart = "5165940"
                        Case "CMP-US-811-L-105-SP"
                            strVivanteVendorPart = "5165950"
                        Case "CMP-US-811-L-111-SP"
                            strVivanteVendorPart = "5165960"
                        Case "CMP-US-811-L-116-SP"
                            strVivanteVendorPart = "5165970"
                        Case "CMP-US-A811-L-105-WP"
                            strVivanteVendorPart = "5165980"
                        Case "CMP-US-A811-L-111-WP"
                            strVivanteVendorPart = "5165990"
                        Case "CMP-US-A811-L-116-WP"
                            strVivanteVendorPart = "5166000"
                        Case "CMP-US-811-L-105-WP"
                            strVivanteVendorPart = "5166010"
                        Case "CMP-US-811-L-111-WP"
                            strVivanteVendorPart = "5166020"
                        Case "CMP-US-811-L-116-WP"
                            strVivanteVendorPart = "5166030"
                        Case "CMP-US-A811PF-L-105-S3"
                            strVivanteVendorPart = "5166280"
                        Case "CMP-US-A811PF-L-111-S3"
                            strVivanteVendorPart = "5166760"
                        Case "CMP-US-A811PF-L-116-S3"
                            strVivanteVendorPart = "5166840"
                        Case "CMP-US-811PF-L-105-S3"
                            strVivanteVendorPart = "5166720"
                        Case "CMP-US-811PF-L-111-S3"
                            strVivanteVendorPart = "5166800"
                        Case "CMP-US-811PF-L-116-S3"
                            strVivanteVendorPart = "5166880"
                        Case "CMP-US-A811PF-L-105-W3"
                            strVivanteVendorPart = "5166690"
                        Case "CMP-US-A811PF-L-111-W3"
                            strVivanteVendorPart = "5166770"
                        Case "CMP-US-A811PF-L-116-W3"
                            strVivanteVendorPart = "5166850"
                        Case "CMP-US-811PF-L-105-W3"
                            strVivanteVendorPart = "5166730"
                        Case "CMP-US-811PF-L-111-W3"
                            strVivanteVendorPart = "5166810"
                        Case "CMP-US-811PF-L-116-W3"
                            strVivanteVendorPart = "5166890"
                        Case "CMP-US-A811PF-L-105-SP"
                            strVivanteVendorPart = "5166700"
                        Case "CMP-US-A811PF-L-111-SP"
                            strVivanteVendorPart = "5166780"
                        Case "CMP-US-A811PF-L-116-SP"
                            strVivanteVendorPart = "5166860"
                        Case "CMP-US-811PF-L-105-SP"
                            strVivanteVendorPart = "5166740"
                        Case "CMP-US-811PF-L-111-SP"
                            strVivanteVendorPart = "5166820"
                        Case "CMP-US-811PF-L-116-SP"
                            strVivanteVendorPart = "5166900"
                        Case "CMP-US-A811PF-L-105-WP"
                            strVivanteVendorPart = "5166710"
                        Case "CMP-US-A811PF-L-111-WP"
                            strVivanteVendorPart = "5166790"
                        Case "CMP-US-A811PF-L-116-WP"
                            strVivanteVendorPart = "5166870"
                        Case "CMP-US-811PF-L-105-WP"
                            strVivanteVendorPart = "5166750"
                        Case "CMP-US-811PF-L-111-WP"
                            strVivanteVendorPart = "5166830"
                        Case "CMP-US-811PF-L-116-WP"
                            strVivanteVendorPart = "5166910"
                    End Select

                    Dim oPart As New MultilevelBomPart
                    ml.Add(New MultilevelBomInstruction("Vendor Part Number", strVPN))
                    ml.Add(New MultilevelBomInstruction("Quantity", CType(sngQty, Single)))
                    ml.Add(New MultilevelBomInstruction("PurchaseDescription", "Handle & Escutcheon Set"))
                    ml.Add(New MultilevelBomInstruction("Purchase Lead Time", 84))
                    ' The second field is converted to Single for Price and Cost, so it must be
                    ' numeric.
                    ml.Add(New MultilevelBomInstruction("Price", CType(strDescription, Single)))
                    ml.Add(New MultilevelBomInstruction("Cost", CType(strDescription, Single)))
                    ml.Add(New MultilevelBomInstruction("Part Type", "Handle Set"))
                    ml.Add(New MultilevelBomInstruction("Part Class", "Hardware"))
                    ml.Add(New MultilevelBomInstruction("Loose Handle", "Yes"))

                    ' Created with a fixed quantity of 1 while the record's quantity rides in the
                    ' Quantity instruction; unlike the casement routine, no parts-list instruction
                    ' is added afterward.
                    oPart = CreatePartWithInstructionsFromList(onode, strVivanteVendorPart, "Handle & Escutcheon Set", 1, ml)
                    ' Every handle set is flagged special order on the returned part.
                    oPart.SpecialOrder = True

                Next i
            End If

        Next onode

    End Sub

End Class
