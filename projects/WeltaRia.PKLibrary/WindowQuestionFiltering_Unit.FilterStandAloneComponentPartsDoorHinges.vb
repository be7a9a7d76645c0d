' Runs the stand-alone door hinge question set as one cascade over the Milenix_CompParts_DoorHinge
' table. After checking its question arguments and confirming the window is a stand-alone door
' hinge case, it builds product-line flags from the client's groupings and the user's security
' XML, and uses them to keep some Series answers hidden. Each later step hides a question's
' answers, queries the distinct values of one column under every selection made so far, and
' reveals the answers found there. It then validates the question and reads its selection back for
' the next step, so the steps must run in this order. The last step finds a part number, takes its
' profile from Milenix_CompParts and its description and lead time from PKOtherPartData, then
' fills and locks those questions.
Imports WeltaRia
Imports ZALDETIA.DataConnectivity
Imports System.Data.OleDb
Imports ZALDETIA.User
Imports System.Data.SqlClient
Imports System.Data.DataTable
Imports TormeVex

Partial Public Class WindowQuestionFiltering_Unit : Inherits WeltaRia.VSAPKLibrary


#Region "Component Parts"

#Region "Component Parts FROM Unit"

    ''' <summary>
    ''' Narrows the stand-alone door hinge questions in a fixed order. Each question shows only the
    ''' answers that still have a row in Milenix_CompParts_DoorHinge, given the current answers to
    ''' every earlier question. At the end it fills in and locks the part number, base part number,
    ''' description, lead time and profile of the first matching part. Moving a step changes which
    ''' selections the later queries see.
    ''' </summary>
    Private Sub FilterStandAloneComponentPartsDoorHinges(ByVal SourceWindow As WeltaRia.AWindow, ByRef Series As WeltaRia.Question, ByRef UnitOperation As WeltaRia.Question, ByRef HardwareType As WeltaRia.Question, ByRef HingeComponentPart As WeltaRia.Question, ByRef IndividualPart As WeltaRia.Question, ByRef PanelHinging As WeltaRia.Question, ByRef PanelThickness As WeltaRia.Question, ByRef HingeType As WeltaRia.Question, ByRef Color As WeltaRia.Question, ByRef Material As WeltaRia.Question, ByRef ADA As WeltaRia.Question, ByRef Quantity As WeltaRia.Question, ByRef PartNumber As WeltaRia.Question, ByRef BasePartNumber As WeltaRia.Question, ByRef ProfileNumber As WeltaRia.Question, ByRef PartDescription As WeltaRia.Question, ByRef PartLeadtime As WeltaRia.Question)

        ' Fifteen of the seventeen question arguments are required here. Any one of them being
        ' Nothing ends the method before anything is hidden or queried, so the form keeps the
        ' state it had. HingeComponentPart and IndividualPart are not part of this check.
        If Series Is Nothing Then Exit Sub
        If HardwareType Is Nothing Then Exit Sub
        If UnitOperation Is Nothing Then Exit Sub
        If PanelHinging Is Nothing Then Exit Sub
        If PanelThickness Is Nothing Then Exit Sub
        If HingeType Is Nothing Then Exit Sub
        If Color Is Nothing Then Exit Sub
        If Material Is Nothing Then Exit Sub
        If ADA Is Nothing Then Exit Sub
        If PartNumber Is Nothing Then Exit Sub
        If BasePartNumber Is Nothing Then Exit Sub
        If ProfileNumber Is Nothing Then Exit Sub
        If PartDescription Is Nothing Then Exit Sub
        If PartLeadtime Is Nothing Then Exit Sub
        If Quantity Is Nothing Then Exit Sub

        Dim CheckStandAloneComponentPartsDoorHinges As Boolean = CSSharedFunctions.CC_IsStandAloneComponentPartsDoorHinges(SourceWindow)
        Dim CheckIfOnDevServer As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)

        ' A window that is not a stand-alone door hinge configuration returns here, so none of its
        ' questions are hidden, filtered or locked by this method.
        If CheckStandAloneComponentPartsDoorHinges = False Then Exit Sub

        '*************************************************************************
        'Begin Use Case Code

        Dim AttributeDataview As DataTable = Nothing
        Dim TestQuery As String = ""
        Dim SubQuery As String = ""
        Dim WhereClause As String = ""
        Dim WhereClause1 As String = ""
        Dim CheckOK As Boolean = False
        Dim CheckOK2 As Boolean = False
        Dim CheckSeriesOK As Boolean = False
        Dim CheckHardwareTypeOK As Boolean = False
        Dim CheckHingeComponentPartOK As Boolean = False
        Dim CheckIndividualPartOK As Boolean = False
        Dim CheckPanelHingingOK As Boolean = False
        Dim CheckPanelThicknessOK As Boolean = False
        Dim CheckHingeTypeOK As Boolean = False
        Dim CheckColorOK As Boolean = False
        Dim CheckMaterialOK As Boolean = False
        Dim CheckADAOK As Boolean = False

        Dim CheckUnitOK As Boolean = False
        Dim CheckUnitOK2 As Boolean = False

        Dim TempValue As String = ""
        ' The Current...Value variables hold each answer's back-end name while its loop runs. The
        ' ...ActualValue variables hold the selection read back after a question is validated, and
        ' those feed the WHERE clauses of every later query.
        Dim CurrentSeriesValue As String = ""
        Dim CurrentHardwareTypeValue As String = ""
        Dim CurrentHingeComponentPartValue As String = ""
        Dim CurrentIndividualPartValue As String = ""
        Dim CurrentPanelHingingValue As String = ""
        Dim CurrentPanelThicknessValue As String = ""
        Dim CurrentHingeTypeValue As String = ""
        Dim CurrentColorValue As String = ""
        Dim CurrentMaterialValue As String = ""
        Dim CurrentADAValue As String = ""

        Dim CurrentSeries As String = ""
        Dim CurrentUnitOperationValue As String = ""


        Dim CurrentSeriesBackEndValue As String = ""
        Dim CurrentHardwareTypeBackEndValue As String = ""
        Dim CurrentHingeComponentPartBackEndValue As String = ""
        Dim CurrentIndividualPartBackEndValue As String = ""
        Dim CurrentPanelHingingBackEndValue As String = ""
        Dim CurrentPanelThicknessBackEndValue As String = ""
        Dim CurrentHingeTypeBackEndValue As String = ""
        Dim CurrentColorBackEndValue As String = ""
        Dim CurrentMaterialBackEndValue As String = ""
        Dim CurrentADABackEndValue As String = ""

        Dim CurrentSeriesActualValue As String = ""
        Dim CurrentUnitOperationActualValue As String = ""

        Dim CurrentSeriesBackEndActualValue As String = ""
        Dim CurrentHardwareTypeBackEndActualValue As String = ""
        Dim CurrentHingeComponentPartBackEndActualValue As String
        Dim CurrentIndividualPartBackEndActualValue As String
        Dim CurrentPanelHingingBackEndActualValue As String
        Dim CurrentPanelThicknessBackEndActualValue As String

        ' Forgent series are unlocked either by a client grouping with integration ID FORGENT or
        ' by a security XML that contains the access marker. Either source is enough. The loop
        ' keeps scanning after a match, so the flag only ever moves from False to True.
        Dim IsForgentProduct As Boolean = False
        If clientInfo IsNot Nothing Then
            If clientInfo.Groupings IsNot Nothing Then
                For Each CurrentClientGrouping As CommonLibrary.ClientGrouping In clientInfo.Groupings
                    If CurrentClientGrouping.IntegrationID = "FORGENT" Then
                        IsForgentProduct = True
                    End If
                Next
            End If
        End If
        If LibraryObject IsNot Nothing Then
            If LibraryObject.UserObject IsNot Nothing Then
                If LibraryObject.UserObject.SecurityXML IsNot Nothing Then
                    If LibraryObject.UserObject.SecurityXML.Contains("Milenix_CanAccessForgentByUser") Then
                        IsForgentProduct = True
                    End If
                End If
            End If
        End If
        ' Vista Luxe is allowed for either of two integration IDs. The whole IntegrationID string
        ' must equal one of them, so a code that only contains VISTA does not count.
        Dim IsVistaLuxeProduct As Boolean = False
        If clientInfo IsNot Nothing Then
            If clientInfo.Groupings IsNot Nothing Then
                For Each CurrentClientGrouping As CommonLibrary.ClientGrouping In clientInfo.Groupings
                    If CurrentClientGrouping.IntegrationID = "VLONLY" Or CurrentClientGrouping.IntegrationID = "VISTA" Then
                        IsVistaLuxeProduct = True
                    End If
                Next
            End If
        End If
        ' Vivante needs a grouping whose integration ID is exactly VIVANTE. Without one, every
        ' Series answer whose back-end name contains Vivante is kept hidden below.
        Dim IsVivanteProduct As Boolean = False
        If clientInfo IsNot Nothing Then
            If clientInfo.Groupings IsNot Nothing Then
                For Each CurrentClientGrouping As CommonLibrary.ClientGrouping In clientInfo.Groupings
                    If CurrentClientGrouping.IntegrationID = "VIVANTE" Then
                        IsVivanteProduct = True
                    End If
                Next
            End If
        End If
        ' Teutonic series are allowed for integration ID TTONLY or 4500. This flag is read only by
        ' the Series loop.
        Dim IsTeutonicProduct As Boolean = False
        If clientInfo IsNot Nothing Then
            If clientInfo.Groupings IsNot Nothing Then
                For Each CurrentClientGrouping As CommonLibrary.ClientGrouping In clientInfo.Groupings
                    If CurrentClientGrouping.IntegrationID = "TTONLY" Or CurrentClientGrouping.IntegrationID = "4500" Then
                        IsTeutonicProduct = True
                    End If
                Next
            End If
        End If

        'REMOVE INCOMPATIBLE

        'Series
        If Series IsNot Nothing Then
            ' Hiding every answer first means an answer is shown only if the loop below finds data
            ' for it. Answers withheld by the product flags therefore stay hidden even when the
            ' table has rows for them.
            Series.HideAllAnswers()
        End If
        ' This first query has no WHERE clause. It returns each distinct Associated Products value
        ' in the hinge table, and every Series answer is tested against that list.
        TestQuery = "SELECT [Associated Products] FROM [Milenix_CompParts_DoorHinge]"
        TestQuery += " GROUP BY [Associated Products]"
        AttributeDataview = Nothing
        FillAttributeDataset(TestQuery, AttributeDataview)
        For Each CurrentAnswer As Answer In Series.Answers
            CurrentSeriesBackEndValue = CurrentAnswer.BackendName

            ' Gating works on substrings of the back-end name. For example, a name containing
            ' Teutonic becomes N/A unless the client has the TTONLY or 4500 grouping, and N/A
            ' answers are skipped by the test below. Contains is case-sensitive, so only this
            ' exact spelling is caught.
            If CurrentSeriesBackEndValue.Contains("Forgent") And IsForgentProduct = False Then
                CurrentSeriesBackEndValue = "N/A"
            End If
            If CurrentSeriesBackEndValue.Contains("Teutonic") And IsTeutonicProduct = False Then
                CurrentSeriesBackEndValue = "N/A"
            End If
            If CurrentSeriesBackEndValue.Contains("VistaLuxe") And IsVistaLuxeProduct = False Then
                CurrentSeriesBackEndValue = "N/A"
            End If
            If CurrentSeriesBackEndValue.Contains("Vivante") And IsVivanteProduct = False Then
                CurrentSeriesBackEndValue = "N/A"
            End If

            If CurrentSeriesBackEndValue <> "N/A" Then
                ' The trailing % makes this a prefix match. The fragment is passed to
                ' ComponentPart_CheckIfAnswerValid with the table just filled, and a True result
                ' reveals the answer. A series back-end of Vivante 300 is accepted when some
                ' Associated Products value starts with Vivante 300.
                WhereClause = "[Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(CurrentSeriesBackEndValue) & "%'" 'Text
                CheckOK = ComponentPart_CheckIfAnswerValid(WhereClause, AttributeDataview)
                If CheckOK = True Then
                    CheckSeriesOK = True
                    CurrentAnswer.Visible = True
                End If
            End If
        Next
        ' The question becomes visible only when at least one answer passed. It is validated
        ' either way, before the next step reads its selection back.
        If CheckSeriesOK = True Then Series.Visible = True
        ValidateCurrentQuestion(Series, Nothing)

        'Unit Operation
        'Find Series from the Component Part from Unit
        CurrentSeriesActualValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True, "")
        Dim CheckComponentPartsFromUnit As Boolean = CSSharedFunctions.CC_IsComponentPartsFromUnit(SourceWindow)
        If CheckComponentPartsFromUnit = True Then
            CurrentSeriesActualValue = SourceWindow.SeriesName
            If Series IsNot Nothing Then
                Series.HideAllAnswers()
                Series.Answers.SetVisible(True, CurrentSeriesActualValue)
            End If
        End If

        If UnitOperation IsNot Nothing Then
            UnitOperation.HideAllAnswers()
        End If
        TestQuery = "SELECT [Associated Products] FROM [Milenix_CompParts_DoorHinge]"
        ' Unit Operation rows are limited to the chosen series. An empty series turns the pattern
        ' into % alone, which matches every row in the table.
        TestQuery += " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(CurrentSeriesActualValue) & "%'"
        TestQuery += " GROUP BY [Associated Products]"
        AttributeDataview = Nothing
        FillAttributeDataset(TestQuery, AttributeDataview)
        For Each CurrentAnswer As Answer In UnitOperation.Answers
            CurrentUnitOperationValue = CurrentAnswer.BackendName

            If CurrentUnitOperationValue <> "N/A" Then
                ' An operation is offered only when some row continues the series with a space and
                ' that operation. With series S and answer Sliding Door, the pattern is 'S Sliding
                ' Door%'. With an empty series, it starts with the space.
                WhereClause = "[Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(CurrentSeriesActualValue & " " & CurrentUnitOperationValue) & "%'" 'Text
                CheckOK = ComponentPart_CheckIfAnswerValid(WhereClause, AttributeDataview)
                If CheckOK = True Then
                    CheckUnitOK = True
                    CurrentAnswer.Visible = True
                End If
            End If
        Next
        ' As with Series, the question is shown only when an answer passed, and validation runs
        ' even when none did.
        If CheckUnitOK = True Then UnitOperation.Visible = True
        ValidateCurrentQuestion(UnitOperation, Nothing)

        'Hardware Type
        If HardwareType IsNot Nothing Then
            HardwareType.HideAllAnswers()
        End If
        ' Unit Operation is read here, before the from-unit block below changes which of its
        ' answers are visible. The hardware query and all later queries use this answer unless
        ' that block maps a different operation.
        CurrentUnitOperationActualValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit Operation", True, "")
        If CheckComponentPartsFromUnit = True Then
            Dim CheckSlidingDoor As Boolean = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
            Dim CheckFoldingDoor As Boolean = CSSharedFunctions.CC_IsFoldingDoor(SourceWindow)
            Dim CurrentUnitOperation As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
            Dim CurrentComponentPartUnitOperation As String = ""
            ' The unit's operation is mapped to a component-part operation. A back-end containing
            ' Inswing gives Exterior Swinging Door Inswing, and one containing Outswing gives the
            ' Outswing form. The sliding-door and folding-door checks then override either one,
            ' and sliding wins over folding. If nothing applies, the string stays empty and Unit
            ' Operation keeps the answers set by its loop.
            If CurrentUnitOperation.Contains("Inswing") Then
                CurrentComponentPartUnitOperation = "Exterior Swinging Door Inswing"
            ElseIf CurrentUnitOperation.Contains("Outswing") Then
                CurrentComponentPartUnitOperation = "Exterior Swinging Door Outswing"
            End If
            If CheckSlidingDoor = True Then
                CurrentComponentPartUnitOperation = "Sliding Door"
            ElseIf CheckFoldingDoor = True Then
                CurrentComponentPartUnitOperation = "Folding Door"
            End If
            ' Only the mapped operation is shown here, and it becomes the value used for the
            ' queries.
            If UnitOperation IsNot Nothing And CurrentComponentPartUnitOperation <> "" Then
                UnitOperation.HideAllAnswers()
                UnitOperation.Answers.SetVisible(True, CurrentComponentPartUnitOperation)
                ValidateCurrentQuestion(UnitOperation, Nothing)
                CurrentUnitOperationActualValue = CurrentComponentPartUnitOperation
            End If
        End If

        ' Series and operation are joined with one space to form the prefix that every later query
        ' tests with LIKE. Series S with Folding Door gives 'S Folding Door%'. An empty operation
        ' leaves 'S %', which matches any row of that series.
        CurrentSeriesBackEndActualValue = CurrentSeriesActualValue & " " & CurrentUnitOperationActualValue
        ' Hardware types come only from rows under that prefix. Each answer is then tested by
        ' exact equality on its back-end name, not by prefix.
        TestQuery = "SELECT [Hardware Type] FROM [Milenix_CompParts_DoorHinge]"
        TestQuery += " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(CurrentSeriesBackEndActualValue) & "%'"
        TestQuery += " GROUP BY [Hardware Type]"
        AttributeDataview = Nothing
        FillAttributeDataset(TestQuery, AttributeDataview)
        For Each CurrentAnswer As Answer In HardwareType.Answers
            CurrentHardwareTypeValue = CurrentAnswer.BackendName

            If CurrentHardwareTypeValue <> "N/A" Then
                WhereClause = "[Hardware Type] = '" & CSSharedFunctions.EscapeForSQL(CurrentHardwareTypeValue) & "'" 'Text
                CheckOK = ComponentPart_CheckIfAnswerValid(WhereClause, AttributeDataview)
                If CheckOK = True Then
                    CheckHardwareTypeOK = True
                    CurrentAnswer.Visible = True
                End If
            End If
        Next
        If CheckHardwareTypeOK = True Then HardwareType.Visible = True
        ValidateCurrentQuestion(HardwareType, Nothing)

        'Hinge Component Part
        CurrentHardwareTypeBackEndActualValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Hardware Type", True, "")

        If HingeComponentPart IsNot Nothing Then
            HingeComponentPart.HideAllAnswers()
        End If
        ' Hinge Component Part is filled only for the Door Hinge Component hardware type. For any
        ' other type no answer is revealed here. Every later query still adds an equality test on
        ' this column with whatever value is read back, so matching rows must hold that same
        ' value.
        If CurrentHardwareTypeBackEndActualValue = "Door Hinge Component" And HingeComponentPart IsNot Nothing Then
            TestQuery = "SELECT [Hinge Component Part] FROM [Milenix_CompParts_DoorHinge]"
            TestQuery += " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(CurrentSeriesBackEndActualValue) & "%'"
            TestQuery += " AND [Hardware Type] = '" & CSSharedFunctions.EscapeForSQL(CurrentHardwareTypeBackEndActualValue) & "'"
            TestQuery += " GROUP BY [Hinge Component Part]"
            AttributeDataview = Nothing
            FillAttributeDataset(TestQuery, AttributeDataview)
            For Each CurrentAnswer As Answer In HingeComponentPart.Answers
                CurrentHingeComponentPartValue = CurrentAnswer.BackendName

                If CurrentHingeComponentPartValue <> "N/A" Then
                    WhereClause = "[Hinge Component Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentHingeComponentPartValue) & "'" 'Text
                    CheckOK = ComponentPart_CheckIfAnswerValid(WhereClause, AttributeDataview)
                    If CheckOK = True Then
                        CheckHingeComponentPartOK = True
                        CurrentAnswer.Visible = True
                    End If
                End If
            Next
        End If
        ' For a non-hinge hardware type the flag stays False, so this call does not make the
        ' question visible. It is still validated before its value is read.
        If CheckHingeComponentPartOK = True Then HingeComponentPart.Visible = True
        ValidateCurrentQuestion(HingeComponentPart, Nothing)

        'Individual Part
        CurrentHingeComponentPartBackEndActualValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Hinge Component Part", True, "")

        If IndividualPart IsNot Nothing Then
            IndividualPart.HideAllAnswers()
        End If
        ' This uses the same gate as the previous step. Individual Part is filtered by the series
        ' prefix, the hardware type and the hinge component part just chosen.
        If CurrentHardwareTypeBackEndActualValue = "Door Hinge Component" And IndividualPart IsNot Nothing Then
            TestQuery = "SELECT [Individual Part] FROM [Milenix_CompParts_DoorHinge]"
            TestQuery += " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(CurrentSeriesBackEndActualValue) & "%'"
            TestQuery += " AND [Hardware Type] = '" & CSSharedFunctions.EscapeForSQL(CurrentHardwareTypeBackEndActualValue) & "'"
            TestQuery += " AND [Hinge Component Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentHingeComponentPartBackEndActualValue) & "'"
            TestQuery += " GROUP BY [Individual Part]"
            AttributeDataview = Nothing
            FillAttributeDataset(TestQuery, AttributeDataview)
            For Each CurrentAnswer As Answer In IndividualPart.Answers
                CurrentIndividualPartValue = CurrentAnswer.BackendName

                If CurrentIndividualPartValue <> "N/A" Then
                    WhereClause = "[Individual Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentIndividualPartValue) & "'" 'Text
                    CheckOK = ComponentPart_CheckIfAnswerValid(WhereClause, AttributeDataview)
                    If CheckOK = True Then
                        CheckIndividualPartOK = True
                        CurrentAnswer.Visible = True
                    End If
                End If
            Next
        End If
        If CheckIndividualPartOK = True Then IndividualPart.Visible = True
        ValidateCurrentQuestion(IndividualPart, Nothing)

        'Panel Hinging
        CurrentIndividualPartBackEndActualValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Individual Part", True, "")

        If PanelHinging IsNot Nothing Then
            PanelHinging.HideAllAnswers()
        End If
        ' Panel Hinging is queried whatever the hardware type, and all four earlier selections are
        ' used as filters.
        TestQuery = "SELECT [Panel Hinging] FROM [Milenix_CompParts_DoorHinge]"
        TestQuery += " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(CurrentSeriesBackEndActualValue) & "%'"
        TestQuery += " AND [Hardware Type] = '" & CSSharedFunctions.EscapeForSQL(CurrentHardwareTypeBackEndActualValue) & "'"
        TestQuery += " AND [Hinge Component Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentHingeComponentPartBackEndActualValue) & "'"
        TestQuery += " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentIndividualPartBackEndActualValue) & "'"
        TestQuery += " GROUP BY [Panel Hinging]"
        AttributeDataview = Nothing
        FillAttributeDataset(TestQuery, AttributeDataview)
        For Each CurrentAnswer As Answer In PanelHinging.Answers
            CurrentPanelHingingValue = CurrentAnswer.BackendName

            If CurrentPanelHingingValue <> "N/A" Then
                WhereClause = "[Panel Hinging] = '" & CSSharedFunctions.EscapeForSQL(CurrentPanelHingingValue) & "'" 'Text
                CheckOK = ComponentPart_CheckIfAnswerValid(WhereClause, AttributeDataview)
                If CheckOK = True Then
                    CheckPanelHingingOK = True
                    CurrentAnswer.Visible = True
                End If
            End If
        Next
        If CheckPanelHingingOK = True Then PanelHinging.Visible = True
        ValidateCurrentQuestion(PanelHinging, Nothing)

        'Panel Thickness
        CurrentPanelHingingBackEndActualValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Panel Hinging", True, "")

        If PanelThickness IsNot Nothing Then
            PanelThickness.HideAllAnswers()
        End If
        ' Each further step copies the previous WHERE clause and adds one more equality. Because
        ' answers are hidden first on every call, changing an earlier selection can hide answers
        ' here that were shown before.
        TestQuery = "SELECT [Panel Thickness] FROM [Milenix_CompParts_DoorHinge]"
        TestQuery += " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(CurrentSeriesBackEndActualValue) & "%'"
        TestQuery += " AND [Hardware Type] = '" & CSSharedFunctions.EscapeForSQL(CurrentHardwareTypeBackEndActualValue) & "'"
        TestQuery += " AND [Hinge Component Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentHingeComponentPartBackEndActualValue) & "'"
        TestQuery += " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentIndividualPartBackEndActualValue) & "'"
        TestQuery += " AND [Panel Hinging] = '" & CSSharedFunctions.EscapeForSQL(CurrentPanelHingingBackEndActualValue) & "'"
        TestQuery += " GROUP BY [Panel Thickness]"
        AttributeDataview = Nothing
        FillAttributeDataset(TestQuery, AttributeDataview)
        For Each CurrentAnswer As Answer In PanelThickness.Answers
            CurrentPanelThicknessValue = CurrentAnswer.BackendName

            If CurrentPanelThicknessValue <> "N/A" Then
                WhereClause = "[Panel Thickness] = '" & CSSharedFunctions.EscapeForSQL(CurrentPanelThicknessValue) & "'" 'Text
                CheckOK = ComponentPart_CheckIfAnswerValid(WhereClause, AttributeDataview)
                If CheckOK = True Then
                    CheckPanelThicknessOK = True
                    CurrentAnswer.Visible = True
                End If
            End If
        Next
        If CheckPanelThicknessOK = True Then PanelThickness.Visible = True
        ValidateCurrentQuestion(PanelThickness, Nothing)

        'Hinge Type
        CurrentPanelThicknessBackEndActualValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Panel Thickness", True, "")

        If HingeType IsNot Nothing Then
            HingeType.HideAllAnswers()
        End If
        TestQuery = "SELECT [Hinge Type] FROM [Milenix_CompParts_DoorHinge]"
        TestQuery += " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(CurrentSeriesBackEndActualValue) & "%'"
        TestQuery += " AND [Hardware Type] = '" & CSSharedFunctions.EscapeForSQL(CurrentHardwareTypeBackEndActualValue) & "'"
        TestQuery += " AND [Hinge Component Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentHingeComponentPartBackEndActualValue) & "'"
        TestQuery += " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentIndividualPartBackEndActualValue) & "'"
        TestQuery += " AND [Panel Hinging] = '" & CSSharedFunctions.EscapeForSQL(CurrentPanelHingingBackEndActualValue) & "'"
        TestQuery += " AND [Panel Thickness] = '" & CSSharedFunctions.EscapeForSQL(CurrentPanelThicknessBackEndActualValue) & "'"
        TestQuery += " GROUP BY [Hinge Type]"
        AttributeDataview = Nothing
        FillAttributeDataset(TestQuery, AttributeDataview)
        For Each CurrentAnswer As Answer In HingeType.Answers
            CurrentHingeTypeValue = CurrentAnswer.BackendName

            If CurrentHingeTypeValue <> "N/A" Then
                WhereClause = "[Hinge Type] = '" & CSSharedFunctions.EscapeForSQL(CurrentHingeTypeValue) & "'" 'Text
                CheckOK = ComponentPart_CheckIfAnswerValid(WhereClause, AttributeDataview)
                If CheckOK = True Then
                    CheckHingeTypeOK = True
                    CurrentAnswer.Visible = True
                End If
            End If
        Next
        If CheckHingeTypeOK = True Then HingeType.Visible = True
        ValidateCurrentQuestion(HingeType, Nothing)

        'Color
        Dim CurrentHingeTypeBackendActualValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Hinge Type", True, "")

        ' CheckOK2 records whether a Hinge Type has been chosen. With an empty hinge type no Color
        ' answer is tested, none is revealed, and Color is not made visible, even when the table
        ' holds colours for the other selections.
        CheckOK2 = False
        If CurrentHingeTypeBackendActualValue <> "" Then CheckOK2 = True
        If Color IsNot Nothing Then
            Color.Answers.HideAllAnswers()
            ' The Color query filters on the series prefix and all six column selections chosen so
            ' far.
            TestQuery = "SELECT [Color] FROM [Milenix_CompParts_DoorHinge]"
            TestQuery += " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(CurrentSeriesBackEndActualValue) & "%'"
            TestQuery += " AND [Hardware Type] = '" & CSSharedFunctions.EscapeForSQL(CurrentHardwareTypeBackEndActualValue) & "'"
            TestQuery += " AND [Hinge Component Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentHingeComponentPartBackEndActualValue) & "'"
            TestQuery += " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentIndividualPartBackEndActualValue) & "'"
            TestQuery += " AND [Panel Hinging] = '" & CSSharedFunctions.EscapeForSQL(CurrentPanelHingingBackEndActualValue) & "'"
            TestQuery += " AND [Panel Thickness] = '" & CSSharedFunctions.EscapeForSQL(CurrentPanelThicknessBackEndActualValue) & "'"
            TestQuery += " AND [Hinge Type] = '" & CSSharedFunctions.EscapeForSQL(CurrentHingeTypeBackendActualValue) & "'"
            TestQuery += " GROUP BY [Color]"
            AttributeDataview = Nothing
            FillAttributeDataset(TestQuery, AttributeDataview)
            For Each CurrentAnswer As Answer In Color.Answers
                CurrentColorValue = CurrentAnswer.BackendName


                If CurrentHingeTypeBackendActualValue <> "" Then
                    CheckOK2 = True
                    If CurrentColorValue <> "N/A" Then
                        WhereClause = "[Color] = '" & CSSharedFunctions.EscapeForSQL(CurrentColorValue) & "'"
                        CheckOK = ComponentPart_CheckIfAnswerValid(WhereClause, AttributeDataview)
                        If CheckOK = True Then
                            CheckColorOK = True
                            CurrentAnswer.Visible = True
                        End If
                    End If
                End If
            Next
            If CheckColorOK = True And CheckOK2 = True Then Color.Visible = True


            ValidateCurrentQuestion(Color, Nothing)
        End If

        'Material
        Dim CurrentColorBackendActualValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Color", True, "")

        If Material IsNot Nothing Then
            Material.Answers.HideAllAnswers()
            TestQuery = "SELECT [Material] FROM [Milenix_CompParts_DoorHinge]"
            TestQuery += " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(CurrentSeriesBackEndActualValue) & "%'"
            TestQuery += " AND [Hardware Type] = '" & CSSharedFunctions.EscapeForSQL(CurrentHardwareTypeBackEndActualValue) & "'"
            TestQuery += " AND [Hinge Component Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentHingeComponentPartBackEndActualValue) & "'"
            TestQuery += " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentIndividualPartBackEndActualValue) & "'"
            TestQuery += " AND [Panel Hinging] = '" & CSSharedFunctions.EscapeForSQL(CurrentPanelHingingBackEndActualValue) & "'"
            TestQuery += " AND [Panel Thickness] = '" & CSSharedFunctions.EscapeForSQL(CurrentPanelThicknessBackEndActualValue) & "'"
            TestQuery += " AND [Hinge Type] = '" & CSSharedFunctions.EscapeForSQL(CurrentHingeTypeBackendActualValue) & "'"
            TestQuery += " AND [Color] = '" & CSSharedFunctions.EscapeForSQL(CurrentColorBackendActualValue) & "'"
            TestQuery += " GROUP BY [Material]"
            AttributeDataview = Nothing
            FillAttributeDataset(TestQuery, AttributeDataview)
            For Each CurrentAnswer As Answer In Material.Answers
                CurrentMaterialValue = CurrentAnswer.BackendName

                If CurrentMaterialValue <> "N/A" Then
                    WhereClause = "[Material] = '" & CSSharedFunctions.EscapeForSQL(CurrentMaterialValue) & "'" 'Text
                    CheckOK = ComponentPart_CheckIfAnswerValid(WhereClause, AttributeDataview)
                    If CheckOK = True Then
                        CheckMaterialOK = True
                        CurrentAnswer.Visible = True
                    End If
                End If
            Next
            If CheckMaterialOK = True Then Material.Visible = True
            ValidateCurrentQuestion(Material, Nothing)
        End If

        'ADA
        Dim CurrentMaterialBackendActualValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Material", True, "")

        If ADA IsNot Nothing Then
            ADA.Answers.HideAllAnswers()
            TestQuery = "SELECT [ADA Universal Design Approved] FROM [Milenix_CompParts_DoorHinge]"
            TestQuery += " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(CurrentSeriesBackEndActualValue) & "%'"
            TestQuery += " AND [Hardware Type] = '" & CSSharedFunctions.EscapeForSQL(CurrentHardwareTypeBackEndActualValue) & "'"
            TestQuery += " AND [Hinge Component Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentHingeComponentPartBackEndActualValue) & "'"
            TestQuery += " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentIndividualPartBackEndActualValue) & "'"
            TestQuery += " AND [Panel Hinging] = '" & CSSharedFunctions.EscapeForSQL(CurrentPanelHingingBackEndActualValue) & "'"
            TestQuery += " AND [Panel Thickness] = '" & CSSharedFunctions.EscapeForSQL(CurrentPanelThicknessBackEndActualValue) & "'"
            TestQuery += " AND [Hinge Type] = '" & CSSharedFunctions.EscapeForSQL(CurrentHingeTypeBackendActualValue) & "'"
            TestQuery += " AND [Color] = '" & CSSharedFunctions.EscapeForSQL(CurrentColorBackendActualValue) & "'"
            TestQuery += " AND [Material] = '" & CSSharedFunctions.EscapeForSQL(CurrentMaterialBackendActualValue) & "'"
            TestQuery += " GROUP BY [ADA Universal Design Approved]"
            AttributeDataview = Nothing
            FillAttributeDataset(TestQuery, AttributeDataview)
            For Each CurrentAnswer As Answer In ADA.Answers
                CurrentADAValue = CurrentAnswer.BackendName

                If CurrentADAValue <> "N/A" Then
                    WhereClause = "[ADA Universal Design Approved] = '" & CSSharedFunctions.EscapeForSQL(CurrentADAValue) & "'" 'Text
                    CheckOK = ComponentPart_CheckIfAnswerValid(WhereClause, AttributeDataview)
                    If CheckOK = True Then
                        CheckADAOK = True
                        CurrentAnswer.Visible = True
                    End If
                End If
            Next
            If CheckADAOK = True Then ADA.Visible = True
            ValidateCurrentQuestion(ADA, Nothing)
        End If

        ' Quantity has no column in the table. It is shown on every call that reaches this point,
        ' since the entry checks guarantee it exists.
        If Quantity IsNot Nothing Then
            Quantity.Visible = True
        End If
        ValidateCurrentQuestion(Quantity, Nothing)

        'Part Number,  Part Description, Part Leadtime, and Profile Number
        Dim CurrentADABackendActualValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "ADA Universal Design Approved", True, "")

        ' Both questions are required at entry, so this block runs on every call that gets this
        ' far.
        If PartNumber IsNot Nothing And BasePartNumber IsNot Nothing Then
            PartNumber.Answers.HideAllAnswers()
            BasePartNumber.Answers.HideAllAnswers()
            Dim CheckPart As Boolean = False
            Dim CheckProfile As Boolean = False
            Dim CurrentPartNumber As String = ""
            Dim CurrentProfileNumber As String = ""
            ' All ten column conditions must match here. Rows with an empty Part Number are
            ' excluded, so a row that is returned carries a part number to look up.
            TestQuery = "SELECT [Part Number] FROM [Milenix_CompParts_DoorHinge]"
            TestQuery += " WHERE [Part Number] <> ''"
            TestQuery += " AND [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(CurrentSeriesBackEndActualValue) & "%'"
            TestQuery += " AND [Hardware Type] = '" & CSSharedFunctions.EscapeForSQL(CurrentHardwareTypeBackEndActualValue) & "'"
            TestQuery += " AND [Hinge Component Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentHingeComponentPartBackEndActualValue) & "'"
            TestQuery += " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(CurrentIndividualPartBackEndActualValue) & "'"
            TestQuery += " AND [Panel Hinging] = '" & CSSharedFunctions.EscapeForSQL(CurrentPanelHingingBackEndActualValue) & "'"
            TestQuery += " AND [Panel Thickness] = '" & CSSharedFunctions.EscapeForSQL(CurrentPanelThicknessBackEndActualValue) & "'"
            TestQuery += " AND [Hinge Type] = '" & CSSharedFunctions.EscapeForSQL(CurrentHingeTypeBackendActualValue) & "'"
            TestQuery += " AND [Color] = '" & CSSharedFunctions.EscapeForSQL(CurrentColorBackendActualValue) & "'"
            TestQuery += " AND [Material] = '" & CSSharedFunctions.EscapeForSQL(CurrentMaterialBackendActualValue) & "'"
            TestQuery += " AND [ADA Universal Design Approved] = '" & CSSharedFunctions.EscapeForSQL(CurrentADABackendActualValue) & "'"

            AttributeDataview = Nothing
            FillAttributeDataset(TestQuery, AttributeDataview)
            ' When several rows match, the first one returned is used. The query has no ORDER BY,
            ' so which row comes first is left to the database. CheckProfile is set whenever a row
            ' exists.
            If AttributeDataview IsNot Nothing AndAlso AttributeDataview.Rows.Count > 0 Then
                CheckPart = True
                CheckProfile = True
                CurrentPartNumber = AttributeDataview.Rows(0).Item("Part Number").ToString
                If CurrentPartNumber <> "" Then
                    ' The profile comes from the general Milenix_CompParts table, matched on the
                    ' exact part number. If no row is found, the profile stays empty, but
                    ' ProfileNumber is still shown and locked with that empty value.
                    TestQuery = "SELECT [Profile] FROM [Milenix_CompParts]"
                    TestQuery += " WHERE [Part Number] = '" & CSSharedFunctions.EscapeForSQL(CurrentPartNumber) & "'"
                    AttributeDataview = Nothing
                    FillAttributeDataset(TestQuery, AttributeDataview)
                    If AttributeDataview IsNot Nothing AndAlso AttributeDataview.Rows.Count > 0 Then CurrentProfileNumber = AttributeDataview.Rows(0).Item("Profile").ToString
                End If
            End If

            'Sharepoint
            If CheckPart = True Then
                ' BasePartNumber receives the same value as PartNumber, but unlike PartNumber and
                ' the fields filled below, it is not locked.
                PartNumber.Visible = True

                If BasePartNumber IsNot Nothing Then
                    BasePartNumber.CurrentStringValue = CurrentPartNumber
                End If

                If PartNumber IsNot Nothing Then
                    PartNumber.CurrentStringValue = CurrentPartNumber
                    PartNumber.Locked = True
                    PartNumber.CommonLocked = CommonLock.Filtered
                    'Part Description
                    Dim PartData() As String = Split(CSSharedFunctions.PKOtherPartData(SourceWindow, CurrentPartNumber), "|")
                    If UBound(PartData) > 0 Then
                        Dim TempString As String = Trim(PartData(0))
                        ' UNKNOWN or an empty description leaves Part Description as it was,
                        ' neither shown nor locked by this call.
                        If TempString <> "UNKNOWN" And TempString <> "" Then
                            PartDescription.Visible = True
                            PartDescription.CurrentStringValue = TempString
                            PartDescription.Locked = True
                            PartDescription.CommonLocked = CommonLock.Filtered
                        End If
                    End If
                    'Part Leadtime
                    If UBound(PartData) > 3 Then
                        Dim TempString As String = Trim(PartData(3))
                        ' UNKNOWN and 0 are skipped, but text such as 0.0 passes this test and is
                        ' converted. CType to Single throws on text that is not a number.
                        If TempString <> "UNKNOWN" And TempString <> "0" Then
                            PartLeadtime.Visible = True
                            PartLeadtime.CurrentFloatValue = CType(TempString, Single)
                            PartLeadtime.Locked = True
                            PartLeadtime.CommonLocked = CommonLock.Filtered
                        End If
                    End If
                End If

            End If

            ' When no row matched, PartNumber is still shown, gets a fixed
            ' contact-customer-service message and is locked in the same way as a real match.
            ' BasePartNumber does not receive that message.
            PartNumber.Visible = True
            If CheckPart = False Then
                CurrentPartNumber = "Part Not in Sharepoint - Contact Customer Service"
                CheckPart = True
            End If

            If PartNumber IsNot Nothing Then
                PartNumber.CurrentStringValue = CurrentPartNumber
                PartNumber.Locked = True
                PartNumber.CommonLocked = CommonLock.Filtered
            End If
            ' All four part fields are validated on every run, including those left hidden because
            ' their data was missing or unknown.
            ValidateCurrentQuestion(PartNumber, Nothing)
            ValidateCurrentQuestion(BasePartNumber, Nothing)
            ValidateCurrentQuestion(PartDescription, Nothing)
            ValidateCurrentQuestion(PartLeadtime, Nothing)
            ' ProfileNumber is changed only when a part row was found. With no match it keeps its
            ' earlier state rather than taking the fallback message.
            If CheckProfile = True Then
                ProfileNumber.Visible = True
                If ProfileNumber IsNot Nothing Then
                    ProfileNumber.CurrentStringValue = CurrentProfileNumber
                    ProfileNumber.Locked = True
                    ProfileNumber.CommonLocked = CommonLock.Filtered
                End If
                ValidateCurrentQuestion(ProfileNumber, Nothing)
            End If
        End If
    End Sub

#End Region

#End Region


End Class
