' Drives the cascading filter for stand-alone door strike component parts. Each selection question
' (series, unit operation, strike type, individual part, color, material, ADA approval) has its
' answers hidden, then re-shown only where the attribute table holds a row matching that answer
' and every earlier selection. Each step reads the previous question's current backend value from
' SourceWindow after ValidateCurrentQuestion, so the order of the steps is the order of the
' cascade; moving a step would filter on a stale answer. Client groupings and the user's security
' XML decide which series families may appear at all. At the end, the narrowed row yields a part
' number, and its profile, description and lead time fill locked questions.
Imports WeltaRia.VSAPKLibrary.LibraryData
Imports WeltaRia.Objects
Imports TormeVex
Imports MO = WeltaRia.VSAPKLibrary.MacroOrder
Imports MOF = WeltaRia.VSAPKLibrary.MacroOrderFunctions
Imports PK3.Forgent
Imports ZALDETIA.User

Partial Public Class WindowQuestionFiltering_Unit
    Inherits WeltaRia.VSAPKLibrary

#Region "Component Parts and Accessories"

    ''' <summary>
    ''' The questions are passed ByRef but never reassigned here. Only their answers, visibility,
    ''' current values and locks change, so callers see the edits through the same objects.
    ''' </summary>
    Private Sub FilterStandAloneComponentPartsDoorStrikes(ByVal SourceWindow As WeltaRia.AWindow, ByRef Series As WeltaRia.Question, ByRef UnitOperation As WeltaRia.Question, ByRef StrikeType As WeltaRia.Question, ByRef IndividualPart As WeltaRia.Question, ByRef Color As WeltaRia.Question, ByRef Material As WeltaRia.Question, ByRef ADA As WeltaRia.Question, ByRef Quantity As WeltaRia.Question, ByRef PartNumber As WeltaRia.Question, ByRef BasePartNumber As WeltaRia.Question, ByRef ProfileNumber As WeltaRia.Question, ByRef PartDescription As WeltaRia.Question, ByRef PartLeadtime As WeltaRia.Question)

        ' If any one question is Nothing, the method leaves before anything is hidden, so a window
        ' with an incomplete question set is left exactly as it was.
        If Series Is Nothing Then Exit Sub
        If StrikeType Is Nothing Then Exit Sub
        If UnitOperation Is Nothing Then Exit Sub
        If IndividualPart Is Nothing Then Exit Sub
        If Color Is Nothing Then Exit Sub
        If Material Is Nothing Then Exit Sub
        If ADA Is Nothing Then Exit Sub
        If Quantity Is Nothing Then Exit Sub
        If PartNumber Is Nothing Then Exit Sub
        If BasePartNumber Is Nothing Then Exit Sub
        If ProfileNumber Is Nothing Then Exit Sub
        If PartDescription Is Nothing Then Exit Sub
        If PartLeadtime Is Nothing Then Exit Sub

        Dim BypassFilter As Boolean = False

        ' A False result from this check ends the method. Despite the variable's name, filtering
        ' happens only when the window is identified as a stand-alone door strike component part.
        BypassFilter = CSSharedFunctions.CC_IsStandAloneComponentPartsDoorStrikes(SourceWindow)
        If BypassFilter = False Then Exit Sub

        Dim bHasAttributes As Boolean
        Dim bHasCriteriaStatement As Boolean
        Dim SQLStatement As String
        Dim CriteriaStatement As String

        Dim SeriesDataset As DataTable = Nothing
        Dim SeriesAnswer As String = ""
        Dim UnitAnswer As String = ""
        Dim StrikeTypeAnswer As String = ""
        Dim IndividualPartAnswer As String = ""
        Dim ColorAnswer As String = ""
        Dim MaterialAnswer As String = ""
        Dim ADAAnswer As String = ""

        Dim bHasVisibleSeries As Boolean = False
        Dim bHasVisibleUnit As Boolean = False
        Dim bHasVisibleStrikeType As Boolean = False
        Dim bHasVisibleIndividualPart As Boolean = False
        Dim bHasVisibleColor As Boolean = False
        Dim bHasVisibleMaterial As Boolean = False
        Dim bHasVisibleADA As Boolean = False

        Dim PartNumAnswer As String = ""
        Dim ProfileAnswer As String = ""
        Dim SeriesBackendValue As String
        Dim ProductNameAnswer As String = ""

        Dim bIsForgentGroup As Boolean = False
        Dim bIsVLONLY As Boolean = False
        Dim bIsVivanteGroup As Boolean = False
        Dim bIsTTONLYGroup As Boolean = False
        Dim bIsFromUnit As Boolean = False
        Dim UnitSeriesBackendValue As String = ""

        ' The first family flag is set by a client grouping with the matching IntegrationID. It is
        ' also set when the user's security XML contains the access key, and either source alone
        ' is enough.
        If Not clientInfo Is Nothing AndAlso Not clientInfo.Groupings Is Nothing Then
            For Each clientgroup As CommonLibrary.ClientGrouping In clientInfo.Groupings
                If clientgroup.IntegrationID = "FORGENT" Then
                    bIsForgentGroup = True
                End If
            Next
        End If
        ' Contains is a plain substring test on the raw security XML text, so the key counts
        ' wherever it appears in that text.
        If Not LibraryObject Is Nothing AndAlso Not LibraryObject.UserObject Is Nothing AndAlso Not LibraryObject.UserObject.SecurityXML Is Nothing AndAlso LibraryObject.UserObject.SecurityXML.Contains("Milenix_CanAccessForgentByUser") Then
            bIsForgentGroup = True
        End If

        bIsVLONLY = False
        ' Each family flag is set if any grouping matches one of its IDs. Once set inside a loop,
        ' a flag is never cleared, so the order of the groupings does not matter.
        If Not clientInfo Is Nothing AndAlso Not clientInfo.Groupings Is Nothing Then
            For Each clientgroup As CommonLibrary.ClientGrouping In clientInfo.Groupings
                If clientgroup.IntegrationID = "VLONLY" Or clientgroup.IntegrationID = "VISTA" Then
                    bIsVLONLY = True
                End If
            Next
        End If

        bIsVivanteGroup = False
        If Not clientInfo Is Nothing AndAlso Not clientInfo.Groupings Is Nothing Then
            For Each clientgroup As CommonLibrary.ClientGrouping In clientInfo.Groupings
                If clientgroup.IntegrationID = "VIVANTE" Then
                    bIsVivanteGroup = True
                End If
            Next
        End If

        bIsTTONLYGroup = False
        If Not clientInfo Is Nothing AndAlso Not clientInfo.Groupings Is Nothing Then
            For Each clientgroup As CommonLibrary.ClientGrouping In clientInfo.Groupings
                ' Either of two IDs enables this flag, as with the pair checked two loops above.
                If clientgroup.IntegrationID = "TTONLY" Or clientgroup.IntegrationID = "4500" Then
                    bIsTTONLYGroup = True
                End If
            Next
        End If

        ' The series question starts fully hidden. Answers come back only through the loop below,
        ' so an answer with no matching table row stays hidden.
        If Not Series Is Nothing Then Series.HideAllAnswers()

        ' GROUP BY returns one row per distinct associated-products value. This unfiltered list is
        ' the base that every series answer is checked against.
        SQLStatement = "SELECT [Associated Products] FROM [Milenix_CompParts_DoorStrike]"
        SQLStatement = SQLStatement & " GROUP BY [Associated Products]"
        SeriesDataset = Nothing
        FillAttributeDataset(SQLStatement, SeriesDataset)

        ' A series answer whose backend name contains a restricted family tag is turned into N/A
        ' when the matching group flag is False, which skips the table check and leaves the answer
        ' hidden. For example, a name containing the fourth tag becomes N/A when bIsVivanteGroup
        ' is False. Answers already named N/A are skipped the same way.
        For Each SeriesAns As Answer In Series.Answers
            SeriesAnswer = SeriesAns.BackendName
            If SeriesAnswer.Contains("Forgent") And bIsForgentGroup = False Then
                SeriesAnswer = "N/A"
            End If
            If SeriesAnswer.Contains("Teutonic") And bIsTTONLYGroup = False Then
                SeriesAnswer = "N/A"
            End If
            If SeriesAnswer.Contains("VistaLuxe") And bIsVLONLY = False Then
                SeriesAnswer = "N/A"
            End If
            If SeriesAnswer.Contains("Vivante") And bIsVivanteGroup = False Then
                SeriesAnswer = "N/A"
            End If
            If SeriesAnswer <> "N/A" Then
                ' LIKE with a trailing % is a prefix match, so a row whose associated products
                ' read 'X Y' validates an answer named 'X'. The criterion is checked against the
                ' SeriesDataset already filled above, not through a new query.
                CriteriaStatement = "[Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(SeriesAnswer) & "%'"
                bHasCriteriaStatement = ComponentPart_CheckIfAnswerValid(CriteriaStatement, SeriesDataset)
                If bHasCriteriaStatement Then
                    bHasVisibleSeries = True
                    SeriesAns.Visible = True
                End If
            End If
        Next

        ' In a single-line If, every colon-separated statement after Then belongs to the If, so
        ' SetSystemModified is skipped too when no answer survived. ValidateCurrentQuestion runs
        ' either way.
        If bHasVisibleSeries = True Then Series.Visible = True : Series.SetSystemModified(True)
        ValidateCurrentQuestion(Series, Nothing)

        If UnitOperation Is Nothing = False Then UnitOperation.HideAllAnswers()

        ' The series is read back from the window after validation, so the later queries use
        ' whatever answer that call left current.
        SeriesBackendValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True, "")

        ' When the parts come from a unit, the window's SeriesName replaces the question's value
        ' and the series question is narrowed to that single answer. Every later WHERE clause then
        ' filters on SeriesName.
        bIsFromUnit = CSSharedFunctions.CC_IsComponentPartsFromUnit(SourceWindow)
        If bIsFromUnit = True Then

            SeriesBackendValue = SourceWindow.SeriesName

            If Series Is Nothing = False Then Series.HideAllAnswers() : Series.Answers.SetVisible(True, SeriesBackendValue)

        End If

        ProductNameAnswer = SeriesBackendValue

        SQLStatement = "SELECT [Unit Operation] FROM [Milenix_CompParts_DoorStrike]"
        ' Unit operations are limited to rows whose associated products start with the chosen
        ' series, using the same prefix match as the series check.
        SQLStatement = SQLStatement & " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(ProductNameAnswer) & "%'"
        SQLStatement = SQLStatement & " GROUP BY [Unit Operation]"
        SeriesDataset = Nothing
        FillAttributeDataset(SQLStatement, SeriesDataset)

        ' Unlike the prefix match used for series, unit operation answers are checked by exact
        ' equality.
        For Each TypeAns As Answer In UnitOperation.Answers
            UnitAnswer = TypeAns.BackendName
            If UnitAnswer <> "N/A" Then
                CriteriaStatement = "[Unit Operation] = '" & CSSharedFunctions.EscapeForSQL(UnitAnswer) & "'"
                bHasCriteriaStatement = ComponentPart_CheckIfAnswerValid(CriteriaStatement, SeriesDataset)
                If bHasCriteriaStatement Then
                    bHasVisibleUnit = True
                    TypeAns.Visible = True
                End If
            End If
        Next

        If bHasVisibleUnit = True Then UnitOperation.Visible = True : UnitOperation.SetSystemModified(True)
        ValidateCurrentQuestion(UnitOperation, Nothing)

        ' This is read before the from-unit override below; when that override maps a value, it
        ' replaces this one, so the strike type and all later queries filter on the mapped value.
        UnitSeriesBackendValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit Operation", True, "")

        ' From-unit mapping works in two steps. First, the unit's Operation value picks a
        ' swinging-door answer by its Inswing or Outswing substring, with Inswing tested first.
        ' Then the sliding or folding door checks override that choice. For example, an Inswing
        ' operation on a window that CC_IsSlidingDoor reports as sliding maps to 'Sliding Door'.
        ' If nothing matches, NewUnitBackEndValue stays empty and the filtering above stands.
        If bIsFromUnit = True Then
            Dim bIsSlidingDoorCheck As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
            Dim bIsFoldingDoorCheck As Boolean = CSSharedFunctions.CC_IsFoldingDoor(SourceWindow)
            Dim UnitBackEndValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
            Dim NewUnitBackEndValue As String = ""
            If UnitBackEndValue.Contains("Inswing") Then
                NewUnitBackEndValue = "Exterior Swinging Door Inswing"
            ElseIf UnitBackEndValue.Contains("Outswing") Then
                NewUnitBackEndValue = "Exterior Swinging Door Outswing"
            End If
            If bIsSlidingDoorCheck = True Then
                NewUnitBackEndValue = "Sliding Door"
            ElseIf bIsFoldingDoorCheck = True Then
                NewUnitBackEndValue = "Folding Door"
            End If
            ' When a mapping exists, the unit question is narrowed to the one mapped answer and
            ' revalidated. The mapped value also replaces UnitSeriesBackendValue, which every
            ' later WHERE clause uses.
            If UnitOperation Is Nothing = False And NewUnitBackEndValue <> "" Then UnitOperation.HideAllAnswers() : UnitOperation.Answers.SetVisible(True, NewUnitBackEndValue) : ValidateCurrentQuestion(UnitOperation, Nothing) : UnitSeriesBackendValue = NewUnitBackEndValue
        End If

        ProductNameAnswer = SeriesBackendValue & " " & UnitSeriesBackendValue

        If StrikeType Is Nothing Then Exit Sub
        StrikeType.HideAllAnswers()
        ' Strike type is the first level filtered on two earlier answers. Each later level adds
        ' one more equality to the WHERE clause, so the chain narrows in this order: series
        ' prefix, unit operation, strike type, individual part, color, material, ADA.
        SQLStatement = "SELECT [Strike Type] FROM [Milenix_CompParts_DoorStrike]"
        SQLStatement = SQLStatement & " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(SeriesBackendValue) & "%'"
        SQLStatement = SQLStatement & " AND [Unit Operation] = '" & CSSharedFunctions.EscapeForSQL(UnitSeriesBackendValue) & "'"
        SQLStatement = SQLStatement & " GROUP BY [Strike Type]"
        SeriesDataset = Nothing
        FillAttributeDataset(SQLStatement, SeriesDataset)

        For Each TypeAns As Answer In StrikeType.Answers
            StrikeTypeAnswer = TypeAns.BackendName
            If StrikeTypeAnswer <> "N/A" Then
                CriteriaStatement = "[Strike Type] = '" & CSSharedFunctions.EscapeForSQL(StrikeTypeAnswer) & "'"
                bHasCriteriaStatement = ComponentPart_CheckIfAnswerValid(CriteriaStatement, SeriesDataset)
                If bHasCriteriaStatement Then
                    bHasVisibleStrikeType = True
                    TypeAns.Visible = True
                End If
            End If
        Next

        If bHasVisibleStrikeType = True Then StrikeType.Visible = True : StrikeType.SetSystemModified(True)
        ValidateCurrentQuestion(StrikeType, Nothing)

        ' This is read after ValidateCurrentQuestion(StrikeType), so the individual-part query
        ' uses the strike type as it stands after that call.
        Dim StrikeTypeBackendValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Strike Type", True, "")

        If IndividualPart Is Nothing = False Then IndividualPart.HideAllAnswers()

        ' The same three-term filter as the strike type query, plus the chosen strike type, so
        ' only parts valid for all three earlier answers are listed.
        SQLStatement = "SELECT [Individual Part] FROM [Milenix_CompParts_DoorStrike]"
        SQLStatement = SQLStatement & " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(SeriesBackendValue) & "%'"
        SQLStatement = SQLStatement & " AND [Unit Operation] = '" & CSSharedFunctions.EscapeForSQL(UnitSeriesBackendValue) & "'"
        SQLStatement = SQLStatement & " AND [Strike Type] = '" & CSSharedFunctions.EscapeForSQL(StrikeTypeBackendValue) & "'"
        SQLStatement = SQLStatement & " GROUP BY [Individual Part]"

        SeriesDataset = Nothing
        FillAttributeDataset(SQLStatement, SeriesDataset)

        For Each TypeAns As Answer In IndividualPart.Answers
            IndividualPartAnswer = TypeAns.BackendName
            If IndividualPartAnswer <> "N/A" Then
                CriteriaStatement = "[Individual Part] = '" & CSSharedFunctions.EscapeForSQL(IndividualPartAnswer) & "'"
                bHasCriteriaStatement = ComponentPart_CheckIfAnswerValid(CriteriaStatement, SeriesDataset)
                If bHasCriteriaStatement Then
                    bHasVisibleIndividualPart = True
                    TypeAns.Visible = True
                End If
            End If
        Next
        If bHasVisibleIndividualPart = True Then IndividualPart.Visible = True : IndividualPart.SetSystemModified(True)

        'QA Translate
        If CSSharedFunctions.QATranslate_IsTranslateAllowed(SourceWindow, 60) Then
            If Not IndividualPart.CurrentAnswer Is Nothing Then
                If IndividualPart.CurrentAnswerBackendName = "Universal Center Strike" Then
                    'US 220
                    If Not IndividualPart.Answers("Universal Center Strike Plate") Is Nothing Then
                        If IndividualPart.Answers("Universal Center Strike Plate").Visible Then
                            IndividualPart.CurrentAnswer = IndividualPart.Answers("Universal Center Strike Plate")
                        End If
                    End If
                ElseIf IndividualPart.CurrentAnswerBackendName = "Center Strike" Then
                    'US 220
                    If Not IndividualPart.Answers("Vistaluxe Outswing Center Strike") Is Nothing Then
                        If IndividualPart.Answers("Vistaluxe Outswing Center Strike").Visible Then
                            IndividualPart.CurrentAnswer = IndividualPart.Answers("Vistaluxe Outswing Center Strike")
                        End If
                    End If
                ElseIf IndividualPart.CurrentAnswerBackendName = "Shootbolt Strike" Then
                    'US 220
                    If Not IndividualPart.Answers("Shoot Bolt Strike") Is Nothing Then
                        If IndividualPart.Answers("Shoot Bolt Strike").Visible Then
                            IndividualPart.CurrentAnswer = IndividualPart.Answers("Shoot Bolt Strike")
                        End If
                    End If
                End If
            End If
        End If

        ' Validation runs after the translation step, so the remapped answer is the one checked
        ' and then read back on the next line.
        ValidateCurrentQuestion(IndividualPart, Nothing)

        Dim IndividualPartBackendValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Individual Part", True, "")
        Dim bIsUserOnDevServer As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)

        If Color Is Nothing = False Then Color.HideAllAnswers()
        ' Color adds the individual part to the filter, so only colors offered for that exact
        ' part, strike type, unit operation and series prefix stay visible.
        SQLStatement = "SELECT [Color] FROM [Milenix_CompParts_DoorStrike]"
        SQLStatement = SQLStatement & " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(SeriesBackendValue) & "%'"
        SQLStatement = SQLStatement & " AND [Unit Operation] = '" & CSSharedFunctions.EscapeForSQL(UnitSeriesBackendValue) & "'"
        SQLStatement = SQLStatement & " AND [Strike Type] = '" & CSSharedFunctions.EscapeForSQL(StrikeTypeBackendValue) & "'"
        SQLStatement = SQLStatement & " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(IndividualPartBackendValue) & "'"
        SQLStatement = SQLStatement & " GROUP BY [Color]"
        SeriesDataset = Nothing
        FillAttributeDataset(SQLStatement, SeriesDataset)

        For Each TypeAns As Answer In Color.Answers
            ColorAnswer = TypeAns.BackendName
            If ColorAnswer <> "N/A" Then
                CriteriaStatement = "[Color] = '" & CSSharedFunctions.EscapeForSQL(ColorAnswer) & "'"
                bHasCriteriaStatement = ComponentPart_CheckIfAnswerValid(CriteriaStatement, SeriesDataset)
                If bHasCriteriaStatement Then
                    bHasVisibleColor = True
                    TypeAns.Visible = True
                End If
            End If
        Next
        If bHasVisibleColor = True Then Color.Visible = True : Color.SetSystemModified(True)
        ValidateCurrentQuestion(Color, Nothing)

        ' The chosen color becomes the fifth filter term for the material and later queries.
        Dim ColorBackendValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Color", True, "")

        If Material Is Nothing = False Then Material.HideAllAnswers()
        ' Material is filtered on all five earlier selections, and each surviving answer is
        ' matched by exact equality as before.
        SQLStatement = "SELECT [Material] FROM [Milenix_CompParts_DoorStrike]"
        SQLStatement = SQLStatement & " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(SeriesBackendValue) & "%'"
        SQLStatement = SQLStatement & " AND [Unit Operation] = '" & CSSharedFunctions.EscapeForSQL(UnitSeriesBackendValue) & "'"
        SQLStatement = SQLStatement & " AND [Strike Type] = '" & CSSharedFunctions.EscapeForSQL(StrikeTypeBackendValue) & "'"
        SQLStatement = SQLStatement & " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(IndividualPartBackendValue) & "'"
        SQLStatement = SQLStatement & " AND [Color] = '" & CSSharedFunctions.EscapeForSQL(ColorBackendValue) & "'"
        SQLStatement = SQLStatement & " GROUP BY [Material]"
        SeriesDataset = Nothing
        FillAttributeDataset(SQLStatement, SeriesDataset)

        For Each TypeAns As Answer In Material.Answers
            MaterialAnswer = TypeAns.BackendName
            If MaterialAnswer <> "N/A" Then
                CriteriaStatement = "[Material] = '" & CSSharedFunctions.EscapeForSQL(MaterialAnswer) & "'"
                bHasCriteriaStatement = ComponentPart_CheckIfAnswerValid(CriteriaStatement, SeriesDataset)
                If bHasCriteriaStatement Then
                    bHasVisibleMaterial = True
                    TypeAns.Visible = True
                End If
            End If
        Next
        If bHasVisibleMaterial = True Then Material.Visible = True : Material.SetSystemModified(True)
        If bHasVisibleADA = True Then ADA.Visible = True : ADA.SetSystemModified(True)
        ValidateCurrentQuestion(Material, Nothing)

        ' Material is read after its validation, so the ADA query uses the value that call left
        ' current.
        Dim MaterialBackendValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Material", True, "")
        Dim ADABackendValue As String

        If Not ADA Is Nothing Then
            ADA.Answers.HideAllAnswers()
            ' The ADA query repeats the material filter plus the chosen material, making six terms
            ' in all. Its answers are then shown with the same per-answer table check.
            SQLStatement = "SELECT [ADA Universal Design Approved] FROM [Milenix_CompParts_DoorStrike]"
            SQLStatement = SQLStatement & " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(SeriesBackendValue) & "%'"
            SQLStatement = SQLStatement & " AND [Unit Operation] = '" & CSSharedFunctions.EscapeForSQL(UnitSeriesBackendValue) & "'"
            SQLStatement = SQLStatement & " AND [Strike Type] = '" & CSSharedFunctions.EscapeForSQL(StrikeTypeBackendValue) & "'"
            SQLStatement = SQLStatement & " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(IndividualPartBackendValue) & "'"
            SQLStatement = SQLStatement & " AND [Color] = '" & CSSharedFunctions.EscapeForSQL(ColorBackendValue) & "'"
            SQLStatement = SQLStatement & " AND [Material] = '" & CSSharedFunctions.EscapeForSQL(MaterialBackendValue) & "'"
            SQLStatement = SQLStatement & " GROUP BY [ADA Universal Design Approved]"
            SeriesDataset = Nothing
            FillAttributeDataset(SQLStatement, SeriesDataset)

            For Each TypeAns As Answer In ADA.Answers
                ADAAnswer = TypeAns.BackendName
                If ADAAnswer <> "N/A" Then
                    CriteriaStatement = "[ADA Universal Design Approved] = '" & CSSharedFunctions.EscapeForSQL(ADAAnswer) & "'"
                    bHasCriteriaStatement = ComponentPart_CheckIfAnswerValid(CriteriaStatement, SeriesDataset)
                    If bHasCriteriaStatement Then
                        bHasVisibleADA = True
                        TypeAns.Visible = True
                    End If
                End If
            Next

            If bHasVisibleADA = True Then ADA.Visible = True : ADA.SetSystemModified(True)
        End If

        ValidateCurrentQuestion(ADA, Nothing)

        'US 270 replaced hide with visible
        If Not Quantity Is Nothing Then Quantity.Visible = True

        ' Quantity has no column in the attribute table. It is shown unconditionally just above
        ' and validated here, whatever the other selections are.
        ValidateCurrentQuestion(Quantity, Nothing)

        ' The ADA value is read after the ADA question is validated. It is the seventh and last
        ' filter term for the part lookup.
        ADABackendValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "ADA Universal Design Approved", True, "")

        If PartNumber Is Nothing = False And BasePartNumber Is Nothing = False Then

            PartNumber.Answers.HideAllAnswers()
            BasePartNumber.Answers.HideAllAnswers()

            Dim bFoundPart As Boolean = False
            Dim bHasPart As Boolean = False
            Dim PartNumberAns As String = ""
            Dim ProfileNumberAns As String = ""

            SQLStatement = "SELECT [Part Number] FROM [Milenix_CompParts_DoorStrike]"
            ' Rows with an empty part number are excluded from the lookup, so a returned row
            ' carries a non-empty part number.
            SQLStatement = SQLStatement & " WHERE [Part Number] <> ''"
            SQLStatement = SQLStatement & " AND [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(SeriesBackendValue) & "%'"
            SQLStatement = SQLStatement & " AND [Unit Operation] = '" & CSSharedFunctions.EscapeForSQL(UnitSeriesBackendValue) & "'"
            SQLStatement = SQLStatement & " AND [Strike Type] = '" & CSSharedFunctions.EscapeForSQL(StrikeTypeBackendValue) & "'"
            SQLStatement = SQLStatement & " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(IndividualPartBackendValue) & "'"
            SQLStatement = SQLStatement & " AND [Color] = '" & CSSharedFunctions.EscapeForSQL(ColorBackendValue) & "'"
            SQLStatement = SQLStatement & " AND [Material] = '" & CSSharedFunctions.EscapeForSQL(MaterialBackendValue) & "'"
            SQLStatement = SQLStatement & " AND [ADA Universal Design Approved] = '" & CSSharedFunctions.EscapeForSQL(ADABackendValue) & "'"
            SeriesDataset = Nothing
            FillAttributeDataset(SQLStatement, SeriesDataset)

            If Not SeriesDataset Is Nothing Then
                If SeriesDataset.Rows.Count > 0 Then

                    bFoundPart = True
                    bHasPart = True

                    ' Rows.Item(0) takes the first matching row. The query has no ORDER BY, so
                    ' when several rows match, which one comes first is up to the data source.
                    PartNumberAns = SeriesDataset.Rows.Item(0)("Part Number").ToString

                    'Get component part profile
                    If PartNumberAns <> "" Then
                        'Get Profile(s)
                        SQLStatement = "SELECT [Profile] FROM [Milenix_CompParts]"
                        ' The profile comes from the general component parts table, keyed by the
                        ' part number and again taken from the first row. If no row comes back,
                        ' ProfileNumberAns stays empty.
                        SQLStatement = SQLStatement & " WHERE [Part Number] = '" & CSSharedFunctions.EscapeForSQL(PartNumberAns) & "'"
                        SeriesDataset = Nothing
                        FillAttributeDataset(SQLStatement, SeriesDataset)

                        If Not SeriesDataset Is Nothing Then
                            If SeriesDataset.Rows.Count > 0 Then
                                ProfileNumberAns = SeriesDataset.Rows.Item(0)("Profile").ToString
                            End If
                        End If
                    End If
                End If
            End If

            ' When a part is found, BasePartNumber receives the part number, and PartNumber is
            ' filled and locked so it cannot be edited.
            If bFoundPart = True Then
                PartNumber.Visible = True : PartNumber.SetSystemModified(True)
                If Not BasePartNumber Is Nothing Then BasePartNumber.CurrentStringValue = PartNumberAns : BasePartNumber.SetSystemModified(True)
                If Not PartNumber Is Nothing Then PartNumber.CurrentStringValue = PartNumberAns : PartNumber.Locked = True : PartNumber.CommonLocked = True
            End If

            ' PartNumber is shown whether or not a part was found, so it always shows either the
            ' looked-up number or the message set just below.
            PartNumber.Visible = True : PartNumber.SetSystemModified(True)

            'TFS # 2591 - If partnumber does not exist, set default
            If bFoundPart = False Then
                ' With no matching row, the part number becomes a fixed message text, and the
                ' description and lead-time lookup below then runs with that text. BasePartNumber
                ' is not set in this case and keeps its earlier value.
                PartNumberAns = "Part Not in Sharepoint - Contact Customer Service"
                bFoundPart = True
            End If

            ' PartNumber is set and locked again here so the message is written in the not-found
            ' case; in the found case this rewrites the same value.
            If Not PartNumber Is Nothing Then PartNumber.CurrentStringValue = PartNumberAns : PartNumber.Locked = True : PartNumber.CommonLocked = True

            Dim PartInfoArray As String()
            Dim PartInfoDescription As String
            Dim PartInfoDays As String

            'Get description and leadtime
            PartInfoArray = Split(CSSharedFunctions.PKOtherPartData(SourceWindow, PartNumberAns), "|")

            ' PKOtherPartData returns pipe-separated fields: field 0 is read as the description
            ' and field 3 as the lead time. The description needs at least two fields. For
            ' example, 'Strike|a|b|10' splits into four fields with UBound 3, so the description
            ' is set, but the lead-time check below (UBound > 3) fails. The lead time is read only
            ' when there are at least five fields.
            If UBound(PartInfoArray) > 0 Then
                'ComponentPartList won't let a part have a description of UNKNOWN
                'Description
                PartInfoDescription = Trim(PartInfoArray(0))
                ' A description of UNKNOWN or an empty one leaves PartDescription exactly as it
                ' was: not shown by this code, not set and not locked.
                If PartInfoDescription <> "UNKNOWN" And PartInfoDescription <> "" Then
                    PartDescription.Visible = True : PartDescription.SetSystemModified(True)
                    PartDescription.CurrentStringValue = PartInfoDescription : PartDescription.Locked = True : PartDescription.CommonLocked = True
                End If
            End If

            If UBound(PartInfoArray) > 3 Then
                'LeadTime
                PartInfoDays = Trim(PartInfoArray(3))
                ' The zero test compares text after Trim, so ' 0' is skipped while '0.0' still
                ' passes and is shown.
                If (PartInfoDays <> "UNKNOWN") And (PartInfoDays <> "0") Then
                    PartLeadtime.Visible = True : PartLeadtime.SetSystemModified(True)
                    PartLeadtime.CurrentFloatValue = PartInfoDays : PartLeadtime.Locked = True : PartLeadtime.CommonLocked = True
                End If
            End If

            ' The profile is shown and locked whenever a table row was found, even if the profile
            ' lookup returned nothing; in that case an empty string is written.
            If bHasPart = True Then
                If Not ProfileNumber Is Nothing Then
                    ProfileNumber.Visible = True : ProfileNumber.SetSystemModified(True)
                    ProfileNumber.CurrentStringValue = ProfileNumberAns : ProfileNumber.Locked = True : ProfileNumber.CommonLocked = True
                End If
            End If
        End If

        ' All five result questions are validated at the end, including any left untouched because
        ' the description or lead time was skipped.
        ValidateCurrentQuestion(PartNumber, Nothing)
        ValidateCurrentQuestion(BasePartNumber, Nothing)
        ValidateCurrentQuestion(ProfileNumber, Nothing)
        ValidateCurrentQuestion(PartDescription, Nothing)
        ValidateCurrentQuestion(PartLeadtime, Nothing)

    End Sub

#End Region

End Class
