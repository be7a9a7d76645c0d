' Supplies the vinyl-specific bill-of-materials part instructions for frame and sash assemblies.
' VinylGetPartInstructionInfo reads the window's option answers and, for profile, length and code
' requests, does a two-stage attribute lookup: group 237 turns product, assembly and part into a
' profile, and group 215 turns that profile into a stock length and then, with the colors, a part
' code. Its color and quantity branches read the part's existing "Profile", "Cut Length" and "Part
' Length" instructions, so those should be filled before color or quantity is asked for. The
' remaining helpers name glazing bead components, test a profile for laminate rows and lengthen
' Latitude double hung frame sills.
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.ClassLibrary
Imports ZALDETIA.ClassConstants
Imports ZALDETIA.CommonConstants
Imports System.Data

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

#Region "VINYL-COMMON ONLY"

#Region "PART INSTRUCTIONS CALCCED FIELDS - PA Common LookupValues for CalcField"

    ''' <summary>
    ''' Returns one instruction value for the part, chosen by LookupValue; any LookupValue not
    ''' matched by a Case, or a matched case whose condition fails, returns the "-" default. Numeric
    ''' branches can return a Single or Double rather than a string, which is why the result is
    ''' Object.
    ''' </summary>
    Private Function VinylGetPartInstructionInfo(ByRef oWindow As Window, ByVal oPart As MultilevelBomPart, ByVal oAssembly As TormeVex.MultilevelBom, ByVal LookupValue As String) As Object
        Dim RtnValue As String = "-"
        Dim myRtnValue As String = "-"
        ' Stock length found in group 215; stays "0" if the lookup path is not taken.
        Dim myRtnValueSize As String = "0"
        Dim myRtnAttr2 As String = "-"
        Dim strSQL As String = ""
        Dim ExtColor As String
        Dim ExtCoating As String
        Dim IntColor As String
        Dim ExtCoatingColor As String

        Dim IntLaminate As String
        Dim AssemblyName As String
        Dim ProductString As String
        Dim key1 As String

        Dim key2 As String
        Dim bIsDoubleHung As Boolean
        Dim bIsSinglelHung As Boolean
        Dim bIsCasement As Boolean
        Dim PartDesc As String
        Dim IsLam46Unit As Boolean = False
        Dim GlassType As String
        Dim myThickness As String
        Dim bIsSingleGlazedUnit As Boolean
        Dim TopSashHandle As String
        Dim bIsImpact As Boolean
        Dim ModelOption As String
        Dim PerformanceOption As String
        Dim bIsFentech As Boolean
        Dim bIsRadiusHead As Boolean

        bIsDoubleHung = CC_IsDoubleHung(oWindow)
        bIsSinglelHung = CC_IsSingleHung(oWindow)
        bIsCasement = CC_IsCasement(oWindow)
        PartDesc = oPart.Description
        AssemblyName = oAssembly.Name
        Dim myProductType As String = oWindow.ProductType.ToString
        Dim myProductTypeString As String = CustomString("ReturnWindowProductName", Nothing, oWindow)
        Dim mySeries As String = oWindow.SeriesName.ToString
        ' All option answers are read up front for every LookupValue, even ones that only a single
        ' branch uses.
        ExtColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Color")
        ExtCoating = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating")
        ExtCoatingColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating Color")
        IntColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Finish")
        IntLaminate = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color")
        TopSashHandle = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Top Sash Handle")
        PerformanceOption = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance")
        bIsImpact = CC_IsImpact(oWindow)
        ModelOption = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model")
        bIsFentech = CC_IsFenTechUnit(oWindow)
        bIsRadiusHead = CC_IsRadiusHead(oWindow)


        ' Base lookup key, e.g. "Latitude Series-Single Hung"; key2 and key1 start as assembly
        ' name and part ID and are reassigned later for the part code lookup.
        ProductString = mySeries & "-" & myProductTypeString
        key2 = AssemblyName
        key1 = oPart.ID
        'If the window is an Energy Performance window and the part is a Glazing Bead, add "-EP" to the ProductString 
        If PerformanceOption.Contains("Energy Performance") And PartDesc.Contains("Glazing Bead") Then
            ProductString = ProductString & "-EP"
        End If
        ' When coating is chosen but the general color answer is blank, the assembly-specific
        ' question is used instead; "Frame" is tested before "Sash"/"Astragal", and an assembly
        ' matching neither keeps the blank color.
        If ExtCoating = "Yes" And ExtCoatingColor = "" Then
            If oAssembly.Name.Contains("Frame") Then
                ExtCoatingColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating Frame Color")
            ElseIf (oAssembly.Name.Contains("Sash")) Or (oAssembly.Name.Contains("Astragal")) Then
                ExtCoatingColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Exterior Coating Sash Color")
            End If
            'Set the Exterior Coating Color back to blank if None chosen.
            If ExtCoatingColor = "None" Then
                ExtCoatingColor = ""
            End If
        End If

        ' Each glass subunit overwrites IsLam46Unit, so only the last one returned by GetByType
        ' decides it; with no glass subunits it stays False.
        If oPart.ID.StartsWith("GlazingBead") And bIsImpact Then
            For Each Glass As Window In oWindow.SubUnits.GetByType(SubUnitTypes.Glass)
                GlassType = GetQuestionCurrentBackEndValue(Glass, "Glass", "Glass Type")
                IsLam46Unit = GlassType.StartsWith("Lami46")
            Next
        End If

        bIsSingleGlazedUnit = False
        myThickness = GetQuestionCurrentBackEndValue(oWindow, "Glass", "Glass Thickness")
        ' Single glazed keys apply only to Latitude Series glazing beads on the listed product
        ' names.
        If myThickness = "Single Glazed" And oWindow.SeriesName = "Latitude Series" And oPart.ID.StartsWith("GlazingBead") Then
            Select Case (myProductTypeString)
                Case "Single Hung", "Single Slider", "Picture Sliders", "Single Hung Transom", "Single Hung Studio"
                    bIsSingleGlazedUnit = True
            End Select
        End If

        '1. This Case Statement gets the Profile attribute and sets partLength if doing a lookup for part length or partcode
        Select Case LookupValue
            ' These three requests share the whole profile-then-length-then-code chain; only the
            ' final assignment to RtnValue differs.
            Case "Profile", "Part Length", "Part Code"
                ' A Windquest top sash with a handle looks up a different head bead part key.
                If mySeries = "Windquest Series" And AssemblyName = "Sash - Top" And TopSashHandle = "Yes" And oPart.ID = "GlazingBead-Head" Then
                    key1 = "GlazingBeadHandle-Head"
                End If
                If mySeries = "Windquest Series" And AssemblyName = "Frame" And ModelOption.EndsWith("Narrow Profile") And oPart.ID.StartsWith("Frame") Then
                    ProductString = ProductString & "-" & "Narrow Profile"
                End If
                ' Suffixes are appended in this order, so a part matching both becomes e.g.
                ' "GlazingBead-Head-Lami46-SingleGlazed".
                If IsLam46Unit Then
                    key1 = key1 & "-" & "Lami46"
                End If

                If bIsSingleGlazedUnit Then
                    key1 = key1 & "-" & "SingleGlazed"
                End If

                ' Group 237 keyed by product string, assembly name and part key returns the
                ' profile, which drives every later lookup.
                myRtnAttr2 = PK_LookupAttribute(oWindow, "237", ProductString, key2, key1)

                If LookupValue = "Profile" Then
                    RtnValue = myRtnAttr2
                End If

                Dim VinylLaminatedPartFlagged As Boolean = False

                ' Only profile "6100" takes the length-selection path below; every other profile
                ' reads one stored length.
                Select Case myRtnAttr2
                    Case "6100"
                        VinylLaminatedPartFlagged = True
                End Select

                'This Case Statement checks to see if the Part is a Laminated Part...if so, just get the Part Length Value
                If Not VinylLaminatedPartFlagged Then
                    'The RtnValue variable is not set until after executing the SQL string, therefore it is important to make sure
                    'that only one SQL statement is being created and executed for the rest of the part instructions depending on the
                    'LookupValue.
                    strSQL = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = 215 AND Attr1 = '" & Replace(myRtnAttr2, "'", "''") & "'"
                    ' Reads Attr2 of the group 215 rows for this profile as the stock length.
                    myRtnValueSize = DataLookupAttr(strSQL, "Attr2")
                ElseIf VinylLaminatedPartFlagged = True Then
                    Dim vinylcutlength, vinylPartLength As Single
                    ' Requires an existing numeric "Cut Length" instruction on the part.
                    vinylcutlength = CSng(oPart.Instructions("Cut Length").Value)
                    ' Picks the shortest stock length that still covers the cut length; e.g. cut
                    ' 50 with rows 48, 72 and 96 gives 72. If no row is long enough, 999 is
                    ' returned.
                    vinylPartLength = 999
                    Dim attrTable As String = "215"

                    strSQL = "SELECT AttrValue, Attr2 FROM Attributes WHERE GroupID = " & attrTable & " AND Attr1 = '" & Replace(myRtnAttr2, "'", "''") & "'"
                    Dim HalfLengthTable As DataTable = Nothing
                    FillAttributeDataset(strSQL, HalfLengthTable)

                    For Each HalfLengthRow As DataRow In HalfLengthTable.Rows
                        If HalfLengthRow IsNot Nothing Then
                            Dim HalfSize As String = HalfLengthRow.Item("Attr2")
                            If CSng(HalfSize) >= vinylcutlength And CSng(HalfSize) < vinylPartLength Then
                                vinylPartLength = CSng(HalfSize)
                            End If
                        End If
                    Next
                    myRtnValueSize = vinylPartLength
                End If

                If LookupValue = "Part Length" Then
                    RtnValue = myRtnValueSize
                    If IsNumeric(myRtnValueSize) Then
                        ' A fractional version is added only when the length is numeric, so a "-"
                        ' or blank lookup result adds nothing.
                        AddBomFractionalInstruction(oPart, oAssembly, "Part Length (Fractional Inches)", myRtnValueSize)
                    End If
                End If

                '2. This Case Statement gets the Part Code attribute by using updated values (Product String, Key1, and Key2)
                ProductString = myRtnAttr2
                ' For the code lookup the keys become profile, stock length and exterior color.
                key2 = myRtnValueSize
                key1 = ExtColor
                ' Laminated profiles on interior-laminate units extend the color key to
                ' "exterior/laminate", except exterior parts of profiles 6447A and 6434 and
                ' interlock inactive parts of 6453, which keep the plain exterior color.
                If VinylCheckforLaminatedParts(myRtnAttr2, "215") = True And IntColor = "Interior Laminate" Then
                    If IntColor = "Interior Laminate" Then
                        If Not ((myRtnAttr2 = "6447A" Or myRtnAttr2 = "6434") And PartDesc.Contains("Exterior")) Then
                            If Not (myRtnAttr2 = "6453" And PartDesc.Contains("Interlock Inactive")) Then
                                key1 = key1 & "/" & IntLaminate
                            End If
                        End If
                    End If
                End If

                ' Profile V0661 is looked up with "-" as its color key.
                If myRtnAttr2 = "V0661" Then
                    key1 = "-"
                End If
                ' Runs after the laminate step, so for 6100 this "Pine" key replaces any
                ' laminate-extended key.
                If myRtnAttr2 = "6100" And (ExtCoating = "Yes" Or IntColor = "Interior Laminate") Then
                    key1 = "Pine"
                End If
                myRtnValue = PK_LookupAttribute(oWindow, "215", ProductString, key2, key1)
                If LookupValue = "Part Code" Then
                    ' Impact or hurricane zone Fentech radius head units keep the looked-up code
                    ' as a "Part Number" instruction, then return a generic component code and
                    ' mark the part special order.
                    If (PerformanceOption.Contains("Impact") Or PerformanceOption.Contains("Hurricane Zone")) And bIsFentech And bIsRadiusHead Then
                        AddNewPartInstruction(oPart, "Part Number", myRtnValue)
                        myRtnValue = "WindowComponent-Fentech"
                        oPart.SpecialOrder = True
                    End If
                    RtnValue = myRtnValue
                End If
            Case "Color", "Exterior Coating Color", "Interior Laminate"
                If LookupValue = "Color" Then
                    ' The profile is read from the part's own "Profile" instruction; besides
                    ' choosing the color, this branch can also rewrite the part's description.
                    If IntLaminate = "White Ash Laminate" And (GetInstructionValues(oPart.Instructions("Profile")) = "6447A" Or GetInstructionValues(oPart.Instructions("Profile")) = "6434") And PartDesc.Contains("Interior") Then
                        RtnValue = "White"
                        If GetInstructionValues(oPart.Instructions("Profile")) <> "6434" Then
                            oPart.Description = "Frame Sill Track Interior White"
                        End If
                    ElseIf IntLaminate.Contains("Laminate") And ExtColor = "White" And (GetInstructionValues(oPart.Instructions("Profile")) = "6447A" And PartDesc.Contains("Interior") Or GetInstructionValues(oPart.Instructions("Profile")) = "6456") Then
                        RtnValue = "Beige"
                        If GetInstructionValues(oPart.Instructions("Profile")) = "6447A" Then
                            oPart.Description = "Frame Sill Track Interior Beige"
                        End If
                        If GetInstructionValues(oPart.Instructions("Profile")) = "6456" Then
                            oPart.Description = "Frame Sill Track Beige"
                        End If
                    ElseIf IntLaminate.Contains("Laminate") And ExtColor = "Beige" And PartDesc.Contains("Interior") And (GetInstructionValues(oPart.Instructions("Profile")) = "6434" Or GetInstructionValues(oPart.Instructions("Profile")) = "6433") Then
                        If LookupValue = "Color" Then
                            RtnValue = "Beige"
                            If oPart.Description.Contains("White") Then
                                oPart.Description = oPart.Description.Replace("White", "Beige")
                            End If
                        End If
                    Else
                        ' All other parts take the exterior color.
                        RtnValue = ExtColor
                    End If
                End If
                ' Without an exterior coating the result stays "-"; likewise for the laminate
                ' request below.
                If LookupValue = "Exterior Coating Color" And ExtCoating = "Yes" Then
                    RtnValue = ExtCoatingColor
                End If

                If LookupValue = "Interior Laminate" And IntColor = "Interior Laminate" Then
                    RtnValue = IntLaminate
                End If
            Case "Quantity", "Part Value"
                If LookupValue = "Quantity" Then
                    RtnValue = "1"
                End If
                If LookupValue = "Part Value" And oPart.Instructions("Cut Length") IsNot Nothing And oPart.Instructions("Part Length") IsNot Nothing Then
                    If IsNumeric(oPart.Instructions("Part Length").Value) And IsNumeric(oPart.Instructions("Cut Length").Value) Then
                        Dim vinylCutLength As Single
                        Dim vinylPartLength As Single
                        Dim vinylQty As Single

                        vinylCutLength = CSng(oPart.Instructions("Cut Length").Value)
                        vinylPartLength = CSng(oPart.Instructions("Part Length").Value)
                        ' Part Value is the fraction of a stock piece the cut uses, e.g. cut 36
                        ' from a 144 length gives 0.25; a zero cut length returns 1 instead.
                        vinylQty = vinylCutLength / vinylPartLength
                        If vinylCutLength = 0 Then
                            RtnValue = 1
                        Else
                            RtnValue = vinylQty
                        End If
                    End If
                End If
                ' White ash laminate interior 6434 parts count double: quantity becomes 2 and a
                ' part value of 0.25 becomes 0.5.
                If IntLaminate = "White Ash Laminate" And GetInstructionValues(oPart.Instructions("Profile")) = "6434" And PartDesc.Contains("Interior") Then
                    If LookupValue = "Quantity" Then
                        RtnValue = 2
                    ElseIf LookupValue = "Part Value" Then
                        RtnValue = CDbl(RtnValue) * 2
                    End If
                End If
        End Select
        Return RtnValue
    End Function

