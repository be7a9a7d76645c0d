' Drives a cascade of dependent drop-down questions for window operating hardware component parts.
' Each question's visible answers are narrowed to values found in the
' [Milenix_CompParts_WindowOperatingHardware] table for the answers already chosen above it. Work
' runs only when the window passes the standalone check, and the series and product answers then
' form a LIKE prefix that every later query starts from. Each step hides all answers, fills
' BOMRecordset through FillAttributeDataset, shows the matching answers, calls
' ValidateCurrentQuestion and reads the settled answer back with GetQuestionCurrentBackEndValue
' for the next step, so the steps depend on their order. The chain ends by looking up the part
' number, profile, description and lead time and writing them into locked questions.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports WeltaRia.PKLibrary.CSComponentPartSharedFunctions
Imports WeltaRia.PKLibrary.CSConstants
Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Receives each question of the window as its own parameter and changes only the visibility,
    ''' answers and values of those questions. The filtering runs top to bottom in one pass, so each
    ''' question is filtered with the answers that the questions above it hold after being filtered
    ''' in this same call.
    ''' </summary>
    Private Sub FilterStandAloneComponentPartsWindowOperatingHardware(
            ByVal SourceWindow As AWindow,
            ByRef Series As Question,
            ByRef SubCategory As Question,
            ByRef Model As Question,
            ByRef SubAssembly As Question,
            ByRef HardwareType As Question,
            ByRef HardwareComponentPart As Question,
            ByRef WindowWidth As Question,
            ByRef SashHinging As Question,
            ByRef Color As Question,
            ByRef IndividualPart As Question,
            ByRef Material As Question,
            ByRef ADA As Question,
            ByRef Quantity As Question,
            ByRef PartNumber As Question,
            ByRef BasePartNumber As Question,
            ByRef ProfileNumber As Question,
            ByRef PartDescription As Question,
            ByRef PartLeadtime As Question)
        'Variables for filtering
        'Add condition to check for successful loading of Hardware Type
        If Series Is Nothing Then Exit Sub
        ' Any missing question ends the sub here, before any answer has been hidden, so a window
        ' lacking one question is left exactly as it was.
        If SubCategory Is Nothing Then Exit Sub
        If Model Is Nothing Then Exit Sub
        If HardwareType Is Nothing Then Exit Sub
        If SubAssembly Is Nothing Then Exit Sub
        If HardwareComponentPart Is Nothing Then Exit Sub
        If IndividualPart Is Nothing Then Exit Sub
        If SashHinging Is Nothing Then Exit Sub
        If Color Is Nothing Then Exit Sub
        If Material Is Nothing Then Exit Sub
        If ADA Is Nothing Then Exit Sub
        If Quantity Is Nothing Then Exit Sub
        If PartNumber Is Nothing Then Exit Sub
        If BasePartNumber Is Nothing Then Exit Sub
        If ProfileNumber Is Nothing Then Exit Sub
        If PartDescription Is Nothing Then Exit Sub
        If PartLeadtime Is Nothing Then Exit Sub
        If WindowWidth Is Nothing Then Exit Sub

        Dim bParent As Boolean                                          'True if the window is associated to estimate from a Parent. DO NOT EXECUTE CODE.
        Dim bIsChild As Boolean                                         'True if the window is from a Customer Service Estimate. DO NOT EXECUTE CODE.
        'True if the window is a Standalone Parent Window. DO NOT EXECUTE CODE.
        Dim bDontExecuteCodeStandalone As Boolean = (CC_IsStandAloneComponentPartsWindowOperatingHardware(CType(SourceWindow, Window)))
        Dim bDevServer As Boolean = (CC_IsUserOnDevServer(CType(SourceWindow, Window)))
        ' When True, the Series filter is skipped. Together with bFromUnit, it also makes the
        ' series and product values come from the window and its window set rather than from the
        ' user's answers.
        Dim bDontExecuteCodeComponent As Boolean = (CC_IsComponentPartsService(CType(SourceWindow, Window)))
        'Only execute code for PartNumber Lookup window.
        'Add code validation logic
        If Not bDontExecuteCodeStandalone Then Exit Sub

        ' Only windows that pass the standalone check reach this point. BOMRecordset receives the
        ' rows of each step's query and is set to Nothing before every FillAttributeDataset call,
        ' so each step starts from an empty table reference.
        Dim BOMRecordset As DataTable = Nothing
        Dim SQL As String = ""
        Dim Clause As String = ""
        Dim SecondClause As String = ""

        ' Holds Color answer names to strip through ValidateInternalAnswers. It stays empty unless
        ' Color matched at least one answer and the Individual Part answer is Tri Euro Butt Hinge.
        Dim ValuesToRemove As New List(Of String)

        ' Each flag turns True once at least one answer of its question matches the fetched rows,
        ' and only then is that question made visible. The ordinal names do not follow the
        ' question order: Seventh belongs to ADA and Eighth to Sash Hinging, while
        ' SecondValidation serves Model and then, after being reset, Hardware Type.
        Dim FirstValidation As Boolean = False
        Dim SecondValidation As Boolean = False
        Dim ThirdValidation As Boolean = False
        Dim FourthValidation As Boolean = False
        Dim FifthValidation As Boolean = False
        Dim SixthValidation As Boolean = False
        Dim SeventhValidation As Boolean = False
        Dim EighthValidation As Boolean = False
        Dim NinthValidation As Boolean = False
        Dim TenthValidation As Boolean = False
        Dim bFromUnit As Boolean = False

        ' Each of these answer strings plays two roles. Inside a filter loop it holds the backend
        ' name of the candidate answer being tested. After the loop it is overwritten with the
        ' window's current value for that question, which the later queries use as a condition.
        Dim SeriesAnswer As String = ""
        Dim BackendvalSubcategory As String = ""
        Dim SubCategoryAnswer As String = ""
        Dim HardwareTypeAnswer As String = ""
        Dim SubAssemblyAnswer As String = ""
        Dim HardwareComponentPartAnswer As String = ""
        Dim WindowWidthAnswer As String = ""
        Dim SashHingingAnswer As String = ""
        Dim ColorAnswer As String = ""
        Dim IndividualPartAnswer As String = ""
        Dim MaterialAnswer As String = ""
        Dim ADAAnswer As String = ""
        Dim QuantityAnswer As String = ""
        Dim PartNumberAnswer As String = ""
        Dim SubOperationAnswer As String = ""
        Dim BasePartNumberAnswer As String = ""
        Dim ProfileNumberAnswer As String = ""
        Dim ModelAnswer As String = ""

        ' Brand gating: a Series answer whose backend name contains Forgent, Teutonic, VistaLuxe
        ' or Vivante is offered only when the matching flag is set. Each flag starts False, so a
        ' client with no groupings and no matching security entry sees none of these series.
        Dim bAllowForgent As Boolean = False

        'Check if we should allow Forgent SubCategory
        If Not clientInfo Is Nothing AndAlso Not clientInfo.Groupings Is Nothing Then
            ' One grouping with the FORGENT integration ID is enough. Nothing sets a flag back to
            ' False, so the loop's order over the groupings does not matter.
            For Each cg As ClientGrouping In clientInfo.Groupings
                If cg.IntegrationID = "FORGENT" Then
                    bAllowForgent = True
                End If
            Next
        End If
        ' Forgent can also be granted per user. This is a plain substring test on the user's
        ' security XML, so the text only has to appear somewhere in it.
        If Not LibraryObject Is Nothing AndAlso Not LibraryObject.UserObject Is Nothing AndAlso _
               Not LibraryObject.UserObject.SecurityXML Is Nothing Then
            If LibraryObject.UserObject.SecurityXML.Contains("Milenix_CanAccessForgentByUser") Then
                bAllowForgent = True
            End If
        End If

        Dim bAllowVistaLuxe As Boolean = False
        'Check if we should allow VistaLuxe SubCategory
        If Not clientInfo Is Nothing AndAlso Not clientInfo.Groupings Is Nothing Then
            For Each cg As ClientGrouping In clientInfo.Groupings
                ' Either of the two integration IDs grants VistaLuxe, and one match among the
                ' groupings is enough.
                If cg.IntegrationID = "VLONLY" Or cg.IntegrationID = "VISTA" Then
                    bAllowVistaLuxe = True
                End If
            Next
        End If

        Dim bAllowVivante As Boolean = False
        'Check if we should allow Vivante SubCategory
        If Not clientInfo Is Nothing AndAlso Not clientInfo.Groupings Is Nothing Then
            For Each cg As ClientGrouping In clientInfo.Groupings
                ' Vivante has a single granting integration ID, and it is checked the same way as
                ' the others.
                If cg.IntegrationID = "VIVANTE" Then
                    bAllowVivante = True
                End If
            Next
        End If

        Dim bAllowTeutonic As Boolean = False
        'Check if we should allow Teutonic SubCategory
        If Not clientInfo Is Nothing AndAlso Not clientInfo.Groupings Is Nothing Then
            For Each cg As ClientGrouping In clientInfo.Groupings
                ' Either listed ID grants Teutonic. As with the other brand flags, a later
                ' grouping cannot clear a flag once it has been set.
                If cg.IntegrationID = "TTONLY" Or cg.IntegrationID = "4500" Then
                    bAllowTeutonic = True
                End If
            Next
        End If

        Dim SeriesValidation As Boolean = False
        ' The Series question is filtered only outside the Component Parts Service. In that
        ' service, and for unit windows, Series is instead pinned to the window's series name
        ' further down.
        If bDontExecuteCodeComponent = False Then
            'Series filter
            If Not (Series Is Nothing) Then
                ' Starts with no answer visible, so only answers confirmed by the table below are
                ' offered.
                Series.HideAllAnswers()

                ' Returns one row per distinct [Associated Products] value across the whole table.
                ' There is no condition yet because Series is the first question in the chain.
                SQL = "SELECT [Associated Products] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & " GROUP BY [Associated Products]"
                BOMRecordset = Nothing
                FillAttributeDataset(SQL, BOMRecordset)

                For Each objAnswer As Answer In Series.Answers
                    SeriesAnswer = objAnswer.BackendName
                    ' A gated brand is turned into the N/A marker, which the test below skips, so
                    ' that answer stays hidden. Because Contains is used, any backend name that
                    ' includes the brand text is gated, not only an exact match.
                    If SeriesAnswer.Contains("Forgent") And bAllowForgent = False Then
                        SeriesAnswer = "N/A"
                    End If
                    If SeriesAnswer.Contains("Teutonic") And bAllowTeutonic = False Then
                        SeriesAnswer = "N/A"
                    End If
                    If SeriesAnswer.Contains("VistaLuxe") And bAllowVistaLuxe = False Then
                        SeriesAnswer = "N/A"
                    End If
                    If SeriesAnswer.Contains("Vivante") And bAllowVivante = False Then
                        SeriesAnswer = "N/A"
                    End If

                    If SeriesAnswer <> "N/A" Then
                        ' Prefix match: the answer is kept when some associated product starts
                        ' with it. For example, a Series backend name of Ultra Series matches a
                        ' row whose associated product is Ultra Series Casement.
                        Clause = "[Associated Products] LIKE '" & EscapeForSQL(SeriesAnswer) & "%'"

                        'Check if answer is valid
                        If ComponentPart_CheckIfAnswerValid(Clause, BOMRecordset) = True Then
                            SeriesValidation = True
                            objAnswer.Visible = True
                        End If
                    End If
                Next
            End If

            ' Series becomes visible only when at least one answer matched. Otherwise it stays as
            ' HideAllAnswers left it.
            If SeriesValidation = True Then
                Series.Visible = True
            End If
        End If
        ' Runs for every window, including component-service windows where the filter above was
        ' skipped. It runs before Series is narrowed to the window's series below.
        ValidateCurrentQuestion(Series)

        'Part Number Lookup window does not need to validate the Unit.Subcategory value
        'SubCategory filter
        SubCategoryAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts",
                                                           "Component Series",
                                                           True)
        ' True when the component parts come from a unit. In that case, as in the component
        ' service, the series and product are forced from the window rather than taken from the
        ' questions.
        bFromUnit = CC_IsComponentPartsFromUnit(CType(SourceWindow, Window))
        If Not SubCategory Is Nothing Then
            SubCategory.HideAllAnswers()
        End If
        If bDontExecuteCodeComponent Or bFromUnit Then
            'They are same because in Component Parts and Unit Component Parts, the FilterStandAloneComponentPartsWindowOperatingHardware
            'sub of the 2nd and 3rd question will not be included since the Component Series and Associated Products
            'are one and the same (under the logic that we only want to show the lowest level of detailed product
            'minus options on the parent). 
            'This SubCategory.HideAllAnswers() should occur outside of the Component Service Service 
            'and the (bDontExecuteCodeComponent And ...) block because the Unit Service is also using this code and
            'blade. In Unit Service, the entire block is not execute (becasue it is a child estimate). BUT in turn
            'the SubCategory.HideAllAnswers() which is resetting the SubCategory value so that it does not create
            'a conflict with subsequent drop down values that are visible and now showing.
            SubCategoryAnswer = SourceWindow.SeriesName
        End If
        ' Leaves exactly one Series answer visible, the one named by the window's SeriesName, so
        ' the visible Series choice matches the series the queries use.
        If bDontExecuteCodeComponent Or bFromUnit Then
            If Not (Series Is Nothing) Then
                Series.HideAllAnswers()
                Series.Answers.SetVisible(True, SubCategoryAnswer)
            End If
        End If

        ' BackendvalSubcategory keeps the series value for the rest of the sub. SubCategoryAnswer
        ' is needed for other things: it is reused as the loop variable below and later rebuilt as
        ' the series-plus-product prefix.
        BackendvalSubcategory = SubCategoryAnswer

        ' Fetches the distinct associated products that start with the series, so each product
        ' answer can be tested below as a longer prefix of the same rows.
        SQL = "SELECT [Associated Products] FROM [Milenix_CompParts_WindowOperatingHardware]"
        SQL = SQL & "WHERE [Associated Products] LIKE '" & EscapeForSQL(BackendvalSubcategory) & "%'"
        SQL = SQL & " GROUP BY [Associated Products]"
        BOMRecordset = Nothing
        FillAttributeDataset(SQL, BOMRecordset)

        For Each objAnswer As Answer In SubCategory.Answers
            SubCategoryAnswer = objAnswer.BackendName

            ' Picture and Transom products are never offered in this question, whatever the table
            ' holds.
            If SubCategoryAnswer.Contains("Picture") Or SubCategoryAnswer.Contains("Transom") Then
                SubCategoryAnswer = "N/A"
            End If
            If SubCategoryAnswer <> "N/A" Then
                ' Series and product are joined with one space. For example, Ultra Series and
                ' Casement give LIKE 'Ultra Series Casement%', with the text passed through
                ' EscapeForSQL first.
                Clause = "[Associated Products] LIKE '" & EscapeForSQL(BackendvalSubcategory & " " & SubCategoryAnswer) & "%'"

                'Check if answer is valid
                If ComponentPart_CheckIfAnswerValid(Clause, BOMRecordset) = True Then
                    'Screw Casement Push Out just needs to not show in ParadigmPlus
                    If objAnswer.DisplayName.Contains("Push Out") Or objAnswer.DisplayName.Contains("Sterling") Or objAnswer.DisplayName.Contains("Majesta") Then
                    Else
                        ' Answers whose display names contain Push Out, Sterling or Majesta stay
                        ' hidden even when the table lists them. The block after the loop tests
                        ' backend names, not display names, and moves an existing selection of
                        ' such a product onto its plain counterpart.
                        FirstValidation = True
                        objAnswer.Visible = True
                    End If
                End If
            End If
        Next
        If FirstValidation = True Then
            SubCategory.Visible = True
            'PreProcessing
            If QATranslate_IsTranslateAllowed(SourceWindow, 38) = True Then
                ' When translation 38 is allowed, a SubCategory selection stored under one of
                ' these backend names is moved to the plain product answer. This happens only when
                ' that answer exists and is visible after filtering; otherwise the old selection
                ' is left as it is.
                If SubCategory.CurrentAnswer Is Nothing = False Then
                    ' For example, Casement Push Out becomes Casement, and both Double Hung
                    ' Sterling and Double Hung Majesta become Double Hung. The bay and bow
                    ' variants map to the answer of the same name without the Push Out or Sterling
                    ' suffix.
                    If SubCategory.CurrentAnswerBackendName = "Casement Push Out" Then
                        If (SubCategory.Answers("Casement") Is Nothing) = False Then
                            If SubCategory.Answers("Casement").Visible = True Then
                                SubCategory.CurrentAnswer = SubCategory.Answers("Casement")
                            End If
                        End If
                    ElseIf SubCategory.CurrentAnswerBackendName = "Awnings Push Out" Then
                        If (SubCategory.Answers("Awnings") Is Nothing) = False Then
                            If SubCategory.Answers("Awnings").Visible = True Then
                                SubCategory.CurrentAnswer = SubCategory.Answers("Awnings")
                            End If
                        End If
                    ElseIf SubCategory.CurrentAnswerBackendName = "French Casement Push Out" Then
                        If (SubCategory.Answers("French Casement") Is Nothing) = False Then
                            If SubCategory.Answers("French Casement").Visible = True Then
                                SubCategory.CurrentAnswer = SubCategory.Answers("French Casement")
                            End If
                        End If
                    ElseIf SubCategory.CurrentAnswerBackendName = "Casement Bay Push Out" Then
                        If (SubCategory.Answers("Casement Bay") Is Nothing) = False Then
                            If SubCategory.Answers("Casement Bay").Visible = True Then
                                SubCategory.CurrentAnswer = SubCategory.Answers("Casement Bay")
                            End If
                        End If
                    ElseIf SubCategory.CurrentAnswerBackendName = "Casement Bow Push Out" Then
                        If (SubCategory.Answers("Casement Bow") Is Nothing) = False Then
                            If SubCategory.Answers("Casement Bow").Visible = True Then
                                SubCategory.CurrentAnswer = SubCategory.Answers("Casement Bow")
                            End If
                        End If
                    ElseIf SubCategory.CurrentAnswerBackendName = "Double Hung Sterling" Then
                        If (SubCategory.Answers("Double Hung") Is Nothing) = False Then
                            If SubCategory.Answers("Double Hung").Visible = True Then
                                SubCategory.CurrentAnswer = SubCategory.Answers("Double Hung")
                            End If
                        End If
                    ElseIf SubCategory.CurrentAnswerBackendName = "Single Hung Sterling" Then
                        If (SubCategory.Answers("Single Hung") Is Nothing) = False Then
                            If SubCategory.Answers("Single Hung").Visible = True Then
                                SubCategory.CurrentAnswer = SubCategory.Answers("Single Hung")
                            End If
                        End If
                    ElseIf SubCategory.CurrentAnswerBackendName = "Double Hung Bay Sterling" Then
                        If (SubCategory.Answers("Double Hung Bay") Is Nothing) = False Then
                            If SubCategory.Answers("Double Hung Bay").Visible = True Then
                                SubCategory.CurrentAnswer = SubCategory.Answers("Double Hung Bay")
                            End If
                        End If
                    ElseIf SubCategory.CurrentAnswerBackendName = "Single Hung Bay Sterling" Then
                        If (SubCategory.Answers("Single Hung Bay") Is Nothing) = False Then
                            If SubCategory.Answers("Single Hung Bay").Visible = True Then
                                SubCategory.CurrentAnswer = SubCategory.Answers("Single Hung Bay")
                            End If
                        End If
                    ElseIf SubCategory.CurrentAnswerBackendName = "Double Hung Majesta" Then
                        'Majesta Only Made Double Hung previously.
                        If (SubCategory.Answers("Double Hung") Is Nothing) = False Then
                            If SubCategory.Answers("Double Hung").Visible = True Then
                                SubCategory.CurrentAnswer = SubCategory.Answers("Double Hung")
                            End If
                        End If
                    End If
                End If
            End If
        End If
        ' Validated after the remap, so the check sees the substituted answer.
        ValidateCurrentQuestion(SubCategory)

        ' The product chosen in the Component Product question decides which query shape the steps
        ' below use. For component and unit windows it is replaced from the window set further
        ' down, after Model has already been filtered with it.
        Dim SubOperation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts",
                                                                      "Component Product",
                                                                      True)
        'Model filter
        If Not (Model Is Nothing) Then
            Call Model.HideAllAnswers()
        End If
        ' Tilt-Turn and the two Inswing products get no Model filtering. Model stays hidden for
        ' them, and every later query for these products omits the [Model] condition.
        Select Case SubOperation
            Case "Tilt-Turn", "Inswing Casement", "Inswing French Casement"
                'Do Nothing
            Case Else
                SQL = "SELECT [Model] FROM [Milenix_CompParts_WindowOperatingHardware]"
                ' Unlike the prefix matches elsewhere, this LIKE has wildcards on both sides, so
                ' the series-plus-product text may appear anywhere in [Associated Products]. For
                ' example, the pattern is '%Ultra Series Casement%'.
                SQL = SQL & " WHERE [Associated Products] LIKE '%" & EscapeForSQL(BackendvalSubcategory & " " & SubOperation) & "%'"
                SQL = SQL & " GROUP BY [Model]"
                BOMRecordset = Nothing
                FillAttributeDataset(SQL, BOMRecordset)

                For Each objAnswer As Answer In Model.Answers
                    ModelAnswer = objAnswer.BackendName
                    If ModelAnswer <> "N/A" Then
                        ' Model answers are compared for equality against the grouped [Model]
                        ' values, so only an exact model name found in the fetched rows turns its
                        ' answer visible.
                        Clause = "[Model] = '" & EscapeForSQL(ModelAnswer) & "'"
                        If ComponentPart_CheckIfAnswerValid(Clause, BOMRecordset) = True Then
                            SecondValidation = True
                            objAnswer.Visible = True
                        End If
                    End If
                Next

                ' Series-specific exclusions are applied after the table check. These models are
                ' hidden for the named series even when the table lists them. A series not named
                ' here keeps every model the table allowed.
                Select Case BackendvalSubcategory
                    Case "Heritage Series"
                        Call Model.Answers.SetVisible(False, "EP Crank Out")
                        Call Model.Answers.SetVisible(False, "EP Push Out")
                        Call Model.Answers.SetVisible(False, "XL Crank Out")
                        Call Model.Answers.SetVisible(False, "Glastra")
                        Call Model.Answers.SetVisible(False, "Glastra/Wood")
                        Call Model.Answers.SetVisible(False, "New Construction")
                        Call Model.Answers.SetVisible(False, "Replacement")
                        Call Model.Answers.SetVisible(False, "#916")
                    Case "Classic Series"
                        Call Model.Answers.SetVisible(False, "Push Out")
                        Call Model.Answers.SetVisible(False, "EP Crank Out")
                        Call Model.Answers.SetVisible(False, "EP Push Out")
                        Call Model.Answers.SetVisible(False, "XL Crank Out")
                        Call Model.Answers.SetVisible(False, "Glastra")
                        Call Model.Answers.SetVisible(False, "Glastra/Wood")
                        Call Model.Answers.SetVisible(False, "New Construction")
                        Call Model.Answers.SetVisible(False, "Replacement")
                        Call Model.Answers.SetVisible(False, "#916")
                        Call Model.Answers.SetVisible(False, "Sterling")
                        Call Model.Answers.SetVisible(False, "XL Sterling")
                        Call Model.Answers.SetVisible(False, "Majesta")
                        Call Model.Answers.SetVisible(False, "Magnum")
                    Case "Ultra Series"
                        Call Model.Answers.SetVisible(False, "Glastra")
                        Call Model.Answers.SetVisible(False, "Glastra/Wood")
                        Call Model.Answers.SetVisible(False, "New Construction")
                        Call Model.Answers.SetVisible(False, "Replacement")
                    Case "VistaLuxe Collection"
                        Call Model.Answers.SetVisible(False, "Push Out")
                        Call Model.Answers.SetVisible(False, "EP Crank Out")
                        Call Model.Answers.SetVisible(False, "EP Push Out")
                        Call Model.Answers.SetVisible(False, "XL Crank Out")
                        Call Model.Answers.SetVisible(False, "Glastra")
                        Call Model.Answers.SetVisible(False, "Glastra/Wood")
                        Call Model.Answers.SetVisible(False, "New Construction")
                        Call Model.Answers.SetVisible(False, "Replacement")
                        Call Model.Answers.SetVisible(False, "Sterling")
                        Call Model.Answers.SetVisible(False, "XL Sterling")
                        Call Model.Answers.SetVisible(False, "Majesta")
                        Call Model.Answers.SetVisible(False, "Magnum")
                    Case "Forgent Series"
                        Call Model.Answers.SetVisible(False, "Push Out")
                        Call Model.Answers.SetVisible(False, "EP Crank Out")
                        Call Model.Answers.SetVisible(False, "EP Push Out")
                        Call Model.Answers.SetVisible(False, "XL Crank Out")
                        Call Model.Answers.SetVisible(False, "New Construction")
                        Call Model.Answers.SetVisible(False, "Replacement")
                        Call Model.Answers.SetVisible(False, "#916")
                        Call Model.Answers.SetVisible(False, "Sterling")
                        Call Model.Answers.SetVisible(False, "XL Sterling")
                        Call Model.Answers.SetVisible(False, "Majesta")
                        Call Model.Answers.SetVisible(False, "Magnum")
                    Case "Latitude Series", "Windquest Series"
                        Call Model.Answers.SetVisible(False, "Push Out")
                        Call Model.Answers.SetVisible(False, "EP Crank Out")
                        Call Model.Answers.SetVisible(False, "EP Push Out")
                        Call Model.Answers.SetVisible(False, "XL Crank Out")
                        Call Model.Answers.SetVisible(False, "Glastra")
                        Call Model.Answers.SetVisible(False, "Glastra/Wood")
                        Call Model.Answers.SetVisible(False, "#916")
                        Call Model.Answers.SetVisible(False, "Sterling")
                        Call Model.Answers.SetVisible(False, "XL Sterling")
                        Call Model.Answers.SetVisible(False, "Majesta")
                        Call Model.Answers.SetVisible(False, "Magnum")
                End Select
                ' Product-specific exclusions are applied on top of the series ones. Sash Kits and
                ' the two bay products hide further models whatever series is chosen.
                Select Case SubOperation
                    Case "Sash Kits"
                        Call Model.Answers.SetVisible(False, "Sterling")
                        Call Model.Answers.SetVisible(False, "XL Sterling")
                        Call Model.Answers.SetVisible(False, "Majesta")
                        Call Model.Answers.SetVisible(False, "Old World Classic")
                    Case "Double Hung Bay", "Single Hung Bay"
                        Call Model.Answers.SetVisible(False, "Magnum")
                        Call Model.Answers.SetVisible(False, "Majesta")
                        Call Model.Answers.SetVisible(False, "Old World Classic")
                End Select
                ' SecondValidation reflects the table matches from before the exclusions above, so
                ' Model is shown whenever the query matched at least one answer.
                If SecondValidation = True Then
                    Model.Visible = True

                    If QATranslate_IsTranslateAllowed(SourceWindow, 38) = True Then
                        ' When translation 38 is allowed and a part number is already stored,
                        ' Model is set to the model that the table lists for that part number. The
                        ' first row is used when several are returned, and only a visible model
                        ' answer is selected.
                        If PartNumber.CurrentStringValue Is Nothing = False Then
                            SQL = "SELECT [Model] FROM [Milenix_CompParts_WindowOperatingHardware]"
                            SQL = SQL & " WHERE [Part Number] = '" & EscapeForSQL(PartNumber.CurrentStringValue.ToString()) & "'"
                            SQL = SQL & " GROUP BY [Model]"
                            BOMRecordset = Nothing
                            FillAttributeDataset(SQL, BOMRecordset)
                            If BOMRecordset IsNot Nothing AndAlso BOMRecordset.Rows.Count > 0 Then
                                Dim pushoutcode As String = BOMRecordset.Rows(0)("Model").ToString()
                                If Not Model.Answers(pushoutcode) Is Nothing AndAlso Model.Answers(pushoutcode).Visible = True Then
                                    Model.CurrentAnswer = Model.Answers(pushoutcode)
                                End If
                            End If
                        End If
                    End If
                End If
        End Select
        ' Model is validated here for every product, including the Tilt-Turn and Inswing ones,
        ' where it was only hidden.
        ValidateCurrentQuestion(Model)

        ' For unit windows, Model is reduced to the single answer held by the Unit Model question.
        ' This runs after validation, so it overrides the filtering above.
        If bFromUnit = True Then
            Dim UnitModelAnswer As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True)
            Model.HideAllAnswers()
            Model.Answers.SetVisible(True, UnitModelAnswer)
        End If

        ' Read back after all of the adjustments above. For Tilt-Turn and Inswing products, this
        ' value is not used by the queries below.
        ModelAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Model", True)

        If bDontExecuteCodeComponent Or bFromUnit Then
            ' With Option Strict Off, SeriesInput is an Object, and the comparisons and contains
            ' calls below are late-bound. Only the ProductType value assigned on the next line
            ' reaches the mapping.
            Dim SeriesInput As Object = SourceWindow.ParentWindowset.BaseProductType.ToString()

            SeriesInput = SourceWindow.ParentWindowset.ProductType.ToString()

            ' Maps product type names to the answer names used in the table; for example,
            ' DoubleHung becomes Double Hung and Awning becomes Awnings. Any name containing
            ' SlidingDoor or StileAndRailDoor maps to the door names, and a name not listed passes
            ' through unchanged.
            If SeriesInput = "DoubleHung" Then
                SeriesInput = "Double Hung"
            ElseIf SeriesInput = "SingleHung" Then
                SeriesInput = "Single Hung"
            ElseIf SeriesInput = "Awning" Then
                SeriesInput = "Awnings"
            ElseIf SeriesInput = "FrenchCasement" Then
                SeriesInput = "French Casement"
            ElseIf SeriesInput.contains("SlidingDoor") Then
                SeriesInput = "Sliding Door"
            ElseIf SeriesInput.contains("StileAndRailDoor") Then
                SeriesInput = "Exterior Swinging Door"
            End If

            ' From here on, SubOperation is the window set's product rather than the Component
            ' Product answer, so the query shape chosen below follows the window set.
            SubOperation = SeriesInput
        End If
        ' Pins the SubCategory question to the one product answer the window set implies, in the
        ' same way Series was pinned to the series name.
        If bDontExecuteCodeComponent Or bFromUnit Then
            If Not SubCategory Is Nothing Then
                SubCategory.HideAllAnswers()
                SubCategory.Answers.SetVisible(True, SubOperation)
            End If
        End If

        ' Builds the prefix every remaining query starts from: series, one space, then product.
        ' For example, Ultra Series and Double Hung give LIKE 'Ultra Series Double Hung%'.
        SubCategoryAnswer = BackendvalSubcategory & " " & SubOperation
        'Subassembly filter
        SecondValidation = False
        If HardwareType Is Nothing = False Then
            HardwareType.HideAllAnswers()
        End If
        ' Two query shapes recur in every step below. The Tilt-Turn and Inswing shape omits
        ' [Model], while the other shape adds [Model] equal to the current Model answer. A
        ' condition added to one branch needs the same condition in the other to keep them
        ' filtering alike.
        Select Case SubOperation
            Case "Tilt-Turn", "Inswing Casement", "Inswing French Casement"
                SQL = "SELECT [Hardware Type] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & " WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                SQL = SQL & " GROUP BY [Hardware Type]"
            Case Else
                SQL = "SELECT [Hardware Type] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & " WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                SQL = SQL & " AND [Model] = '" & EscapeForSQL(ModelAnswer) & "'"
                SQL = SQL & " GROUP BY [Hardware Type]"
        End Select
        BOMRecordset = Nothing
        FillAttributeDataset(SQL, BOMRecordset)

        For Each objAnswer As Answer In HardwareType.Answers
            HardwareTypeAnswer = objAnswer.BackendName
            If HardwareTypeAnswer <> "N/A" Then
                Clause = "[Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                If ComponentPart_CheckIfAnswerValid(Clause, BOMRecordset) = True Then
                    SecondValidation = True
                    objAnswer.Visible = True
                End If
            End If
        Next
        If SecondValidation = True Then
            HardwareType.Visible = True
        End If
        ' Validated before being read back, so the read below gets the answer the window settles
        ' on.
        ValidateCurrentQuestion(HardwareType)

        ' The next step filters on the answer the window actually holds, not on the last candidate
        ' tested in the loop above.
        HardwareTypeAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts",
                                                          "Hardware Type",
                                                          True)

        'Component Part filter
        If SubAssembly Is Nothing = False Then
            SubAssembly.HideAllAnswers()
        End If
        ' The attached-to step adds [Hardware Type] to the prefix and Model conditions. Each
        ' following step adds the answer of the step before it as one more equality condition.
        Select Case SubOperation
            Case "Tilt-Turn", "Inswing Casement", "Inswing French Casement"
                SQL = "SELECT [This Part is Attached To or Associated With] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & " WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                SQL = SQL & " GROUP BY [This Part is Attached To or Associated With]"
            Case Else
                SQL = "SELECT [This Part is Attached To or Associated With] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & " WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                SQL = SQL & " AND [Model] = '" & EscapeForSQL(ModelAnswer) & "'"
                SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                SQL = SQL & " GROUP BY [This Part is Attached To or Associated With]"
        End Select
        BOMRecordset = Nothing
        FillAttributeDataset(SQL, BOMRecordset)

        For Each objAnswer As Answer In SubAssembly.Answers
            SubAssemblyAnswer = objAnswer.BackendName
            If SubAssemblyAnswer <> "N/A" Then
                Clause = "[This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                If ComponentPart_CheckIfAnswerValid(Clause, BOMRecordset) = True Then
                    ThirdValidation = True
                    objAnswer.Visible = True
                End If
            End If
        Next
        If ThirdValidation = True Then
            SubAssembly.Visible = True
        End If
        ' Validated before being read back, so the Hardware Component Part query uses the settled
        ' attached-to answer.
        ValidateCurrentQuestion(SubAssembly)

        SubAssemblyAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts",
                                            "This Part is Attached To or Associated With",
                                            True)
        'Hardware Component Part filter
        If HardwareComponentPart Is Nothing = False Then
            HardwareComponentPart.HideAllAnswers()
        End If
        ' Filters by [This Part is Attached To or Associated With] on top of the series, product,
        ' Model and Hardware Type conditions.
        Select Case SubOperation
            Case "Tilt-Turn", "Inswing Casement", "Inswing French Casement"
                SQL = "SELECT [Hardware Component Part] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & " WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                SQL = SQL & " AND [This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                SQL = SQL & " GROUP BY [Hardware Component Part]"
            Case Else
                SQL = "SELECT [Hardware Component Part] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & " WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                SQL = SQL & " AND [Model] = '" & EscapeForSQL(ModelAnswer) & "'"
                SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                SQL = SQL & " AND [This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                SQL = SQL & " GROUP BY [Hardware Component Part]"
        End Select
        BOMRecordset = Nothing
        FillAttributeDataset(SQL, BOMRecordset)

        For Each objAnswer As Answer In HardwareComponentPart.Answers
            HardwareComponentPartAnswer = objAnswer.BackendName
            If HardwareComponentPartAnswer <> "N/A" Then
                Clause = "[Hardware Component Part] = '" & EscapeForSQL(HardwareComponentPartAnswer) & "'"
                If ComponentPart_CheckIfAnswerValid(Clause, BOMRecordset) = True Then
                    FourthValidation = True
                    objAnswer.Visible = True
                End If
            End If
        Next
        If FourthValidation = True Then
            HardwareComponentPart.Visible = True
        End If
        ValidateCurrentQuestion(HardwareComponentPart)

        HardwareComponentPartAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts",
                                                                     "Hardware Component Part",
                                                                     True)
        'Window Width filter
        If WindowWidth Is Nothing = False Then
            WindowWidth.HideAllAnswers()
        End If
        ' Uses the same conditions as the step before, plus [Hardware Component Part]. Only the
        ' position of the Model and Hardware Type conditions differs between the branches, which
        ' does not change the rows returned.
        Select Case SubOperation
            Case "Tilt-Turn", "Inswing Casement", "Inswing French Casement"
                SQL = "SELECT [Window Width] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & "  WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                SQL = SQL & " AND [This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                SQL = SQL & " AND [Hardware Component Part] = '" & EscapeForSQL(HardwareComponentPartAnswer) & "'"
                SQL = SQL & " GROUP BY [Window Width]"
            Case Else
                SQL = "SELECT [Window Width] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & "  WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                SQL = SQL & " AND [Model] = '" & EscapeForSQL(ModelAnswer) & "'"
                SQL = SQL & " AND [This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                SQL = SQL & " AND [Hardware Component Part] = '" & EscapeForSQL(HardwareComponentPartAnswer) & "'"
                SQL = SQL & " GROUP BY [Window Width]"
        End Select
        BOMRecordset = Nothing
        FillAttributeDataset(SQL, BOMRecordset)

        For Each objAnswer As Answer In WindowWidth.Answers
            WindowWidthAnswer = objAnswer.BackendName
            If WindowWidthAnswer <> "N/A" Then
                Clause = "[Window Width] = '" & EscapeForSQL(WindowWidthAnswer) & "'"
                If ComponentPart_CheckIfAnswerValid(Clause, BOMRecordset) = True Then
                    FifthValidation = True
                    objAnswer.Visible = True
                End If
            End If
        Next
        If FifthValidation = True Then
            WindowWidth.Visible = True
        End If
        ValidateCurrentQuestion(WindowWidth)

        WindowWidthAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts",
                                                         "Window Width",
                                                         True)

        'Individual Part filter
        If IndividualPart Is Nothing = False Then
            IndividualPart.HideAllAnswers()
        End If
        ' Adds [Window Width], so the individual parts offered are limited to those listed for the
        ' selected width along with every earlier answer.
        Select Case SubOperation
            Case "Tilt-Turn", "Inswing Casement", "Inswing French Casement"
                SQL = "SELECT [Individual Part] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & "  WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                SQL = SQL & " AND [This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                SQL = SQL & " AND [Hardware Component Part] = '" & EscapeForSQL(HardwareComponentPartAnswer) & "'"
                SQL = SQL & " AND [Window Width] = '" & EscapeForSQL(WindowWidthAnswer) & "'"
                SQL = SQL & " GROUP BY [Individual Part]"
            Case Else
                SQL = "SELECT [Individual Part] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & "  WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                SQL = SQL & " AND [Model] = '" & EscapeForSQL(ModelAnswer) & "'"
                SQL = SQL & " AND [This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                SQL = SQL & " AND [Hardware Component Part] = '" & EscapeForSQL(HardwareComponentPartAnswer) & "'"
                SQL = SQL & " AND [Window Width] = '" & EscapeForSQL(WindowWidthAnswer) & "'"
                SQL = SQL & " GROUP BY [Individual Part]"
        End Select
        BOMRecordset = Nothing
        FillAttributeDataset(SQL, BOMRecordset)

        For Each objAnswer As Answer In IndividualPart.Answers
            IndividualPartAnswer = objAnswer.BackendName
            If IndividualPartAnswer <> "N/A" Then
                Clause = "[Individual Part] = '" & EscapeForSQL(IndividualPartAnswer) & "'"
                If ComponentPart_CheckIfAnswerValid(Clause, BOMRecordset) = True Then
                    SixthValidation = True
                    objAnswer.Visible = True
                End If
            End If
        Next
        If SixthValidation = True Then
            IndividualPart.Visible = True
        End If
        'Awning hardware choices
        If SubOperation = "Awnings" AndAlso Not IndividualPart Is Nothing Then
            ' When the product is exactly Awnings, the right-hand handle cover kit and multipoint
            ' handle are hidden after the table check, even if the table lists them.
            IndividualPart.Answers("Handle Cover Kit Right").Visible = False
            IndividualPart.Answers("Multipoint Handle Right").Visible = False
        End If

        'Postprocessing
        'Handle the renaming part Individual
        If QATranslate_IsTranslateAllowed(SourceWindow, 41) = True Then
            ' When translation 41 is allowed, a selection of Universal Handle/Escutcheon moves to
            ' Universal Escutcheon/Lever, but only when that answer exists and survived the
            ' filter.
            If IndividualPart.CurrentAnswer Is Nothing = False Then
                If IndividualPart.CurrentAnswerBackendName = "Universal Handle/Escutcheon" Then
                    If IndividualPart.Answers("Universal Escutcheon/Lever") Is Nothing = False Then
                        If IndividualPart.Answers("Universal Escutcheon/Lever").Visible = True Then
                            IndividualPart.CurrentAnswer = IndividualPart.Answers("Universal Escutcheon/Lever")
                        End If
                    End If
                End If
            End If
        End If

        'PreProcessing
        If QATranslate_IsTranslateAllowed(SourceWindow, 52) = True Then
            ' When translation 52 is allowed, the three Window ... Component backend names move to
            ' the slash forms, such as Window Hinge Component becoming Window Hinge/Component.
            ' Again, this happens only when the target answer exists and is visible.
            If IndividualPart.CurrentAnswer Is Nothing = False Then
                If IndividualPart.CurrentAnswerBackendName = "Window Hardware Component" Then
                    If IndividualPart.Answers("Window Hardware/Component") Is Nothing = False Then
                        If IndividualPart.Answers("Window Hardware/Component").Visible = True Then
                            IndividualPart.CurrentAnswer = IndividualPart.Answers("Window Hardware/Component")
                        End If
                    End If
                ElseIf IndividualPart.CurrentAnswerBackendName = "Window Handle Component" Then
                    If IndividualPart.Answers("Window Handle/Component") Is Nothing = False Then
                        If IndividualPart.Answers("Window Handle/Component").Visible = True Then
                            IndividualPart.CurrentAnswer = IndividualPart.Answers("Window Handle/Component")
                        End If
                    End If
                ElseIf IndividualPart.CurrentAnswerBackendName = "Window Hinge Component" Then
                    If IndividualPart.Answers("Window Hinge/Component") Is Nothing = False Then
                        If IndividualPart.Answers("Window Hinge/Component").Visible = True Then
                            IndividualPart.CurrentAnswer = IndividualPart.Answers("Window Hinge/Component")
                        End If
                    End If
                End If
            End If
        End If
        ' Validated after both remaps, so the check and the read-back below see any substituted
        ' answer.
        ValidateCurrentQuestion(IndividualPart)

        IndividualPartAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts",
                                                              "Individual Part",
                                                              True)

        'Sash Hinging
        If SashHinging Is Nothing = False Then
            SashHinging.HideAllAnswers()
        End If
        ' Sash Hinging adds [Individual Part], which is the last answer read back above.
        Select Case SubOperation
            Case "Tilt-Turn", "Inswing Casement", "Inswing French Casement"
                SQL = "SELECT [Sash Hinging] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & "  WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                SQL = SQL & " AND [This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                SQL = SQL & " AND [Hardware Component Part] = '" & EscapeForSQL(HardwareComponentPartAnswer) & "'"
                SQL = SQL & " AND [Window Width] = '" & EscapeForSQL(WindowWidthAnswer) & "'"
                SQL = SQL & " AND [Individual Part] = '" & EscapeForSQL(IndividualPartAnswer) & "'"
                SQL = SQL & " GROUP BY [Sash Hinging]"
            Case Else
                SQL = "SELECT [Sash Hinging] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & "  WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                SQL = SQL & " AND [Model] = '" & EscapeForSQL(ModelAnswer) & "'"
                SQL = SQL & " AND [This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                SQL = SQL & " AND [Hardware Component Part] = '" & EscapeForSQL(HardwareComponentPartAnswer) & "'"
                SQL = SQL & " AND [Window Width] = '" & EscapeForSQL(WindowWidthAnswer) & "'"
                SQL = SQL & " AND [Individual Part] = '" & EscapeForSQL(IndividualPartAnswer) & "'"
                SQL = SQL & " GROUP BY [Sash Hinging]"
        End Select
        BOMRecordset = Nothing
        FillAttributeDataset(SQL, BOMRecordset)
        For Each objAnswer As Answer In SashHinging.Answers
            SashHingingAnswer = objAnswer.BackendName
            If SashHingingAnswer <> "N/A" Then
                Clause = "[Sash Hinging] = '" & EscapeForSQL(SashHingingAnswer) & "'"
                If ComponentPart_CheckIfAnswerValid(Clause, BOMRecordset) = True Then
                    EighthValidation = True
                    objAnswer.Visible = True
                End If
            End If
        Next
        If EighthValidation = True Then
            SashHinging.Visible = True
        End If

        'Awning hardware choices
        If EighthValidation = True Then
            ' Contains matches Awnings and any other product name that includes Awning, which is
            ' wider than the exact Awnings test used for Individual Part above. These adjustments
            ' run only when Sash Hinging matched at least one answer.
            If SubOperation.Contains("Awning") Then
                ' A Left or Right selection is moved to Venting before Left and Right are hidden,
                ' so an awning keeps a sash hinging answer that is still offered.
                If Not SashHinging Is Nothing AndAlso _
                   Not SashHinging.CurrentAnswer Is Nothing And _
                   SashHinging.CurrentAnswerBackendName = "Left" Or SashHinging.CurrentAnswerBackendName = "Right" Then
                    If Not SashHinging.Answers("Venting") Is Nothing Then
                        SashHinging.CurrentAnswer = SashHinging.Answers("Venting")
                    End If
                End If
                If Not SashHinging Is Nothing Then
                    SashHinging.Answers("Left").Visible = False
                    SashHinging.Answers("Right").Visible = False
                End If
            ElseIf SubOperation.Contains("Casement") Then
                If Not SashHinging Is Nothing Then
                    ' Casement products, matched by Contains, lose the Venting answer instead,
                    ' while Left and Right stay as filtered.
                    SashHinging.Answers("Venting").Visible = False
                End If
            End If
        End If
        ' Validated after the awning and casement adjustments, so a selection hidden by them is
        ' seen by the check.
        ValidateCurrentQuestion(SashHinging)

        SashHingingAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts",
                                                           "Sash Hinging",
                                                           True)

        'Color filter
        If Color Is Nothing = False Then
            Color.HideAllAnswers()
        End If
        ' Color adds [Sash Hinging], the answer settled just above, to the conditions.
        Select Case SubOperation
            Case "Tilt-Turn", "Inswing Casement", "Inswing French Casement"
                SQL = "SELECT [Color] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & "  WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                SQL = SQL & " AND [This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                SQL = SQL & " AND [Hardware Component Part] = '" & EscapeForSQL(HardwareComponentPartAnswer) & "'"
                SQL = SQL & " AND [Window Width] = '" & EscapeForSQL(WindowWidthAnswer) & "'"
                SQL = SQL & " AND [Individual Part] = '" & EscapeForSQL(IndividualPartAnswer) & "'"
                SQL = SQL & " AND [Sash Hinging] = '" & EscapeForSQL(SashHingingAnswer) & "'"
                SQL = SQL & " GROUP BY [Color]"
            Case Else
                SQL = "SELECT [Color] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & "  WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                SQL = SQL & " AND [Model] = '" & EscapeForSQL(ModelAnswer) & "'"
                SQL = SQL & " AND [This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                SQL = SQL & " AND [Hardware Component Part] = '" & EscapeForSQL(HardwareComponentPartAnswer) & "'"
                SQL = SQL & " AND [Window Width] = '" & EscapeForSQL(WindowWidthAnswer) & "'"
                SQL = SQL & " AND [Individual Part] = '" & EscapeForSQL(IndividualPartAnswer) & "'"
                SQL = SQL & " AND [Sash Hinging] = '" & EscapeForSQL(SashHingingAnswer) & "'"
                SQL = SQL & " GROUP BY [Color]"
        End Select
        BOMRecordset = Nothing
        FillAttributeDataset(SQL, BOMRecordset)

        For Each objAnswer As Answer In Color.Answers
            ColorAnswer = objAnswer.BackendName
            If ColorAnswer = "Chestnut Bronze" Then
                ' Chestnut Bronze is offered only when CC_IsChestnutBronzeAuthorized is True and
                ' the series is exactly Ultra Series. For example, an authorized Classic Series
                ' window still has it hidden.
                If Not (CC_IsChestnutBronzeAuthorized(CType(SourceWindow, Window)) And BackendvalSubcategory = "Ultra Series") Then
                    ColorAnswer = "N/A"
                End If
            End If
            If ColorAnswer <> "N/A" Then
                Clause = "[Color] = '" & EscapeForSQL(ColorAnswer) & "'"
                If ComponentPart_CheckIfAnswerValid(Clause, BOMRecordset) = True Then
                    NinthValidation = True
                    objAnswer.Visible = True
                End If
            End If
        Next
        If NinthValidation = True Then
            Color.Visible = True
            ' The Tri Euro Butt Hinge part drops the Primed and Mill Finish colors through
            ' ValidateInternalAnswers below, after the table check has already shown them.
            If IndividualPartAnswer = "Tri Euro Butt Hinge" Then
                ValuesToRemove.Add("Primed")
                ValuesToRemove.Add("Mill Finish")
            End If
        End If

        '************  PLY PRIMED / MILL FINISH *************
        ValidateInternalAnswers(SourceWindow, Color, ValuesToRemove)
        ' Runs after ValidateInternalAnswers, so the colors removed there are already out of the
        ' question when the current answer is checked.
        ValidateCurrentQuestion(Color)

        ColorAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts",
                                                     "Color",
                                                     True)

        'Material filter
        If Material Is Nothing = False Then
            Material.HideAllAnswers()
        End If
        ' Material adds [Color] to the conditions, so a material is offered only in combination
        ' with the selected color.
        Select Case SubOperation
            Case "Tilt-Turn", "Inswing Casement", "Inswing French Casement"
                SQL = "SELECT [Material] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & "  WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                SQL = SQL & " AND [This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                SQL = SQL & " AND [Hardware Component Part] = '" & EscapeForSQL(HardwareComponentPartAnswer) & "'"
                SQL = SQL & " AND [Window Width] = '" & EscapeForSQL(WindowWidthAnswer) & "'"
                SQL = SQL & " AND [Individual Part] = '" & EscapeForSQL(IndividualPartAnswer) & "'"
                SQL = SQL & " AND [Sash Hinging] = '" & EscapeForSQL(SashHingingAnswer) & "'"
                SQL = SQL & " AND [Color] = '" & EscapeForSQL(ColorAnswer) & "'"
                SQL = SQL & " GROUP BY [Material]"
            Case Else
                SQL = "SELECT [Material] FROM [Milenix_CompParts_WindowOperatingHardware]"
                SQL = SQL & "  WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                SQL = SQL & " AND [Model] = '" & EscapeForSQL(ModelAnswer) & "'"
                SQL = SQL & " AND [This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                SQL = SQL & " AND [Hardware Component Part] = '" & EscapeForSQL(HardwareComponentPartAnswer) & "'"
                SQL = SQL & " AND [Window Width] = '" & EscapeForSQL(WindowWidthAnswer) & "'"
                SQL = SQL & " AND [Individual Part] = '" & EscapeForSQL(IndividualPartAnswer) & "'"
                SQL = SQL & " AND [Sash Hinging] = '" & EscapeForSQL(SashHingingAnswer) & "'"
                SQL = SQL & " AND [Color] = '" & EscapeForSQL(ColorAnswer) & "'"
                SQL = SQL & " GROUP BY [Material]"
        End Select
        BOMRecordset = Nothing
        FillAttributeDataset(SQL, BOMRecordset)

        For Each objAnswer As Answer In Material.Answers
            MaterialAnswer = objAnswer.BackendName
            If MaterialAnswer <> "N/A" Then
                Clause = "[Material] = '" & EscapeForSQL(MaterialAnswer) & "'"
                If ComponentPart_CheckIfAnswerValid(Clause, BOMRecordset) = True Then
                    TenthValidation = True
                    objAnswer.Visible = True
                End If
            End If
        Next
        If TenthValidation = True Then
            Material.Visible = True
        End If
        ValidateCurrentQuestion(Material)

        MaterialAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts",
                                                        "Material",
                                                        True)

        'ADA filter
        If Not ADA Is Nothing Then
            ' ADA is the last question filtered by the table, and its query carries every earlier
            ' answer including [Material].
            ADA.Answers.HideAllAnswers()
            Select Case SubOperation
                Case "Tilt-Turn", "Inswing Casement", "Inswing French Casement"
                    SQL = "SELECT [ADA Universal Design Approved] FROM [Milenix_CompParts_WindowOperatingHardware]"
                    SQL = SQL & "  WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                    SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                    SQL = SQL & " AND [This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                    SQL = SQL & " AND [Hardware Component Part] = '" & EscapeForSQL(HardwareComponentPartAnswer) & "'"
                    SQL = SQL & " AND [Window Width] = '" & EscapeForSQL(WindowWidthAnswer) & "'"
                    SQL = SQL & " AND [Individual Part] = '" & EscapeForSQL(IndividualPartAnswer) & "'"
                    SQL = SQL & " AND [Sash Hinging] = '" & EscapeForSQL(SashHingingAnswer) & "'"
                    SQL = SQL & " AND [Color] = '" & EscapeForSQL(ColorAnswer) & "'"
                    SQL = SQL & " AND [Material] = '" & EscapeForSQL(MaterialAnswer) & "'"
                    SQL = SQL & " GROUP BY [ADA Universal Design Approved]"
                Case Else
                    SQL = "SELECT [ADA Universal Design Approved] FROM [Milenix_CompParts_WindowOperatingHardware]"
                    SQL = SQL & "  WHERE [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                    SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                    SQL = SQL & " AND [Model] = '" & EscapeForSQL(ModelAnswer) & "'"
                    SQL = SQL & " AND [This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                    SQL = SQL & " AND [Hardware Component Part] = '" & EscapeForSQL(HardwareComponentPartAnswer) & "'"
                    SQL = SQL & " AND [Window Width] = '" & EscapeForSQL(WindowWidthAnswer) & "'"
                    SQL = SQL & " AND [Individual Part] = '" & EscapeForSQL(IndividualPartAnswer) & "'"
                    SQL = SQL & " AND [Sash Hinging] = '" & EscapeForSQL(SashHingingAnswer) & "'"
                    SQL = SQL & " AND [Color] = '" & EscapeForSQL(ColorAnswer) & "'"
                    SQL = SQL & " AND [Material] = '" & EscapeForSQL(MaterialAnswer) & "'"
                    SQL = SQL & " GROUP BY [ADA Universal Design Approved]"
            End Select
            BOMRecordset = Nothing
            FillAttributeDataset(SQL, BOMRecordset)

            For Each objAnswer As Answer In ADA.Answers
                ADAAnswer = objAnswer.BackendName
                If ADAAnswer <> "N/A" Then
                    Clause = "[ADA Universal Design Approved] = '" & EscapeForSQL(ADAAnswer) & "'"
                    If ComponentPart_CheckIfAnswerValid(Clause, BOMRecordset) = True Then
                        SeventhValidation = True
                        objAnswer.Visible = True
                    End If
                End If
            Next
            ' ADA is shown only when at least one answer matched. Otherwise it stays hidden, and
            ' its read-back value below feeds the part number query as it stands.
            If SeventhValidation = True Then
                ADA.Visible = True
            End If
        End If
        ValidateCurrentQuestion(ADA)

        ' Quantity is always shown and is not filtered by the table.
        If Not Quantity Is Nothing Then
            Quantity.Visible = True
        End If
        ValidateCurrentQuestion(Quantity)

        ADAAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts",
                      "ADA Universal Design Approved",
                      True)


        'Part Number filter
        If (PartNumber Is Nothing = False) And (BasePartNumber Is Nothing = False) Then
            PartNumber.Answers.HideAllAnswers()
            BasePartNumber.Answers.HideAllAnswers()

            Dim bPartNumberFound As Boolean = False
            Dim bProfileNumberFound As Boolean = False
            Dim tempPartNumber As String = ""
            Dim tempProfileNumber As String = ""

            ' The part number query repeats all earlier conditions and adds ADA. It is the most
            ' specific query in the chain.
            Select Case SubOperation
                Case "Tilt-Turn", "Inswing Casement", "Inswing French Casement"
                    SQL = "SELECT [Part Number] FROM [Milenix_CompParts_WindowOperatingHardware]"
                    ' [Part Number] <> '' keeps rows with a blank part number out. There is no
                    ' GROUP BY here, so several matching rows can come back, and only the first
                    ' one is used.
                    SQL = SQL & " WHERE [Part Number] <> ''"
                    SQL = SQL & " AND [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                    SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                    SQL = SQL & " AND [This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                    SQL = SQL & " AND [Hardware Component Part] = '" & EscapeForSQL(HardwareComponentPartAnswer) & "'"
                    SQL = SQL & " AND [Window Width] = '" & EscapeForSQL(WindowWidthAnswer) & "'"
                    SQL = SQL & " AND [Individual Part] = '" & EscapeForSQL(IndividualPartAnswer) & "'"
                    SQL = SQL & " AND [Sash Hinging] = '" & EscapeForSQL(SashHingingAnswer) & "'"
                    SQL = SQL & " AND [Color] = '" & EscapeForSQL(ColorAnswer) & "'"
                    SQL = SQL & " AND [Material] = '" & EscapeForSQL(MaterialAnswer) & "'"
                    SQL = SQL & " AND [ADA Universal Design Approved] = '" & EscapeForSQL(ADAAnswer) & "'"
                Case Else
                    SQL = "SELECT [Part Number] FROM [Milenix_CompParts_WindowOperatingHardware]"
                    SQL = SQL & " WHERE [Part Number] <> ''"
                    SQL = SQL & " AND [Associated Products] LIKE '" & EscapeForSQL(SubCategoryAnswer) & "%'"
                    SQL = SQL & " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeAnswer) & "'"
                    SQL = SQL & " AND [Model] = '" & EscapeForSQL(ModelAnswer) & "'"
                    SQL = SQL & " AND [This Part is Attached To or Associated With] = '" & EscapeForSQL(SubAssemblyAnswer) & "'"
                    SQL = SQL & " AND [Hardware Component Part] = '" & EscapeForSQL(HardwareComponentPartAnswer) & "'"
                    SQL = SQL & " AND [Window Width] = '" & EscapeForSQL(WindowWidthAnswer) & "'"
                    SQL = SQL & " AND [Individual Part] = '" & EscapeForSQL(IndividualPartAnswer) & "'"
                    SQL = SQL & " AND [Sash Hinging] = '" & EscapeForSQL(SashHingingAnswer) & "'"
                    SQL = SQL & " AND [Color] = '" & EscapeForSQL(ColorAnswer) & "'"
                    SQL = SQL & " AND [Material] = '" & EscapeForSQL(MaterialAnswer) & "'"
                    SQL = SQL & " AND [ADA Universal Design Approved] = '" & EscapeForSQL(ADAAnswer) & "'"
            End Select
            BOMRecordset = Nothing
            FillAttributeDataset(SQL, BOMRecordset)

            If BOMRecordset IsNot Nothing AndAlso BOMRecordset.Rows.Count > 0 Then
                bPartNumberFound = True
                ' Set together with bPartNumberFound whether or not the profile lookup returns
                ' a row. When [Milenix_CompParts] has no entry, ProfileNumber is still shown
                ' and written with an empty string.
                bProfileNumberFound = True

                ' Only the first returned row is used; further rows that match the same answers
                ' are ignored.
                tempPartNumber = BOMRecordset.Rows(0)("Part Number").ToString()

                If tempPartNumber <> "" Then
                    ' The profile comes from the separate [Milenix_CompParts] table, keyed by the
                    ' raw part number, and is read before any -Dup trimming.
                    SQL = "SELECT [Profile]"
                    SQL = SQL & " FROM [Milenix_CompParts]"
                    SQL = SQL & " WHERE [Part Number] = '" & EscapeForSQL(tempPartNumber) & "'"
                    BOMRecordset = Nothing
                    FillAttributeDataset(SQL, BOMRecordset)
                    If BOMRecordset IsNot Nothing AndAlso BOMRecordset.Rows.Count > 0 Then
                        tempProfileNumber = BOMRecordset.Rows(0)("Profile").ToString()
                    End If
                End If

            End If
            If bPartNumberFound Then
                PartNumber.Visible = True
                If Not BasePartNumber Is Nothing Then
                    ' BasePartNumber receives the untrimmed value, including any -Dup suffix,
                    ' while PartNumber below receives the trimmed one.
                    BasePartNumber.CurrentStringValue = tempPartNumber
                End If
                If Not PartNumber Is Nothing Then
                    'Part Numbers in SharePoint with "-Dup" appended to the end are
                    'removed when displayed to the user, so trim them off.
                    If tempPartNumber.Contains("-Dup") Then
                        ' Keeps at most the first seven characters and then trims trailing spaces.
                        ' For example, ABC1234-Dup becomes ABC1234.
                        tempPartNumber = RTrim(Left(tempPartNumber, 7))
                    End If
                    PartNumber.CurrentStringValue = tempPartNumber
                    PartNumber.Locked = True
                    PartNumber.CommonLocked = FindAllWindows
                    ' PKOtherPartData returns one pipe-separated string. Field 0 is used as the
                    ' description and field 3 as the lead time. UNKNOWN or an empty description,
                    ' and UNKNOWN or 0 as the lead time, leave the matching question hidden.
                    Dim OtherDataString As String = CSSharedFunctions.PKOtherPartData(CType(SourceWindow, Window), tempPartNumber)
                    Dim OtherData() As String = Split(OtherDataString, "|")
                    ' A UBound above 0 means at least two fields. The lead time test below needs a
                    ' UBound above 3, meaning at least five fields. For example, Desc|a|b|12|c
                    ' gives description Desc and lead time 12, while Desc|a|b|12 has a UBound of 3
                    ' and sets no lead time.
                    If UBound(OtherData) > 0 Then
                        Dim tempPartDes As String = Trim(OtherData(0))
                        If tempPartDes <> "UNKNOWN" And tempPartDes <> "" Then
                            PartDescription.Visible = True
                            PartDescription.CurrentStringValue = tempPartDes
                            PartDescription.Locked = True
                            PartDescription.CommonLocked = FindAllWindows
                        End If
                    End If
                    If UBound(OtherData) > 3 Then
                        Dim tempLeadTime As String = Trim(OtherData(3))
                        If tempLeadTime <> "UNKNOWN" And tempLeadTime <> "0" Then
                            PartLeadtime.Visible = True
                            ' The lead time text is converted with CSng and stored as a float
                            ' value on the lead time question.
                            PartLeadtime.CurrentFloatValue = CSng(tempLeadTime)
                            PartLeadtime.Locked = True
                            PartLeadtime.CommonLocked = FindAllWindows
                        End If
                    End If
                End If
            End If

            ' PartNumber is shown whether or not a row was found. With no row, it is filled with
            ' the contact-customer-service text instead of a part number.
            PartNumber.Visible = True
            If bPartNumberFound = False Then
                tempPartNumber = "Part Not in Sharepoint - Contact Customer Service"
                bPartNumberFound = True
            End If
            If Not PartNumber Is Nothing Then
                ' Written here in both cases. When a part was found, this is the same trimmed
                ' value already set above.
                PartNumber.CurrentStringValue = tempPartNumber
                PartNumber.Locked = True
                PartNumber.CommonLocked = FindAllWindows
            End If

            ' ProfileNumber receives tempProfileNumber, which stays empty when no profile row was
            ' found for the part number.
            If bProfileNumberFound Then
                ProfileNumber.Visible = True
                If Not ProfileNumber Is Nothing Then
                    ProfileNumber.CurrentStringValue = tempProfileNumber
                    ProfileNumber.Locked = True
                    ProfileNumber.CommonLocked = FindAllWindows
                End If
            End If

        End If
        ' These output questions are validated last, after their values and locks have been
        ' written in the block above.
        ValidateCurrentQuestion(PartNumber)
        ValidateCurrentQuestion(BasePartNumber)
        ValidateCurrentQuestion(ProfileNumber)
        ValidateCurrentQuestion(PartDescription)
        ValidateCurrentQuestion(PartLeadtime)
    End Sub

End Class
