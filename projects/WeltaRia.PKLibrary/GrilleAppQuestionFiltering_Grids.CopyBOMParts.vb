Option Strict Off
Option Explicit On

Imports TormeVex
Imports WeltaRia.PKLibrary.GrilleAppQuestionFiltering_Grids.Glasses.Shapes
Imports TormeVex.SortFunctions
Imports System.Math
Imports WeltaRia.AddIns

Partial Public Class GrilleAppQuestionFiltering_Grids
    Inherits WeltaRia.VSAPKLibrary

#Region "Functions"

#Region "CopyFunctions"
    Private Function CopyBOMParts(ByVal oNewPart As MultilevelBomPart, ByVal oCopyPart As MultilevelBomPart) As MultilevelBomPart
        Dim oinstruction As MultilevelBomInstruction
        Dim nIns As MultilevelBomInstruction
        Dim sNewInstructionName As String
        Dim sNewInstructionValue As String

        ' The oNewPart argument is always replaced here, so callers must use the returned
        ' part.
        oNewPart = New MultilevelBomPart
        oNewPart.Description = oCopyPart.Description
        oNewPart.ID = oCopyPart.ID
        oNewPart.IsReplacement = oCopyPart.IsReplacement
        oNewPart.LotNumber = oCopyPart.LotNumber
        oNewPart.Machine = oCopyPart.Machine
        oNewPart.NewLot = oCopyPart.NewLot
        oNewPart.Purchased = oCopyPart.Purchased
        oNewPart.SpecialOrder = oCopyPart.SpecialOrder
        oNewPart.Value = oCopyPart.Value
        oNewPart.WarehouseLocation = oCopyPart.WarehouseLocation
        oNewPart.WorkCenter = oCopyPart.WorkCenter

        For Each oinstruction In oCopyPart.Instructions
            ' Any name already on the new part is skipped, so for duplicate names in the
            ' source the first one wins. RemoveAssembly is never copied.
            If oNewPart.Instructions(oinstruction.Name) Is Nothing And oinstruction.Name <> "RemoveAssembly" Then
                sNewInstructionName = ""
                sNewInstructionValue = ""
                sNewInstructionName = oinstruction.Name
                sNewInstructionValue = oinstruction.Value
                nIns = New MultilevelBomInstruction(sNewInstructionName, sNewInstructionValue)
                oNewPart.Instructions.Add(nIns)
            End If
        Next
        Return oNewPart
    End Function


#End Region

#Region "Angled Bar Question"
#Region "Add New Assembly Instruction"
    ''' <summary>
    ''' An empty value adds nothing. An existing instruction of the same name is kept, and in
    ''' that case no fractional copy is added either.
    ''' </summary>
    Private Sub AddNewAssemblyInstruction(ByVal oAssembly As CommonLibrary.MultilevelBom, _
        ByVal strInstructionName As String, ByVal strValue As String)
        If strValue = "" Then Exit Sub
        If Not (oAssembly.Instructions(strInstructionName) Is Nothing) Then Exit Sub

        oAssembly.Instructions.Add(New MultilevelBomInstruction(strInstructionName, strValue))

        'Add converting 23.25 to 23-11/32 ToString 
        If IsNumeric(strValue) And strInstructionName <> "Profile" And Not (strInstructionName.Contains("PDL Bar Count")) And Not (strInstructionName.Contains("Unit Location ID")) Then
            AddNewFractionalAssemblyInstruction(oAssembly, strInstructionName, CSng(strValue))
        End If
    End Sub
#End Region

#Region "Add New Fractional Assembly Instruction"
    Private Sub AddNewFractionalAssemblyInstruction(ByVal oAssembly As CommonLibrary.MultilevelBom, _
        ByVal strInstructionName As String, ByVal sValue As Single)

        ' Chr(34) is the double-quote character, so the text ends with an inch mark. The value
        ' is expressed in steps of 1/64.
        oAssembly.Instructions.Add(New MultilevelBomInstruction(strInstructionName & " (Fractional Inches)", _
            GeneralMath.ConvertDecimalToFraction(sValue, 1 / 64, 0) & Chr(34)))
    End Sub
#End Region

