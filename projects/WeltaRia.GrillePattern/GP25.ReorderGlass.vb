Imports System.Linq
Imports System.Reflection

''' <summary>
''' What GP25 calls on itself and no piece of it holds: the pattern library's (WeltaRia.GrillePattern) glass reordering and
''' specify visibility, written over GP25's own snapshot, hook and joinery, and the library's cut-length glass and
''' joint settings, handed GP25's own structures of the same members.
''' </summary>
Partial Public Class GP25

    ''' <summary>Puts the reordered glass in the pattern and its window (BasePatternLibrary.ReorderGlass).</summary>
    Public Sub ReorderGlass(ByVal ResetToOriginal As Boolean)
        Dim NewGlass As GlassList = ReorderGlass(glass, ResetToOriginal)
        If Not IsNothing(NewGlass) Then
            glass = NewGlass
            window.glass = NewGlass
        End If
    End Sub

    ''' <summary>
    ''' The original order when reset; else the pattern's own order (CustomReorderGlass), if it gives one; else two
    ''' lites swapped, any other count unchanged.
    ''' </summary>
    Public Function ReorderGlass(ByVal FullGlassList As GlassList, Optional ByVal ResetToOriginal As Boolean = False) As GlassList
        If ResetToOriginal Then Return OrigWindowGlassList
        Dim CustomOrder As GlassList = CustomReorderGlass(window, FullGlassList)
        If Not IsNothing(CustomOrder) Then Return CustomOrder
        If FullGlassList.Count <> 2 Then Return FullGlassList
        Dim Swapped As New GlassList
        Swapped.Add(FullGlassList(1))
        Swapped.Add(FullGlassList(0))
        Return Swapped
    End Function

    ''' <summary>
    ''' Shows the specify questions a "Custom Specify" division asks for, as the rectangle base (WeltaRia.GrillePattern) does: the type,
    ''' the direction where the joinery leaves it open, and one position a bar.
    ''' </summary>
    Private Sub SetSpecifyVisibility(ByVal oGlass As Glass)
        Dim iGrillePt As Integer
        For Each strOrientation As String In {"Vertical", "Horizontal"}
            iGrillePt = 1
            Do While Not oGlass.Questions(strOrientation & " Specify " & iGrillePt) Is Nothing
                oGlass.Questions(strOrientation & " Specify " & iGrillePt).Visible = False
                iGrillePt = iGrillePt + 1
            Loop
        Next
        If oGlass.Questions("Custom Specify Type") Is Nothing Then Exit Sub

        Dim bSpecify As Boolean = InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0
        oGlass.Questions("Custom Specify Type").Visible = bSpecify
        Dim strCustomSpecifyType As String = ""
        If bSpecify Then strCustomSpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue

        ' The direction is asked where the joinery leaves it open to the daylight and centerline types; the other
        ' types fix it by their name.
        Dim oDirection As Question = oGlass.Questions("Custom Specify Direction")
        If Not oDirection Is Nothing Then
            oDirection.Visible = False
            Dim strDirection As String = "Left to Right, Bottom to Top"
            Select Case strCustomSpecifyType
                Case "Daylight Opening", "CL Coordinates from OS Unit (Continuous)", "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)", "CL Coordinates from OS Glass (Continuous)"
                    If JoineryI.CustomSpecifyDirectionApplicable = CustomSpecifyDirections.LeftToRight_TopToBottom_Only Then strDirection = "Left to Right, Top to Bottom"
                    If JoineryI.CustomSpecifyDirectionApplicable = CustomSpecifyDirections.All Then strDirection = ""
                Case "Daylight Opening (Left to Right, Top to Bottom)"
                    strDirection = "Left to Right, Top to Bottom"
            End Select
            If bSpecify AndAlso strDirection = "" Then
                oDirection.Visible = True
            ElseIf bSpecify Then
                oDirection.SetCurrentAnswerAndAnsweredBy(oDirection.Answers(strDirection), AnsweredBy.SystemDefault)
            End If
        End If

        ' The counts as lites: bar counts are one fewer.
        Dim iNumWide As Integer = oGlass.Questions("Number Wide").CurrentFloatValue
        Dim iNumHigh As Integer = oGlass.Questions("Number High").CurrentFloatValue
        If JoineryI.WideHighReference = WideHighReference.Number_Of_Bars Then
            iNumWide += 1
            iNumHigh += 1
        End If
        Select Case strCustomSpecifyType
            Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
            Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)"
                If iNumWide > 1 Then iNumWide = iNumWide + 1
                If iNumHigh > 1 Then iNumHigh = iNumHigh + 1
            Case "Hub(s) Width", "Outside to Outside"
                ' Half of a symmetrical pattern: 4 or 5 lites wide give 2 and 3.
                iNumWide = (iNumWide + 1) \ 2
                iNumHigh = (iNumHigh + 1) \ 2
            Case Else
                iNumWide = 0
                iNumHigh = 0
        End Select
        For iGrillePt = 1 To iNumWide - 1
            If Not oGlass.Questions("Vertical Specify " & iGrillePt) Is Nothing Then oGlass.Questions("Vertical Specify " & iGrillePt).Visible = True
        Next
        For iGrillePt = 1 To iNumHigh - 1
            If Not oGlass.Questions("Horizontal Specify " & iGrillePt) Is Nothing Then oGlass.Questions("Horizontal Specify " & iGrillePt).Visible = True
        Next
    End Sub

    ''' <summary>The joint's offsets of DrawSurroundRoutines.GetSettings, over GP25's comp segments and settings.</summary>
    Private Function GetSettings(ByRef oCompSeg1 As CompSegment, ByRef oCompSeg2 As CompSegment, ByVal CSettings As CompSettings, Optional ByVal oCompSeg1First As Boolean = True) As Single()
        Dim Seg1 As DrawSurroundRoutines.CompSegment = SameMembers(oCompSeg1, GetType(DrawSurroundRoutines.CompSegment))
        Dim Seg2 As DrawSurroundRoutines.CompSegment = SameMembers(oCompSeg2, GetType(DrawSurroundRoutines.CompSegment))
        GetSettings = DrawSurroundRoutines.GetSettings(Seg1, Seg2, SameMembers(CSettings, GetType(DrawSurroundRoutines.CompSettings)), oCompSeg1First)
        oCompSeg1 = SameMembers(Seg1, GetType(CompSegment))
        oCompSeg2 = SameMembers(Seg2, GetType(CompSegment))
    End Function

    ''' <summary>GrillePatternHelperFunctions.GetCutLengthGlass, over GP25's grille structure.</summary>
    Private Sub GetCutLengthGlass(ByVal oGlass As Glass, ByRef GBStructure As baseGrilleStructure)
        Dim LibraryStructure As BasePatternLibrary.BaseGrilleStructure = SameMembers(GBStructure, GetType(BasePatternLibrary.BaseGrilleStructure))
        GrillePatternHelperFunctions.GetCutLengthGlass(oGlass, LibraryStructure)
        GBStructure = SameMembers(LibraryStructure, GetType(baseGrilleStructure))
    End Sub

    ''' <summary>
    ''' A TargetType of Source's public members, each set to the member of the same name: enumerations by value,
    ''' structures and classes of another type member by member.
    ''' </summary>
    Private Shared Function SameMembers(ByVal Source As Object, ByVal TargetType As Type) As Object
        If Source Is Nothing OrElse TargetType.IsInstanceOfType(Source) Then Return Source
        If TargetType.IsEnum Then Return [Enum].ToObject(TargetType, Source)
        ' A structure is set in its own box: handed on as an Object, Visual Basic would copy it.
        Dim Box As ValueType = Nothing
        Dim Target As Object = Nothing
        If TargetType.IsValueType Then Box = CType(Activator.CreateInstance(TargetType), ValueType) Else Target = Activator.CreateInstance(TargetType)
        Const Members As BindingFlags = BindingFlags.Public Or BindingFlags.Instance
        For Each Field As FieldInfo In TargetType.GetFields(Members)
            Dim SourceMember As MemberInfo = Source.GetType().GetMember(Field.Name, Members).FirstOrDefault()
            Dim Value As Object
            If TypeOf SourceMember Is FieldInfo Then
                Value = SameMembers(CType(SourceMember, FieldInfo).GetValue(Source), Field.FieldType)
            ElseIf TypeOf SourceMember Is PropertyInfo Then
                Value = SameMembers(CType(SourceMember, PropertyInfo).GetValue(Source, Nothing), Field.FieldType)
            Else
                Continue For
            End If
            If Box Is Nothing Then Field.SetValue(Target, Value) Else Field.SetValue(Box, Value)
        Next
        For Each Prop As PropertyInfo In TargetType.GetProperties(Members)
            Dim SourceField As FieldInfo = Source.GetType().GetField(Prop.Name, Members)
            If Prop.CanWrite AndAlso Prop.GetIndexParameters().Length = 0 AndAlso SourceField IsNot Nothing Then
                If Box Is Nothing Then Prop.SetValue(Target, SameMembers(SourceField.GetValue(Source), Prop.PropertyType), Nothing) Else Prop.SetValue(Box, SameMembers(SourceField.GetValue(Source), Prop.PropertyType), Nothing)
            End If
        Next
        If Box Is Nothing Then Return Target
        Return Box
    End Function

End Class
