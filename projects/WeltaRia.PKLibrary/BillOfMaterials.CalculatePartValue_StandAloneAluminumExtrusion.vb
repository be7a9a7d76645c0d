' Prices aluminium extrusion parts as a fraction of a stick and resolves part IDs and attribute
' values from lookup tables. The three extrusion functions read the part's instructions (quantity,
' cut length, part length, profile), return the part's own value or 1 when data is missing, and
' otherwise divide cut length by part length and round up by a chosen step. The default-allocation
' variant also records on the assembly the method names it resolved. The lookup helpers cache
' DataTables in the library's PropertyBag, keyed by SQL text, so FillAttributeDataset queries the
' database only when the cache has no usable table.
Imports TormeVex
Imports WeltaRia
Imports WeltaRia.ProductConfigurators
Imports System.Data
Partial Public Class BillOfMaterials
    Inherits GeneratedScript_BillOfMaterials

#Region "15.3 Part Extensibility Changes"

    ''' <summary>
    ''' The instructions are read in order; the part's existing Value is the fallback. It is
    ''' returned unchanged when any input is zero and whenever the profile is BUAPP. Example: cut
    ''' 50, part 144 gives 50 &lt;= 72, so the ratio 0.347 is rounded up on the 0.25 step and only
    ''' then multiplied by quantity.
    ''' </summary>
    Private Function CalculatePartValue_StandAloneAluminumExtrusion(ByVal oPart As MultilevelBomPart) As Single

        Dim pvalue, extrusionQty, cutlength, partlength As Single
        Dim profile As String

        pvalue = oPart.Value

        extrusionQty = GetInstructionValues_Numeric(oPart.Instructions("Quantity"))
        cutlength = GetInstructionValues_Numeric(oPart.Instructions("Cut Length (Rounded)"))
        ' A zero rounded cut length means the instruction is absent or zero, so the unrounded "Cut
        ' Length" is used instead.
        If cutlength = 0 Then
            cutlength = GetInstructionValues_Numeric(oPart.Instructions("Cut Length"))
        End If

        partlength = GetInstructionValues_Numeric(oPart.Instructions("Part Length"))
        profile = GetInstructionValues(oPart.Instructions("Profile"))

        ' This guard keeps the division below from ever seeing a zero part length.
        If cutlength = 0 Or partlength = 0 Or extrusionQty = 0 Then
            Return pvalue
        End If

        If profile <> "BUAPP" Then
            If cutlength <= partlength / 2 Then
                pvalue = Round(cutlength / partlength, 0.25, GeneralMath.RoundDirection.Up) * extrusionQty
            Else
                pvalue = Round(cutlength / partlength, 1, GeneralMath.RoundDirection.Up) * extrusionQty
            End If
        End If

        Return pvalue
    End Function
    ''' <summary>
    ''' Whole-stick outcomes return CStr("1"), which converts implicitly to the Single 1. A zero or
    ''' missing quantity is treated as 1 so the quantity-scaled formulas never yield 0.
    ''' </summary>
    Private Function CalculatePartValue_AluminumExtrusions(ByVal oWindow As AWindow, ByVal oPart As MultilevelBomPart) As Single
        Dim qty As Single = GetInstructionValues_Numeric(oPart.Instructions("Quantity"))
        If qty = 0 Then
            qty = 1
        End If
        Dim isML As Boolean = CC_IsMultiSlide(oWindow)
        If GetInstructionValues(oPart.Instructions("Profile")) = "BUAPP" Then
            Dim panelWidth As Single = GetInstructionValues_Numeric(oPart.Instructions("Panel Width"))
            Dim panelHeight As Single = GetInstructionValues_Numeric(oPart.Instructions("Panel Height"))
            ' Panel inches squared are divided by 144 to give square feet; for example, 36 x 48
            ' gives 12 sq ft, and with quantity 2 a flat panel gives 12 / 40 * 2 = 0.6.
            Dim SqFt As Single = panelWidth * panelHeight / 144
            If GetInstructionValues(oPart.Instructions("Part Type")).Contains("Flat") Then
                Return Round(SqFt / 40 * qty, 0.001, GeneralMath.RoundDirection.Up)
            Else
                Return Round(SqFt / 32 * qty, 0.001, GeneralMath.RoundDirection.Up)
            End If
        End If

        If (oPart.Instructions("Part Length") Is Nothing Or oPart.Instructions("Cut Length (Rounded)") Is Nothing) Then
            Return CStr("1") ' V14.1 Part Extensibility 
        End If

        If Not (IsNumeric(oPart.Instructions("Part Length").Value) And IsNumeric(oPart.Instructions("Cut Length (Rounded)").Value)) Then
            Return CStr("1") ' V14.1 Part Extensibility 
        End If

        If Not (oPart.Instructions("Radius") Is Nothing) Then
            Return CStr("1") ' V14.1 Part Extensibility 
        ElseIf GetInstructionValues(oPart.Instructions("Cut To Length")) = "True" Then
            Return CStr("1") ' V14.1 Part Extensibility 
        ElseIf GetInstructionValues(oPart.Instructions("Allocate Percentage")) = "No" Then
            Return CStr("1") ' V14.1 Part Extensibility 
        Else
            Dim AllocationPercentage As Single = 1 ' V14.1 Part Extensibility 
            Dim cutLength As Single = CStr(oPart.Instructions("Cut Length (Rounded)").Value) ' V14.1 Part Extensibility 
            Dim partLength As Single = CStr(oPart.Instructions("Part Length").Value) ' V14.1 Part Extensibility 

            ' When CC_IsUserOnDevServer returns True, the method returns here and skips every
            ' description- and profile-based rule below. Six inches are added to the cut only
            ' while the result still fits in the stick.
            If CC_IsUserOnDevServer(oWindow) Then
                If cutLength + 6 <= partLength Then
                    AllocationPercentage = Round((cutLength + 6) / partLength, 0.01, GeneralMath.RoundDirection.Up)
                    Return AllocationPercentage
                Else
                    AllocationPercentage = Round(cutLength / partLength, 0.01, GeneralMath.RoundDirection.Up)
                    Return AllocationPercentage
                End If
            End If


            ' The branches are tested in order, so a description containing both "Rail" and
            ' "Stile" is treated as a rail.
            If oWindow.SeriesName = "VistaLuxe Collection" And Not (oPart.Description.Contains("Sill")) And Not (CC_IsComplementaryProducts(CType(oWindow, ParadigmPlus.Window))) And Not (oPart.Description.Contains("PDL")) Then
                AllocationPercentage = Round(cutLength / partLength, 0.001, GeneralMath.RoundDirection.Up)
            ElseIf oPart.Description.Contains("Rail") Then
                AllocationPercentage = Round((cutLength + 4) / partLength, 0.25, GeneralMath.RoundDirection.Up)
            ElseIf oPart.Description.Contains("Stile") And (Not (oPart.Description.Contains("Meeting Stile"))) Then
                AllocationPercentage = Round((cutLength + 4) / partLength, 0.5, GeneralMath.RoundDirection.Up)
            ElseIf (oPart.Description.Contains("PDL")) Then
                ' This counts how many cuts fit in one stick, with a minimum of 1. Example: part
                ' 144, cut 40 gives floor(3.6) = 3, so a quantity of 5 gives 5 / 3 = 1.667 before
                ' rounding up on the 0.1 step. A cut longer than the stick gives floor 0, which
                ' Max raises to 1.
                Dim numberOfCuts As Single = CSng(System.Math.Max(1, System.Math.Floor(partLength / cutLength)))

                AllocationPercentage = Round(qty / numberOfCuts, 0.1, GeneralMath.RoundDirection.Up)

            ElseIf (oPart.Description.Contains("Screen Channel")) Then
                Dim roundingVal As Single = 0.5
                ' Short pieces get a finer step. Example: cut 30, part 72 gives 0.417, which is <=
                ' 0.5, so the step becomes 0.25 instead of 0.5.
                If (cutLength / partLength <= 0.5) Then
                    roundingVal = 0.25
                End If

                AllocationPercentage = Round(cutLength / partLength, roundingVal, GeneralMath.RoundDirection.Up)
            Else
                Select Case GetInstructionValues(oPart.Instructions("Profile"))
                    ' These listed profiles get the same six-inch allowance as above. Every other
                    ' profile is scaled by quantity and rounded up to whole sticks.
                    Case "BU805", "BU943", "BU829", "BU875", "BU813", "BU814", "BU815", "BU816", "BU817", "BU818", "BU819", "BU861", "BU852", "BU856", "BU302", "BU306", "BU310", "BU313", "BU325", "BU336", "BU346", "BU800", "BU364", "BU365", "BU349" ' CR1_1038 sash & nailing fin
                        AllocationPercentage = Round((cutLength + 6) / partLength, 0.01, GeneralMath.RoundDirection.Up)
                    Case Else
                        AllocationPercentage = Round(cutLength / partLength * qty, 1, GeneralMath.RoundDirection.Up)
                End Select
            End If
            Return AllocationPercentage
        End If
    End Function
    ''' <summary>
    ''' pvalue starts at 1, so any branch that assigns nothing (a "Mixed by Product" profile other
    ''' than BU606, or Case Else with a Trackpoint instruction) returns one whole stick. The label
    ''' in allocationMethod is overwritten by the branch taken, and it is written to the assembly at
    ''' the end together with the template default.
    ''' </summary>
    Private Function CalculatePartValue_AluminumExtrusions_DefaultAllocationMethod(ByVal oWindow As AWindow, ByVal oAssembly As MultilevelBom, ByVal oPart As MultilevelBomPart, ByVal oExtrusionTemplateInstructions As MultilevelBomInstructionList) As Single

        Dim qty As Single
        Dim cutLength As Single
        Dim partLength As Single
        Dim profile As String
        Dim allocationMethod, defaultallocationMethod As String
        Dim pvalue As Single = 1

        qty = GetInstructionValues_Numeric(oPart.Instructions("Quantity"))
        If qty = 0 Then qty = 1

        cutLength = GetInstructionValues_Numeric(oPart.Instructions("Cut Length (Rounded)"))
        partLength = GetInstructionValues_Numeric(oPart.Instructions("Part Length"))
        profile = GetInstructionValues(oPart.Instructions("Profile"))

        ' When the lengths differ, both are truncated down to 1/64-inch steps. Equal lengths are
        ' left as read, so a full-length cut keeps a ratio of exactly 1.
        If Not SinglesAreEqual(cutLength, partLength) Then

            cutLength = GeneralMath.Round(cutLength, 0.015625, GeneralMath.RoundDirection.Down)
            partLength = GeneralMath.Round(partLength, 0.015625, GeneralMath.RoundDirection.Down)

        End If

        defaultallocationMethod = GetInstructionValues(oExtrusionTemplateInstructions("Default Allocation Method"))
        allocationMethod = GetInstructionValues(oPart.Instructions("Actual Allocation Method"))
        'basically this step needed to verify there's no blank value in other extrsion methods (exsiting configed window objects before we started this feature is this method risk java crushes issue-some work needs to be done in future)                                  
        If allocationMethod = "" Then
            allocationMethod = defaultallocationMethod
        End If

        ' A blank template default overrides even a part-level method. The substituted label
        ' matches no Case below, so allocation falls into Case Else.
        If defaultallocationMethod = "" Then
            defaultallocationMethod = "Minimum Allocation + 10 Percent at PO"
            allocationMethod = "Not Specified in Extrusion Templates-Uses Default Allocation Method"
        End If

        'Below code is to treat trackpoint override
        If Not oPart.Instructions("Actual Allocation Method") Is Nothing Then
            ' The instruction is renamed with a "-Trackpoint" suffix. Case Else checks for an
            ' instruction under that suffixed name to decide whether to apply the 20% factor.
            oPart.Instructions("Actual Allocation Method").Name = oPart.Instructions("Actual Allocation Method").Name & "-Trackpoint"
        End If

        If GetInstructionValues(oPart.Instructions("Profile")) = "BUAPP" Then

            Dim panelWidth As Single = GetInstructionValues_Numeric(oPart.Instructions("Panel Width"))
            Dim panelHeight As Single = GetInstructionValues_Numeric(oPart.Instructions("Panel Height"))
            Dim SqFt As Single

            SqFt = panelWidth * panelHeight / 144
            If GetInstructionValues(oPart.Instructions("Part Type")).Contains("Flat") Then
                pvalue = Round(SqFt / 40 * qty, 0.001, GeneralMath.RoundDirection.Up)
                allocationMethod = "BUAPP:((FLATPNL SQQFT/40) X QTY)"
            Else  ' Radius Panel
                pvalue = Round(SqFt / 32 * qty, 0.001, GeneralMath.RoundDirection.Up)
                allocationMethod = "BUAPP:((RSDPNL SQQFT/32 X QTY)"
            End If
        Else
            ' BHG and BHGTE profiles keep the part's existing value without any length
            ' calculation.
            If GetInstructionValues(oPart.Instructions("Profile")) = "BHG" Or GetInstructionValues(oPart.Instructions("Profile")) = "BHGTE" Then
                pvalue = oPart.Value
            Else
                ' OrElse short-circuits here, so .Value is read only when the instruction exists.
                ' The ratio math below uses the Numeric readings taken earlier, not these raw
                ' values.
                If (oPart.Instructions("Part Length") Is Nothing) OrElse (oPart.Instructions("Cut Length (Rounded)") Is Nothing) OrElse Not (IsNumeric(oPart.Instructions("Part Length").Value)) OrElse Not (IsNumeric(oPart.Instructions("Cut Length (Rounded)").Value)) Then
                    pvalue = CStr("1") ' V14.1 Part Extensibility 
                    allocationMethod = "Whole Stick-Missing Part Length or Cut Length"
                Else
                    If Not (oPart.Instructions("Radius") Is Nothing) Then
                        pvalue = CStr("1") ' V14.1 Part Extensibility 
                        allocationMethod = "Whole Stick-Radius"
                    ElseIf GetInstructionValues(oPart.Instructions("Cut To Length")) = "True" Then
                        pvalue = CStr("1") ' V14.1 Part Extensibility 
                        allocationMethod = "Whole Stick-Cut To Length"
                    ElseIf oPart.ID = "AluminumExtrusionCutBeforePaint" Then
                        pvalue = CStr("1") ' V14.1 Part Extensibility 
                        allocationMethod = "Whole Stick-Cut To Length"
                    ElseIf GetInstructionValues(oPart.Instructions("Allocate Percentage")) = "No" Then
                        pvalue = CStr("1") ' V14.1 Part Extensibility 
                        allocationMethod = "Whole Stick-Allocate Percentage = No in Trackpoint"
                    Else
                        ' Each named method fixes the rounding step of cut / part * quantity.
                        ' Example: cut 40, part 144, quantity 3 gives 0.833. That becomes 0.84 for
                        ' minimum allocation, 1.0 for quarter or half stick, and 1.0 for whole
                        ' stick.
                        Select Case allocationMethod
                            Case "Minimum Allocation + 10 Percent at PO", "Minimum Allocation"
                                pvalue = Round(cutLength / partLength * qty, 0.01, GeneralMath.RoundDirection.Up)
                            Case "Quarter Stick"
                                pvalue = Round(cutLength / partLength * qty, 0.25, GeneralMath.RoundDirection.Up)
                            Case "Half Stick"
                                pvalue = Round(cutLength / partLength * qty, 0.5, GeneralMath.RoundDirection.Up)
                            Case "Whole Stick"
                                pvalue = Round(cutLength / partLength * qty, 1, GeneralMath.RoundDirection.Up)
                            Case "Quarter-Half-Whole Stick"
                                ' Here rounding happens per piece before multiplying. Example: cut
                                ' 40, part 144, quantity 3: 0.278 becomes 0.5 per piece, giving
                                ' 1.5, whereas the "Quarter Stick" case gives 1.0.
                                If cutLength <= partLength / 2 Then
                                    pvalue = Round(cutLength / partLength, 0.25, GeneralMath.RoundDirection.Up) * qty
                                Else
                                    pvalue = Round(cutLength / partLength, 1, GeneralMath.RoundDirection.Up) * qty
                                End If
                            Case "Add 20 Percent"
                                ' The 1.2 factor is applied after rounding, so the result is not
                                ' itself on the 0.01 step.
                                pvalue = Round(cutLength / partLength * qty, 0.01, GeneralMath.RoundDirection.Up) * 1.2

                            ' Only BU606 is handled; for BU606 the exterior-door test chooses
                            ' between whole-stick and minimum allocation.
                            Case "Mixed by Product"
                                Select Case profile
                                    Case "BU606"
                                        If CC_IsExteriorDoor(oWindow) Then
                                            pvalue = Round(cutLength / partLength * qty, 1, GeneralMath.RoundDirection.Up)
                                            allocationMethod = "Whole Stick-BU606 Door"
                                        Else
                                            pvalue = Round(cutLength / partLength * qty, 0.01, GeneralMath.RoundDirection.Up)
                                            allocationMethod = "Minimum Allocation + 10 Percent at PO"
                                        End If
                                End Select
                            Case Else
                                If oPart.Instructions("Actual Allocation Method-Trackpoint") Is Nothing Then
                                    pvalue = GeneralMath.Round(cutLength / partLength * qty, 0.01, GeneralMath.RoundDirection.Up) * 1.2
                                End If
                        End Select
                    End If
                End If
            End If
        End If
        ' Both values are recorded on the assembly on every path, including the whole-stick and
        ' BUAPP paths.
        AddNewAssembyInstruction(oAssembly, "Default Allocation Method", defaultallocationMethod)
        AddNewAssembyInstruction(oAssembly, "Actual Allocation Method", allocationMethod)
        Return pvalue
    End Function
    ''' <summary>
    ''' This snaps the named angle instruction on the part to a half-degree. A fraction up to .25
    ''' goes down to the whole degree, one up to .75 goes to .5, and anything larger goes up a
    ''' degree. Example: 30.3 becomes 30.5 and 44.8 becomes 45. Non-numeric values and whole
    ''' numbers, whose string has no ".", leave the instruction untouched.
    ''' </summary>
    Private Sub RoundGeoPartCutAngleName(ByVal oPart As MultilevelBomPart, ByVal oAngleInstruction As MultilevelBomInstruction)

        Dim PartCutAngle As Single = 0
        Dim partNameAngle As Single
        Dim adjustAngle As Single
        Dim floorAngle As String
        Dim sAngle As String = ""
        Dim AngleArray As Array
        If IsNumeric(oAngleInstruction.Value) Then
            PartCutAngle = CSng(oAngleInstruction.Value)
            ' Rounding to 0.001 first keeps Single noise from producing long fractional strings.
            ' For example, 29.9996 becomes "30", which has no "." and exits.
            PartCutAngle = Round(PartCutAngle, 0.001, GeneralMath.RoundDirection.Nearest)
            sAngle = CStr(PartCutAngle)
        End If

        If sAngle.Contains(".") = False Then
            Exit Sub
        End If

        AngleArray = Split(sAngle, ".", 2)
        floorAngle = CStr(AngleArray(0))

        Dim LastDigit As String = CStr(AngleArray(1))
        adjustAngle = 0

        ' Rebuilding "0." plus the digits after the point turns the fractional text back into a
        ' number between 0 and 1 for the threshold tests.
        partNameAngle = CSng("0." & LastDigit)

        If (partNameAngle > 0) And (partNameAngle <= 0.25) Then
            adjustAngle = 0
        ElseIf (partNameAngle > 0.25) And (partNameAngle <= 0.75) Then
            adjustAngle = 0.5
        ElseIf (partNameAngle > 0.75) Then
            adjustAngle = 1
        End If

        ' The write goes through the part's own instruction list, found by the passed
        ' instruction's name, rather than to the passed instruction object.
        oPart.Instructions(oAngleInstruction.Name).Value = CSng(floorAngle) + adjustAngle
    End Sub
    ''' <summary>
    ''' The result is the WhichAttr column of the first non-Nothing row, or "" when there is no
    ''' table, no row, or a DBNull value. Later rows are never examined.
    ''' </summary>
    Private Function DataLookupAttr(ByVal sqlStatement As String, ByVal WhichAttr As String) As String

        Dim oDT As DataTable = Nothing
        Dim ResultVal As String = ""

        FillAttributeDataset(sqlStatement, oDT)
        If oDT Is Nothing Then Return ResultVal

        For Each r As DataRow In oDT.Rows
            If Not (r Is Nothing) Then
                If Not IsDBNull(r.Item(WhichAttr)) Then ResultVal = r.Item(WhichAttr)
                Exit For
            End If
        Next

        Return ResultVal
    End Function
    ''' <summary>
    ''' The cache is checked first. A cached value that is not Nothing and casts to DataTable is
    ''' used with no query. Otherwise the first table of the query result is stored under the SQL
    ''' text, even when it is Nothing, and that stored Nothing leads to a fresh query on the next
    ''' call.
    ''' </summary>
    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)

        Dim GetFromDB As Boolean = True

        Dim oDS As Object = GetDataSet(strSQL)

        If Not (IsNothing(oDS)) Then
            Try
                ' A cached object of another type makes the cast throw, and the empty Catch lets
                ' control fall through to the database query.
                oDT = CType(oDS, DataTable)
                GetFromDB = False
            Catch ex As Exception
            End Try
        End If

        If GetFromDB = True Then
            Dim oDA As New PKDataAccess(Me)
            Dim ds As DataSet = oDA.ExecuteQuery(strSQL)

            If Not (ds Is Nothing) Then
                If ds.Tables.Count > 0 Then
                    oDT = ds.Tables(0)
                End If
            End If
            AddToPropertyBag(CType(Me, VSAPKLibrary).PropertyBag, strSQL, oDT)
        End If

    End Sub
    ''' <summary>
    ''' The SQL statement is the cache key, so only identical SQL text reuses a table.
    ''' </summary>
    Private Function GetDataSet(ByVal Model As String) As Object

        Return FindProperty(CType(Me, VSAPKLibrary).PropertyBag, Model)

    End Function
    ''' <summary>
    ''' The Contains check avoids Hashtable.Add, which throws on a duplicate key; an existing entry
    ''' is replaced instead.
    ''' </summary>
    Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)

        If APropertyBag.Contains(Key) Then
            APropertyBag(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If

    End Sub
    ''' <summary>
    ''' A Hashtable returns Nothing for a missing key, so both a missing key and a Nothing bag yield
    ''' Nothing.
    ''' </summary>
    Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        Dim ReturnValue As Object = Nothing

        If Not (IsNothing(APropertyBag)) Then
            ReturnValue = APropertyBag(FindKey)
        End If

        Return ReturnValue

    End Function
    ''' <summary>
    ''' The search element is 2915 unless an instruction named "EDI Exterior Lite Thickness" is
    ''' present, in which case it is 2914. Only the first non-Nothing row's Code is used.
    ''' "NoMatchFound" is returned when there is no table, no row, or a null Code.
    ''' </summary>
    Public Function ItemMasterLookupPartID(ByVal Common As VSACommon, ByVal oLookupInstructions As MultilevelBomInstructionList) As String

        Dim sPartID As String = "NoMatchFound"
        Dim elementID As Integer = 2915

        For Each oMultilevelBomInstruction As MultilevelBomInstruction In oLookupInstructions
            If oMultilevelBomInstruction.Name = "EDI Exterior Lite Thickness" Then
                elementID = 2914
                Exit For
            End If
        Next

        Dim oDT As DataTable = BOM_GetPartByInstructions(CType(Me, VSAPKLibrary).LibraryObject, elementID, oLookupInstructions)

        If Not (oDT Is Nothing) Then
            For Each r As DataRow In oDT.Rows
                If Not (r Is Nothing) Then
                    If r.Item("Code") Is Nothing OrElse IsDBNull(r.Item("Code")) Then
                        Exit For
                    Else
                        sPartID = r.Item("Code").ToString
                        Exit For
                    End If
                End If
            Next
            ' The table is disposed here, so callers receive only the code string.
            oDT.Dispose()
        End If

        Return sPartID

    End Function
    Public Function ItemMasterLookupPartIDAndCost(ByVal Common As VSACommon, ByVal oLookupInstructionsA As MultilevelBomInstructionList, ByVal sTolerance As Single, ByVal strApplyTolerance As String) As String

        Dim sPartID As String = "NoMatchFound"
        Dim sPartCost As String = "0.00"
        Dim elementID As Integer = 2915 'complement product element

        Dim myMultilevelBomInstruction As MultilevelBomInstruction
        For Each myMultilevelBomInstruction In oLookupInstructionsA
            If myMultilevelBomInstruction.Name = "EDI Exterior Lite Thickness" Then
                elementID = 2914
                Exit For
            End If
        Next

        Dim oTolerance As List(Of String) = New List(Of String)
        ' Tolerance names arrive as one comma-separated string; they are trimmed and blanks are
        ' dropped. Example: " Width, ,Height" gives the two entries "Width" and "Height".
        For Each tolval As String In Split(strApplyTolerance, ",")
            If Trim(tolval).Length > 0 Then oTolerance.Add(Trim(tolval))
        Next

        Dim oDT As DataTable = BOM_GetPartByInstructions(CType(Me, VSAPKLibrary).LibraryObject, elementID, oLookupInstructionsA, sTolerance, oTolerance, True)

        ' The planner filter runs before the Nothing check and uses the first window, so
        ' Common.Windows must hold at least one entry.
        GetItemMasterLookUp_FilterByPlanner(Common, Common.Windows(0), oDT, Nothing)
        If Not (oDT Is Nothing) Then
            For Each r As DataRow In oDT.Rows
                If Not (r Is Nothing) Then
                    ' The Code is taken before BaseCost is checked, so a row with a code but no
                    ' cost returns that code with "0.00".
                    If Not (r.Item("Code") Is Nothing OrElse IsDBNull(r.Item("Code"))) Then
                        sPartID = r.Item("Code").ToString
                    End If
                    If r.Item("BaseCost") Is Nothing OrElse IsDBNull(r.Item("BaseCost")) Then
                        Exit For
                    Else
                        sPartCost = r.Item("BaseCost").ToString
                        Exit For
                    End If
                End If
            Next
            oDT.Dispose()
        End If

        ' Both values are joined with "||". When nothing matches, the result is
        ' "NoMatchFound||0.00".
        Return sPartID & "||" & sPartCost

    End Function

#End Region

End Class
