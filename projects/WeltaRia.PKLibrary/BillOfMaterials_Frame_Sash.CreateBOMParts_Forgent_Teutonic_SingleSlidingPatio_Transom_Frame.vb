' Builds the bill-of-materials parts for the transom frame of a single sliding patio door. For
' each frame segment it adds a vinyl frame extrusion and a glazing bead. Each cut length comes
' from the window width or height, and each colour code comes from a species/finish colour lookup.
' After the loop, complete units get their non-Frame parts copied into a "Frame Cut Parts"
' sub-assembly, and the originals are flagged for removal. The helpers run SQL attribute lookups
' that cache each result table in the property bag keyed by the SQL text, and gather parts across
' nested assemblies.
Option Strict Off
Option Explicit On

Imports TormeVex

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits WeltaRia.VSAPKLibrary

#Region "Forgent Weikert Lite Impact Series 200 Gearbox Motor"

#Region "Forgent Teutonic Single Sliding Patio Glass Doors (Exterior)"

#Region "Transom Frame"
    ''' <summary>
    ''' Adds two parts per entry of oSegs to oAssembly, in segment order, and then may append a
    ''' sub-assembly to oAssembly.
    ''' </summary>
    Private Sub CreateBOMParts_Forgent_Teutonic_SingleSlidingPatio_Transom_Frame(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oSegs() As CompSegment)
        'Create BOM parts for the segments in the current assembly
        Dim Instructions As MultilevelBomInstructionList = New MultilevelBomInstructionList()
        Dim oinstr As MultilevelBomInstruction
        Dim sBomSeq As String

        ' This sequence code is passed unchanged to every CreatePartByLookup call in the loop.
        sBomSeq = CustomString("ReturnProductSequenceCodeFrame", oWindow.ParentCommon, oWindow)

        Dim oSpeciesInfoExt As CSSharedFunctions.MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        Dim oSpeciesInfoInt As CSSharedFunctions.MilenixSpeciesFinishColorInfo = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)
        Dim ExtCoatCode As String = oSpeciesInfoExt.ColorCode
        Dim ExtCoatSymbol As String = oSpeciesInfoExt.ColorAbbreviation
        Dim ExtCoatQAColor As String = oSpeciesInfoExt.Color_QA
        Dim ExtCoatQAFinish As String = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True).Finish
        Dim IntCoatCode As String = ""
        Dim IntCoatQAFinish As String = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True).Finish
        Dim ExtCoatFinish As String = oSpeciesInfoInt.ColorFinish
        Dim IntCoatFinish As String = oSpeciesInfoExt.ColorFinish

        Dim sColor As String = ""
        Dim sPartNum As String = ""
        Dim sLengthColumn As String = ""
        Dim sOrientation As String = ""
        Dim dLength As Single = 0.0
        Dim dOriginalLength As Single = 0.0
        Dim sProductline As String
        Dim sCallWidth As String = ""
        Dim dWidth As Single
        Dim dHeight As Single
        Dim sPartType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")
        Dim sPartDescription As String
        Dim sOrientationCurrent As String
        Dim sOrientationNext As String
        Dim sOrientationPrevious As String
        Dim iCompSegCntr, iPrev, iNext As Integer
        Dim sReplacementComponentPart As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part Type", True, "")
        Dim sCurrentComponentPart As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Component Part", True, "")
        ' The combined glaze colour name drives both the "Color" instruction and the numeric
        ' suffix chosen in the loop below.
        Dim sColorGlaze As String = CreateBOMParts_ForgentColor_LookUp(oSpeciesInfoExt, oSpeciesInfoInt, "Film | Base Color | Film")
        Dim oPart As MultilevelBomPart


        ' Both levels are checked so a missing dimension or an unanswered one leaves sCallWidth as
        ' "".
        If Not oWindow.Dimensions.Item("Call Width") Is Nothing Then
            If Not oWindow.Dimensions.Item("Call Width").CurrentAnswer Is Nothing Then
                sCallWidth = oWindow.Dimensions.Item("Call Width").CurrentAnswer.DisplayName
            End If
        End If
        dWidth = oWindow.Width
        dHeight = oWindow.Height

        ' With an empty oSegs the loop is skipped and no frame or bead parts are added.
        For iCompSegCntr = 0 To oSegs.Length - 1
            Dim oSeg As CompSegment = oSegs(iCompSegCntr)
            'Check previous and next segment
            sOrientationCurrent = oSeg.Orientation.ToString
            ' The previous and next indices wrap around the array. With four segments, segment 0's
            ' previous is 3 and segment 3's next is 0. With one segment, both point to itself.
            iPrev = iCompSegCntr - 1
            If iPrev < 0 Then iPrev = oSegs.Length - 1
            Dim oSegPrevious As CompSegment = oSegs(iPrev)
            sOrientationPrevious = oSegPrevious.Orientation.ToString
            iNext = iCompSegCntr + 1
            If iNext > oSegs.Length - 1 Then iNext = 0
            Dim oSegNext As CompSegment = oSegs(iNext)
            sOrientationNext = oSegNext.Orientation.ToString

            Dim dCoverWidth As Object = 5
            Dim dLeft As Single = 0.0
            Dim dRight As Single = 0.0
            If sOrientationCurrent = "LeftSide" Then
                dLeft = dCoverWidth
                dRight = 0.0
            ElseIf sOrientationCurrent = "RightSide" Then
                dLeft = 0.0
                dRight = dCoverWidth
            Else
                dLeft = 0.0
                dRight = 0.0
            End If

            ' Orientations other than the four listed leave sOrientation at its value from the
            ' previous segment.
            Select Case sOrientationCurrent
                Case "Head", "Sill"
                    sOrientation = "Horizontal"
                Case "LeftSide", "RightSide"
                    sOrientation = "Vertical"
            End Select

            ' An unmatched glaze name keeps sColor from the previous segment, or "" on the first
            ' one. For example, "Silver | Sahara" gives "6S0", so the bead part number becomes
            ' "5606006S0".
            Select Case sColorGlaze
                Case "Cloud"
                    sColor = "3"
                Case "Midnight | Cloud"
                    sColor = "3M0"
                Case "Silver | Cloud"
                    sColor = "3S0"
                Case "Bronze | Cloud"
                    sColor = "3Z0"
                Case "Sahara"
                    sColor = "6"
                Case "Midnight | Sahara"
                    sColor = "6M0"
                Case "Silver | Sahara"
                    sColor = "6S0"
                Case "Bronze | Sahara"
                    sColor = "6Z0"
                Case "Midnight | Sahara | Midnight"
                    sColor = "6MM"
            End Select
            ''add part 
            sProductline = "Frame"
            sPartNum = "MW063"
            'end part
            If sOrientationCurrent = "Sill" Or sOrientationCurrent = "Head" Then
                dLength = dWidth + 0.25
            ElseIf sOrientationCurrent = "LeftSide" Or sOrientationCurrent = "RightSide" Then
                dLength = dHeight + 0.25
            End If
            Instructions.Add(New MultilevelBomInstruction("Color", sColorGlaze))
            Instructions.Add(New MultilevelBomInstruction("Cut Length", dLength))
            sPartDescription = BOM_CreatePartDescription(sProductline, "", sColorGlaze, sOrientationCurrent, False)
            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNum, sPartNum, sPartDescription, 1, sColorGlaze, sProductline, sBomSeq, Instructions, Nothing)
