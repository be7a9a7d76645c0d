' Narrows a chain of door-handle-set questions on a component-parts window. Each step hides all
' answers of one question and re-shows only those whose backend name occurs in attribute-table
' rows that match every earlier selection. After a question is filtered it is validated, and its
' current backend value is re-read from the window; that value then becomes one more filter in
' every later query, so the steps must run in the order written. Contract groupings and user
' security first decide which series may appear. The matching part row then fills part number,
' base part number, profile, description and lead time, and the collected selections decide
' whether the key-alike question is shown.
Imports System.Data.OleDb
Imports System.Text.RegularExpressions
Imports TormeVex
Imports System.Exception
Imports WeltaRia.VSAPKLibrary

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary


#Region "Filtering Code"
    'NOTE: Each filtering function is run once, based in the current window.  If your code references 
    'multiple windows, use GetSourceWindow to obtain the window objects you wish to reference.

    ''' <summary>
    ''' This function contains your custom filtering code.  It is called once for the question being "evaluated".
    ''' </summary>
    ''' <param name="SourceWindow">The "Window" that the question being evaluated belongs to.
    ''' When filtering from a Unit/Stacking scope, this is the window we are "showing" the question for.</param>
    ''' <remarks></remarks>
    Private Sub FilterStandAloneComponentPartsDoorHandleSets(ByVal SourceWindow As AWindow, ByRef Series As WeltaRia.Question,
                                             ByRef HandleSetComponentPart As WeltaRia.Question,
                                             ByRef IndividualPart As WeltaRia.Question,
                                             ByRef HardwareType As WeltaRia.Question,
                                             ByRef UnitOperation As WeltaRia.Question,
                                             ByRef ActivePanel As WeltaRia.Question,
                                             ByRef PanelThickness As WeltaRia.Question,
                                             ByRef PanelHinging As WeltaRia.Question,
                                             ByRef DoorEscutcheonPlate As WeltaRia.Question,
                                             ByRef DoorHandleType As WeltaRia.Question,
                                             ByRef Color As WeltaRia.Question,
                                             ByRef Material As WeltaRia.Question,
                                             ByRef ADA As WeltaRia.Question,
                                             ByRef Quantity As WeltaRia.Question,
                                             ByRef PartNumber As WeltaRia.Question,
                                             ByRef BasePartNumber As WeltaRia.Question,
                                             ByRef ProfileNumber As WeltaRia.Question,
                                             ByRef PartDescription As WeltaRia.Question,
                                             ByRef PartLeadtime As WeltaRia.Question,
                                             ByRef KeyAlike As WeltaRia.Question)
        ' Every question argument must be present. If any one is Nothing, the routine returns
        ' before touching any question, so the code below can use every argument directly.
        If Series Is Nothing Then Exit Sub
        If HardwareType Is Nothing Then Exit Sub
        If HandleSetComponentPart Is Nothing Then Exit Sub
        If IndividualPart Is Nothing Then Exit Sub
        If UnitOperation Is Nothing Then Exit Sub
        If ActivePanel Is Nothing Then Exit Sub
        If PanelThickness Is Nothing Then Exit Sub
        If PanelHinging Is Nothing Then Exit Sub
        If DoorEscutcheonPlate Is Nothing Then Exit Sub
        If DoorHandleType Is Nothing Then Exit Sub
        If Color Is Nothing Then Exit Sub
        If Material Is Nothing Then Exit Sub
        If ADA Is Nothing Then Exit Sub
        If Quantity Is Nothing Then Exit Sub
        If PartNumber Is Nothing Then Exit Sub
        If BasePartNumber Is Nothing Then Exit Sub
        If ProfileNumber Is Nothing Then Exit Sub
        If PartDescription Is Nothing Then Exit Sub
        If PartLeadtime Is Nothing Then Exit Sub
        If KeyAlike Is Nothing Then Exit Sub

        ' IsDoorCP gates the whole routine. IsUnitCP stays False until CC_IsComponentPartsFromUnit
        ' sets it further down.
        Dim IsUnitCP, IsDoorCP As Boolean

        ' Only windows that this helper reports as stand-alone door-handle-set component parts get
        ' past the next line; any other window leaves every question untouched.
        IsDoorCP = CC_IsStandAloneComponentPartsDoorHandleSets(SourceWindow)

        If IsDoorCP = False Then Exit Sub

        ' sql, dt and Criteria are shared scratch for every step. Each step sets dt to Nothing
        ' before FillAttributeDataset, so it starts from an empty variable rather than the
        ' previous step's rows.
        Dim dt As DataTable = Nothing
        ' Several of these strings are reused as scratch for values unrelated to their names. For
        ' example, AbbreviatedMaterial first holds panel-thickness answer names, and
        ' AbbreviatedADA ends up holding the Door Handle Type selection. Read each one by where it
        ' was last assigned.
        Dim sql, ProductSeries, HardwareTypeSelection, IndividualPartSelection, UnitOperationSelection, ActivePanelSelection, PanelThicknessSelection, UnitSeries, CompSeries As String,
        Criteria, AbbreviatedSeries, AbbreviatedMaterial, AbbreviatedADA, AbbreviatedPrimaryColor, AbbreviatedSecondaryColor, ADASelection, PanelHandingF, _
        HandleSetComponentPartSelection_Window, HardwareTypeSelection_Window As String
        Dim CasingsTypeSelection As String
        HardwareTypeSelection = ""
        IndividualPartSelection = ""


        UnitOperationSelection = ""
        AbbreviatedSeries = ""
        ActivePanelSelection = ""
        AbbreviatedPrimaryColor = ""
        AbbreviatedSecondaryColor = ""
        HandleSetComponentPartSelection_Window = ""
        IsUnitCP = False
        Dim IsOnDevServer As Boolean = CC_IsUserOnDevServer(SourceWindow)
        Criteria = ""
        HardwareTypeSelection_Window = ""
        AbbreviatedMaterial = ""
        AbbreviatedADA = ""
        PanelHandingF = ""
        ProductSeries = ""

        ' Access flag for the first gated series. It starts False and is raised either by a client
        ' grouping or by the user's security text below.
        Dim IsForgentAccessBySecurity As Boolean = False

        'Make sure a CP from a Forgent workset only shows Forgent offerings if you are authorized.
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then
                For Each item As CommonLibrary.ClientGrouping In clientInfo.Groupings
                    ' Any one grouping with this integration ID is enough. Nothing in the loop
                    ' sets the flag back to False, so its position among the groupings does not
                    ' matter.
                    If item.IntegrationID = "FORGENT" Then IsForgentAccessBySecurity = True
                Next
            End If
        End If

        ' A user whose security XML text contains the access marker also gets the flag, even
        ' without the grouping. AndAlso stops at the first missing object in the chain, so a
        ' missing library, user or security text simply leaves the flag as it was.
        If Not LibraryObject Is Nothing AndAlso Not LibraryObject.UserObject Is Nothing AndAlso LibraryObject.UserObject.SecurityXML IsNot Nothing AndAlso LibraryObject.UserObject.SecurityXML.Contains("Milenix_CanAccessForgentByUser") = True Then IsForgentAccessBySecurity = True

        ' The next three contract flags use the same scan. Each starts False and turns True once
        ' any grouping carries one of its listed IDs. With no client info or no groupings they
        ' stay False, and their series are hidden in the Series step.
        Dim IsVistaByContract As Boolean = False

        'Check and see if Vista active on contract
        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then
                For Each item As CommonLibrary.ClientGrouping In clientInfo.Groupings
                    ' Either of the two IDs raises this flag.
                    If item.IntegrationID = "VLONLY" Or item.IntegrationID = "VISTA" Then IsVistaByContract = True
                Next
            End If
        End If

        'Check and see if Vivante active on contract
        Dim IsVivanteByContract As Boolean = False

        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then
                For Each item As CommonLibrary.ClientGrouping In clientInfo.Groupings
                    If item.IntegrationID = "VIVANTE" Then IsVivanteByContract = True
                Next
            End If
        End If

        Dim IsTTByContract As Boolean = False

        If Not clientInfo Is Nothing Then
            If Not clientInfo.Groupings Is Nothing Then
                For Each item As CommonLibrary.ClientGrouping In clientInfo.Groupings
                    ' Either of the two IDs raises this flag.
                    If item.IntegrationID = "TTONLY" Or item.IntegrationID = "4500" Then IsTTByContract = True
                Next
            End If
        End If

        '//Determine series per product
        Dim IsNotNA As Boolean = False


        ' Series step: an answer is shown only when some row's Associated Products starts with its
        ' backend name. For example, the backend name "S" is shown if a row reads "S Sliding
        ' Door", because the criteria is a LIKE with a trailing %.
        If Not Series Is Nothing Then
            Series.HideAllAnswers()
            ' GROUP BY returns one row per distinct Associated Products value, so the answers are
            ' tested against the distinct product list rather than against every part row.
            sql = "SELECT [Associated Products] FROM [Milenix_CompParts_DoorHandleSets]"
            sql &= " GROUP BY [Associated Products]"


            dt = Nothing
            FillAttributeDataset(sql, dt)

            ' The same dt is passed for every answer, so the table is queried once per question
            ' and each answer is checked against those rows.
            For Each ser As Answer In Series.Answers

                ProductSeries = ser.BackendName

                ' A gated series whose backend name contains its marker is turned into the
                ' sentinel "N/A" when its flag is False, which skips it and leaves it hidden. The
                ' four checks are independent, so a name containing two markers needs both flags.
                If ProductSeries.Contains("Forgent") And IsForgentAccessBySecurity = False Then
                    ProductSeries = "N/A"
                End If

                If ProductSeries.Contains("Teutonic") And IsTTByContract = False Then
                    ProductSeries = "N/A"
                End If

                If ProductSeries.Contains("VistaLuxe") And IsVistaByContract = False Then
                    ProductSeries = "N/A"
                End If

                If ProductSeries.Contains("Vivante") And IsVivanteByContract = False Then
                    ProductSeries = "N/A"
                End If

                ' A backend name that is literally "N/A" is skipped the same way, so this step
                ' never re-shows that answer.
                If ProductSeries <> "N/A" Then
                    Criteria = "[Associated Products] LIKE '" & EscapeForSQL(ProductSeries) & "%'"

                    If ComponentPart_CheckIfAnswerValid(Criteria, dt) = True Then
                        IsNotNA = True
                        ser.Visible = True
                    End If
                End If
            Next

            ' The question is made visible only when at least one answer survived. This step never
            ' sets it hidden, so with no survivors its own visibility is left as it was.
            If IsNotNA = True Then
                Series.Visible = True
            End If

        End If
        ' Validation runs even when no answer is visible. The Component Series read below takes
        ' whatever value stands once validation has run.
        Call ValidateCurrentQuestion(Series, Nothing)

        ' UnitSeries is the base of every later Associated Products filter. CompSeries starts as a
        ' copy of it and is used only by the Unit Operation query.
        UnitSeries = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series", True, "")
        CompSeries = UnitSeries

        ' Besides overriding the series, this flag also switches on the forced Unit Operation
        ' answer further down.
        IsUnitCP = CC_IsComponentPartsFromUnit(SourceWindow)

        ' When the window comes from a unit, the window's own series replaces the Component
        ' Series value in UnitSeries, and therefore in CheckSeries. The Series list is cut
        ' down to that one answer. The Unit Operation filter below uses CompSeries, which then
        ' holds the same series.
        If IsUnitCP = True Then
            UnitSeries = SourceWindow.SeriesName
            CompSeries = UnitSeries
            If Not Series Is Nothing Then Series.HideAllAnswers()
            If Not Series Is Nothing Then Series.Answers.SetVisible(True, UnitSeries)
        End If

        Dim IsNotNA_Window As Boolean = False

        'Retrieve Associated Products for Unit operation
        If Not UnitOperation Is Nothing Then

            ' Unit Operation step: answer backend names are suffixes joined to the series with a
            ' space. For example, series "S" and answer "Sliding Door" make the criteria "S
            ' Sliding Door%". The query is already narrowed to the series prefix, so dt holds only
            ' that series' products.
            UnitOperation.Answers.HideAllAnswers()
            sql = "SELECT [Associated Products] FROM [Milenix_CompParts_DoorHandleSets]"
            sql &= " WHERE [Associated Products] LIKE '" & EscapeForSQL(CompSeries) & "%'"
            sql &= " GROUP BY [Associated Products]"

            dt = Nothing
            FillAttributeDataset(sql, dt)

            For Each Operation As Answer In UnitOperation.Answers

                AbbreviatedSeries = Operation.BackendName

                If AbbreviatedSeries <> "N/A" Then
                    Criteria = "[Associated Products] LIKE '" & EscapeForSQL(CompSeries & " " & AbbreviatedSeries) & "%'"

                    If ComponentPart_CheckIfAnswerValid(Criteria, dt) = True Then

                        IsNotNA_Window = True
                        Operation.Visible = True

                    End If

                End If

            Next
            If IsNotNA_Window = True Then
                UnitOperation.Visible = True
            End If

        End If

        Call ValidateCurrentQuestion(UnitOperation, Nothing)

        'Retrieve current unit operation selection.
        UnitOperationSelection = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit Operation", True, "")
        ' This reads the Operation question from the Unit section, not the Component Parts Unit
        ' Operation question read just above. It lets a unit-derived window force the matching
        ' Unit Operation answer below.
        CasingsTypeSelection = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")

        If IsUnitCP = True Then

            Dim isSliding As Boolean = CC_IsSlidingDoor(SourceWindow)

            Dim isFolding As Boolean = CC_IsFoldingDoor(SourceWindow)

            Dim strSelection As String = ""

            ' Inswing is tested before Outswing, so a value containing both yields the Inswing
            ' answer. A value containing neither leaves strSelection empty.
            If CasingsTypeSelection.Contains("Inswing") Then
                strSelection = "Exterior Swinging Door Inswing"
            Else
                If CasingsTypeSelection.Contains("Outswing") Then
                    strSelection = "Exterior Swinging Door Outswing"
                End If
            End If

            ' The sliding check, then the folding check, run after the swing test and overwrite
            ' it. For example, an Operation value containing "Inswing" on a unit that
            ' CC_IsSlidingDoor reports as sliding ends as "Sliding Door". Sliding wins over
            ' folding.
            If isSliding = True Then
                strSelection = "Sliding Door"
            Else
                If isFolding = True Then strSelection = "Folding Door"
            End If

            ' With no derived operation, Unit Operation keeps the answers filtered above.
            ' Otherwise it is cut to the one derived answer and revalidated, and
            ' UnitOperationSelection is re-read so CheckSeries is built from it.
            If Not UnitOperation Is Nothing And strSelection <> "" Then
                UnitOperation.HideAllAnswers()
                UnitOperation.Answers.SetVisible(True, strSelection)
                Call ValidateCurrentQuestion(UnitOperation, Nothing)
                UnitOperationSelection = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit Operation", True, "")
            End If

        End If

        Dim IsNotNA_W As Boolean = False
        Dim selectedPartNumber As String = ""
        Dim Profile As String = ""

        Dim CheckSeries As String


        ' CheckSeries is the prefix every later query matches with LIKE. For example, "S" and
        ' "Sliding Door" give "S Sliding Door". With no operation selected it is "S " with a
        ' trailing space, which still matches every row of series S followed by a space.
        CheckSeries = UnitSeries & " " & UnitOperationSelection


        '//Determine hardware type per attribute selection
        IsNotNA = False

        ' Hardware Type step: from here on, each query narrows by the CheckSeries prefix plus
        ' equality on every earlier selection. Each answer is then tested with an exact = criteria
        ' rather than a prefix.
        If Not HardwareType Is Nothing Then

            HardwareType.Answers.HideAllAnswers()
            sql = "SELECT [Hardware Type] FROM [Milenix_CompParts_DoorHandleSets]"
            sql &= " WHERE [Associated Products] LIKE '" & EscapeForSQL(CheckSeries) & "%'"
            sql &= " GROUP BY [Hardware Type]"


            dt = Nothing
            FillAttributeDataset(sql, dt)

            For Each HT As Answer In HardwareType.Answers

                HardwareTypeSelection = HT.BackendName

                ' An answer named "N/A" is skipped and stays hidden.
                If HardwareTypeSelection <> "N/A" Then
                    Criteria = "[Hardware Type] = '" & EscapeForSQL(HardwareTypeSelection) & "'"

                    If ComponentPart_CheckIfAnswerValid(Criteria, dt) = True Then
                        IsNotNA = True
                        HT.Visible = True
                    End If

                End If

            Next
            If IsNotNA = True Then
                HardwareType.Visible = True
            End If


        End If
        Call ValidateCurrentQuestion(HardwareType, Nothing)

        ' This selection decides which of the next two questions are filtered. Handle Set
        ' Component Part is filtered only for a non-empty type other than "Door Handle Set".
        ' Individual Part is filtered only for "Door Handle Set Component".
        HardwareTypeSelection_Window = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Hardware Type", True, "")

        '//Determine handle set component part per attribute selection
        IsNotNA = False

        If Not HandleSetComponentPart Is Nothing Then

            HandleSetComponentPart.Answers.HideAllAnswers()

            ' For "Door Handle Set" or an empty type, every answer stays hidden and the question
            ' is not made visible. Its current value is still validated and read below, and that
            ' value is used in later filters.
            If HardwareTypeSelection_Window <> "Door Handle Set" And HardwareTypeSelection_Window <> "" Then

                HandleSetComponentPartSelection_Window = ""

                sql = "SELECT [Handle Set Component Part] FROM [Milenix_CompParts_DoorHandleSets]"
                sql &= " WHERE [Associated Products] LIKE '" & EscapeForSQL(CheckSeries) & "%'"
                sql &= " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeSelection_Window) & "'"
                sql &= " GROUP BY [Handle Set Component Part]"


                dt = Nothing
                FillAttributeDataset(sql, dt)

                For Each HandleSetCompPrt As Answer In HandleSetComponentPart.Answers

                    HandleSetComponentPartSelection_Window = HandleSetCompPrt.BackendName

                    ' Unlike most steps, an answer named "N/A" is not skipped here; it is shown if
                    ' the table holds that exact value.
                    Criteria = "[Handle Set Component Part] = '" & EscapeForSQL(HandleSetComponentPartSelection_Window) & "'"

                    If ComponentPart_CheckIfAnswerValid(Criteria, dt) = True Then
                        IsNotNA = True
                        HandleSetCompPrt.Visible = True
                    End If

                Next

                If IsNotNA = True Then HandleSetComponentPart.Visible = True

            End If

        End If

        Call ValidateCurrentQuestion(HandleSetComponentPart, Nothing)

        ' If this read gives an empty string, the "= ''" filters below match only rows whose
        ' Handle Set Component Part column is empty.
        HandleSetComponentPartSelection_Window = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Handle Set Component Part", True, "")
        '//Determine individual part by attribute selection
        IsNotNA = False
        Dim individualPartString As String = ""

        ' Individual Part is touched only for the component hardware type. Otherwise its answers
        ' are neither hidden nor re-shown here, unlike Handle Set Component Part, whose answers
        ' are always hidden first.
        If HardwareTypeSelection_Window = "Door Handle Set Component" Then
            If Not IndividualPart Is Nothing Then

                IndividualPart.Answers.HideAllAnswers()

                individualPartString = ""
                IsNotNA_W = False

                sql = "SELECT [Individual Part] FROM [Milenix_CompParts_DoorHandleSets]"
                sql &= " WHERE [Associated Products] LIKE '" & EscapeForSQL(CheckSeries) & "%'"
                sql &= " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeSelection_Window) & "'"
                sql &= " AND [Handle Set Component Part] = '" & EscapeForSQL(HandleSetComponentPartSelection_Window) & "'"
                sql &= " GROUP BY [Individual Part]"

                dt = Nothing
                FillAttributeDataset(sql, dt)

                For Each Part As Answer In IndividualPart.Answers


                    individualPartString = Part.BackendName

                    If HardwareTypeSelection_Window <> "Door Handle Set Component" Then individualPartString = ""

                    ' No "N/A" skip applies here either. Each answer is compared exactly against
                    ' the distinct Individual Part values.
                    Criteria = "[Individual Part] = '" & EscapeForSQL(individualPartString) & "'"

                    If ComponentPart_CheckIfAnswerValid(Criteria, dt) = True Then
                        IsNotNA_W = True
                        Part.Visible = True
                    End If

                    ' Help images are assigned by backend name whether or not the answer ended up
                    ' visible.
                    If Part.BackendName = "Construction Handle" Then
                        Part.HelpImage = "QA\Milenix\Images\Parts\5053980.jpg"
                    ElseIf Part.BackendName = "Handle" Then
                        Part.HelpImage = "QA\Milenix\Images\Parts\5100520.jpg"
                    End If
                Next
                If IsNotNA_W = True Then IndividualPart.Visible = True
            End If

        End If

        ' Validation and the read below run even when this question was left untouched, so the
        ' value read may be one set before this routine ran.
        Call ValidateCurrentQuestion(IndividualPart, Nothing)

        IndividualPartSelection = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Individual Part", True, "")

        '//Determine Active Panel by Attribute Selection
        IsNotNA = False

        ' Active Panel step: narrows by the series prefix, hardware type, component part and
        ' individual part.
        If Not ActivePanel Is Nothing Then

            ActivePanel.Answers.HideAllAnswers()
            sql = "SELECT [Active Panel] FROM [Milenix_CompParts_DoorHandleSets]"
            sql &= " WHERE [Associated Products] LIKE '" & EscapeForSQL(CheckSeries) & "%'"
            sql &= " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeSelection_Window) & "'"
            sql &= " AND [Handle Set Component Part] = '" & EscapeForSQL(HandleSetComponentPartSelection_Window) & "'"
            sql &= " AND [Individual Part] = '" & EscapeForSQL(IndividualPartSelection) & "'"
            sql &= " GROUP BY [Active Panel]"


            dt = Nothing
            FillAttributeDataset(sql, dt)

            For Each Panel As Answer In ActivePanel.Answers

                ActivePanelSelection = Panel.BackendName
                Criteria = "[Active Panel] = '" & EscapeForSQL(ActivePanelSelection) & "'"

                If ComponentPart_CheckIfAnswerValid(Criteria, dt) = True Then
                    IsNotNA = True
                    Panel.Visible = True
                End If

            Next
            If IsNotNA = True Then ActivePanel.Visible = True
        End If
        Call ValidateCurrentQuestion(ActivePanel, Nothing)
        ' Besides filtering later steps, this value picks the description wording for placeholder
        ' part numbers and feeds the key-alike rules at the end.
        ActivePanelSelection = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Active Panel", True, "")

        '//Determine panel thickness
        IsNotNA = False

        If Not PanelThickness Is Nothing Then
            PanelThickness.Answers.HideAllAnswers()
            sql = "SELECT [Panel Thickness] FROM [Milenix_CompParts_DoorHandleSets]"
            sql &= " WHERE [Associated Products] LIKE '" & EscapeForSQL(CheckSeries) & "%'"
            sql &= " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeSelection_Window) & "'"
            sql &= " AND [Handle Set Component Part] = '" & EscapeForSQL(HandleSetComponentPartSelection_Window) & "'"
            sql &= " AND [Individual Part] = '" & EscapeForSQL(IndividualPartSelection) & "'"
            sql &= " AND [Active Panel] = '" & EscapeForSQL(ActivePanelSelection) & "'"
            sql &= " GROUP BY [Panel Thickness]"

            dt = Nothing
            FillAttributeDataset(sql, dt)

            ' AbbreviatedMaterial is only scratch here, holding each thickness answer name. It is
            ' overwritten by the Material selection later.
            For Each Thickness As Answer In PanelThickness.Answers
                AbbreviatedMaterial = Thickness.BackendName
                Criteria = "[Panel Thickness] = '" & EscapeForSQL(AbbreviatedMaterial) & "'"

                If ComponentPart_CheckIfAnswerValid(Criteria, dt) = True Then
                    IsNotNA = True
                    Thickness.Visible = True
                End If
            Next
            If IsNotNA = True Then PanelThickness.Visible = True
        End If

        Call ValidateCurrentQuestion(PanelThickness, Nothing)

        CasingsTypeSelection = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit Operation", True, "")
        ' The thickness selection is used in later filters and decides whether the
        ' extended-cylinder suffix is added to a placeholder description.
        PanelThicknessSelection = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Panel Thickness", True, "")

        '//Determine panel hinging
        IsNotNA = False
        If Not PanelHinging Is Nothing Then
            PanelHinging.Answers.HideAllAnswers()
            sql = "SELECT [Panel Hinging] FROM [Milenix_CompParts_DoorHandleSets]"
            sql &= " WHERE [Associated Products] LIKE '" & EscapeForSQL(CheckSeries) & "%'"
            sql &= " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeSelection_Window) & "'"
            sql &= " AND [Handle Set Component Part] = '" & EscapeForSQL(HandleSetComponentPartSelection_Window) & "'"
            sql &= " AND [Individual Part] = '" & EscapeForSQL(IndividualPartSelection) & "'"
            sql &= " AND [Active Panel] = '" & EscapeForSQL(ActivePanelSelection) & "'"
            sql &= " AND [Panel Thickness] = '" & EscapeForSQL(PanelThicknessSelection) & "'"
            sql &= " GROUP BY [Panel Hinging]"


            dt = Nothing
            FillAttributeDataset(sql, dt)

            For Each Hinging As Answer In PanelHinging.Answers
                ' AbbreviatedSeries is reused here as scratch for hinging answer names.
                AbbreviatedSeries = Hinging.BackendName
                Criteria = "[Panel Hinging] = '" & EscapeForSQL(AbbreviatedSeries) & "'"

                If ComponentPart_CheckIfAnswerValid(Criteria, dt) = True Then
                    IsNotNA = True
                    Hinging.Visible = True
                End If
            Next
            If IsNotNA = True Then PanelHinging.Visible = True
        End If

        Call ValidateCurrentQuestion(PanelHinging, Nothing)

        ' PanelHandingF holds the Panel Hinging selection. Its values "Left", "Right" and
        ' "Stationary" drive both the left/right description wording and the key-alike rules.
        PanelHandingF = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Panel Hinging", True, "")

        '//Determine door handle/hardware type
        IsNotNA = False
        IsNotNA_W = False
        If Not DoorHandleType Is Nothing Then

            DoorHandleType.Answers.HideAllAnswers()

            sql = "SELECT [Door Handle Type] FROM [Milenix_CompParts_DoorHandleSets]"
            sql &= " WHERE [Associated Products] LIKE '" & EscapeForSQL(CheckSeries) & "%'"
            sql &= " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeSelection_Window) & "'"
            sql &= " AND [Handle Set Component Part] = '" & EscapeForSQL(HandleSetComponentPartSelection_Window) & "'"
            sql &= " AND [Individual Part] = '" & EscapeForSQL(IndividualPartSelection) & "'"
            sql &= " AND [Active Panel] = '" & EscapeForSQL(ActivePanelSelection) & "'"
            sql &= " AND [Panel Thickness] = '" & EscapeForSQL(PanelThicknessSelection) & "'"
            sql &= " AND [Panel Hinging] = '" & EscapeForSQL(PanelHandingF) & "'"
            sql &= " GROUP BY [Door Handle Type]"


            dt = Nothing
            FillAttributeDataset(sql, dt)
            For Each Handle As Answer In DoorHandleType.Answers
                ' AbbreviatedPrimaryColor is scratch for handle-type answer names until it is
                ' reassigned to the Color selection.
                AbbreviatedPrimaryColor = Handle.BackendName
                Criteria = "[Door Handle Type] = '" & EscapeForSQL(AbbreviatedPrimaryColor) & "'"

                If ComponentPart_CheckIfAnswerValid(Criteria, dt) = True Then
                    IsNotNA = True
                    Handle.Visible = True
                End If
            Next
            If IsNotNA = True Then DoorHandleType.Visible = True
        End If

        ' After filtering and before validation, a current answer of the knob half-lock cylinder
        ' is swapped for its "No Key" variant when that answer exists. Validation and every later
        ' filter then see the variant. The swap does not check whether the variant is among the
        ' visible answers.
        If Not DoorHandleType Is Nothing AndAlso Not DoorHandleType.CurrentAnswer Is Nothing Then
            If DoorHandleType.CurrentAnswerBackendName = "Half Lock Cylinder with Knob" Then
                If Not DoorHandleType.Answers("Half Lock Cylinder with Knob No Key") Is Nothing Then
                    DoorHandleType.CurrentAnswer = DoorHandleType.Answers("Half Lock Cylinder with Knob No Key")
                End If
            End If
        End If

        Call ValidateCurrentQuestion(DoorHandleType, Nothing)

        ' Despite its name, AbbreviatedADA holds the Door Handle Type selection. It is the handle
        ' name used in later filters, placeholder descriptions and key-alike tests.
        AbbreviatedADA = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Door Handle Type", True, "")

        '//Determine door escutcheon plate/color
        IsNotNA = False

        If Not DoorEscutcheonPlate Is Nothing Then
            DoorEscutcheonPlate.Answers.HideAllAnswers()
            sql = "SELECT [Door Escutcheon Plate] FROM [Milenix_CompParts_DoorHandleSets]"
            sql &= " WHERE [Associated Products] LIKE '" & EscapeForSQL(CheckSeries) & "%'"
            sql &= " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeSelection_Window) & "'"
            sql &= " AND [Handle Set Component Part] = '" & EscapeForSQL(HandleSetComponentPartSelection_Window) & "'"
            sql &= " AND [Individual Part] = '" & EscapeForSQL(IndividualPartSelection) & "'"
            sql &= " AND [Active Panel] = '" & EscapeForSQL(ActivePanelSelection) & "'"
            sql &= " AND [Panel Thickness] = '" & EscapeForSQL(PanelThicknessSelection) & "'"
            sql &= " AND [Panel Hinging] = '" & EscapeForSQL(PanelHandingF) & "'"
            sql &= " AND [Door Handle Type] = '" & EscapeForSQL(AbbreviatedADA) & "'"
            sql &= " GROUP BY [Door Escutcheon Plate]"


            dt = Nothing
            FillAttributeDataset(sql, dt)
            For Each Escutcheon As Answer In DoorEscutcheonPlate.Answers
                ' AbbreviatedSecondaryColor is scratch for escutcheon answer names until the
                ' selection is read below.
                AbbreviatedSecondaryColor = Escutcheon.BackendName
                Criteria = "[Door Escutcheon Plate] = '" & EscapeForSQL(AbbreviatedSecondaryColor) & "'"

                If ComponentPart_CheckIfAnswerValid(Criteria, dt) = True Then
                    IsNotNA = True
                    Escutcheon.Visible = True
                End If

            Next
            If IsNotNA = True Then DoorEscutcheonPlate.Visible = True

        End If

        Call ValidateCurrentQuestion(DoorEscutcheonPlate, Nothing)

        IsNotNA = False
        IsNotNA_W = False
        ' An empty escutcheon selection drops that column from the Color, Material, ADA and
        ' part-number queries entirely. Every other column is always compared, even to ''.
        AbbreviatedSecondaryColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Door Escutcheon Plate", True, "")

        '//Determine color by attribute selection
        If Not Color Is Nothing Then
            Color.Answers.HideAllAnswers()
            sql = "SELECT [Color] FROM [Milenix_CompParts_DoorHandleSets]"
            sql &= " WHERE [Associated Products] LIKE '" & EscapeForSQL(CheckSeries) & "%'"
            sql &= " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeSelection_Window) & "'"
            sql &= " AND [Handle Set Component Part] = '" & EscapeForSQL(HandleSetComponentPartSelection_Window) & "'"
            sql &= " AND [Individual Part] = '" & EscapeForSQL(IndividualPartSelection) & "'"
            sql &= " AND [Active Panel] = '" & EscapeForSQL(ActivePanelSelection) & "'"
            sql &= " AND [Panel Thickness] = '" & EscapeForSQL(PanelThicknessSelection) & "'"
            sql &= " AND [Panel Hinging] = '" & EscapeForSQL(PanelHandingF) & "'"
            sql &= " AND [Door Handle Type] = '" & EscapeForSQL(AbbreviatedADA) & "'"
            ' The same condition repeats in each later query, so all four queries agree on whether
            ' the escutcheon column is constrained.
            If AbbreviatedSecondaryColor <> "" Then sql &= " AND [Door Escutcheon Plate] = '" & EscapeForSQL(AbbreviatedSecondaryColor) & "'"

            sql &= " GROUP BY [Color]"

            dt = Nothing
            FillAttributeDataset(sql, dt)

            For Each PrimaryCol As Answer In Color.Answers
                AbbreviatedPrimaryColor = PrimaryCol.BackendName
                Criteria = "[Color] = '" & EscapeForSQL(AbbreviatedPrimaryColor) & "'"

                If ComponentPart_CheckIfAnswerValid(Criteria, dt) = True Then
                    IsNotNA = True
                    PrimaryCol.Visible = True
                End If
            Next
            If IsNotNA = True Then Color.Visible = True

        End If
        Call ValidateCurrentQuestion(Color, Nothing)

        IsNotNA = False
        ' This Color selection is a filter below and also the last word of descriptions built for
        ' placeholder part numbers.
        AbbreviatedPrimaryColor = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Color", True, "")
        '//Determine material by attribute selection
        If Not Material Is Nothing Then
            Material.Answers.HideAllAnswers()
            sql = "SELECT [Material] FROM [Milenix_CompParts_DoorHandleSets]"
            sql &= " WHERE [Associated Products] LIKE '" & EscapeForSQL(CheckSeries) & "%'"
            sql &= " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeSelection_Window) & "'"
            sql &= " AND [Handle Set Component Part] = '" & EscapeForSQL(HandleSetComponentPartSelection_Window) & "'"
            sql &= " AND [Individual Part] = '" & EscapeForSQL(IndividualPartSelection) & "'"
            sql &= " AND [Active Panel] = '" & EscapeForSQL(ActivePanelSelection) & "'"
            sql &= " AND [Panel Thickness] = '" & EscapeForSQL(PanelThicknessSelection) & "'"
            sql &= " AND [Panel Hinging] = '" & EscapeForSQL(PanelHandingF) & "'"
            sql &= " AND [Door Handle Type] = '" & EscapeForSQL(AbbreviatedADA) & "'"
            If AbbreviatedSecondaryColor <> "" Then sql &= " AND [Door Escutcheon Plate] = '" & EscapeForSQL(AbbreviatedSecondaryColor) & "'"
            sql &= " AND [Color] = '" & EscapeForSQL(AbbreviatedPrimaryColor) & "'"

            sql &= " GROUP BY [Material]"


            dt = Nothing
            FillAttributeDataset(sql, dt)
            For Each MatCol As Answer In Material.Answers
                AbbreviatedMaterial = MatCol.BackendName
                Criteria = "[Material] = '" & EscapeForSQL(AbbreviatedMaterial) & "'"

                If ComponentPart_CheckIfAnswerValid(Criteria, dt) = True Then
                    IsNotNA = True
                    MatCol.Visible = True
                End If
            Next
            If IsNotNA = True Then Material.Visible = True
        End If
        Call ValidateCurrentQuestion(Material, Nothing)

        ' The Material selection is the last attribute filter before ADA.
        AbbreviatedMaterial = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Material", True, "")

        '//Determine ADA Universal Design by attribute selection
        IsNotNA = False
        If Not ADA Is Nothing Then
            ADA.Answers.HideAllAnswers()
            sql = "SELECT [ADA Universal Design Approved] FROM [Milenix_CompParts_DoorHandleSets]"
            sql &= " WHERE [Associated Products] LIKE '" & EscapeForSQL(CheckSeries) & "%'"
            sql &= " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeSelection_Window) & "'"
            sql &= " AND [Handle Set Component Part] = '" & EscapeForSQL(HandleSetComponentPartSelection_Window) & "'"
            sql &= " AND [Individual Part] = '" & EscapeForSQL(IndividualPartSelection) & "'"
            sql &= " AND [Active Panel] = '" & EscapeForSQL(ActivePanelSelection) & "'"
            sql &= " AND [Panel Thickness] = '" & EscapeForSQL(PanelThicknessSelection) & "'"
            sql &= " AND [Panel Hinging] = '" & EscapeForSQL(PanelHandingF) & "'"
            sql &= " AND [Door Handle Type] = '" & EscapeForSQL(AbbreviatedADA) & "'"
            If AbbreviatedSecondaryColor <> "" Then sql &= " AND [Door Escutcheon Plate] = '" & EscapeForSQL(AbbreviatedSecondaryColor) & "'"
            sql &= " AND [Color] = '" & EscapeForSQL(AbbreviatedPrimaryColor) & "'"
            sql &= " AND [Material] = '" & EscapeForSQL(AbbreviatedMaterial) & "'"
            sql &= " GROUP BY [ADA Universal Design Approved]"

            dt = Nothing
            FillAttributeDataset(sql, dt)

            For Each ADACol As Answer In ADA.Answers
                ADASelection = ADACol.BackendName
                Criteria = "[ADA Universal Design Approved] = '" & EscapeForSQL(ADASelection) & "'"

                If ComponentPart_CheckIfAnswerValid(Criteria, dt) = True Then
                    IsNotNA = True
                    ADACol.Visible = True
                End If
            Next
            If IsNotNA = True Then ADA.Visible = True
        End If
        Call ValidateCurrentQuestion(ADA, Nothing)

        ' Quantity has no table column; it is only made visible and validated.
        If Not Quantity Is Nothing Then Quantity.Visible = True
        Call ValidateCurrentQuestion(Quantity, Nothing)
        ' This ADA selection is the last filter applied to the part-number query.
        ADASelection = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "ADA Universal Design Approved", True, "")
        '//Determine part # by attribute selection
        If Not PartNumber Is Nothing And Not BasePartNumber Is Nothing Then

            PartNumber.Answers.HideAllAnswers()
            BasePartNumber.Answers.HideAllAnswers()

            IsNotNA_W = False
            IsNotNA = False
            selectedPartNumber = ""
            Profile = ""

            sql = "SELECT [Part Number] FROM [Milenix_CompParts_DoorHandleSets]"
            ' Rows with an empty part number are excluded, and only the first returned row is
            ' used. The query has no ORDER BY, so when several rows match, which comes first
            ' depends on the data source.
            sql &= " WHERE [Part Number] <> ''"
            sql &= " AND [Associated Products] LIKE '" & EscapeForSQL(CheckSeries) & "%'"
            sql &= " AND [Hardware Type] = '" & EscapeForSQL(HardwareTypeSelection_Window) & "'"
            sql &= " AND [Handle Set Component Part] = '" & EscapeForSQL(HandleSetComponentPartSelection_Window) & "'"
            sql &= " AND [Individual Part] = '" & EscapeForSQL(IndividualPartSelection) & "'"
            sql &= " AND [Active Panel] = '" & EscapeForSQL(ActivePanelSelection) & "'"
            sql &= " AND [Panel Thickness] = '" & EscapeForSQL(PanelThicknessSelection) & "'"
            sql &= " AND [Panel Hinging] = '" & EscapeForSQL(PanelHandingF) & "'"
            sql &= " AND [Door Handle Type] = '" & EscapeForSQL(AbbreviatedADA) & "'"
            If AbbreviatedSecondaryColor <> "" Then sql &= " AND [Door Escutcheon Plate] = '" & EscapeForSQL(AbbreviatedSecondaryColor) & "'"
            sql &= " AND [Color] = '" & EscapeForSQL(AbbreviatedPrimaryColor) & "'"
            sql &= " AND [Material] = '" & EscapeForSQL(AbbreviatedMaterial) & "'"
            sql &= " AND [ADA Universal Design Approved] = '" & EscapeForSQL(ADASelection) & "'"

            dt = Nothing
            FillAttributeDataset(sql, dt)

            If dt Is Nothing = False Then
                If dt.Rows.Count > 0 Then
                    IsNotNA_W = True
                    IsNotNA = True
                    ' Both flags are set as soon as one row exists. They later decide whether the
                    ' part number, profile and description are filled.
                    selectedPartNumber = dt.Rows(0)("Part Number").ToString

                    If selectedPartNumber <> "" Then

                        ' Profile comes from a second table, looked up by the exact unstripped
                        ' part number. With no row there, Profile stays empty but is still written
                        ' to ProfileNumber below.
                        sql = "SELECT [Profile] FROM [Milenix_CompParts]"
                        sql &= " WHERE [Part Number] = '" & EscapeForSQL(selectedPartNumber) & "'"
                        dt = Nothing
                        FillAttributeDataset(sql, dt)

                        If Not dt Is Nothing Then
                            If dt.Rows.Count > 0 Then
                                Profile = dt.Rows(0)("Profile").ToString
                            End If

                        End If
                    End If
                End If
            End If

            If IsNotNA_W = True Then

                PartNumber.Visible = True

                ' BasePartNumber receives the full number before any suffix is stripped. For
                ' example, it keeps "ABC-OS" while PartNumber shows "ABC".
                If Not BasePartNumber Is Nothing Then BasePartNumber.CurrentStringValue = selectedPartNumber

                If Not PartNumber Is Nothing Then

                    ' Only the first suffix found among -OS, -IS and -VL218, checked in that
                    ' order, is handled, and Replace removes every occurrence of it. For example,
                    ' "ABC-OS-IS" becomes "ABC-IS".
                    If selectedPartNumber.Contains("-OS") Then
                        selectedPartNumber = Replace(selectedPartNumber, "-OS", "")
                    ElseIf selectedPartNumber.Contains("-IS") Then
                        selectedPartNumber = Replace(selectedPartNumber, "-IS", "")
                    ElseIf selectedPartNumber.Contains("-VL218") Then
                        selectedPartNumber = Replace(selectedPartNumber, "-VL218", "")
                    End If
                    PartNumber.CurrentStringValue = selectedPartNumber

                    PartNumber.Locked = True
                    PartNumber.CommonLocked = CommonLock.Unspecified

                    ' PKOtherPartData yields a pipe-delimited record for the stripped number;
                    ' field 0 is read as the description and field 3 as the lead time. For
                    ' example, "Desc|a|b|5" has UBound 3, so the description is used, but the lead
                    ' time needs at least five fields.
                    Dim ManipulatePartNumber As String() = Split(PKOtherPartData(SourceWindow, selectedPartNumber), "|")

                    'PRODUCT DESCRIPTION
                    If UBound(ManipulatePartNumber) > 0 Then
                        Dim partdesc As String = Trim(ManipulatePartNumber(0))
                        ' "UNKNOWN" or a blank field leaves PartDescription as it was.
                        If partdesc <> "UNKNOWN" And partdesc <> "" Then
                            PartDescription.Visible = True
                            PartDescription.CurrentStringValue = partdesc
                            PartDescription.Locked = True
                            PartDescription.CommonLocked = CommonLock.Unspecified
                        End If
                    End If

                    If UBound(ManipulatePartNumber) > 3 Then
                        Dim partLT As String = Trim(ManipulatePartNumber(3))
                        ' "UNKNOWN" or "0" leaves PartLeadtime untouched. Any other text is
                        ' converted with CSng.
                        If partLT <> "UNKNOWN" And partLT <> "0" Then
                            PartLeadtime.Visible = True
                            PartLeadtime.CurrentFloatValue = CSng(partLT)
                            PartLeadtime.Locked = True
                            PartLeadtime.CommonLocked = CommonLock.Unspecified
                        End If
                    End If

                    ' For the two named placeholder numbers starting "Hardware-", the description
                    ' is rebuilt from the selections and replaces any lookup text. The first
                    ' builds handle type, panel wording, then color; for example, "Lever",
                    ' Inactive Panel and "Black" give "Lever Patio Black". Other placeholders keep
                    ' the lookup description, and so do panel values other than the three listed.
                    If selectedPartNumber.StartsWith("Hardware-") Then
                        If selectedPartNumber = "Hardware-Baldwin" Then
                            If ActivePanelSelection = "Active Panel" Then
                                PartDescription.CurrentStringValue = AbbreviatedADA & " Active/Entry " & AbbreviatedPrimaryColor
                            ElseIf ActivePanelSelection = "Inactive Panel" Then
                                PartDescription.CurrentStringValue = AbbreviatedADA & " Patio " & AbbreviatedPrimaryColor
                            ElseIf ActivePanelSelection = "Fixed Panel" Then
                                PartDescription.CurrentStringValue = AbbreviatedADA & " Full Dummy " & AbbreviatedPrimaryColor
                            End If
                        ElseIf selectedPartNumber = "Hardware-AshleyNorton" Then
                            If ActivePanelSelection = "Active Panel" Then
                                ' VB And binds tighter than Or, so this reads (Left and Inswing)
                                ' or (Right and Outswing), and both map to Right wording. For
                                ' example, Left hinging on an Outswing operation gives Left. A
                                ' hinging value such as "Stationary" sets no text. An empty
                                ' escutcheon leaves two spaces after the handle name.
                                If PanelHandingF = "Left" And UnitOperationSelection.Contains("Inswing") Or PanelHandingF = "Right" And UnitOperationSelection.Contains("Outswing") Then
                                    PartDescription.CurrentStringValue = AbbreviatedADA & " " & AbbreviatedSecondaryColor & " Active Right " & AbbreviatedPrimaryColor
                                ElseIf PanelHandingF = "Right" And UnitOperationSelection.Contains("Inswing") Or PanelHandingF = "Left" And UnitOperationSelection.Contains("Outswing") Then
                                    PartDescription.CurrentStringValue = AbbreviatedADA & " " & AbbreviatedSecondaryColor & " Active Left " & AbbreviatedPrimaryColor
                                End If
                            ElseIf ActivePanelSelection = "Inactive Panel" Then
                                If PanelHandingF = "Left" And UnitOperationSelection.Contains("Inswing") Or PanelHandingF = "Right" And UnitOperationSelection.Contains("Outswing") Then
                                    PartDescription.CurrentStringValue = AbbreviatedADA & " " & AbbreviatedSecondaryColor & " InActive Right " & AbbreviatedPrimaryColor
                                ElseIf PanelHandingF = "Right" And UnitOperationSelection.Contains("Inswing") Or PanelHandingF = "Left" And UnitOperationSelection.Contains("Outswing") Then
                                    PartDescription.CurrentStringValue = AbbreviatedADA & " " & AbbreviatedSecondaryColor & " InActive Left " & AbbreviatedPrimaryColor
                                End If
                            ElseIf ActivePanelSelection = "Fixed Panel" Then
                                If PanelHandingF = "Left" And UnitOperationSelection.Contains("Inswing") Or PanelHandingF = "Right" And UnitOperationSelection.Contains("Outswing") Then
                                    PartDescription.CurrentStringValue = AbbreviatedADA & " " & AbbreviatedSecondaryColor & " Full Dummy Right " & AbbreviatedPrimaryColor
                                ElseIf PanelHandingF = "Right" And UnitOperationSelection.Contains("Inswing") Or PanelHandingF = "Left" And UnitOperationSelection.Contains("Outswing") Then
                                    PartDescription.CurrentStringValue = AbbreviatedADA & " " & AbbreviatedSecondaryColor & " Full Dummy Left " & AbbreviatedPrimaryColor
                                End If
                            End If
                        End If

                        'Thick panels need the extended cylinder.
                        If PanelThicknessSelection = "2 1/4""" Or PanelThicknessSelection = "2 1/8""" Then
                            ' Only placeholder numbers reach this check. The suffix is appended to
                            ' whatever description stands here, including the lookup text when no
                            ' branch above rewrote it.
                            PartDescription.CurrentStringValue = PartDescription.CurrentStringValue & " (Includes Extended Cylinder/Screws)"
                        End If
                    End If
                End If

            End If
            ' PartNumber is shown whether or not a row was found.
            PartNumber.Visible = True
            ' With no matching row, the part number becomes a fixed message, so the locked
            ' PartNumber question is never left blank. BasePartNumber, the profile and the
            ' description are not written in that case.
            If IsNotNA = False Then
                selectedPartNumber = "Part Not in Sharepoint - Contact Customer Service"
                IsNotNA = True
            End If
            If Not PartNumber Is Nothing Then
                PartNumber.CurrentStringValue = selectedPartNumber
                PartNumber.Locked = True
                PartNumber.CommonLocked = CommonLock.Unspecified
            End If
            ' The profile is written only when a part row was found, even if the profile lookup
            ' itself returned nothing.
            If IsNotNA_W = True Then
                ProfileNumber.Visible = True
                If Not ProfileNumber Is Nothing Then
                    ProfileNumber.CurrentStringValue = Profile
                    ProfileNumber.Locked = True
                    ProfileNumber.CommonLocked = CommonLock.Unspecified
                End If
            End If
        End If
        ' These validations run after every value above has been written, so each question is
        ' checked against its final value.
        Call ValidateCurrentQuestion(PartNumber, Nothing)
        Call ValidateCurrentQuestion(BasePartNumber, Nothing)
        Call ValidateCurrentQuestion(PartDescription, Nothing)
        Call ValidateCurrentQuestion(PartLeadtime, Nothing)
        Call ValidateCurrentQuestion(ProfileNumber, Nothing)
        'Determine if key alike option should be available
        Dim ActivePanelKeyBoolean, FoldingDoor, SlidingDoor As Boolean
        ' Key-alike rules for a non-sliding handle set: stationary hinging or a fixed panel gets
        ' no key, and neither does an inactive Left/Right panel. An active Left/Right panel gets
        ' one unless the handle is "Construction". Any other combination, such as empty hinging,
        ' gets one unless the handle is Construction or Flush Pull.
        ActivePanelKeyBoolean = False
        FoldingDoor = False
        SlidingDoor = False

        ' Trace: "Exterior Swinging Door Inswing", Door Handle Set, Left, Active Panel and handle
        ' "Lever" set the flag True. Neither the folding nor the lift-and-slide override matches,
        ' so KeyAlike is shown.
        If UnitOperationSelection <> "Sliding Door" Then
            If HardwareTypeSelection_Window = "Door Handle Set" Then
                If PanelHandingF = "Stationary" Or ActivePanelSelection = "Fixed Panel" Then
                    ActivePanelKeyBoolean = False
                ElseIf (PanelHandingF = "Left" Or PanelHandingF = "Right") And ActivePanelSelection = "Inactive Panel" Then
                    ActivePanelKeyBoolean = False
                ElseIf (PanelHandingF = "Left" Or PanelHandingF = "Right") And ActivePanelSelection = "Active Panel" Then
                    If AbbreviatedADA <> "Construction" Then
                        ActivePanelKeyBoolean = True
                    End If
                ElseIf AbbreviatedADA <> "Construction" And AbbreviatedADA <> "Flush Pull" Then
                    ActivePanelKeyBoolean = True
                End If
            ElseIf HardwareTypeSelection_Window = "Door Handle Set Component" Then
                ' For components, a key cylinder qualifies unless the individual part mentions
                ' "Half". A handle extension with lock cylinder qualifies only for a "Full Lock"
                ' individual part. The same two tests repeat for sliding doors below.
                If HandleSetComponentPartSelection_Window = "Key Cylinder" And (Not IndividualPartSelection.Contains("Half")) Then
                    ActivePanelKeyBoolean = True
                ElseIf HandleSetComponentPartSelection_Window = "Handle Extension and Lock Cylinder" And (IndividualPartSelection.Contains("Full Lock")) Then
                    ActivePanelKeyBoolean = True
                End If
            End If
            ' The folding and lift-and-slide overrides run after the rules above and can only
            ' clear the flag for the handle types listed. "Stile Lock" is matched as a substring;
            ' the others are matched exactly.
            If UnitOperationSelection = "Folding Door" Then
                If AbbreviatedADA = "Flush Pull" Or AbbreviatedADA.Contains("Stile Lock") Or AbbreviatedADA = "Concealed Shoot Bolts" Or AbbreviatedADA = "Flush Bolts" Then
                    ActivePanelKeyBoolean = False
                End If
            ElseIf UnitOperationSelection = "Lift and Slide Door" Then
                If AbbreviatedADA = "Edge Pull" Or AbbreviatedADA = "Flush Folding Handle w/ Finger Pull" Or AbbreviatedADA = "Flush Folding Interior Handle" Then
                    ActivePanelKeyBoolean = False
                End If
            End If

        ElseIf UnitOperationSelection = "Sliding Door" Then
            If HardwareTypeSelection_Window = "Door Handle Set" Then
                ' For a sliding-door handle set, the flag depends only on the handle type name: it
                ' must contain the keyed marker (with or without a space after "w/") or the third
                ' listed substring.
                If AbbreviatedADA.Contains("w/Keyed") = True Or AbbreviatedADA.Contains("w/ Keyed") = True Or AbbreviatedADA.Contains("Schlage") = True Then
                    ActivePanelKeyBoolean = True
                End If



            ElseIf HardwareTypeSelection_Window = "Door Handle Set Component" Then
                If HandleSetComponentPartSelection_Window = "Key Cylinder" And (Not IndividualPartSelection.Contains("Half")) Then
                    ActivePanelKeyBoolean = True
                ElseIf (HandleSetComponentPartSelection_Window = "Handle Extension and Lock Cylinder" And (IndividualPartSelection.Contains("Full Lock"))) Then
                    ActivePanelKeyBoolean = True
                End If
            End If
        End If
        ' Nothing in this routine sets KeyAlike hidden. When the flag is False, its visibility is
        ' left as it was before validation.
        If ActivePanelKeyBoolean = True Then
            KeyAlike.Visible = True
        End If

        Call ValidateCurrentQuestion(KeyAlike, Nothing)
    End Sub

#End Region

End Class