#End Region

#Region "VINYL PARTS CHANGES based on options"

    ''' <summary>
    ''' Only parts whose description contains "Glazing Bead" get component names; every such part
    ''' gets the complete-set name.
    ''' </summary>
    Private Sub AddComponentPartsInstructions_GlazingBead(ByVal oPart As TormeVex.MultilevelBomPart, ByVal oAssembly As TormeVex.MultilevelBom)

        Dim bIsGlazingBead As Boolean = oPart.Description.Contains("Glazing Bead")
        If Not bIsGlazingBead Then Exit Sub
        AddBomPartInstruction(oPart, oAssembly, "Component Part Name", "Glazing Bead-Complete Set")
        ' Each matching word issues its own "Component Part Name 2" call, checked in the order
        ' top/head, bottom/sill, left, right.
        If oPart.Description.Contains("Top") Or oPart.Description.Contains("Head") Then
            AddBomPartInstruction(oPart, oAssembly, "Component Part Name 2", "Glazing Bead-Top")
        End If
        If oPart.Description.Contains("Bottom") Or oPart.Description.Contains("Sill") Then
            AddBomPartInstruction(oPart, oAssembly, "Component Part Name 2", "Glazing Bead-Bottom")
        End If
        If oPart.Description.Contains("Left") Then
            AddBomPartInstruction(oPart, oAssembly, "Component Part Name 2", "Glazing Bead-Left")
        End If
        If oPart.Description.Contains("Right") Then
            AddBomPartInstruction(oPart, oAssembly, "Component Part Name 2", "Glazing Bead-Right")
        End If
    End Sub

    ''' <summary>
    ''' True when any group row for the profile has an Attr3 containing "Laminate", stopping at the
    ''' first match; no rows gives False.
    ''' </summary>
    Private Function VinylCheckforLaminatedParts(ByVal PartProfile As String, ByVal TableID As String) As Boolean
        Dim VinylLaminatedPartFlagged As Boolean
        Dim strSQL As String = "SELECT AttrValue, Attr3 FROM Attributes WHERE GroupID = " & TableID & " AND Attr1 = '" & Replace(PartProfile, "'", "''") & "'"
        Dim strCodeTable As DataTable = Nothing
        FillAttributeDataset(strSQL, strCodeTable)

        VinylLaminatedPartFlagged = False
        For Each currDimRow As DataRow In strCodeTable.Rows
            If Not currDimRow Is Nothing Then
                Dim myAttr3 As String = currDimRow.Item("Attr3")
                If myAttr3.Contains("Laminate") Then
                    VinylLaminatedPartFlagged = True
                    Exit For
                End If
            End If
        Next
        Return VinylLaminatedPartFlagged
    End Function

    ''' <summary>
    ''' Latitude Series double hung frame sills get 3 added to their cut length; any missing
    ''' instruction or non-numeric cut length leaves the part unchanged.
    ''' </summary>
    Private Sub AdjustCutLengthsForNotchSaw(ByVal oWindow As WeltaRia.AWindow, ByVal oPart As TormeVex.MultilevelBomPart)
        Dim IsLatitude As Boolean = oWindow.ProductType = ProductTypes.DoubleHung And oWindow.SeriesName = "Latitude Series"
        If Not IsLatitude Then Exit Sub
        Dim IsFrameSill As Boolean = oPart.Description.Contains("Frame Sill")
        If Not IsFrameSill Then Exit Sub
        If oPart.Instructions("Cut Length") Is Nothing Then Exit Sub
        If oPart.Instructions("Cut Length (Fractional Inches)") Is Nothing Then Exit Sub
        If Not IsNumeric(oPart.Instructions("Cut Length").Value) Then Exit Sub

        Dim cutLength As Single = oPart.Instructions("Cut Length").Value
        cutLength += 3
        oPart.Instructions("Cut Length").Value = cutLength
        ' The fractional text is rebuilt from the new length so the two instructions agree,
        ' rounded to the nearest 1/64 and followed by an inch mark (Chr(34) is a double quote).
        Dim cutLengthFractional As String = GeneralMath.ConvertDecimalToFraction(cutLength, 0.015625, GeneralMath.RoundDirection.Nearest) & Chr(34)
        oPart.Instructions("Cut Length (Fractional Inches)").Value = cutLengthFractional
    End Sub
#End Region

#End Region

End Class