#Region " 560600 "
            ''add part 
            sProductline = "Glazing Bead"
            ' The colour suffix is concatenated onto the base bead number, so a "" colour yields
            ' the bare "560600".
            sPartNum = "560600" + sColor

            If sOrientationCurrent = "Head" Or sOrientationCurrent = "Sill" Then
                ' The bead is cut 4.125 shorter than the opening: a height of 80 gives a side bead
                ' of 75.875.
                dLength = dWidth - 4.125
            ElseIf sOrientationCurrent = "LeftSide" Or sOrientationCurrent = "RightSide" Then
                dLength = dHeight - 4.125
            End If
            'end part
            Instructions.Add(New MultilevelBomInstruction("Color", sColorGlaze))
            Instructions.Add(New MultilevelBomInstruction("Cut Length", dLength))
            sPartDescription = BOM_CreatePartDescription(sProductline, "", sColorGlaze, sOrientationCurrent, False)
            CreatePartByLookup(oAssembly, "Vinyl Extrusion", sPartNum, sPartNum, sPartDescription, 1, sColorGlaze, sProductline, sBomSeq, Instructions, Nothing)
#End Region
            ' The fallback question is read only while the first answer is empty. Once it is
            ' filled, later segments reuse it.
            If sReplacementComponentPart = "" Then
                sReplacementComponentPart = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Replacement Component Part Type", True, "")
            End If
            If sReplacementComponentPart = "Glazing Bead" Then
                ' Takes the most recently added part in the list, which follows directly after the
                ' bead's CreatePartByLookup call.
                oPart = oAssembly.Parts.Item(oAssembly.Parts.Count - 1)
                AddComponentPartsInstructions_GlazingBead(oPart, oAssembly)
            End If
        Next
