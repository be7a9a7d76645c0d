' Adds saw and welder routing data, as named instructions, to the multilevel bills of materials of
' vinyl windows. Instructions go on each profile part and on each sash or frame group. For every
' window it reads the product answers once, then walks every BOM level and every group whose name
' holds Sash or Frame. For each filtered part it sets a part-type label, looks up process and code
' strings in attribute group 240, and adds sash OSM, rough opening and frame saw-length data. Part
' codes are carried in two locals up to the group, written there, then reset.
Option Strict Off
Option Explicit On
Imports ZALDETIA.DataServices
Imports WeltaRia
Imports TormeVex
Imports ZALDETIA.Windows

Partial Public Class BillOfMaterials_Routings_AssemblyInstructions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Changes the instruction collections of parts and groups in place and returns nothing.
    ''' Common.Windows must hold at least one entry, because its first element is read before any
    ''' loop starts.
    ''' </summary>
    Private Sub SawWelderInstructions(ByVal Common As VSACommon)

        ' Only the first window is tested for vinyl, and that single result decides for every
        ' window in Common. A list whose first window is not vinyl is skipped whole, even if later
        ' windows are vinyl.
        If (CSSharedFunctions.CC_IsVinyl(Common.Windows(0))) = False Then

            Exit Sub

        End If

        ' Every local below is declared inside this loop, so each window starts with fresh
        ' answers, flags and empty group carriers.
        For W As Integer = 0 To Common.Windows.Count - 1

            Dim win As AWindow = Common.Windows(W)

            ' The series name is compared later against exact literals to pick the attribute key,
            ' the part-type rules and the colour tables. A series string that matches none of them
            ' takes the generic paths.
            Dim seriesName As String = win.SeriesName.ToString
            ' The question answers are read once per window and reused for every group and part
            ' below. The strings these calls return are compared against exact literals, so an
            ' unexpected value falls through every Case and leaves the looked-up defaults in
            ' place.
            Dim performance As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Performance", "Performance", True, "")

            Dim exteriorColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Species-Finish-Color", "Exterior Color", True, "")
            Dim hardwareAccessories As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, "Hardware-Accessories", "Door Hardware", True, "")

            ' These flags choose the sash size calculation per part. The product name below is
            ' tested separately with Contains and with equality, so product detection uses both
            ' forms, and a new product has to satisfy whichever test its branch uses.
            Dim isDbSlider As Boolean = CSSharedFunctions.CC_IsDoubleSlider(win)
            Dim isSngSlider As Boolean = CSSharedFunctions.CC_IsSingleSlider(win)
            Dim isSliderDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(win)
            Dim isSliderDoorTransom As Boolean = CSSharedFunctions.CC_IsSlidingDoorTransom(win)
            Dim isPicSlider As Boolean = CSSharedFunctions.CC_IsPictureSlider(win)
            Dim isTriSlider As Boolean = CSSharedFunctions.CC_IsTripleSlider(win)
            Dim isCasement As Boolean = CSSharedFunctions.CC_IsCasement(win)
            Dim isAwning As Boolean = CSSharedFunctions.CC_IsAwning(win)
            Dim isExteriorDoor As Boolean = CSSharedFunctions.CC_IsExteriorDoor(win)
            Dim isCasementBow As Boolean = CSSharedFunctions.CC_IsCasementBow(win)
            Dim isCasementBay As Boolean = CSSharedFunctions.CC_IsCasementBay(win)
            Dim isDoubleHungBay As Boolean = CSSharedFunctions.CC_IsDoubleHungBay(win)

            ' prodName forms part of the attribute key and decides the stile, rail, hinging,
            ' hardware and sash-size branches.
            Dim prodName As String = CSSharedFunctions.CustomString("ReturnWindowProductName", Nothing, win)
            Dim rwo_w As Single = win.Width
            ' rwo_h feeds the half-inch height allowance used for bay and bow units further down.
            Dim rwo_h As Single = win.Height

            ' The exterior feature, feature colour and interior finish answers are used only by
            ' the colour-code tables for the one series that has its own nested table.
            Dim exteriorFeature As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, _
                        "Species-Finish-Color", "Exterior Feature", True, "")

            Dim exteriorFeatureColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, _
                        "Species-Finish-Color", "Exterior Feature Color", True, "")

            Dim interiorFinish As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, _
                        "Species-Finish-Color", "Interior Finish", True, "")

            Dim interiorColor As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win, _
                        "Species-Finish-Color", "Interior Color", True, "")

            ' Both carriers start empty per window. An empty value at the end of a group means no
            ' group-level welder instruction is written for it.
            Dim sawWeldProcessCode As String = ""
            Dim weldColorCode As String = ""

            ' MultiLevelBOM is indexed by level, and each level enumerates its groups. Every level
            ' is walked, so a qualifying group at any depth is processed.
            For R As Integer = 0 To Common.Windows(W).MultiLevelBOM.Count - 1

                For Each multiLvlBom As MultilevelBom In Common.Windows(W).MultiLevelBOM(R)

                    ' Only groups whose name contains Sash or Frame are processed. String.Contains
                    ' is case-sensitive, so a group named with other casing is skipped.
                    If multiLvlBom.Name.Contains("Sash") Or multiLvlBom.Name.Contains("Frame") Then

                        For Each multiLvlBomPrt As MultilevelBomPart In multiLvlBom.Parts

                            ' VB gives And higher precedence than Or, so the transom flag binds
                            ' only to the Frame Adapter prefix. Adapter parts therefore enter only
                            ' for sliding door transoms, and the exclusions repeat this by
                            ' rejecting any description containing Adapter unless the flag is set.
                            ' AndAlso then requires the description to contain none of Re-Bar,
                            ' Track, Cover or Sill Slope. For example, a part described as Frame
                            ' Head Re-Bar matches the Frame Head prefix but is dropped by the
                            ' Re-Bar test.
                            If (multiLvlBomPrt.Description.StartsWith("Sash Stile") _
                            Or multiLvlBomPrt.Description.StartsWith("Sash Rail") _
                            Or multiLvlBomPrt.Description.StartsWith("Sash Check Rail") _
                            Or multiLvlBomPrt.Description.StartsWith("Sash Meeting Stile") _
                            Or multiLvlBomPrt.Description.StartsWith("Frame Sill") _
                            Or multiLvlBomPrt.Description.StartsWith("Frame Head") _
                            Or multiLvlBomPrt.Description.StartsWith("Frame Left") _
                            Or multiLvlBomPrt.Description.StartsWith("Frame Right") _
                            Or multiLvlBomPrt.Description.StartsWith("Frame Adapter") And isSliderDoorTransom) _
                            AndAlso (Not multiLvlBomPrt.Description.Contains("Re-Bar") _
                            And Not multiLvlBomPrt.Description.Contains("Track") _
                            And Not (multiLvlBomPrt.Description.Contains("Adapter") And Not isSliderDoorTransom) _
                            And Not multiLvlBomPrt.Description.Contains("Cover") _
                            And Not multiLvlBomPrt.Description.Contains("Sill Slope")) Then

                                ' The group name is kept as partGroupID and is later compared
                                ' exactly against names such as Sash - Top, Sash - Bottom, Sash -
                                ' Left, Sash - Right, Sash - Center and Sash.
                                Dim partGroupID As String = multiLvlBom.Name
                                Dim partDescription As String = multiLvlBomPrt.Description

                                ' rwo_w2 and rwo_h2 are reset for each part. They hold the sash
                                ' size calculated for this part, and the fractional text is built
                                ' from them.
                                Dim rwo_w2 As Single = 0
                                Dim rwo_h2 As Single = 0

                                Dim co_w As Single = 0
                                Dim co_h As Single = 0

                                ' Side is the Attr1 key of the attribute query: series and product
                                ' joined by a hyphen. For example, a series A Series and product
                                ' Casement give A Series-Casement. ClassName, the Attr2 key, comes
                                ' from the group 240 lookup on the part description.
                                Dim Side As String = seriesName & "-" & prodName
                                Dim ClassName As String = CommonConstants.PK_LookupAttribute(win, "240", "ZGetPartLookupName", partDescription, "-")

                                ' For this series the class name is forced from the description
                                ' prefix, and Side drops the product, so all its products share
                                ' one set of attribute rows per class. The frame branch needs the
                                ' group name to be exactly Frame, while the sash branch accepts
                                ' any group name containing Sash or Panel. A description matching
                                ' none of the prefixes keeps the looked-up class name. Check rails
                                ' and meeting stiles are never overridden here.
                                If seriesName = "Teutonic Series" Then

                                    If multiLvlBom.Name = "Frame" Then

                                        If partDescription.StartsWith("Frame Head") Then ClassName = "Frame Head"
                                        If partDescription.StartsWith("Frame Sill") Then ClassName = "Frame Sill"
                                        If partDescription.StartsWith("Frame Left Side") Then ClassName = "Frame Left Side"
                                        If partDescription.StartsWith("Frame Right Side") Then ClassName = "Frame Right Side"

                                    ElseIf multiLvlBom.Name.Contains("Sash") Or multiLvlBom.Name.Contains("Panel") Then

                                        If partDescription.StartsWith("Sash Rail Top") Then ClassName = "Sash Rail Top"
                                        If partDescription.StartsWith("Sash Rail Bottom") Then ClassName = "Sash Rail Bottom"
                                        If partDescription.StartsWith("Sash Stile Left") Then ClassName = "Sash Stile Left"
                                        If partDescription.StartsWith("Sash Stile Right") Then ClassName = "Sash Stile Right"

                                    End If

                                    Side = seriesName

                                End If

                                ' Decided per part by a helper given the window, group and part.
                                ' When true, head and sill parts both receive the label Head/Sill
                                ' instead of their own label.
                                Dim headSillCombined As Boolean = CheckIfHeadSillsCombinedOnReports( _
                                                win, multiLvlBom, multiLvlBomPrt)

                                ' attrValue becomes the Part Type label. It stays empty when the
                                ' class name matches no Case below, and the empty label is still
                                ' stored.
                                Dim attrValue As String = ""

                                ' This Select reads the class name before the triple-slider suffix
                                ' and Fixed prefix are applied further down. Those changes
                                ' therefore affect only the attribute query, never the part-type
                                ' label.
                                Select Case ClassName

                                    ' The Frame Adapter classes can only come from the lookup,
                                    ' because the series override above never produces them.
                                    Case "Frame Head", "Frame Adapter Head"

                                        If headSillCombined = True Then

                                            attrValue = "Head/Sill"

                                        Else

                                            attrValue = "Head"

                                        End If

                                    Case "Frame Sill", "Frame Adapter Sill"

                                        If headSillCombined = True Then

                                            attrValue = "Head/Sill"

                                        Else

                                            attrValue = "Sill"

                                        End If

                                    ' Side members of both plain and adapter frames are labelled
                                    ' Jamb, with no combining rule like the one for heads and
                                    ' sills.
                                    Case "Frame Left Side", "Frame Right Side", "Frame Adapter Left Side", _
                                         "Frame Adapter Right Side"

                                        attrValue = "Jamb"

                                    ' Every stile starts as Stile. For products whose name
                                    ' contains Double, Triple or Picture Slider, the active and
                                    ' inactive meeting stiles become Lock Stile and Keeper Check
                                    ' Stile, and both outer stiles become Handle Stile. For Single
                                    ' Slider only the active meeting stile changes, so the other
                                    ' stiles keep Stile. Because Contains is used, any product
                                    ' name holding these phrases takes the branch.
                                    Case "Sash Stile Right", "Sash Stile Left", "Sash Meeting Stile-Active", _
                                         "Sash Meeting Stile-Inactive"

                                        attrValue = "Stile"

                                        If prodName.Contains("Double Slider") Or _
                                        prodName.Contains("Triple Slider") Or _
                                        prodName.Contains("Picture Slider") Then

                                            If ClassName = "Sash Meeting Stile-Active" Then attrValue = "Lock Stile"

                                            If ClassName = "Sash Meeting Stile-Inactive" Then attrValue = "Keeper Check Stile"

                                            If ClassName = "Sash Stile Right" Then attrValue = "Handle Stile"

                                            If ClassName = "Sash Stile Left" Then

                                                attrValue = "Handle Stile"

                                            End If

                                        ElseIf prodName.Contains("Single Slider") Then

                                            If ClassName = "Sash Meeting Stile-Active" Then attrValue = "Lock Stile"

                                        End If

                                    ' Rails start as Rail. For Double Hung products the group
                                    ' decides. In the top sash, the check rail is Keeper Check
                                    ' Rail and the top rail is Top Keeper Handle Rail. In the
                                    ' bottom sash, the check rail is Lock Rail and the bottom rail
                                    ' becomes Handle Rail or Bottom Rail depending on which of two
                                    ' series matches. Any other series keeps Rail. Single Hung
                                    ' gives Lock Rail to the check rail and Bottom Rail to the
                                    ' bottom rail for one series only.
                                    Case "Sash Rail Top", "Sash Rail Bottom", "Sash Check Rail"

                                        attrValue = "Rail"

                                        If prodName.Contains("Double Hung") Then

                                            If partGroupID = "Sash - Top" Then

                                                If ClassName = "Sash Check Rail" Then attrValue = "Keeper Check Rail"

                                                If ClassName = "Sash Rail Top" Then attrValue = "Top Keeper Handle Rail"

                                            ElseIf partGroupID = "Sash - Bottom" Then

                                                If ClassName = "Sash Check Rail" Then attrValue = "Lock Rail"

                                                If ClassName = "Sash Rail Bottom" And seriesName = "Latitude Series" Then

                                                    attrValue = "Handle Rail"

                                                End If

                                                If ClassName = "Sash Rail Bottom" And seriesName = "Windquest Series" Then

                                                    attrValue = "Bottom Rail"

                                                End If

                                            End If

                                        ElseIf prodName.Contains("Single Hung") Then

                                            If ClassName = "Sash Check Rail" Then attrValue = "Lock Rail"

                                            If ClassName = "Sash Rail Bottom" And seriesName = "Windquest Series" Then

                                                attrValue = "Bottom Rail"

                                            End If

                                        End If

                                End Select

                                ' The part type is added only when the part has none, so running
                                ' this again on the same BOM does not duplicate it. A name-indexed
                                ' lookup returning Nothing is how absence is detected throughout
                                ' this method. The saw and welder code instructions below have no
                                ' such check.
                                If multiLvlBomPrt.Instructions("Part Type") Is Nothing Then

                                    Dim partType As New MultilevelBomInstruction("Part Type", attrValue)

                                    multiLvlBomPrt.Instructions.Add(partType)

                                End If

                                ' For triple sliders, a Sash Split answer whose back-end name
                                ' contains 1/3 appends -Even to the class name, which selects
                                ' different attribute rows. The dimension and its current answer
                                ' are both checked for Nothing, so a missing or unanswered split
                                ' leaves the class name unchanged.
                                If isTriSlider AndAlso win.Dimensions.Item("Sash Split") IsNot Nothing Then

                                    If win.Dimensions.Item("Sash Split").CurrentAnswer IsNot Nothing Then

                                        Dim evenSplit As Boolean = win.Dimensions.Item("Sash Split").CurrentAnswer.BackendName.Contains("1/3")

                                        If evenSplit = True Then ClassName &= "-Even"

                                    End If

                                End If

                                ' Rails in the centre sash of a triple slider are looked up under
                                ' a Fixed prefix. With an even split the two changes stack: Sash
                                ' Rail Top becomes Sash Rail Top-Even, then Fixed Sash Rail
                                ' Top-Even.
                                If isTriSlider And multiLvlBom.Name = "Sash - Center" And multiLvlBomPrt.Description.Contains("Rail") Then

                                    ClassName = "Fixed " & ClassName

                                End If

                                ' The query matches Attr1 to Side and Attr2 to the class name
                                ' within group 240. Replace doubles every single quote, so a name
                                ' containing an apostrophe still forms a valid SQL literal.
                                ' AttrValue supplies the saw process code, and Attr3 the packed
                                ' saw/welder string.
                                Dim selectStr As String = "SELECT AttrValue, Attr3 FROM Attributes WHERE " & _
                                "GroupID = 240 AND Attr1 = '" & Replace(Side, "'", "''") & "' AND Attr2 = '" & Replace(ClassName, "'", "''") & "'"

                                Dim attrDataSet As DataTable = Nothing

                                ' attrDataSet starts as Nothing and is passed to
                                ' FillAttributeDataset. The loop below reads its Rows directly, so
                                ' this call has to leave a table in it.
                                FillAttributeDataset(selectStr, attrDataSet)

                                ' Every returned row is applied. If the lookup returns several
                                ' rows, each adds its own full set of instructions to the part,
                                ' and the group carriers keep the last row's values. With no rows,
                                ' the part receives only its Part Type and the per-part extras
                                ' further down.
                                For Each attrDataRow As System.Data.DataRow In attrDataSet.Rows

                                    If attrDataRow IsNot Nothing Then

                                        ' Option Strict Off lets the Object column values convert
                                        ' implicitly to String here.
                                        Dim sawProcCode As String = attrDataRow.Item("AttrValue")
                                        Dim sawWeldPrtCodes As String = attrDataRow.Item("Attr3")

                                        Dim sawProcessCode As New MultilevelBomInstruction("Saw Process Code", sawProcCode)
                                        multiLvlBomPrt.Instructions.Add(sawProcessCode)

                                        ' Only a five-character saw code yields a welder process
                                        ' code: its first four characters plus an asterisk, so
                                        ' ABCDE becomes ABCD*. A code of any other length adds
                                        ' only the Saw Process Code instruction and leaves the
                                        ' group carrier unchanged.
                                        If sawProcCode.Length = 5 Then

                                            Dim sawProcessCode_NPI As String = sawProcCode.Substring(0, 4)
                                            sawProcessCode_NPI &= "*"
                                            ' The welder process code goes on the part and is also
                                            ' handed to the group carrier.
                                            Dim weldProcessCode As New MultilevelBomInstruction("Welder Process Code", sawProcessCode_NPI)
                                            multiLvlBomPrt.Instructions.Add(weldProcessCode)
                                            ' sawWeldProcessCode and weldColorCode are cleared
                                            ' after each group, so the group-level instructions
                                            ' near the end of the group loop carry only the last
                                            ' code set within that group.
                                            sawWeldProcessCode = sawProcessCode_NPI

                                        End If

                                        ' Attr3 is used only when it is exactly five characters
                                        ' long, and it packs four fields by position. For a value
                                        ' PQRST, the saw/welder code is P, the piece code is Q,
                                        ' the piece code extension is R, and ST is the default
                                        ' colour code, which the tables below may replace. Any
                                        ' other length adds none of these four instructions and
                                        ' leaves weldColorCode as it was.
                                        If sawWeldPrtCodes.Length = 5 Then

                                            Dim sawWeldPrtCode As String = sawWeldPrtCodes.Substring(0, 1)
                                            Dim sawWeldCode As New MultilevelBomInstruction("Saw/Welder Code", sawWeldPrtCode)
                                            multiLvlBomPrt.Instructions.Add(sawWeldCode)

                                            Dim sawWeldProdCode As String = sawWeldPrtCodes.Substring(1, 1)
                                            Dim sawWeldPieceCode As New MultilevelBomInstruction("Saw/Welder Piece Code", sawWeldProdCode)
                                            multiLvlBomPrt.Instructions.Add(sawWeldPieceCode)

                                            Dim sawWeldPrtCodeExt As String = sawWeldPrtCodes.Substring(2, 1)
                                            Dim sawWeldPrtCodeExt_NPI As New MultilevelBomInstruction("Saw/Welder Piece Code Ext.", sawWeldPrtCodeExt)
                                            multiLvlBomPrt.Instructions.Add(sawWeldPrtCodeExt_NPI)

                                            Dim sawWeldColorCodes As String = sawWeldPrtCodes.Substring(3, 2)

                                            ' Outside the one series with its own table, the
                                            ' colour code depends only on exterior and interior
                                            ' colour. It changes only for White or Beige exteriors
                                            ' with one of the listed interior answers; any other
                                            ' combination keeps the two characters from Attr3. For
                                            ' example, a White exterior with Dark Oak Laminate
                                            ' interior yields 3D.
                                            If seriesName <> "Teutonic Series" Then

                                                Select Case exteriorColor

                                                    Case "White"

                                                        Select Case interiorColor

                                                            Case "" : sawWeldColorCodes = "03"
                                                            Case "Natural Cherry Laminate" : sawWeldColorCodes = "3C"
                                                            Case "Dark Oak Laminate" : sawWeldColorCodes = "3D"
                                                            Case "Natural Oak Laminate" : sawWeldColorCodes = "3L"

                                                        End Select

                                                    Case "Beige"

                                                        Select Case interiorColor

                                                            Case "" : sawWeldColorCodes = "05"
                                                            Case "Natural Cherry Laminate" : sawWeldColorCodes = "5C"
                                                            Case "Dark Oak Laminate" : sawWeldColorCodes = "5D"
                                                            Case "Natural Oak Laminate" : sawWeldColorCodes = "5L"
                                                            Case "White Ash Laminate" : sawWeldColorCodes = "5W"

                                                        End Select

                                                End Select

                                            ElseIf seriesName = "Teutonic Series" Then

                                                ' For this series the code is chosen in order by
                                                ' exterior colour, then exterior feature, then, for
                                                ' a standard feature, feature colour. Interior
                                                ' finish comes next, and for a standard interior
                                                ' finish the interior colour decides. A path ending
                                                ' without a matching Case keeps the Attr3 default.
                                                ' For example, a White exterior with a Silver
                                                ' standard feature and a Bronze standard interior
                                                ' gives 38.
                                                Select Case exteriorColor

                                                    Case "White"

                                                        Select Case exteriorFeature

                                                            Case "None"

                                                                Select Case interiorFinish

                                                                    Case "No Interior Laminate" : sawWeldColorCodes = "03"

                                                                    Case "EXOFOL - Standard Colors"

                                                                        Select Case interiorColor

                                                                            Case "Bronze" : sawWeldColorCodes = "3B"
                                                                            Case "Silver" : sawWeldColorCodes = "3S"
                                                                        End Select

                                                                    ' A special-colours interior finish gives the same
                                                                    ' code whatever the interior colour answer is.
                                                                    Case "Interior Laminate - Special Colors" : sawWeldColorCodes = "3X"

                                                                End Select

                                                            Case "EXOFOL - Standard Colors"

                                                                Select Case exteriorFeatureColor

                                                                    Case "Bronze"

                                                                        Select Case interiorFinish

                                                                            Case "No Interior Laminate" : sawWeldColorCodes = "B3"

                                                                            Case "EXOFOL - Standard Colors"

                                                                                Select Case interiorColor

                                                                                    Case "Bronze" : sawWeldColorCodes = "3Z"
                                                                                    Case "Silver" : sawWeldColorCodes = "37"
                                                                                End Select

                                                                            Case "Interior Laminate - Special Colors" : sawWeldColorCodes = "3X"

                                                                        End Select

                                                                    Case "Silver"

                                                                        Select Case interiorFinish

                                                                            Case "No Interior Laminate" : sawWeldColorCodes = "S3"

                                                                            Case "EXOFOL - Standard Colors"

                                                                                Select Case interiorColor

                                                                                    Case "Bronze" : sawWeldColorCodes = "38"
                                                                                    Case "Silver" : sawWeldColorCodes = "3V"

                                                                                End Select

                                                                            Case "Interior Laminate - Special Colors" : sawWeldColorCodes = "3X"

                                                                        End Select

                                                                End Select

                                                            ' Other feature colours and cladding skip the
                                                            ' feature-colour and interior questions entirely and
                                                            ' take the fixed special code for this exterior
                                                            ' colour.
                                                            Case "EXOFOL - Other Colors", "Aluminum Cladding"

                                                                sawWeldColorCodes = "3X"

                                                        End Select

                                                    Case "Beige"

                                                        Select Case exteriorFeature

                                                            Case "None"

                                                                Select Case interiorFinish

                                                                    Case "No Interior Laminate" : sawWeldColorCodes = "05"
                                                                    Case "EXOFOL - Standard Colors"

                                                                        Select Case interiorColor

                                                                            Case "Bronze" : sawWeldColorCodes = "5B"
                                                                            Case "Silver" : sawWeldColorCodes = "5S"
                                                                        End Select

                                                                    Case "Interior Laminate - Special Colors" : sawWeldColorCodes = "5X"

                                                                End Select

                                                            Case "EXOFOL - Standard Colors"

                                                                Select Case exteriorFeatureColor

                                                                    Case "Bronze"

                                                                        Select Case interiorFinish

                                                                            Case "No Interior Laminate" : sawWeldColorCodes = "B5"

                                                                            Case "EXOFOL - Standard Colors"

                                                                                Select Case interiorColor

                                                                                    Case "Bronze" : sawWeldColorCodes = "5Z"
                                                                                    Case "Silver" : sawWeldColorCodes = "57"

                                                                                End Select

                                                                            Case "Interior Laminate - Special Colors" : sawWeldColorCodes = "5X"

                                                                        End Select

                                                                    Case "Silver"

                                                                        Select Case interiorFinish

                                                                            Case "No Interior Laminate" : sawWeldColorCodes = "S5"

                                                                            Case "EXOFOL - Standard Colors"

                                                                                Select Case interiorColor

                                                                                    Case "Bronze" : sawWeldColorCodes = "58"
                                                                                    Case "Silver" : sawWeldColorCodes = "5V"

                                                                                End Select

                                                                            Case "Interior Laminate - Special Colors" : sawWeldColorCodes = "5X"

                                                                        End Select

                                                                End Select

                                                            Case "EXOFOL - Other Colors", "Aluminum Cladding"

                                                                sawWeldColorCodes = "5X"

                                                        End Select

                                                    ' A Sand exterior has an entry only in this series'
                                                    ' table; in the other table above it keeps the Attr3
                                                    ' default.
                                                    Case "Sand"

                                                        Select Case exteriorFeature

                                                            Case "None"

                                                                Select Case interiorFinish

                                                                    Case "No Interior Laminate" : sawWeldColorCodes = "06"
                                                                    Case "EXOFOL - Standard Colors"

                                                                        Select Case interiorColor

                                                                            Case "Bronze" : sawWeldColorCodes = "6B"
                                                                            Case "Silver" : sawWeldColorCodes = "6S"

                                                                        End Select

                                                                    Case "Interior Laminate - Special Colors" : sawWeldColorCodes = "6X"

                                                                End Select

                                                            Case "EXOFOL - Standard Colors"

                                                                Select Case exteriorFeatureColor

                                                                    Case "Bronze"

                                                                        Select Case interiorFinish

                                                                            Case "No Interior Laminate" : sawWeldColorCodes = "B6"

                                                                            Case "EXOFOL - Standard Colors"

                                                                                Select Case interiorColor

                                                                                    Case "Bronze" : sawWeldColorCodes = "6Z"
                                                                                    Case "Silver" : sawWeldColorCodes = "67"

                                                                                End Select

                                                                            Case "Interior Laminate - Special Colors" : sawWeldColorCodes = "6X"

                                                                        End Select

                                                                    Case "Silver"

                                                                        Select Case interiorFinish

                                                                            Case "No Interior Laminate" : sawWeldColorCodes = "S6"

                                                                            Case "EXOFOL - Standard Colors"

                                                                                Select Case interiorColor

                                                                                    Case "Bronze" : sawWeldColorCodes = "68"
                                                                                    Case "Silver" : sawWeldColorCodes = "6V"

                                                                                End Select

                                                                            Case "Interior Laminate - Special Colors" : sawWeldColorCodes = "6X"

                                                                        End Select

                                                                End Select

                                                            Case "EXOFOL - Other Colors", "Aluminum Cladding"

                                                                sawWeldColorCodes = "6X"

                                                        End Select

                                                End Select

                                            End If

                                            ' The colour code is stored on the part whether or not
                                            ' a table entry matched, and it becomes the group
                                            ' carrier's latest value.
                                            Dim weldColorCode_NPI As New MultilevelBomInstruction("Saw/Welder Color Code", sawWeldColorCodes)
                                            multiLvlBomPrt.Instructions.Add(weldColorCode_NPI)

                                            weldColorCode = sawWeldColorCodes

                                        End If

                                    End If

                                Next

                                ' The extras from here on run once per filtered part, not once per
                                ' attribute row, and are added without checking for an existing
                                ' instruction. The performance answer is attached only for two
                                ' series.
                                If seriesName = "Windquest Series" Or seriesName = "Teutonic Series" Then

                                    Dim performance_NPI As New MultilevelBomInstruction("Performance", performance)
                                    multiLvlBomPrt.Instructions.Add(performance_NPI)

                                End If

                                ' Product names are compared exactly here, unlike the Contains
                                ' tests above. The Hinging question is looked up in the Unit
                                ' question group, and its current answer's display name is stored
                                ' when the question exists.
                                If prodName = "Casement" Or prodName = "Awnings" Then

                                    Dim hingingOptions As Question = win.QuestionGroups("Unit").Questions.Item("Hinging")

                                    If hingingOptions IsNot Nothing Then

                                        Dim hingingBOMData As New MultilevelBomInstruction("Hinging", hingingOptions.CurrentAnswer.DisplayName)
                                        multiLvlBomPrt.Instructions.Add(hingingBOMData)

                                    End If

                                End If

                                ' Door hardware is attached only when both the exact product name
                                ' and the series match.
                                If prodName = "DoubleSlidingDoor" And seriesName = "Latitude Series" Then

                                    Dim hardware As New MultilevelBomInstruction("Hardware", hardwareAccessories)
                                    multiLvlBomPrt.Instructions.Add(hardware)

                                End If

                                ' Sash OSM sizes are group-level instructions, each added only if
                                ' the group lacks it. The first qualifying part in a group
                                ' therefore fixes the value, and later parts only repeat the
                                ' calculation. The branches are exclusive and tested in order:
                                ' hung products by name, sliders by flag, the studio product using
                                ' the window size, basement sash groups, bay and bow units, then
                                ' the per-window routine. The studio product is excluded here by
                                ' its exact name so that it reaches its own branch.
                                If (prodName.Contains("Double Hung") Or prodName = "Single Hung") And _
                                multiLvlBomPrt.Description.Contains("Sash") _
                                And prodName <> "Double Hung Studio-Replacement : 1 7/16"" Sash" Then

                                    ' Top and bottom sash groups each use their own calculations.
                                    ' A hung-product sash part in any other group adds nothing in
                                    ' this branch.
                                    If partGroupID = "Sash - Top" Then

                                        rwo_w2 = CSSharedFunctions.CustomValue("CalculateTopSashOSMWidth", Nothing, win)
                                        Dim sashWidth_NPI As New MultilevelBomInstruction("Sash OSM Width", rwo_w2)

                                        If multiLvlBom.Instructions(sashWidth_NPI.Name) Is Nothing Then

                                            multiLvlBom.Instructions.Add(sashWidth_NPI)

                                        End If

                                        ' The fractional companion is built from the same decimal.
                                        ' ConvertDecimalToFraction puts it on a 1/64-inch step
                                        ' (0.015625 is 1/64) with nearest rounding, and Chr(34), a
                                        ' double quote, is appended as the inch mark. It is
                                        ' checked separately, so a group that already has the
                                        ' decimal but not the text still gets the text.
                                        Dim sashWidthClaud_NPI As New MultilevelBomInstruction("Sash OSM Width (Fractional Inches)", _
                                        GeneralMath.ConvertDecimalToFraction(rwo_w2, 0.015625, GeneralMath.RoundDirection.Nearest) & Chr(34))

                                        If multiLvlBom.Instructions(sashWidthClaud_NPI.Name) Is Nothing Then

                                            multiLvlBom.Instructions.Add(sashWidthClaud_NPI)

                                        End If

                                        rwo_h2 = CSSharedFunctions.CustomValue("CalculateTopSashOSMHeight", Nothing, win)
                                        Dim sashHeight_NPI As New MultilevelBomInstruction("Sash OSM Height", rwo_h2)

                                        If multiLvlBom.Instructions(sashHeight_NPI.Name) Is Nothing Then

                                            multiLvlBom.Instructions.Add(sashHeight_NPI)

                                        End If

                                        Dim sashHeightClaud_NPI As New MultilevelBomInstruction("Sash OSM Height (Fractional Inches)", _
                                        GeneralMath.ConvertDecimalToFraction(rwo_h2, 0.015625, GeneralMath.RoundDirection.Nearest) & Chr(34))

                                        If multiLvlBom.Instructions(sashHeightClaud_NPI.Name) Is Nothing Then

                                            multiLvlBom.Instructions.Add(sashHeightClaud_NPI)

                                        End If

                                    ElseIf partGroupID = "Sash - Bottom" Then

                                        rwo_w2 = CSSharedFunctions.CustomValue("CalculateBottomSashOSMWidth", Nothing, win)
                                        Dim sashWidth_NPI As New MultilevelBomInstruction("Sash OSM Width", rwo_w2)

                                        If multiLvlBom.Instructions(sashWidth_NPI.Name) Is Nothing Then

                                            multiLvlBom.Instructions.Add(sashWidth_NPI)

                                        End If

                                        Dim sashWidthClaud_NPI As New MultilevelBomInstruction("Sash OSM Width (Fractional Inches)", _
                                        GeneralMath.ConvertDecimalToFraction(rwo_w2, 0.015625, GeneralMath.RoundDirection.Nearest) & Chr(34))

                                        If multiLvlBom.Instructions(sashWidthClaud_NPI.Name) Is Nothing Then

                                            multiLvlBom.Instructions.Add(sashWidthClaud_NPI)

                                        End If

                                        rwo_h2 = CSSharedFunctions.CustomValue("CalculateBottomSashOSMHeight", Nothing, win)
                                        Dim sashHeight_NPI As New MultilevelBomInstruction("Sash OSM Height", rwo_h2)

                                        If multiLvlBom.Instructions(sashHeight_NPI.Name) Is Nothing Then

                                            multiLvlBom.Instructions.Add(sashHeight_NPI)

                                        End If

                                        Dim sashHeightClaud_NPI As New MultilevelBomInstruction("Sash OSM Height (Fractional Inches)", _
                                        GeneralMath.ConvertDecimalToFraction(rwo_h2, 0.015625, GeneralMath.RoundDirection.Nearest) & Chr(34))

                                        If multiLvlBom.Instructions(sashHeightClaud_NPI.Name) Is Nothing Then

                                            multiLvlBom.Instructions.Add(sashHeightClaud_NPI)

                                        End If

                                    End If

                                ElseIf (isSngSlider Or isDbSlider Or isTriSlider Or isPicSlider) _
                                And multiLvlBomPrt.Description.Contains("Sash") Then

                                    ' Left and right sash groups share the flanker calculation.
                                    ' The centre group is sized only for triple sliders, so a
                                    ' centre sash of any other slider gets no OSM instruction in
                                    ' this branch.
                                    If partGroupID = "Sash - Left" Or partGroupID = "Sash - Right" Then

                                        rwo_w2 = CSSharedFunctions.CustomValue("CalculateFlankerSashOSMWidth", Nothing, win)
                                        Dim sashWidth_NPI As New MultilevelBomInstruction("Sash OSM Width", rwo_w2)

                                        If multiLvlBom.Instructions(sashWidth_NPI.Name) Is Nothing Then

                                            multiLvlBom.Instructions.Add(sashWidth_NPI)

                                        End If

                                        Dim sashWidthClaud_NPI As New MultilevelBomInstruction("Sash OSM Width (Fractional Inches)", _
                                        GeneralMath.ConvertDecimalToFraction(rwo_w2, 0.015625, GeneralMath.RoundDirection.Nearest) & Chr(34))

                                        If multiLvlBom.Instructions(sashWidthClaud_NPI.Name) Is Nothing Then

                                            multiLvlBom.Instructions.Add(sashWidthClaud_NPI)

                                        End If

                                        rwo_h2 = CSSharedFunctions.CustomValue("CalculateFlankerSashOSMHeight", Nothing, win)
                                        Dim sashHeight_NPI As New MultilevelBomInstruction("Sash OSM Height", rwo_h2)

                                        If multiLvlBom.Instructions(sashHeight_NPI.Name) Is Nothing Then

                                            multiLvlBom.Instructions.Add(sashHeight_NPI)

                                        End If

                                        Dim sashHeightClaud_NPI As New MultilevelBomInstruction("Sash OSM Height (Fractional Inches)", _
                                        GeneralMath.ConvertDecimalToFraction(rwo_h2, 0.015625, GeneralMath.RoundDirection.Nearest) & Chr(34))

                                        If multiLvlBom.Instructions(sashHeightClaud_NPI.Name) Is Nothing Then

                                            multiLvlBom.Instructions.Add(sashHeightClaud_NPI)

                                        End If

                                    ElseIf partGroupID = "Sash - Center" And isTriSlider = True Then

                                        rwo_w2 = CSSharedFunctions.CustomValue("CalculateCenterSashOSMWidth", Nothing, win)
                                        Dim sashWidth_NPI As New MultilevelBomInstruction("Sash OSM Width", rwo_w2)

                                        If multiLvlBom.Instructions(sashWidth_NPI.Name) Is Nothing Then

                                            multiLvlBom.Instructions.Add(sashWidth_NPI)

                                        End If

                                        Dim sashWidthClaud_NPI As New MultilevelBomInstruction("Sash OSM Width (Fractional Inches)", _
                                        GeneralMath.ConvertDecimalToFraction(rwo_w2, 0.015625, GeneralMath.RoundDirection.Nearest) & Chr(34))

                                        If multiLvlBom.Instructions(sashWidthClaud_NPI.Name) Is Nothing Then

                                            multiLvlBom.Instructions.Add(sashWidthClaud_NPI)

                                        End If

                                        rwo_h2 = CSSharedFunctions.CustomValue("CalculateCenterSashOSMHeight", Nothing, win)
                                        Dim sashHeight_NPI As New MultilevelBomInstruction("Sash OSM Height", rwo_h2)

                                        If multiLvlBom.Instructions(sashHeight_NPI.Name) Is Nothing Then

                                            multiLvlBom.Instructions.Add(sashHeight_NPI)

                                        End If

                                        Dim sashHeightClaud_NPI As New MultilevelBomInstruction("Sash OSM Height (Fractional Inches)", _
                                        GeneralMath.ConvertDecimalToFraction(rwo_h2, 0.015625, GeneralMath.RoundDirection.Nearest) & Chr(34))

                                        If multiLvlBom.Instructions(sashHeightClaud_NPI.Name) Is Nothing Then

                                            multiLvlBom.Instructions.Add(sashHeightClaud_NPI)

                                        End If

                                    End If

                                ElseIf prodName = "Double Hung Studio-Replacement : 1 7/16"" Sash" Then

                                    ' This product takes the window's own width and height as the
                                    ' sash OSM size. Unlike the branches above, it does not
                                    ' require Sash in the part description, so frame groups of
                                    ' this product receive the instructions too.
                                    rwo_w2 = win.Width
                                    Dim sashWidth_NPI As New MultilevelBomInstruction("Sash OSM Width", rwo_w2)

                                    If multiLvlBom.Instructions(sashWidth_NPI.Name) Is Nothing Then

                                        multiLvlBom.Instructions.Add(sashWidth_NPI)

                                    End If

                                    Dim sashWidthClaud_NPI As New MultilevelBomInstruction("Sash OSM Width (Fractional Inches)", _
                                    GeneralMath.ConvertDecimalToFraction(rwo_w2, 0.015625, GeneralMath.RoundDirection.Nearest) & Chr(34))

                                    If multiLvlBom.Instructions(sashWidthClaud_NPI.Name) Is Nothing Then

                                        multiLvlBom.Instructions.Add(sashWidthClaud_NPI)

                                    End If

                                    rwo_h2 = win.Height
                                    Dim sashHeight_NPI As New MultilevelBomInstruction("Sash OSM Height", rwo_h2)

                                    If multiLvlBom.Instructions(sashHeight_NPI.Name) Is Nothing Then

                                        multiLvlBom.Instructions.Add(sashHeight_NPI)

                                    End If

                                    Dim sashHeightClaud_NPI As New MultilevelBomInstruction("Sash OSM Height (Fractional Inches)", _
                                    GeneralMath.ConvertDecimalToFraction(rwo_h2, 0.015625, GeneralMath.RoundDirection.Nearest) & Chr(34))

                                    If multiLvlBom.Instructions(sashHeightClaud_NPI.Name) Is Nothing Then

                                        multiLvlBom.Instructions.Add(sashHeightClaud_NPI)

                                    End If

                                ElseIf prodName = "Basement" And partGroupID = "Sash" Then

                                    ' Here each instruction is checked before its value is
                                    ' calculated, so the calculations run only while the group
                                    ' lacks the decimal instructions. The fractional text uses
                                    ' rwo_w2 and rwo_h2 as they stand at that point.
                                    If multiLvlBom.Instructions("Sash OSM Width") Is Nothing Then

                                        rwo_w2 = CSSharedFunctions.CustomValue("CalculateSashOSMWidth", Nothing, win)
                                        Dim sashWidth_NPI As New MultilevelBomInstruction("Sash OSM Width", rwo_w2)
                                        multiLvlBom.Instructions.Add(sashWidth_NPI)

                                    End If

                                    If multiLvlBom.Instructions("Sash OSM Width (Fractional Inches)") Is Nothing Then

                                        Dim sashWidthClaud_NPI As New MultilevelBomInstruction("Sash OSM Width (Fractional Inches)", _
                                        GeneralMath.ConvertDecimalToFraction(rwo_w2, 0.015625, GeneralMath.RoundDirection.Nearest) & Chr(34))
                                        multiLvlBom.Instructions.Add(sashWidthClaud_NPI)

                                    End If

                                    If multiLvlBom.Instructions("Sash OSM Height") Is Nothing Then

                                        rwo_h2 = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", Nothing, win)
                                        Dim sashHeight_NPI As New MultilevelBomInstruction("Sash OSM Height", rwo_h2)
                                        multiLvlBom.Instructions.Add(sashHeight_NPI)

                                    End If

                                    If multiLvlBom.Instructions("Sash OSM Height (Fractional Inches)") Is Nothing Then

                                        Dim sashHeightClaud_NPI As New MultilevelBomInstruction("Sash OSM Height (Fractional Inches)", _
                                        GeneralMath.ConvertDecimalToFraction(rwo_h2, 0.015625, GeneralMath.RoundDirection.Nearest) & Chr(34))
                                        multiLvlBom.Instructions.Add(sashHeightClaud_NPI)

                                    End If

                                ElseIf isCasementBay = True Or isCasementBow = True Or isDoubleHungBay = True Then

                                    ' Bay and bow units add half an inch to the window height in
                                    ' co_h, so a height of 60 gives 60.5. Nothing is written to
                                    ' the BOM in this branch.
                                    co_h = rwo_h + 0.5

                                Else

                                    ' In every remaining case, co_w and co_h are handed to
                                    ' ReturnPerWindowRODimensions together with the window.
                                    ReturnPerWindowRODimensions(win, co_w, co_h)

                                End If

                                ' VB gives And priority over Or. This block therefore runs for
                                ' sash groups of casements, awnings, sliding doors and exterior
                                ' doors, and for every filtered part of one series regardless of
                                ' its group. It uses the generic sash calculations. Because of the
                                ' existence checks, a group already sized by the branches above
                                ' keeps those values, and this block only fills sizes that are
                                ' still missing.
                                If partGroupID.Contains("Sash") _
                                And (isCasement = True Or isAwning = True Or isSliderDoor = True Or _
                                isExteriorDoor = True Or prodName = "Casement") Or seriesName = "Teutonic Series" Then

                                    rwo_w2 = CSSharedFunctions.CustomValue("CalculateSashOSMWidth", Nothing, win)
                                    Dim sashWidth_NPI As New MultilevelBomInstruction("Sash OSM Width", rwo_w2)

                                    If multiLvlBom.Instructions(sashWidth_NPI.Name) Is Nothing Then

                                        multiLvlBom.Instructions.Add(sashWidth_NPI)

                                    End If

                                    Dim sashWidthClaud_NPI As New MultilevelBomInstruction("Sash OSM Width (Fractional Inches)", _
                                    GeneralMath.ConvertDecimalToFraction(rwo_w2, 0.015625, GeneralMath.RoundDirection.Nearest) & Chr(34))

                                    If multiLvlBom.Instructions(sashWidthClaud_NPI.Name) Is Nothing Then

                                        multiLvlBom.Instructions.Add(sashWidthClaud_NPI)

                                    End If

                                    rwo_h2 = CSSharedFunctions.CustomValue("CalculateSashOSMHeight", Nothing, win)
                                    Dim sashHeight_NPI As New MultilevelBomInstruction("Sash OSM Height", rwo_h2)

                                    If multiLvlBom.Instructions(sashHeight_NPI.Name) Is Nothing Then

                                        multiLvlBom.Instructions.Add(sashHeight_NPI)

                                    End If

                                    Dim sashHeightClaud_NPI As New MultilevelBomInstruction("Sash OSM Height (Fractional Inches)", _
                                    GeneralMath.ConvertDecimalToFraction(rwo_h2, 0.015625, GeneralMath.RoundDirection.Nearest) & Chr(34))

                                    If multiLvlBom.Instructions(sashHeightClaud_NPI.Name) Is Nothing Then

                                        multiLvlBom.Instructions.Add(sashHeightClaud_NPI)

                                    End If

                                    ' Rough opening sizes are computed once per group of this
                                    ' series, with the width instruction acting as the marker.
                                    ' Their values depend on the product and on the mulls around
                                    ' the window.
                                    If seriesName = "Teutonic Series" And multiLvlBom.Instructions("Manawa Rough Opening Width") Is Nothing Then

                                        Dim co_Width_Custom As Single = 0
                                        Dim co_Height_Custom As Single = 0

                                        Dim unit_1wide As Boolean = CSSharedFunctions.CC_IsOneWide(win)
                                        Dim unit_2wide As Boolean = CSSharedFunctions.CC_IsTwoWide(win)
                                        Dim unit_3wide As Boolean = CSSharedFunctions.CC_IsThreeWide(win)

                                        Select Case prodName

                                            Case "Tilt-Slide Door"

                                                ' The width starts from the sash OSM width just
                                                ' calculated. It is replaced by the Cut Length
                                                ' instruction of the first part in the group whose
                                                ' description contains both Bottom and Rail. Then
                                                ' 4.75 is added, so a cut length of 30 gives 34.75.
                                                ' The height is the window height unchanged.
                                                Dim trimmedRWOW As Single = rwo_w2

                                                For Each partWin2 As MultilevelBomPart In multiLvlBom.Parts

                                                    If partWin2.Description.Contains("Bottom") And partWin2.Description.Contains("Rail") Then

                                                        trimmedRWOW = GetInstructionValues_Numeric(partWin2.Instructions("Cut Length"))
                                                        Exit For

                                                    End If

                                                Next

                                                co_Width_Custom = trimmedRWOW + 4.75
                                                co_Height_Custom = win.Height

                                            Case "Swinging Door", "Entrance Door"

                                                ' The sill type is read from the window's parent
                                                ' wrapping rather than from the window itself.
                                                Dim sillType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(win.ParentWrapping, _
                                                "Casing-Jambs-Trim", "Door Sill", True, "")

                                                ' A one-wide unit uses the window width. A two-wide
                                                ' unit uses half the width plus 1.274, so 72 gives
                                                ' 37.274. A unit that is neither leaves the width at
                                                ' 0. A thermally broken aluminium sill adds 1.28 to
                                                ' the height.
                                                If unit_1wide = True Then

                                                    co_Width_Custom = win.Width

                                                ElseIf unit_2wide = True Then

                                                    co_Width_Custom = (win.Width / 2) + 1.274

                                                End If

                                                If sillType = "Thermally Broken Aluminum Sill" Then

                                                    co_Height_Custom = win.Height + 1.28

                                                Else

                                                    co_Height_Custom = win.Height

                                                End If

                                            Case Else

                                                ' The side mulls pick one of three width allowances.
                                                ' No left or right mulls, or a single side whose
                                                ' first mull is not integral, gives the no-mull
                                                ' case. A single side whose first mull is integral
                                                ' gives the integral case. With mulls on both sides
                                                ' the right mull decides: not integral gives
                                                ' no-mull; integral gives the field case if the left
                                                ' mull is integral too, and the integral case
                                                ' otherwise.
                                                Dim leftSideNoMull As Boolean = False
                                                Dim leftSideFieldMull As Boolean = False
                                                Dim leftSideIntMull As Boolean = False

                                                If win.LeftMulls.Count = 0 And win.RightMulls.Count = 0 Then

                                                    leftSideNoMull = True

                                                ElseIf win.LeftMulls.Count > 0 And win.RightMulls.Count = 0 Then

                                                    ' Only the left-only branch checks the first entry
                                                    ' for Nothing. If it is Nothing, no flag is set and
                                                    ' the width stays 0 until rounding.
                                                    If win.LeftMulls.Item(0) IsNot Nothing Then

                                                        If win.LeftMulls.Item(0).SelectedMullOption IsNot Nothing _
                                                        AndAlso win.LeftMulls.Item(0).SelectedMullOption.BackendName.Contains("Integral") Then

                                                            leftSideIntMull = True

                                                        Else

                                                            leftSideNoMull = True

                                                        End If

                                                    End If

                                                ElseIf win.RightMulls.Count > 0 And win.LeftMulls.Count = 0 Then

                                                    If win.RightMulls.Item(0).SelectedMullOption IsNot Nothing _
                                                    AndAlso win.RightMulls.Item(0).SelectedMullOption.BackendName.Contains("Integral") Then

                                                        leftSideIntMull = True

                                                    Else

                                                        leftSideNoMull = True

                                                    End If

                                                ElseIf win.RightMulls.Count > 0 And win.LeftMulls.Count > 0 Then

                                                    If win.RightMulls.Item(0).SelectedMullOption IsNot Nothing _
                                                    AndAlso win.RightMulls.Item(0).SelectedMullOption.BackendName.Contains("Integral") Then

                                                        If win.LeftMulls.Item(0).SelectedMullOption IsNot Nothing _
                                                        AndAlso win.LeftMulls.Item(0).SelectedMullOption.BackendName.Contains("Integral") Then

                                                            leftSideFieldMull = True

                                                        Else

                                                            leftSideIntMull = True

                                                        End If

                                                    Else

                                                        leftSideNoMull = True

                                                    End If

                                                End If

                                                ' The allowances add 0.5, 1.484 or 2.467 to the
                                                ' window width. For a 36-inch window that gives
                                                ' 36.5, 37.484 or 38.467.
                                                If leftSideNoMull = True Then

                                                    co_Width_Custom = win.Width + 0.5

                                                ElseIf leftSideIntMull = True Then

                                                    co_Width_Custom = win.Width + 1.484

                                                ElseIf leftSideFieldMull = True Then

                                                    co_Width_Custom = win.Width + 2.467

                                                End If

                                                ' The height uses the same logic, with the bottom
                                                ' mull in the role of the right one and the top mull
                                                ' in the role of the left. It adds the same three
                                                ' allowances to the window height.
                                                Dim topNoMull As Boolean = False
                                                Dim topFieldMull As Boolean = False
                                                Dim topIntMull As Boolean = False

                                                If win.TopMulls.Count = 0 And win.BottomMulls.Count = 0 Then

                                                    topNoMull = True

                                                ElseIf win.TopMulls.Count > 0 And win.BottomMulls.Count = 0 Then

                                                    If win.TopMulls.Item(0) IsNot Nothing Then

                                                        If win.TopMulls.Item(0).SelectedMullOption IsNot Nothing _
                                                        AndAlso win.TopMulls.Item(0).SelectedMullOption.BackendName.Contains("Integral") Then

                                                            topIntMull = True

                                                        Else

                                                            topNoMull = True

                                                        End If

                                                    End If

                                                ElseIf win.BottomMulls.Count > 0 And win.TopMulls.Count = 0 Then

                                                    If win.BottomMulls.Item(0).SelectedMullOption IsNot Nothing _
                                                    AndAlso win.BottomMulls.Item(0).SelectedMullOption.BackendName.Contains("Integral") Then

                                                        topIntMull = True

                                                    Else

                                                        topNoMull = True

                                                    End If

                                                ElseIf win.BottomMulls.Count > 0 And win.TopMulls.Count > 0 Then

                                                    If win.BottomMulls.Item(0).SelectedMullOption IsNot Nothing _
                                                    AndAlso win.BottomMulls.Item(0).SelectedMullOption.BackendName.Contains("Integral") Then

                                                        If win.TopMulls.Item(0).SelectedMullOption IsNot Nothing _
                                                        AndAlso win.TopMulls.Item(0).SelectedMullOption.BackendName.Contains("Integral") Then

                                                            topFieldMull = True

                                                        Else

                                                            topIntMull = True

                                                        End If

                                                    Else

                                                        topNoMull = True

                                                    End If

                                                End If

                                                If topNoMull = True Then

                                                    co_Height_Custom = win.Height + 0.5

                                                ElseIf topIntMull = True Then

                                                    co_Height_Custom = win.Height + 1.484

                                                ElseIf topFieldMull = True Then

                                                    co_Height_Custom = win.Height + 2.467

                                                End If

                                        End Select

                                        ' Both sizes are put on the 1/64-inch grid with the
                                        ' UpNearest direction. For example, 37.484 lies between
                                        ' 2398/64 and 2399/64 (37.484375), while 36.5 is already
                                        ' on the grid. The sizes are then added to the group
                                        ' through AddNewAssemblyInstruction.
                                        co_Width_Custom = GeneralMath.Round(co_Width_Custom, 0.015625, GeneralMath.RoundDirection.UpNearest)
                                        co_Height_Custom = GeneralMath.Round(co_Height_Custom, 0.015625, GeneralMath.RoundDirection.UpNearest)

                                        AddNewAssemblyInstruction(multiLvlBom, _
                                        "Manawa Rough Opening Width", co_Width_Custom)

                                        AddNewAssemblyInstruction(multiLvlBom, _
                                        "Manawa Rough Opening Height", co_Height_Custom)

                                    End If

                                End If

                                ' Parts whose description contains Frame also get a saw load
                                ' length from a helper given the window, group and part. This
                                ' includes frame adapter parts on transoms.
                                If multiLvlBomPrt.Description.Contains("Frame") Then

                                    AddSawLoadLengthInstruction(win, multiLvlBom, multiLvlBomPrt)

                                End If

                            End If

                        Next

                        ' After all parts of a group are handled, every processed group gets a saw
                        ' file name. Groups outside the one excluded series also get a cart name.
                        AddSawFileNameInstruction(win, multiLvlBom)

                        If seriesName <> "Teutonic Series" Then

                            AddCartNameInstruction(win, multiLvlBom)

                        End If

                        ' The carried codes become group-level instructions named Welder Process
                        ' Code and Welder Color Code. They are added without an existence check,
                        ' so processing the same group again adds them again.
                        If sawWeldProcessCode <> "" Then

                            Dim weldProcessCode_NPI As New MultilevelBomInstruction("Welder Process Code", sawWeldProcessCode)
                            multiLvlBom.Instructions.Add(weldProcessCode_NPI)

                        End If

                        If weldColorCode <> "" Then

                            Dim bomWeldColorCode_NPI As New MultilevelBomInstruction("Welder Color Code", weldColorCode)
                            multiLvlBom.Instructions.Add(bomWeldColorCode_NPI)

                        End If

                        ' Clearing here also keeps a group whose parts yield no codes from
                        ' inheriting codes from the group before it.
                        sawWeldProcessCode = ""
                        weldColorCode = ""

                    End If

                Next

            Next

        Next

    End Sub

End Class