#Region "Add New Part Instruction"
    Private Sub AddNewPartInstruction(ByVal oPart As CommonLibrary.MultilevelBomPart, _
        ByVal strInstructionName As String, ByVal strValue As String)

        'convert decimal inch values to the nearest 1/64
        If strValue = "" Then Exit Sub
        ' With Option Strict Off, the rounded Single is turned back into a string. Both the
        ' stored value and the fractional copy therefore use the value on the 1/64 step
        ' (0.015625).
        If IsNumeric(strValue) Then strValue = CommonLibrary.GeneralMath.Round(CSng(strValue), 1 / 64, 0)

        oPart.Instructions.Add(New MultilevelBomInstruction(strInstructionName, strValue))

        'Add converting 23.25 to 23-11/32 ToString
        If IsNumeric(strValue) And strInstructionName <> "Profile" And strInstructionName <> "Profile Sort" And strInstructionName <> "Quantity" And Not (strInstructionName.Contains("Angle")) And strInstructionName <> "Match Bars ID" Then
            AddNewFractionalPartInstruction(oPart, strInstructionName, CSng(strValue))
        End If
    End Sub
#End Region

#Region "Add New Fractional Part Instruction"
    Private Sub AddNewFractionalPartInstruction(ByVal oPart As CommonLibrary.MultilevelBomPart, _
        ByVal strInstructionName As String, ByVal sValue As Single)

        Dim strFractionalInches As String
        strFractionalInches = GeneralMath.ConvertDecimalToFraction(sValue, 1 / 64, 0) & Chr(34)
        ' One leading space is removed, but only when the text has more than that one
        ' character.
        If strFractionalInches.StartsWith(" ") And strFractionalInches.Length > 1 Then
            strFractionalInches = strFractionalInches.Substring(1, strFractionalInches.Length - 1)
        End If
        oPart.Instructions.Add(New MultilevelBomInstruction(strInstructionName & " (Fractional Inches)", strFractionalInches))

    End Sub
#End Region

#Region "Get Instruction Values"
    Private Function GetInstructionValues(ByVal oInstruction As MultilevelBomInstruction) As String
        If oInstruction Is Nothing Then Return ""
        Return oInstruction.Value
    End Function

    Private Function GetInstructionValues_Numeric(ByVal oInstruction As MultilevelBomInstruction) As Single
        ' Returning Nothing from a Single function gives 0, so a missing or non-numeric value
        ' reads as 0.
        If oInstruction Is Nothing Then Return Nothing
        If IsNumeric(oInstruction.Value) = False Then Return Nothing
        Return CSng(oInstruction.Value)
    End Function
#End Region

    'This function needs to return the window list regardless of what form factor the sash circles and grids are on.
    'We have tried to use this on all circles and grids that are on custom shapes.
    'We will search all windows on the unit and all custom shape windows.
    Private Function GetSubUnits(ByVal SourceWindow As Window, ByVal strName As String) As WindowList
        Dim SubUnit As Window
        Dim SubSubUnit As Window
        Dim SSubSubUnit As Window
        Dim AllSubUnits As New WindowList

        'In case the source window is the only window of the type that they requested.
        If SourceWindow.SubUnitName = strName Then
            AllSubUnits.Add(SourceWindow)
        End If

        For Each SubUnit In SourceWindow.SubUnits
            If SubUnit.SubUnitName.Contains(strName) Then
                AllSubUnits.Add(SubUnit)
            End If

            For Each SubSubUnit In SubUnit.SubUnits
                ' The recursive call checks each grandchild by exact name and that
                ' grandchild's own sub-units by substring.
                AllSubUnits.AddRange(GetSubUnits(SubSubUnit, strName))
            Next
        Next
        Return AllSubUnits
    End Function