#Region "Gearbox motor "

        Dim sUnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Unit Type", True, "")
        ' One instruction instance is created here and attached to every part moved below.
        oinstr = New MultilevelBomInstruction("RemoveAssembly", "#$%&%")
        ' The move into a separate cut-parts assembly happens only for units that pass
        ' CC_IsFenTechUnit with a unit type of "Complete Unit".
        If CC_IsFenTechUnit(oWindow) AndAlso sUnitType = "Complete Unit" Then
            'Create a new MultilevelBom
            Dim oTempAssy As New MultilevelBom("Frame Cut Parts", 1)
            ' For each non-Frame part in assembly
            For Each oPartFrame As MultilevelBomPart In oAssembly.Parts
                ' The match is case-sensitive. Parts whose description contains "Frame" stay
                ' untouched, and each other part is copied into the temporary assembly. The
                ' original is kept but tagged with the RemoveAssembly instruction.
                If Not oPartFrame.Description.Contains("Frame") Then
                    Dim oTempPart As New MultilevelBomPart
                    oTempPart = CopyBOMParts(oTempPart, oPartFrame)
                    oTempAssy.Parts.Add(oTempPart)
                    oPartFrame.Instructions.Add(oinstr)
                End If
            Next
            ' An empty temporary assembly is not attached, so no blank sub-assembly appears.
            If oTempAssy.Parts.Count > 0 Then
                oAssembly.Add(oTempAssy)
            End If

        End If

#End Region
    End Sub

#End Region

#End Region

#End Region
    ''' <summary>
    ''' Returns the WhichAttr column of the first non-null row, or "" when there is no table, no
    ''' rows, or a DBNull value. The loop stops after that first row even when its value is DBNull.
    ''' </summary>
    Private Function DataLookupAttr(ByVal sqlStatement As String, ByVal WhichAttr As String) As String

        Dim sReturnValue As String = ""
        Dim oDt As DataTable = Nothing

        FillAttributeDataset(sqlStatement, oDt)
        If oDt Is Nothing Then Return sReturnValue

        For Each row As DataRow In oDt.Rows
            If Not row Is Nothing Then
                If Not IsDBNull(row(WhichAttr)) Then sReturnValue = row(WhichAttr)
                Exit For
            End If
        Next

        Return sReturnValue

    End Function
    ''' <summary>
    ''' Checks the property bag first, using the SQL text as the key. A cached value that casts to
    ''' DataTable is used without querying. A failed cast is swallowed and falls through to a fresh
    ''' query.
    ''' </summary>
    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)
        Dim bQueryDB As Boolean = True

        Dim oReturn As Object = GetDataSet(strSQL)
        If Not IsNothing(oReturn) Then
            Try
                oDT = CType(oReturn, DataTable)
                bQueryDB = False
            Catch ex As Exception

            End Try
        End If
        ' On a cache miss, the first table of the query result is stored under the SQL key. When
        ' the query returns no tables, Nothing is stored, so the next call with the same SQL
        ' queries again.
        If bQueryDB Then
            Dim oDA As New PKDataAccess(Me)
            Dim oDS As DataSet = oDA.ExecuteQuery(strSQL)
            If Not oDS Is Nothing AndAlso oDS.Tables.Count > 0 Then
                oDT = oDS.Tables(0)
            End If
            'add dataset to property bag.
            AddToPropertyBag(Me.PropertyBag, strSQL, oDT)
        End If
    End Sub
    ''' <summary>
    ''' Returns whatever the property bag holds under the given key, or Nothing when the key is
    ''' absent.
    ''' </summary>
    Private Function GetDataSet(ByVal Model As String)
        Dim Rtn As Object = Nothing
        Dim args(1) As Object
        Dim FunctionName As String = "FindProperty"
        args(0) = Me.PropertyBag
        args(1) = Model
        Rtn = FindProperty(Me.PropertyBag, Model)
        Return Rtn
    End Function
    ''' <summary>
    ''' Adds or overwrites, so storing under an existing key replaces the older value instead of
    ''' throwing.
    ''' </summary>
    Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)
        If APropertyBag.Contains(Key) Then
            APropertyBag.Item(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub

    ''' <summary>
    ''' Hashtable.Item yields Nothing for a missing key, and a Nothing bag also yields Nothing, so
    ''' callers only need one null check.
    ''' </summary>
    Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        Dim oValue As Object = Nothing
        If Not IsNothing(APropertyBag) Then
            oValue = APropertyBag.Item(FindKey)
        End If
        Return oValue
    End Function
    ''' <summary>
    ''' Flattens the tree depth-first: this assembly's own parts come first, followed by each
    ''' sub-assembly's parts in order, at any depth.
    ''' </summary>
    Private Function GetAllParts(ByVal oMLB As MultilevelBom) As MultilevelBomPartList
        Dim oParts As MultilevelBomPartList = New MultilevelBomPartList
        oParts.AddRange(oMLB.Parts)

        ' Recursively call this same function for each sub assembly
        For Each oSub As MultilevelBom In oMLB
            Dim tempParts As MultilevelBomPartList = GetAllParts(oSub)
            If Not tempParts Is Nothing AndAlso tempParts.Count > 0 Then
                oParts.AddRange(tempParts)
            End If
        Next

        Return oParts
    End Function
End Class
