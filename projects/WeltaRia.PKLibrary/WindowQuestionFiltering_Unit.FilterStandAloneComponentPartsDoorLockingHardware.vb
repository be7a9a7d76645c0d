' Narrows a chain of component-part questions for stand-alone door locking hardware, then fills in
' the matching part number, profile, description and lead time. Work starts only when the fifteen
' required questions exist and the window is a stand-alone door locking hardware case. Client
' groupings and user security data decide which restricted series stay offered. The chosen series
' and operation then form a prefix that every later query matches against associated products.
' Each later question is filtered by a query that repeats every earlier selection, then validated,
' and its value is read before the next question is filtered, so the stages must run in this
' order.
Option Strict Off
Option Explicit On

Imports TormeVex

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

    ''' <summary>
    ''' The questions arrive ByRef, but only their properties and answers are changed here and no
    ''' reference is reassigned. SourceWindow supplies the current back-end values that are read
    ''' between stages.
    ''' </summary>
    Private Sub FilterStandAloneComponentPartsDoorLockingHardware(ByVal SourceWindow As WeltaRia.AWindow, ByRef Series As Question, ByRef UnitOperation As Question, ByRef HardwareComponentPart As Question, ByRef DoorHardware As Question, ByRef IndividualPart As Question, ByRef DoorHeight As Question, ByRef HandleHeight54 As Question, ByRef Backset As Question, ByRef Color As Question, ByRef Material As Question, ByRef ADA As Question, ByRef Quantity As Question, ByRef PartNumber As Question, ByRef BasePartNumber As Question, ByRef ProfileNumber As Question, ByRef PartDescription As Question, ByRef PartLeadtime As Question)

        ' Only these fifteen questions are checked here. If any is missing, no answer visibility
        ' or value is touched.
        If Series Is Nothing Then Exit Sub
        If UnitOperation Is Nothing Then Exit Sub
        If HardwareComponentPart Is Nothing Then Exit Sub
        If DoorHardware Is Nothing Then Exit Sub
        If IndividualPart Is Nothing Then Exit Sub
        If DoorHeight Is Nothing Then Exit Sub
        If HandleHeight54 Is Nothing Then Exit Sub
        If Backset Is Nothing Then Exit Sub
        If Color Is Nothing Then Exit Sub
        If Material Is Nothing Then Exit Sub
        If ADA Is Nothing Then Exit Sub
        If Quantity Is Nothing Then Exit Sub
        If PartNumber Is Nothing Then Exit Sub
        If BasePartNumber Is Nothing Then Exit Sub
        If ProfileNumber Is Nothing Then Exit Sub

        ' The stand-alone test comes after the null checks. A window that is not a stand-alone
        ' door locking hardware case leaves every question unchanged.
        Dim bIsStandAloneDoorLockingHardware As Boolean = CSSharedFunctions.CC_IsStandAloneComponentPartsDoorLockingHardware(SourceWindow)
        Dim bIsUserOnDevServer As Boolean = CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow)
        If Not bIsStandAloneDoorLockingHardware Then Exit Sub

        Dim bSlidingDoor As Boolean
        Dim bFoldingDoor As Boolean

        Dim bHasFixed As Boolean
        Dim bHasDoorDimensionConst As Boolean
        Dim bHasSashConst As Boolean
        Dim bHasCombination As Boolean
        Dim bHasComboGrid As Boolean

        Dim bHasGridDesign As Boolean
        Dim bHasRemovableGrid As Boolean

        Dim bHasGrilles As Boolean
        Dim bHasAddASIgrids As Boolean
        Dim bHasUnitOperation As Boolean

        Dim bHasItemFilteredOut As Boolean

        Dim bIsComponentParts As Boolean

        Dim sSql As String
        Dim sAnswer As String

        Dim sOperation As String
        Dim sPartDescription As String
        Dim sPartLeadtime As String

        Dim sHardwareComponentPart As String
        Dim sDoorHardware As String
        Dim sIndividualPart As String
        Dim sDoorHeight As String
        Dim sHandleHeight54 As String
        Dim sBackset As String
        Dim sColor As String
        Dim sMaterial As String
        Dim sADA As String

        Dim sUnitSeries As String
        Dim sSearchString As String

        Dim sSashOperation As String

        Dim sBackupCombinationConstruction As String

        Dim sBackupSeries As String
        Dim sBackupOperation As String

        Dim sBackupSashConstruction As String

        Dim sBackupElevation As String
        Dim sBackupGrilleProfile As String
        Dim sBackupFrameConstruction As String

        Dim sBackupFinish As String
        Dim sBackupAddASIgrids As String
        Dim sBackupNumberOfLites As String
        Dim sBackupGridPattern As String

        Dim ForgentCG As Boolean
        Dim VlOnlyCG As Boolean
        Dim VivanteCG As Boolean
        Dim TeutonicCG As Boolean

        Dim aCompProductFilter As CommonLibrary.ClientGrouping
        Dim aCompProductFilter2 As CommonLibrary.ClientGrouping
        Dim aCompProductFilter3 As CommonLibrary.ClientGrouping
        Dim aCompProductFilter4 As CommonLibrary.ClientGrouping

        ' Each of the four group flags starts False and turns True if any client grouping carries
        ' one of its integration IDs. Every grouping is scanned, so order and duplicates do not
        ' matter. A missing clientInfo or Groupings list leaves the flag False.
        ForgentCG = False
        If Not clientInfo Is Nothing AndAlso Not clientInfo.Groupings Is Nothing Then
            For Each aCompProductFilter In clientInfo.Groupings
                If aCompProductFilter.IntegrationID = "FORGENT" Then
                    ForgentCG = True
                End If
            Next
        End If

        'Check to see if they are a Forgent user
        If Not Me.LibraryObject Is Nothing AndAlso Not Me.LibraryObject.UserObject Is Nothing AndAlso Not Me.LibraryObject.UserObject.SecurityXML Is Nothing Then
            ' A substring match on the user's security XML grants the same flag as the grouping,
            ' so either source is enough. This check can only set the flag, never clear it.
            If Me.LibraryObject.UserObject.SecurityXML.Contains("Milenix_CanAccessForgentByUser") Then
                ForgentCG = True
            End If
        End If


        VlOnlyCG = False
        If Not clientInfo Is Nothing AndAlso Not clientInfo.Groupings Is Nothing Then
            For Each aCompProductFilter2 In clientInfo.Groupings
                ' Either of two integration IDs sets this flag. Or evaluates both comparisons,
                ' which has no side effects here.
                If aCompProductFilter2.IntegrationID = "VLONLY" Or aCompProductFilter2.IntegrationID = "VISTA" Then
                    VlOnlyCG = True
                End If
            Next
        End If

        VivanteCG = False
        If Not clientInfo Is Nothing AndAlso Not clientInfo.Groupings Is Nothing Then
            For Each aCompProductFilter3 In clientInfo.Groupings
                If aCompProductFilter3.IntegrationID = "VIVANTE" Then
                    VivanteCG = True
                End If
            Next
        End If

        TeutonicCG = False
        If Not clientInfo Is Nothing AndAlso Not clientInfo.Groupings Is Nothing Then
            For Each aCompProductFilter4 In clientInfo.Groupings
                ' Either of two IDs sets this flag. The numeric-looking ID is compared as text
                ' like the others.
                If aCompProductFilter4.IntegrationID = "TTONLY" Or aCompProductFilter4.IntegrationID = "4500" Then
                    TeutonicCG = True
                End If
            Next
        End If

        'Reset the Series to hidden
        bHasItemFilteredOut = False
        If Not Series Is Nothing Then
            ' Every series answer is hidden first and shown again only if it passes the checks
            ' below, so visibility left from an earlier run does not carry over.
            Series.HideAllAnswers()

            'Get all of the Part's Associated Products, and determine which ones should be True Comp Parts to start with
            sSql = "SELECT [Associated Products] FROM [Milenix_CompParts_DoorLockingHardware]"
            ' The grouped query returns each distinct associated-products value of the door
            ' locking hardware table once, with no WHERE clause. The series list is therefore
            ' tested against everything the table offers.
            sSql = sSql & " GROUP BY [Associated Products]"

            Dim dtReference1 As DataTable = Nothing

            FillAttributeDataset(sSql, dtReference1)


            For Each Item As WeltaRia.Answer In Series.Answers
                sAnswer = Item.BackendName
                ' An answer whose back-end name contains a restricted brand substring becomes the
                ' N/A marker when its group flag is False, which skips it below. The four checks
                ' are independent, so one hit is enough to drop the answer.
                If sAnswer.Contains("Forgent") And ForgentCG = False Then
                    sAnswer = "N/A"
                End If
                If sAnswer.Contains("Teutonic") And TeutonicCG = False Then
                    sAnswer = "N/A"
                End If
                If sAnswer.Contains("VistaLuxe") And VlOnlyCG = False Then
                    sAnswer = "N/A"
                End If
                If sAnswer.Contains("Vivante") And VivanteCG = False Then
                    sAnswer = "N/A"
                End If
                ' Answers whose back-end name is already N/A are skipped the same way as those
                ' marked above.
                If sAnswer <> "N/A" Then

                    ' The answer is matched as a prefix: answer S1 passes when some
                    ' associated-products value starts with S1, for example S1 Sliding Door. The
                    ' filter string and the fetched table go to ComponentPart_CheckIfAnswerValid,
                    ' which makes the decision.
                    sSearchString = "[Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(sAnswer) & "%'"

                    If ComponentPart_CheckIfAnswerValid(sSearchString, dtReference1) Then
                        bHasItemFilteredOut = True
                        Item.Visible = True
                    End If
                End If
            Next

            'Set the Series Visible / Invisible
            If bHasItemFilteredOut = True Then
                ' Visible is only ever set True here. When no answer passed, the question keeps
                ' whatever Visible value it already had.
                Series.Visible = True
            End If

        End If

        ' Validation runs before the series value is read. The read below therefore sees the
        ' selection as it stands after the visibility changes.
        Me.ValidateCurrentQuestion(Series)

        sUnitSeries = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Component Series")
        ' sBackupSeries keeps the question's own value for the operation filter, even when
        ' sUnitSeries is replaced by the window's series name below.
        sBackupSeries = sUnitSeries


        bIsComponentParts = CSSharedFunctions.CC_IsComponentPartsFromUnit(SourceWindow)
        'Do for Component Parts

        If bIsComponentParts Then
            ' For component parts taken from a unit, the series comes from the parent window, and
            ' only that answer is left visible. The later cascade prefix uses this value, while
            ' the operation filter still uses sBackupSeries.
            sUnitSeries = SourceWindow.SeriesName

            If Not Series Is Nothing Then
                Series.HideAllAnswers()
                'Show Parent's Series
                Series.Answers.SetVisible(True, sUnitSeries)

            End If
        End If
        If Not UnitOperation Is Nothing Then
            'Reset the UnitOperation to hidden
            UnitOperation.HideAllAnswers()
        End If
        'Get the Unit's Series_Operation
        'Filter Unit Operation questions
        sSql = "SELECT [Associated Products] FROM [Milenix_CompParts_DoorLockingHardware]"
        ' Only associated-products values that start with the chosen series are fetched, so each
        ' operation answer is tested against rows for that series alone.
        sSql = sSql & " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(sBackupSeries) & "%'"
        sSql = sSql & " GROUP BY [Associated Products]"

        Dim dtReference2 As DataTable = Nothing

        FillAttributeDataset(sSql, dtReference2)

        For Each Item As WeltaRia.Answer In UnitOperation.Answers
            sOperation = Item.BackendName
            If sOperation <> "N/A" Then

                ' Series and operation are joined with one space and matched as a prefix. Series
                ' S1 and operation Sliding Door give LIKE 'S1 Sliding Door%'.
                sSearchString = "[Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL((sBackupSeries & " " & sOperation)) & "%'"

                If ComponentPart_CheckIfAnswerValid(sSearchString, dtReference2) Then
                    bHasUnitOperation = True
                    Item.Visible = True
                End If
            End If
        Next

        'Set the Unit Operation Visible / Invisible
        If bHasUnitOperation = True Then
            UnitOperation.Visible = True
        End If

        Me.ValidateCurrentQuestion(UnitOperation)

        ' This is read before the component-parts override below. When that override forces an
        ' operation from the parent unit, it is validated and read again there.
        sBackupOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit Operation")


        If bIsComponentParts Then
            bSlidingDoor = CSSharedFunctions.CC_IsSlidingDoor(SourceWindow)
            bFoldingDoor = CSSharedFunctions.CC_IsFoldingDoor(SourceWindow)
            'Check if the Unit.Operation value has "Inswing" or "Outswing" in it
            Dim unitOpValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation")
            Dim sComponentPartsOperationBasedOnUnit As String = ""
            ' Inswing is tested before Outswing, so a value containing both maps to the inswing
            ' door. A value containing neither leaves the string empty.
            If unitOpValue.Contains("Inswing") Then
                sComponentPartsOperationBasedOnUnit = "Exterior Swinging Door Inswing"
            ElseIf unitOpValue.Contains("Outswing") Then
                sComponentPartsOperationBasedOnUnit = "Exterior Swinging Door Outswing"
            End If
            ' The sliding and folding checks come last and replace any swing result. Sliding wins
            ' if both flags are True.
            If bSlidingDoor Then
                sComponentPartsOperationBasedOnUnit = "Sliding Door"
            ElseIf bFoldingDoor Then
                sComponentPartsOperationBasedOnUnit = "Folding Door"
            End If
            ' With an empty result nothing is forced and the operation filtered above stands.
            ' Otherwise only the derived answer stays visible, and the selection is validated and
            ' read again so the prefix below uses it.
            If Not UnitOperation Is Nothing And sComponentPartsOperationBasedOnUnit <> "" Then
                'Hide ALL Unit Operations - then make appropriate ones visible
                UnitOperation.HideAllAnswers()
                UnitOperation.Answers.SetVisible(True, sComponentPartsOperationBasedOnUnit)
                Me.ValidateCurrentQuestion(UnitOperation)
                sBackupOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Unit Operation")
            End If
        End If



        'Find Series_Operation combination
        sSashOperation = sUnitSeries & " " & sBackupOperation

        '==================================================================================================
        'START SERIES FILLING

        'Hide all of the Hardware Component Parts answers
        If Not HardwareComponentPart Is Nothing Then
            ' From here each stage follows one pattern: hide all answers, fetch the distinct
            ' values of its own column under every earlier selection, and show answers whose
            ' back-end name equals one of those values. The question is marked visible if any
            ' answer matched, then validated, and its selection is read for the next stage.
            HardwareComponentPart.HideAllAnswers()
        End If
        'Get the Unit's Series_Operation
        'Filter Hardware Component Part
        sSql = "SELECT [Hardware Component Part] FROM [Milenix_CompParts_DoorLockingHardware]"
        ' sSashOperation is the series, one space, then the operation. With series S1 and
        ' operation Sliding Door, every stage keeps only rows whose associated products start with
        ' S1 Sliding Door. Because it is built from sUnitSeries, in component-parts mode it
        ' follows the window's series.
        sSql = sSql & " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(sSashOperation) & "%'"
        sSql = sSql & " GROUP BY [Hardware Component Part]"

        Dim dtReference3 As DataTable = Nothing

        FillAttributeDataset(sSql, dtReference3)

        For Each Item As WeltaRia.Answer In HardwareComponentPart.Answers
            sHardwareComponentPart = Item.BackendName
            If sHardwareComponentPart <> "N/A" Then

                ' Here and in every later stage the answer test is exact equality on the column,
                ' unlike the prefix test used for series and operations.
                sSearchString = "[Hardware Component Part] = '" & CSSharedFunctions.EscapeForSQL(sHardwareComponentPart) & "'"

                If ComponentPart_CheckIfAnswerValid(sSearchString, dtReference3) Then
                    bHasCombination = True
                    Item.Visible = True
                End If
            End If
        Next

        'Set the Hardware Component Part Visible / Invisible
        If bHasCombination = True Then
            HardwareComponentPart.Visible = True
        End If

        Me.ValidateCurrentQuestion(HardwareComponentPart)

        ' The chosen hardware component part feeds the WHERE clause of every later stage. Reading
        ' it after validation means those stages filter on the value the question holds once
        ' validation has run.
        sBackupCombinationConstruction = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Hardware Component Part")



        'Hide all of the Door Hardware answers
        If Not DoorHardware Is Nothing Then
            DoorHardware.HideAllAnswers()
        End If
        'Get the Unit's Series_Operation_Hardware Component Part
        'Filter on Door Hardware

        sSql = "SELECT [Door Hardware] FROM [Milenix_CompParts_DoorLockingHardware]"
        sSql = sSql & "WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(sSashOperation) & "%'"

        ' Each stage adds one more equality. The Door Hardware list therefore only offers values
        ' that some row pairs with the chosen hardware component part.
        sSql = sSql & " AND [Hardware Component Part] = '" & CSSharedFunctions.EscapeForSQL(sBackupCombinationConstruction) & "'"
        sSql = sSql & " GROUP BY [Door Hardware]"
        Dim dtReference4 As DataTable = Nothing

        FillAttributeDataset(sSql, dtReference4)

        For Each Item As WeltaRia.Answer In DoorHardware.Answers
            sDoorHardware = Item.BackendName
            If sDoorHardware <> "N/A" Then

                sSearchString = "[Door Hardware] = '" & CSSharedFunctions.EscapeForSQL(sDoorHardware) & "'"

                If ComponentPart_CheckIfAnswerValid(sSearchString, dtReference4) Then
                    bHasGridDesign = True
                    Item.Visible = True
                End If
            End If
        Next

        'Set the Door Hardware Visible / Invisible
        If bHasGridDesign = True Then
            DoorHardware.Visible = True
        End If

        Me.ValidateCurrentQuestion(DoorHardware)
        ' sBackupElevation holds the chosen Door Hardware value, which every following stage
        ' compares against the Door Hardware column.
        sBackupElevation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Door Hardware")


        'Hide all of the Individual Part answers
        If Not IndividualPart Is Nothing Then
            IndividualPart.HideAllAnswers()
        End If
        'Get the Unit's Series_Operation_Hardware Component Part_Door Hardware
        'Filter on Individual Part

        sSql = "SELECT [Individual Part] FROM [Milenix_CompParts_DoorLockingHardware]"
        sSql = sSql & " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(sSashOperation) & "%'"
        sSql = sSql & " AND [Hardware Component Part] = '" & CSSharedFunctions.EscapeForSQL(sBackupCombinationConstruction) & "'"
        sSql = sSql & " AND [Door Hardware] = '" & CSSharedFunctions.EscapeForSQL(sBackupElevation) & "'"
        sSql = sSql & " GROUP BY [Individual Part]"
        Dim dtReference5 As DataTable = Nothing
        FillAttributeDataset(sSql, dtReference5)

        For Each Item As WeltaRia.Answer In IndividualPart.Answers
            sIndividualPart = Item.BackendName
            If sIndividualPart <> "N/A" Then

                sSearchString = "[Individual Part] = '" & CSSharedFunctions.EscapeForSQL(sIndividualPart) & "'"

                If ComponentPart_CheckIfAnswerValid(sSearchString, dtReference5) Then
                    bHasGrilles = True
                    Item.Visible = True
                End If
            End If
        Next

        'Set the Individual Part Visible / Invisible
        If bHasGrilles = True Then
            IndividualPart.Visible = True
        End If

        Me.ValidateCurrentQuestion(IndividualPart)
        ' sBackupGrilleProfile holds the chosen Individual Part, which joins the filter from the
        ' Door Height stage onward.
        sBackupGrilleProfile = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Individual Part")

        'Hide all of the Door Height answers
        If Not DoorHeight Is Nothing Then
            DoorHeight.HideAllAnswers()
        End If
        'Get the Unit's Series_Operation_Hardware Component Part_Door Hardware_Individual Part
        'Filter on Door Height
        sSql = "SELECT [Door Height] FROM [Milenix_CompParts_DoorLockingHardware]"
        sSql = sSql & " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(sSashOperation) & "%'"
        sSql = sSql & " AND [Hardware Component Part] = '" & CSSharedFunctions.EscapeForSQL(sBackupCombinationConstruction) & "'"
        sSql = sSql & " AND [Door Hardware] = '" & CSSharedFunctions.EscapeForSQL(sBackupElevation) & "'"
        sSql = sSql & " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(sBackupGrilleProfile) & "'"
        sSql = sSql & " GROUP BY [Door Height]"
        Dim dtReference6 As DataTable = Nothing
        FillAttributeDataset(sSql, dtReference6)

        For Each Item As WeltaRia.Answer In DoorHeight.Answers
            sDoorHeight = Item.BackendName
            If sDoorHeight <> "N/A" Then

                sSearchString = "[Door Height] = '" & CSSharedFunctions.EscapeForSQL(sDoorHeight) & "'"

                If ComponentPart_CheckIfAnswerValid(sSearchString, dtReference6) Then
                    bHasDoorDimensionConst = True
                    Item.Visible = True
                End If
            End If
        Next

        'Set the Door Height Visible / Invisible
        If bHasDoorDimensionConst = True Then
            DoorHeight.Visible = True
        End If

        Me.ValidateCurrentQuestion(DoorHeight)
        ' sBackupFrameConstruction holds the chosen Door Height, which joins the filter from the
        ' lock height stage onward.
        sBackupFrameConstruction = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Door Height")

        'Hide all of the 54" Lock Height answers
        If Not HandleHeight54 Is Nothing Then
            HandleHeight54.HideAllAnswers()
        End If
        'Get the Unit's Series_Operation_Hardware Component Part_Door Hardware_Individual Part_Door Height
        'Filter on 54" Lock Height
        sSql = "SELECT [54"" Lock Height] FROM [Milenix_CompParts_DoorLockingHardware]"
        sSql = sSql & " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(sSashOperation) & "%'"
        sSql = sSql & " AND [Hardware Component Part] = '" & CSSharedFunctions.EscapeForSQL(sBackupCombinationConstruction) & "'"
        sSql = sSql & " AND [Door Hardware] = '" & CSSharedFunctions.EscapeForSQL(sBackupElevation) & "'"
        sSql = sSql & " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(sBackupGrilleProfile) & "'"
        sSql = sSql & " AND [Door Height] = '" & CSSharedFunctions.EscapeForSQL(sBackupFrameConstruction) & "'"
        sSql = sSql & " GROUP BY [54"" Lock Height]"
        Dim dtReference7 As DataTable = Nothing
        FillAttributeDataset(sSql, dtReference7)

        For Each Item As WeltaRia.Answer In HandleHeight54.Answers
            sHandleHeight54 = Item.BackendName
            If sHandleHeight54 <> "N/A" Then

                sSearchString = "[54"" Lock Height] = '" & CSSharedFunctions.EscapeForSQL(sHandleHeight54) & "'"

                If ComponentPart_CheckIfAnswerValid(sSearchString, dtReference7) Then
                    bHasSashConst = True
                    Item.Visible = True
                End If
            End If
        Next

        'Set the 54" Lock Height Visible / Invisible
        If bHasSashConst = True Then
            HandleHeight54.Visible = True
        End If

        Me.ValidateCurrentQuestion(HandleHeight54)
        ' The question name uses the same doubled quote to reach 54" Lock Height.
        ' sBackupSashConstruction holds that selection for the Backset stage and those after it.
        sBackupSashConstruction = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "54"" Lock Height")

        'Hide all of the Backset answers
        If Not Backset Is Nothing Then
            Backset.HideAllAnswers()
        End If
        'Get the Unit's Series_Operation_Hardware Component Part_Door Hardware_Individual Part_Door Height_54" Lock Height
        'Filter on Backset
        sSql = "SELECT [Backset] FROM [Milenix_CompParts_DoorLockingHardware]"
        sSql = sSql & " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(sSashOperation) & "%'"
        sSql = sSql & " AND [Hardware Component Part] = '" & CSSharedFunctions.EscapeForSQL(sBackupCombinationConstruction) & "'"
        sSql = sSql & " AND [Door Hardware] = '" & CSSharedFunctions.EscapeForSQL(sBackupElevation) & "'"
        sSql = sSql & " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(sBackupGrilleProfile) & "'"
        sSql = sSql & " AND [Door Height] = '" & CSSharedFunctions.EscapeForSQL(sBackupFrameConstruction) & "'"
        sSql = sSql & " AND [54"" Lock Height] = '" & CSSharedFunctions.EscapeForSQL(sBackupSashConstruction) & "'"
        sSql = sSql & " GROUP BY [Backset]"
        Dim dtReference8 As DataTable = Nothing
        FillAttributeDataset(sSql, dtReference8)

        For Each Item As WeltaRia.Answer In Backset.Answers
            sBackset = Item.BackendName
            If sBackset <> "N/A" Then

                sSearchString = "[Backset] = '" & CSSharedFunctions.EscapeForSQL(sBackset) & "'"

                If ComponentPart_CheckIfAnswerValid(sSearchString, dtReference8) Then
                    bHasFixed = True
                    Item.Visible = True
                End If
            End If
        Next

        'Set the Backset Visible / Invisible
        If bHasFixed = True Then
            Backset.Visible = True
        End If

        Me.ValidateCurrentQuestion(Backset)
        ' sBackupGridPattern holds the chosen Backset and is passed to the Color, Material, ADA
        ' and part number queries.
        sBackupGridPattern = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Backset")

        'Hide all of the Color answers
        If Not Color Is Nothing Then
            Color.HideAllAnswers()
        End If
        'Get the Unit's Series_Operation_Hardware Component Part_Door Hardware_Individual Part_Door Height_54" Lock Height_Backset
        'Filter on Color
        sSql = "SELECT [Color] FROM [Milenix_CompParts_DoorLockingHardware]"
        sSql = sSql & " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(sSashOperation) & "%'"
        sSql = sSql & " AND [Hardware Component Part] = '" & CSSharedFunctions.EscapeForSQL(sBackupCombinationConstruction) & "'"
        sSql = sSql & " AND [Door Hardware] = '" & CSSharedFunctions.EscapeForSQL(sBackupElevation) & "'"
        sSql = sSql & " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(sBackupGrilleProfile) & "'"
        sSql = sSql & " AND [Door Height] = '" & CSSharedFunctions.EscapeForSQL(sBackupFrameConstruction) & "'"
        sSql = sSql & " AND [54"" Lock Height] = '" & CSSharedFunctions.EscapeForSQL(sBackupSashConstruction) & "'"
        sSql = sSql & " AND [Backset] = '" & CSSharedFunctions.EscapeForSQL(sBackupGridPattern) & "'"
        sSql = sSql & " GROUP BY [Color]"
        Dim dtReference9 As DataTable = Nothing
        FillAttributeDataset(sSql, dtReference9)

        For Each Item As WeltaRia.Answer In Color.Answers
            sColor = Item.BackendName
            If sColor <> "N/A" Then

                sSearchString = "[Color] = '" & CSSharedFunctions.EscapeForSQL(sColor) & "'"

                If ComponentPart_CheckIfAnswerValid(sSearchString, dtReference9) Then
                    bHasComboGrid = True
                    Item.Visible = True
                End If
            End If
        Next

        'Set the Color Visible / Invisible
        If bHasComboGrid = True Then
            Color.Visible = True
        End If

        Me.ValidateCurrentQuestion(Color)
        ' sBackupFinish holds the chosen Color and is passed to the Material, ADA and part number
        ' queries.
        sBackupFinish = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Color")

        'Hide all of the Material answers
        If Not Material Is Nothing Then
            Material.HideAllAnswers()
        End If
        'Get the Unit's Series_Operation_Hardware Component Part_Door Hardware_Individual Part_Door Height_54" Lock Height_Backset_Color
        'Filter on Material
        sSql = "SELECT [Material] FROM [Milenix_CompParts_DoorLockingHardware]"
        sSql = sSql & " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(sSashOperation) & "%'"
        sSql = sSql & " AND [Hardware Component Part] = '" & CSSharedFunctions.EscapeForSQL(sBackupCombinationConstruction) & "'"
        sSql = sSql & " AND [Door Hardware] = '" & CSSharedFunctions.EscapeForSQL(sBackupElevation) & "'"
        sSql = sSql & " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(sBackupGrilleProfile) & "'"
        sSql = sSql & " AND [Door Height] = '" & CSSharedFunctions.EscapeForSQL(sBackupFrameConstruction) & "'"
        sSql = sSql & " AND [54"" Lock Height] = '" & CSSharedFunctions.EscapeForSQL(sBackupSashConstruction) & "'"
        sSql = sSql & " AND [Backset] = '" & CSSharedFunctions.EscapeForSQL(sBackupGridPattern) & "'"
        sSql = sSql & " AND [Color] = '" & CSSharedFunctions.EscapeForSQL(sBackupFinish) & "'"
        sSql = sSql & " GROUP BY [Material]"
        Dim dtReference10 As DataTable = Nothing
        FillAttributeDataset(sSql, dtReference10)

        For Each Item As WeltaRia.Answer In Material.Answers
            sMaterial = Item.BackendName
            If sMaterial <> "N/A" Then

                sSearchString = "[Material] = '" & CSSharedFunctions.EscapeForSQL(sMaterial) & "'"

                If ComponentPart_CheckIfAnswerValid(sSearchString, dtReference10) Then
                    bHasAddASIgrids = True
                    Item.Visible = True
                End If
            End If
        Next

        'Set the Material Visible / Invisible
        If bHasAddASIgrids = True Then
            Material.Visible = True
        End If

        Me.ValidateCurrentQuestion(Material)
        ' sBackupAddASIgrids holds the chosen Material and is passed to the ADA and part number
        ' queries.
        sBackupAddASIgrids = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "Material")

        'Hide all of the ADA answers
        If Not ADA Is Nothing Then
            ' ADA hides answers through its Answers collection. Its filter is the
            ' associated-products prefix plus eight equalities, one for each earlier stage.
            ADA.Answers.HideAllAnswers()

            'Get the Unit's Series_Operation_Hardware Component Part_Door Hardware_Individual Part_Door Height_54" Lock Height_Backset_Color_Material
            'Filter on ADA
            sSql = "SELECT [ADA Universal Design Approved] FROM [Milenix_CompParts_DoorLockingHardware]"
            sSql = sSql & " WHERE [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(sSashOperation) & "%'"
            sSql = sSql & " AND [Hardware Component Part] = '" & CSSharedFunctions.EscapeForSQL(sBackupCombinationConstruction) & "'"
            sSql = sSql & " AND [Door Hardware] = '" & CSSharedFunctions.EscapeForSQL(sBackupElevation) & "'"
            sSql = sSql & " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(sBackupGrilleProfile) & "'"
            sSql = sSql & " AND [Door Height] = '" & CSSharedFunctions.EscapeForSQL(sBackupFrameConstruction) & "'"
            sSql = sSql & " AND [54"" Lock Height] = '" & CSSharedFunctions.EscapeForSQL(sBackupSashConstruction) & "'"
            sSql = sSql & " AND [Backset] = '" & CSSharedFunctions.EscapeForSQL(sBackupGridPattern) & "'"
            sSql = sSql & " AND [Color] = '" & CSSharedFunctions.EscapeForSQL(sBackupFinish) & "'"
            sSql = sSql & " AND [Material] = '" & CSSharedFunctions.EscapeForSQL(sBackupAddASIgrids) & "'"
            sSql = sSql & " GROUP BY [ADA Universal Design Approved]"
            Dim dtReference11 As DataTable = Nothing
            FillAttributeDataset(sSql, dtReference11)

            For Each Item As WeltaRia.Answer In ADA.Answers
                sADA = Item.BackendName
                If sADA <> "N/A" Then

                    sSearchString = "[ADA Universal Design Approved] = '" & CSSharedFunctions.EscapeForSQL(sADA) & "'"

                    If ComponentPart_CheckIfAnswerValid(sSearchString, dtReference11) Then
                        bHasRemovableGrid = True
                        Item.Visible = True
                    End If
                End If
            Next

            'Set the ADA Visible / Invisible
            If bHasRemovableGrid = True Then
                ADA.Visible = True
            End If

            Me.ValidateCurrentQuestion(ADA)
        End If

        If Not Quantity Is Nothing Then
            ' Quantity is made visible with no table filter and no condition beyond its presence.
            Quantity.Visible = True
        End If
        Me.ValidateCurrentQuestion(Quantity)
        ' sBackupNumberOfLites holds the ADA selection. It is read after the ADA block and becomes
        ' the last equality in the part number query.
        sBackupNumberOfLites = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Component Parts", "ADA Universal Design Approved")


        If Not (PartNumber Is Nothing) And Not (BasePartNumber Is Nothing) Then


            ' The answer lists of both part number questions are hidden, because their values are
            ' written as strings below rather than picked from answers.
            PartNumber.Answers.HideAllAnswers()
            BasePartNumber.Answers.HideAllAnswers()


            Dim foundPN As Boolean = False
            Dim foundProfile As Boolean = False
            Dim sPartNumber1 As String = ""
            Dim sProfileNumber1 As String = ""


            'Get the Unit's Series_Operation_Hardware Component Part_Door Hardware_Individual Part_Door Height_54" Lock Height_Backset_Color_Material_ADA
            'Filter on Part Number
            sSql = "SELECT [Part Number] FROM [Milenix_CompParts_DoorLockingHardware]"
            ' Rows with an empty part number are excluded. The query carries every selection from
            ' the prefix through ADA, so a row is found only when the whole chain of choices
            ' matches it.
            sSql = sSql & " WHERE [Part Number] <> ''"
            sSql = sSql & " AND [Associated Products] LIKE '" & CSSharedFunctions.EscapeForSQL(sSashOperation) & "%'"
            sSql = sSql & " AND [Hardware Component Part] = '" & CSSharedFunctions.EscapeForSQL(sBackupCombinationConstruction) & "'"
            sSql = sSql & " AND [Door Hardware] = '" & CSSharedFunctions.EscapeForSQL(sBackupElevation) & "'"
            sSql = sSql & " AND [Individual Part] = '" & CSSharedFunctions.EscapeForSQL(sBackupGrilleProfile) & "'"
            sSql = sSql & " AND [Door Height] = '" & CSSharedFunctions.EscapeForSQL(sBackupFrameConstruction) & "'"
            sSql = sSql & " AND [54"" Lock Height] = '" & CSSharedFunctions.EscapeForSQL(sBackupSashConstruction) & "'"
            sSql = sSql & " AND [Backset] = '" & CSSharedFunctions.EscapeForSQL(sBackupGridPattern) & "'"
            sSql = sSql & " AND [Color] = '" & CSSharedFunctions.EscapeForSQL(sBackupFinish) & "'"
            sSql = sSql & " AND [Material] = '" & CSSharedFunctions.EscapeForSQL(sBackupAddASIgrids) & "'"
            sSql = sSql & " AND [ADA Universal Design Approved] = '" & CSSharedFunctions.EscapeForSQL(sBackupNumberOfLites) & "'"
            Dim dtComponentPartsDoorLockingHardware As DataTable = Nothing
            FillAttributeDataset(sSql, dtComponentPartsDoorLockingHardware)
            ' Only the first returned row's part number is used. foundProfile is set together with
            ' foundPN, so the profile question is filled later even when the profile lookup finds
            ' no row, and in that case it gets an empty string.
            If (Not (dtComponentPartsDoorLockingHardware) Is Nothing AndAlso (dtComponentPartsDoorLockingHardware.Rows.Count > 0)) Then
                foundPN = True
                foundProfile = True
                sPartNumber1 = dtComponentPartsDoorLockingHardware.Rows(0).Item("Part Number").ToString
                '2a. Get Profile
                If (sPartNumber1 <> "") Then
                    ' The profile comes from a separate component-parts table keyed by part
                    ' number. The same DataTable variable is cleared and reused for this result.
                    sSql = "SELECT [Profile] FROM [Milenix_CompParts]"
                    sSql = sSql & " WHERE [Part Number] = '" & CSSharedFunctions.EscapeForSQL(sPartNumber1) & "'"
                    dtComponentPartsDoorLockingHardware = Nothing
                    FillAttributeDataset(sSql, dtComponentPartsDoorLockingHardware)
                    If (Not (dtComponentPartsDoorLockingHardware) Is Nothing AndAlso (dtComponentPartsDoorLockingHardware.Rows.Count > 0)) Then
                        sProfileNumber1 = dtComponentPartsDoorLockingHardware.Rows(0).Item("Profile").ToString
                    End If
                End If
            End If

            If foundPN Then
                PartNumber.Visible = True
                If Not BasePartNumber Is Nothing Then
                    ' BasePartNumber is only written when a part row was found; the fallback
                    ' message below never reaches it.
                    BasePartNumber.CurrentStringValue = sPartNumber1
                End If
                If Not PartNumber Is Nothing Then
                    PartNumber.CurrentStringValue = sPartNumber1
                    PartNumber.Locked = True
                    PartNumber.CommonLocked = CommonLock.CL_LogicallyLocked
                    ' PKOtherPartData returns pipe-separated fields: field 0 is the description
                    ' and field 3 the lead time. For example, Desc|a|b|12|c splits into five
                    ' fields with UBound 4, giving description Desc and lead time 12.
                    Dim partExtendedDataParts() As String = Split(CSSharedFunctions.PKOtherPartData(SourceWindow, sPartNumber1), "|")
                    ' UBound greater than 0 requires at least two fields, so a result with no pipe
                    ' never fills the description. UNKNOWN or an empty description also leaves the
                    ' question untouched.
                    If UBound(partExtendedDataParts) > 0 Then
                        sPartDescription = Trim(partExtendedDataParts(0))
                        If sPartDescription <> "UNKNOWN" And sPartDescription <> "" Then
                            PartDescription.Visible = True
                            PartDescription.CurrentStringValue = sPartDescription
                            PartDescription.Locked = True
                            PartDescription.CommonLocked = CommonLock.CL_LogicallyLocked
                        End If
                    End If
                    ' UBound greater than 3 requires at least five fields before field 3 is read.
                    ' UNKNOWN or 0 leaves the lead time untouched. Any other text is converted by
                    ' CType to Single, which raises InvalidCastException if the text is not
                    ' numeric.
                    If UBound(partExtendedDataParts) > 3 Then
                        sPartLeadtime = Trim(partExtendedDataParts(3))
                        If sPartLeadtime <> "UNKNOWN" And sPartLeadtime <> "0" Then
                            PartLeadtime.Visible = True
                            PartLeadtime.CurrentFloatValue = CType(sPartLeadtime, Single)
                            PartLeadtime.Locked = True
                            PartLeadtime.CommonLocked = CommonLock.CL_LogicallyLocked
                        End If
                    End If
                End If
            End If

            ' PartNumber is shown in every case. Without a matching row it receives a fixed
            ' message telling the user to contact customer service, and it is locked just like a
            ' real part number.
            PartNumber.Visible = True
            If Not foundPN Then
                sPartNumber1 = "Part Not in Sharepoint - Contact Customer Service"
                foundPN = True
            End If
            If Not PartNumber Is Nothing Then
                PartNumber.CurrentStringValue = sPartNumber1
                PartNumber.Locked = True
                PartNumber.CommonLocked = CommonLock.CL_LogicallyLocked
            End If


            ' ProfileNumber is shown and locked only when a part row was found, whatever the
            ' profile lookup returned.
            If foundProfile Then
                ProfileNumber.Visible = True
                If Not ProfileNumber Is Nothing Then
                    ProfileNumber.CurrentStringValue = sProfileNumber1
                    ProfileNumber.Locked = True
                    ProfileNumber.CommonLocked = CommonLock.CL_LogicallyLocked
                End If
            End If
        End If

        ' All five result questions are validated last, after their values and locks are set, and
        ' outside the part number block.
        Me.ValidateCurrentQuestion(PartNumber)
        Me.ValidateCurrentQuestion(BasePartNumber)
        Me.ValidateCurrentQuestion(ProfileNumber)
        Me.ValidateCurrentQuestion(PartDescription)
        Me.ValidateCurrentQuestion(PartLeadtime)

    End Sub

End Class