#Region "Data Helper Functions"
    Private Function DataLookupAttr(ByVal sqlStatement As String, ByVal WhichAttr As String) As String

        Dim r As DataRow
        Dim strReturn As String = ""
        Dim dt As DataTable = Nothing

        Me.FillAttributeDataset(sqlStatement, dt)
        If dt Is Nothing Then Return strReturn
        For Each r In dt.Rows
            If Not r Is Nothing Then
                ' This returns the named column of the first non-null row, or an empty string
                ' when there are no rows.
                If Not IsDBNull(r.Item(WhichAttr)) Then strReturn = r.Item(WhichAttr)
                Exit For
            End If
        Next
        Return strReturn
    End Function

    Private Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable)
        Dim bQuery As Boolean = True
        Dim oPT As Object

        ' Tables are cached in PropertyBag, keyed by the SQL text. A repeated statement reuses
        ' the cached table without running the query again.
        oPT = GetDataSet(strSQL)
        'Fill table from PTable
        If Not IsNothing(oPT) Then
            Try
                ' With Option Strict Off, this is a runtime cast. If the cached object is not
                ' a DataTable, the cast throws and is caught, bQuery stays True, and the
                ' database is queried again.
                oDT = oPT
                bQuery = False
            Catch ex As Exception
            End Try
        End If
        If bQuery Then
            'Query database for data:
            Dim dbDataAccess As New PKDataAccess(Me)
            Dim oDS As DataSet
            oDS = dbDataAccess.ExecuteQuery(strSQL)
            If Not oDS Is Nothing Then
                If oDS.Tables.Count > 0 Then
                    oDT = oDS.Tables(0)
                End If
            End If
            ' The result is stored even when no table came back. A Nothing value reads back as
            ' not found, so that statement is queried again next time.
            Me.AddToPropertyBag(Me.PropertyBag, strSQL, oDT)
        End If

    End Sub

    Private Function GetDataSet(ByVal Model As String) As Object
        Dim Return1 As Object
        Dim oArgs(1) As Object
        oArgs(0) = Me.PropertyBag
        oArgs(1) = Model

        Return1 = FindProperty(Me.PropertyBag, Model)

        Return Return1
    End Function

    Public Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)

        ' Hashtable.Add throws on an existing key, so an existing entry is overwritten
        ' instead.
        If APropertyBag.Contains(Key) Then
            APropertyBag(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If

    End Sub

    Public Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        FindProperty = Nothing
        If Not IsNothing(APropertyBag) Then
            ' The Hashtable indexer returns Nothing for a missing key.
            FindProperty = APropertyBag(FindKey)
        End If
    End Function

#End Region

    ''' <summary>
    ''' The comparison is strict and defaults to 0.001. For example, 1.0 and 1.0005 are equal,
    ''' but 1.0 and 1.002 are not.
    ''' </summary>
    Private Function singlesAreEqual(ByVal sValue1 As Single, ByVal sValue2 As Single, Optional ByVal dTolerance As Double = 0.001) As Boolean
        If Abs(sValue1 - sValue2) < dTolerance Then Return True
        Return False
    End Function

#End Region


#Region "LiteCountInformation"
    ''' <summary>
    ''' This counts rectangular (A) and shaped (B) lites from the bars in GBBom and writes the
    ''' totals into LiteCountInfo. A lite counts as A only when the cuts bounding it are square.
    ''' </summary>
    Private Sub GetLiteCountInformation( _
      ByVal oW As Window, _
      ByVal oGlass As Glass, _
      ByVal GBBom() As GrilleBarBom)
        'Added code to accommodate half notches on sashes.

        'GBBom is the bar placement of the grill bars.
        'oW is the subunit that contains the grill bars that is going to be processed LiteCountInfo.SubUnit.glass[0] to find the number of lites
        Dim bFullBar As Boolean         'Number of Rectangle Lites is from full bars. (A lites)
        Dim bPartBar As Boolean         'Number of Rectangle Lites is from part bars. (A lites)
        Dim lNumberALites As Integer    'Number of Lites is the sum of bFullbar and bPartbar
        Dim lNumberBLites As Integer    'Number of Shape Lites (B lites)
        Dim bCheckForPartBar As Boolean 'When grillebars are full and not cut this is important.
        Dim isNotched1 As Boolean  '.11675 When GrilleBar Is Not Touching Either Side
        Dim isNotched2 As Boolean
        Dim counter As Integer
        Dim cntr As Integer
        Dim gg As Integer
        Dim bem As GrilleBarBom
        Dim bemEnd As GrilleBarBom
        Dim foundgbbom As Integer
        Dim foundEndNotch As Integer
        Dim theWindowType As WindowTypes
        Dim isRound As Boolean
        Dim isSpecial As Boolean

        ' Counting runs only when no sub-unit is set, when the sub-unit does not have exactly
        ' one glass, or when that one glass is the glass passed in. In every other case
        ' LiteCountInfo is left as it was, so setting SubUnit limits counting to that
        ' sub-unit's glass.
        If LiteCountInfo.SubUnit Is Nothing OrElse _
            LiteCountInfo.SubUnit.glass.Count <> 1 OrElse _
            LiteCountInfo.SubUnit.glass(0) Is oGlass Then

            'Find out how many lites are in the bay and how many need angle cuts.
            lNumberALites = 0 'the A lites
            lNumberBLites = 0 'the B lites

            For cntr = 0 To UBound(GBBom)

                ' A full bar qualifies when its GrilleBar touches at its start, when it has no
                ' GrilleBar at all, or, for any full bar, when the pattern code is 5 or 1305.
                If (GBBom(cntr).BarType = GrilleBarTypes.FullBar) And _
                    ((Not (GBBom(cntr).GrilleBar Is Nothing) AndAlso GBBom(cntr).GrilleBar.StartTouch) OrElse _
                    (GBBom(cntr).GrilleBar Is Nothing OrElse (oW.Grillepattern.GPI = 5 Or oW.Grillepattern.GPI = 1305))) Then
                    '.11675
                    'Go through the Grill Bars that are fullbars, unnotched that run from the top left to the bottom right.

                    If (GBBom(cntr).BarCutAngle(0) = 0) Then

                        'These are the assumptions and intitial conditions for the are or A lites.
                        'They change as the notch conditions change.
                        bFullBar = True
                        bPartBar = True

                        Select Case oGlass.GlassShape
                            Case WindowTypes.QuarterCircle, WindowTypes.Ellipse, WindowTypes.Pentagonal, WindowTypes.semiOctagon, WindowTypes.Eyebrow2, WindowTypes.QuarterEyebrow, WindowTypes.Quarter_Octagon, WindowTypes.Triangle_Apex_Right
                                'Do Nothing
                            Case WindowTypes.halfCircle, WindowTypes.Eyebrow, WindowTypes.Concentric
                                'Go with the assumptions that all grill bars are shaped
                                bFullBar = False
                                bPartBar = False
                            Case Else
                                'Go with the assumptions
                        End Select
                    Else
                        bFullBar = False
                        bPartBar = False
                    End If

                    bCheckForPartBar = True
                    ' bCheckForPartBar stays True only when no other full bar that touches at
                    ' its start has a greater StartX. Only X positions are compared here.
                    For counter = 0 To UBound(GBBom)
                        If (GBBom(counter).BarType = GrilleBarTypes.FullBar) Then
                            If (GBBom(counter).StartX > GBBom(cntr).StartX) And _
                                (Not (GBBom(counter).GrilleBar Is Nothing) AndAlso GBBom(counter).GrilleBar.StartTouch) Then
                                'A bar that is to the right and lower than this one.
                                bCheckForPartBar = False
                                Exit For
                            End If
                        End If
                    Next
                    'It is determined in the above loop that there are no bars to the right and above the current bar

                    'if Grill bars are not notched then they will always account for 1 A lite.
                    For gg = 1 To GBBom(cntr).Notches.Count - 1 'The first notch is an end piece
                        'Go through all the notches of the current grill bar
                        If Abs(GBBom(cntr).Notches(gg).CutAngle - 0) < 0.00001 Then
                            'If the notch has a zero angle then look for the neighbor bar
                            'all notches that are not angle cuts have a neighbor.
                            bem = Nothing
                            ' FindNotchGBBom returns its results through bem and foundgbbom.
                            ' When it matches the other bar's start or end point rather than
                            ' one of its notches, foundgbbom is left one past that bar's last
                            ' notch index: Notches.Count, or 1 when the bar has no more than
                            ' one notch. So the Count - 1 test below holds only for a match on
                            ' the other bar's last notch.
                            isNotched1 = FindNotchGBBom(GBBom(cntr), gg, GBBom, bem, foundgbbom)
                            isNotched2 = False
                            If (isNotched1) Then
                                ' The neighbour is notched at its last notch.
                                If foundgbbom = (bem.Notches.Count - 1) Then
                                    'Neighbor Bar is full and the notch is at the top of the other bar or on the edge of the bay the grill bar is resting against.
                                    If Not (Abs(bem.BarCutAngle(1) - 0) < 0.00001) OrElse (oGlass.GlassShape = WindowTypes.halfCircle Or oGlass.GlassShape = WindowTypes.Eyebrow) Then
                                        isNotched2 = True
                                    End If
                                End If
                            End If
                            If bFullBar Then
                                'Make sure that the neighbor bar exists
                                If isNotched1 Then
                                    If (GBBom(cntr).Notches(gg).NotchType = NotchTypes.FullNotch Or GBBom(cntr).Notches(gg).NotchType = NotchTypes.HalfNotchLeft) AndAlso Not (GBBom(cntr).GrilleBar Is Nothing) Then
                                        ' A match on the neighbour's first interior notch
                                        ' depends on the neighbour's start cut. Any later
                                        ' match depends on the cut angle of the neighbour's
                                        ' previous notch.
                                        If foundgbbom = 1 Then
                                            If Abs(bem.BarCutAngle(0) - 0) < 0.00001 And (oGlass.GlassShape <> WindowTypes.halfCircle And oGlass.GlassShape <> WindowTypes.Eyebrow) Then
                                                lNumberALites += 1
                                            Else
                                                'these are the B lites
                                                lNumberBLites += 1
                                            End If
                                        ElseIf Abs(bem.Notches(foundgbbom - 1).CutAngle - 0) < 0.00001 Then
                                            'these are the A lites
                                            lNumberALites += 1
                                        Else
                                            'these are the B lites
                                            lNumberBLites += 1
                                        End If
                                    End If

                                    'Check the last notch
                                    If (GBBom(cntr).Notches(gg).NotchType = NotchTypes.FullNotch Or GBBom(cntr).Notches(gg).NotchType = NotchTypes.HalfNotchRight) AndAlso _
                                    (bCheckForPartBar Or isNotched2) Then
                                        'If this bar is a grill bar in the lower left portion of the bay and the bay is a part circle  
                                        'then there is at least one lite for this bar.  If there is a notch in the 
                                        'grill bar then this bar accounts for at least 2 lites, one for itself and one for the bar it rests on.
                                        If (Abs(bem.BarCutAngle(1) - 0) < 0.00001) And (oGlass.GlassShape <> WindowTypes.halfCircle And oGlass.GlassShape <> WindowTypes.Eyebrow) Then
                                            'these are A lites
                                            lNumberALites += 1
                                        Else
                                            'these are B lites
                                            lNumberBLites += 1
                                        End If
                                    End If
                                End If

                            Else
                                'these are B lites
                                lNumberBLites += 1
                                If bCheckForPartBar Or isNotched2 Then
                                    'If this bar is a grill bar in the lower left portion of the bay and the bay is a part circle  
                                    'then there is at least one lite for this bar.  If there is a notch in the 
                                    'grill bar then this bar accounts for at least 2 lites, one for itself and one for the bar it rests on.
                                    lNumberBLites += 1

                                End If

                            End If

                            ' bFullBar is set again for every zero-angle notch and cleared for
                            ' every angled one. After the loop it reflects only the last notch
                            ' processed, and the first notch starts from the shape assumptions
                            ' set above.
                            bFullBar = True 'reset assuming bar is not notched

                            ' This repeats the lookup from above and refreshes bem and
                            ' foundgbbom. foundgbbom <= 1 covers a match on the other bar's
                            ' first interior notch.
                            If FindNotchGBBom(GBBom(cntr), gg, GBBom, bem, foundgbbom) Then
                                If foundgbbom <= 1 Then
                                    If Not (Abs(bem.BarCutAngle(0) - 0) < 0.00001) OrElse (oGlass.GlassShape = WindowTypes.halfCircle Or oGlass.GlassShape = WindowTypes.Eyebrow) Then
                                        bFullBar = False
                                    End If
                                End If

                            End If
                        Else
                            'these are B lites
                            bFullBar = False

                        End If
                    Next
                    If bFullBar Then

                        'Check the last notch of the grill bar, it accounts for a lite at the end of the grill bar.
                        If GBBom(cntr).BarCutAngle(1) = 0 AndAlso _
                            ((Not (GBBom(cntr).GrilleBar Is Nothing) AndAlso GBBom(cntr).GrilleBar.EndTouch) OrElse GBBom(cntr).GrilleBar Is Nothing) Then

                            isSpecial = False
                            If GBBom(cntr).GrilleBar Is Nothing Then
                                Select Case oW.Grillepattern.GPI
                                    Case 10, 11, 13, 15, 1310, 1311, 1313, 1315
                                        isSpecial = True
                                End Select
                            End If
                            ' Continue For moves on to the next bar in GBBom. A bar with no
                            ' GrilleBar on these pattern codes adds nothing at its end, but
                            ' lites already counted from its notches stay.
                            If isSpecial Then Continue For

                            ' The glass shape decides whether the bar end is round. The window
                            ' type is used only when the glass is rectangular.
                            theWindowType = oW.WindowType
                            If oGlass.GlassShape <> WindowTypes.Rectangle Then
                                theWindowType = oGlass.GlassShape
                            End If
                            isRound = False
                            Select Case theWindowType
                                Case WindowTypes.Circle, WindowTypes.Oval, WindowTypes.RoundTop, WindowTypes.Gothic, WindowTypes.Cathedral, WindowTypes.Springline, _
                                    WindowTypes.halfCircle, WindowTypes.QuarterCircle, WindowTypes.Ellipse, WindowTypes.Eyebrow, WindowTypes.Eyebrow2, WindowTypes.QuarterEyebrow, WindowTypes.Concentric
                                    isRound = True
                            End Select

                            ' Within this branch, GrilleBar Is Nothing OrElse EndTouch = False
                            ' is true only when there is no GrilleBar. In that case only the
                            ' bCheckForPartBar lite can be added.
                            If Not isRound Or (GBBom(cntr).GrilleBar Is Nothing OrElse GBBom(cntr).GrilleBar.EndTouch = False) Then
                                If Not (GBBom(cntr).GrilleBar Is Nothing) Then
                                    lNumberALites += 1
                                End If
                                If bCheckForPartBar Then
                                    lNumberALites += 1
                                End If
                            Else
                                If Not (GBBom(cntr).GrilleBar Is Nothing) Then
                                    lNumberBLites += 1
                                End If
                                If bCheckForPartBar Then
                                    lNumberBLites += 1
                                End If
                            End If

                        ElseIf GBBom(cntr).BarCutAngle(1) = 0 AndAlso Not (GBBom(cntr).GrilleBar Is Nothing) AndAlso GBBom(cntr).GrilleBar.EndTouch = False Then

                            ' This looks for another bar with an interior notch, owned by this
                            ' bar, whose centre lies within 0.0001 of this bar's end point.
                            If (FindEndGBBom(GBBom(cntr), GBBom, bemEnd, foundEndNotch)) Then

                                If foundEndNotch = 1 Then
                                    If (Abs(bemEnd.BarCutAngle(0) - 0) < 0.00001) Then
                                        lNumberALites += 1
                                    Else
                                        lNumberBLites += 1
                                    End If
                                    ' Notches.Count - 1 = 1 means the other bar has exactly
                                    ' one interior notch.
                                    If bCheckForPartBar Or (bemEnd.Notches.Count - 1) = 1 Then
                                        If (Abs(bemEnd.BarCutAngle(1) - 0) < 0.00001) Then
                                            lNumberALites += 1
                                        Else
                                            lNumberBLites += 1
                                        End If
                                    End If
                                ElseIf foundEndNotch = (bemEnd.Notches.Count - 1) Then
                                    lNumberALites += 1
                                    If bCheckForPartBar Then
                                        If (Abs(bemEnd.BarCutAngle(1) - 0) < 0.00001) Then
                                            lNumberALites += 1
                                        Else
                                            lNumberBLites += 1
                                        End If
                                    End If
                                Else
                                    lNumberALites += 1
                                    If bCheckForPartBar Then
                                        lNumberBLites += 1
                                    End If
                                End If
                            End If
                        Else
                            If Not (GBBom(cntr).GrilleBar Is Nothing) Then
                                lNumberBLites += 1
                            End If
                            If bCheckForPartBar Then
                                'If this bar is a grill bar in the lower left portion of the bay and the bay is a part circle  
                                'then there is at least one lite for this bar.  If there is a notch in the 
                                'grill bar then this bar accounts for at least 2 lites, one for itself and one for the bar it rests on.
                                lNumberBLites += 1
                            End If
                        End If
                    Else
                        'these are B lites
                        lNumberBLites += 1

                        If bCheckForPartBar Then
                            'If this bar is a grill bar in the lower left portion of the bay and the bay is a part circle  
                            'then there is at least one lite for this bar.  If there is a notch in the 
                            'grill bar then this bar accounts for at least 2 lites, one for itself and one for the bar it rests on.
                            lNumberBLites += 1
                        End If
                    End If
                End If
            Next

            'Divide the lites into A lites and B lites.

            'Total number of lites
            LiteCountInfo.iTotalNumberLites = lNumberALites + lNumberBLites
            'A lites
            LiteCountInfo.iNumberALites = lNumberALites
            'B lites
            LiteCountInfo.iNumberBLites = lNumberBLites

        End If

    End Sub

    ''' <summary>
    ''' This finds the bar that owns the given notch's GrilleBar. It returns True only when one
    ''' of that bar's interior notches, or its start or end point, lies within 0.0001 of the
    ''' notch centre.
    ''' </summary>
    Private Function FindNotchGBBom(ByVal FirstGBBom As GrilleBarBom, ByVal iNotchNum As Integer, ByVal GBBom() As GrilleBarBom, ByRef bmReturnGB As GrilleBarBom, ByRef iReturnNotchNum As Integer) As Boolean
        For i As Integer = 0 To UBound(GBBom)
            If GBBom(i).GrilleBar Is FirstGBBom.Notches(iNotchNum).GrilleBar Then
                Dim NotchX As Single = FirstGBBom.StartX + FirstGBBom.Notches(iNotchNum).NotchCenterP.X
                Dim NotchY As Single = FirstGBBom.StartY + FirstGBBom.Notches(iNotchNum).NotchCenterP.Y
                For iReturnNotchNum = 1 To GBBom(i).Notches.Count - 1
                    If Abs(NotchX - (GBBom(i).StartX + GBBom(i).Notches(iReturnNotchNum).NotchCenterP.X)) < 0.0001 And _
                    Abs(NotchY - (GBBom(i).StartY + GBBom(i).Notches(iReturnNotchNum).NotchCenterP.Y)) < 0.0001 Then
                        'this is found to be a full lite because it's notched by some other bar that is touching it.
                        bmReturnGB = GBBom(i)
                        Return True
                    End If
                Next
                If Abs(NotchX - GBBom(i).StartX) < 0.0001 And Abs(NotchY - GBBom(i).StartY) < 0.0001 _
                    Or Abs(NotchX - GBBom(i).EndX) < 0.0001 And Abs(NotchY - GBBom(i).EndY) < 0.0001 Then

                    bmReturnGB = GBBom(i)
                    Return True
                End If
            End If
        Next
        Return False
    End Function

    ''' <summary>
    ''' This finds a bar with an interior notch at FirstGBBom's end point, and returns that bar
    ''' and the notch index through the ByRef arguments.
    ''' </summary>
    Private Function FindEndGBBom(ByVal FirstGBBom As GrilleBarBom, ByVal GBBom() As GrilleBarBom, ByRef bmReturnGB As GrilleBarBom, ByRef iReturnNotchNum As Integer) As Boolean
        For i As Integer = 0 To UBound(GBBom)
            For k As Integer = 1 To GBBom(i).Notches.Count - 1
                If GBBom(i).Notches(k).GrilleBar Is FirstGBBom.GrilleBar Then
                    Dim NotchX As Single = GBBom(i).StartX + GBBom(i).Notches(k).NotchCenterP.X
                    Dim NotchY As Single = GBBom(i).StartY + GBBom(i).Notches(k).NotchCenterP.Y
                    If Abs(NotchX - FirstGBBom.EndX) < 0.0001 And Abs(NotchY - FirstGBBom.EndY) < 0.0001 Then
                        bmReturnGB = GBBom(i)
                        iReturnNotchNum = k
                        Return True
                    End If
                End If
            Next
        Next
        Return False
    End Function

    ''' <summary>
    ''' This returns the total, A and B lite counts for oSubUnit. It uses the CNC calculation
    ''' for valid patterns and otherwise the grille BOM pass.
    ''' </summary>
    Public Sub GetABLiteCountInformation(ByVal oSubUnit As Window, ByRef iTotalNumLites As Integer, ByRef iNumberALites As Integer, ByRef iNumberBLites As Integer)
        'This function gets the parent unit and then decides how to count the lites.
        iTotalNumLites = 0
        iNumberALites = 0
        iNumberBLites = 0

        Dim oW As Window = oSubUnit
        Dim bValidLiteCountGrill As Boolean

        ' The grille pattern and window type of the top-level unit decide how lites are
        ' counted.
        While Not oW.ParentWindow Is Nothing
            oW = oW.ParentWindow
        End While
        'oW should be the parent window of oSubUnit.

        'The unit must have a valid custom shape grill pattern or the default shape for the window type to have LiteCountInformation
        bValidLiteCountGrill = False
        'not a primary grille
        If Not oW.Grillepattern Is Nothing Then
            ' These pattern codes leave bValidLiteCountGrill False. A unit with no grille
            ' pattern also stays False.
            Select Case oW.Grillepattern.GPI
                Case 10, 11, 13, 15, 20, 1310, 1311, 1313, 1315
                Case Else
                    bValidLiteCountGrill = True
            End Select
        End If
        Select Case oW.WindowType
            ' Half circles and eyebrows count as valid only for the pattern codes listed
            ' below.
            Case WindowTypes.halfCircle, WindowTypes.Eyebrow
                'half circles and eyebrows have valid lite quantities only  for specific pattern codes
                If Not oW.Grillepattern Is Nothing Then
                    Select Case oW.Grillepattern.GPI
                        Case 1, 5, 25, 1301, 1305, 1325
                        Case Else
                            bValidLiteCountGrill = False
                    End Select
                End If
        End Select


        ' These glass question values are overwritten in both branches below. They are
        ' returned only when the custom branch does no calculation.
        If oSubUnit.glass.Count = 1 Then
            If Not oSubUnit.glass(0).Questions("Number of Lites") Is Nothing Then
                ' CurrentFloatValue is converted to Integer, which rounds a .5 to the nearest
                ' even number.
                iTotalNumLites = oSubUnit.glass(0).Questions("Number of Lites").CurrentFloatValue
            End If
            If Not oSubUnit.glass(0).Questions("Number of Rectangle Lites") Is Nothing Then
                iNumberALites = oSubUnit.glass(0).Questions("Number of Rectangle Lites").CurrentFloatValue
            End If
        End If

        If bValidLiteCountGrill Then
            'For the default grill pattern #, or for exotic grill patterns we get the lite counts from the cnc code:
            CalcLitesFromCNC(oSubUnit, LiteCountInfo)
            'parse into return args:
            iNumberALites = LiteCountInfo.iNumberALites
            iNumberBLites = LiteCountInfo.iNumberBLites
            iTotalNumLites = LiteCountInfo.iTotalNumberLites
        Else
            'Custom Grill Options:
            Dim bValidBarType As Boolean = True
            If Not oW.Grillepattern Is Nothing Then
                Select Case oW.Grillepattern.GPI
                    Case 1, 10, 11, 13, 15, 1301, 1310, 1311, 1313, 1315
                        bValidBarType = True
                End Select
            End If

            If Not oW.Grilleapp Is Nothing Then
                If bValidBarType = True Then
                    'CalcGrilleBom needs to know what subunit were are analysing, 
                    'regardless of whether or not it's a valid unit type to count lites:
                    LiteCountInfo.SubUnit = oSubUnit
                    LiteCountInfo.iNumberALites = 0
                    LiteCountInfo.iNumberBLites = 0
                    CalcGrilleBom(oW, GrilleBOMTypes.GetLiteCountInformation)
                    'parse into return args:
                    iNumberALites = LiteCountInfo.iNumberALites
                    iNumberBLites = LiteCountInfo.iNumberBLites
                    iTotalNumLites = LiteCountInfo.iTotalNumberLites
                    'clear LiteCountInfo:
                    LiteCountInfo.SubUnit = Nothing
                    LiteCountInfo.iNumberALites = 0
                    LiteCountInfo.iNumberBLites = 0
                    LiteCountInfo.iTotalNumberLites = 0

                End If
            End If
        End If
    End Sub

#End Region

#End Region

End Class
