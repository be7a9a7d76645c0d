' Sets which questions and answers are visible or locked on a unit window, using answers already
' given elsewhere on that window. Each Sub handles one group of related questions. It returns
' early if any question it was given is Nothing, then reads backend answers through
' CSSharedFunctions. It shows or hides questions, and, where a lookup table decides, hides all
' answers and shows back only those for which CommonConstants.PK_LookupAttribute returns "True".
' Nearly every path ends in ValidateCurrentQuestion. Several Subs read answers that another
' question in this file controls, such as Factory Install Into Another Line or Type of Part, so
' they see whatever those questions hold at the moment of the call.
Option Strict Off
Option Explicit On

Imports TormeVex
Imports WeltaRia

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Shows the Other Component detail questions when either the component part type or the
    ''' replacement component part type is "Other Component". The Question arguments are ByRef, but
    ''' only their members are changed; none of them is reassigned.
    ''' </summary>
    Private Sub FilterOtherComponentQuestion(ByVal SourceWindow As AWindow, ByRef OtherComponentPartNumber As Question, ByRef OtherComponent As Question, ByRef OtherComponentTypeOfPart As Question, _
                                             ByRef ExteriorFinishAndColor As Question, ByRef InteriorFinishAndColor As Question, ByRef ComponentSpecies As Question, ByRef ComponentFingerjoints As Question, _
                                             ByRef ComponentLength As Question, ByRef AdditionalInformation As Question)

        ' Both backend values are read before the Nothing checks, so these lookups run even when
        ' the method then exits without doing anything else.
        Dim ComponentPartTypeBackendValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part Type", True, "")
        Dim ReplacementComponentPartTypeBackendValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Component Part Type", True, "")

        ' If any one of the nine questions is missing, the method exits before any visibility
        ' change and before validating the others.
        If OtherComponentPartNumber Is Nothing Then Exit Sub
        If OtherComponent Is Nothing Then Exit Sub
        If OtherComponentTypeOfPart Is Nothing Then Exit Sub
        If ExteriorFinishAndColor Is Nothing Then Exit Sub
        If InteriorFinishAndColor Is Nothing Then Exit Sub
        If ComponentSpecies Is Nothing Then Exit Sub
        If ComponentFingerjoints Is Nothing Then Exit Sub
        If ComponentLength Is Nothing Then Exit Sub
        If AdditionalInformation Is Nothing Then Exit Sub

        ' Only Visible = True is set here. When neither part type is "Other Component", each
        ' question keeps the visibility it had on entry.
        If (ComponentPartTypeBackendValue = "Other Component") Or (ReplacementComponentPartTypeBackendValue = "Other Component") Then
            OtherComponentPartNumber.Visible = True
            OtherComponent.Visible = True
            ExteriorFinishAndColor.Visible = True
            InteriorFinishAndColor.Visible = True
            ComponentSpecies.Visible = True
            ComponentFingerjoints.Visible = True
            ComponentLength.Visible = True
            AdditionalInformation.Visible = True

            ' The Type of Part question joins the group only for internal windows. External
            ' windows leave it as it was.
            If CSSharedFunctions.CC_IsInternal(SourceWindow) = True Then
                OtherComponentTypeOfPart.Visible = True
            End If
        End If

        ' All nine questions are validated whether or not they were shown. This includes
        ' OtherComponentTypeOfPart on external windows.
        ValidateCurrentQuestion(OtherComponentPartNumber, Nothing)
        ValidateCurrentQuestion(OtherComponent, Nothing)
        ValidateCurrentQuestion(OtherComponentTypeOfPart, Nothing)
        ValidateCurrentQuestion(ExteriorFinishAndColor, Nothing)
        ValidateCurrentQuestion(InteriorFinishAndColor, Nothing)
        ValidateCurrentQuestion(ComponentSpecies, Nothing)
        ValidateCurrentQuestion(ComponentFingerjoints, Nothing)
        ValidateCurrentQuestion(ComponentLength, Nothing)
        ValidateCurrentQuestion(AdditionalInformation, Nothing)
    End Sub

    ''' <summary>
    ''' Handles the approval block for an Other Component. Internal windows get the approval
    ''' question, an approver stamp filled in once, editable notes and the add-on and lead-time
    ''' questions. External windows see only a locked approver and locked notes when approval is
    ''' "Yes".
    ''' </summary>
    Private Sub FilterOtherComponentApproval(ByVal SourceWindow As AWindow, ByRef OtherComponentApproval As Question, ByRef OtherComponentApprovedBy As Question, ByRef OtherComponentApprovedByNotes As Question, _
                                             ByRef OtherComponentListAddon As Question, ByRef OtherComponentShipListAddon As Question, ByRef OtherComponentLeadTime As Question)
        Dim UserValue As String
        Dim CurrentComponentApproval As String
        Dim CurrentComponentApprovedBy As String

        Dim ComponentPartTypeBackendValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part Type", True, "")
        Dim ReplacementComponentPartTypeBackendValue As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Component Part Type", True, "")
        ' Any Nothing question aborts the method before validation, as in
        ' FilterOtherComponentQuestion.
        If OtherComponentApproval Is Nothing Then Exit Sub
        If OtherComponentApprovedBy Is Nothing Then Exit Sub
        If OtherComponentApprovedByNotes Is Nothing Then Exit Sub
        If OtherComponentListAddon Is Nothing Then Exit Sub
        If OtherComponentShipListAddon Is Nothing Then Exit Sub
        If OtherComponentLeadTime Is Nothing Then Exit Sub

        If (ComponentPartTypeBackendValue = "Other Component") Or (ReplacementComponentPartTypeBackendValue = "Other Component") Then
            ' Internal and external windows take different branches. Only the internal branch ever
            ' shows the approval question itself.
            If CSSharedFunctions.CC_IsInternal(SourceWindow) = True Then
                OtherComponentApproval.Visible = True

                ' The internal branch reads the approval with True as the fourth argument. The
                ' external branch below passes False.
                CurrentComponentApproval = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Other Component Approval", True, "")
                If CurrentComponentApproval IsNot Nothing Then
                    '-------------------------------- Date stamp for approving user of 'Other Component' Start--------------------------------'
                    ' Set Other Component Approved By and lock the question
                    CurrentComponentApprovedBy = OtherComponentApprovedBy.CurrentStringValue
                    ' Only "Yes" changes anything. Any other approval value leaves the approver,
                    ' notes and add-on questions as they were on entry.
                    If CurrentComponentApproval = "Yes" Then
                        OtherComponentApprovedBy.Visible = True
                        OtherComponentApprovedBy.Locked = True
                        OtherComponentApprovedBy.CommonLocked = CommonLock.Structure_Lock
                        ' The stamp is written only when the approver field is empty. Later filter
                        ' passes therefore keep the first stamp instead of replacing it with the
                        ' current user's.
                        If CurrentComponentApprovedBy = "" Then
                            OtherComponentApprovedBy.CurrentStringValue = CSSharedFunctions.CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        End If
                        ' Internal users can edit the approval notes. The external branch shows
                        ' the same notes but locks them.
                        OtherComponentApprovedByNotes.Visible = True
                        OtherComponentApprovedByNotes.Locked = False
                        OtherComponentApprovedByNotes.CommonLocked = CommonLock.Common_Unlock

                        ' Split it up from the above so that only when Component Approval is yes, these attributes has to be redetermined
                        ' Adding questions OtherComponentList and ShipAlone
                        OtherComponentListAddon.Visible = True
                        OtherComponentShipListAddon.Visible = True
                        OtherComponentLeadTime.Visible = True

                    End If
                    '-------------------------------- Date stamp for approving user of 'Other Component' Ends --------------------------------'
                End If

            Else
                ' External users cannot answer approval here. Its current value only decides
                ' whether the approver and notes appear, read-only.
                UserValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Other Component Approval", False, "")
                If UserValue = "Yes" Then
                    OtherComponentApprovedBy.Visible = True
                    OtherComponentApprovedBy.Locked = True
                    OtherComponentApprovedBy.CommonLocked = CommonLock.Structure_Lock

                    ' Make other Component Approval Note Visible and locked ' Recognize impact JIRA 962
                    OtherComponentApprovedByNotes.Visible = True
                    OtherComponentApprovedByNotes.Locked = True
                    OtherComponentApprovedByNotes.CommonLocked = CommonLock.Structure_Lock
                End If
            End If
        End If

        ' Validation runs for all six questions on every path, including when the part type is not
        ' "Other Component".
        ValidateCurrentQuestion(OtherComponentApproval, Nothing)
        ValidateCurrentQuestion(OtherComponentApprovedBy, Nothing)
        ValidateCurrentQuestion(OtherComponentApprovedByNotes, Nothing)
        ValidateCurrentQuestion(OtherComponentListAddon, Nothing)
        ValidateCurrentQuestion(OtherComponentShipListAddon, Nothing)
        ValidateCurrentQuestion(OtherComponentLeadTime, Nothing)
    End Sub

    ''' <summary>
    ''' Shows Sub Unit Type with only the answers that the "203" lookup allows for the current sub
    ''' unit group and unit type.
    ''' </summary>
    Private Sub FilterSubUnitType(ByVal SourceWindow As AWindow, ByRef SubUnitType As Question)
        Dim CurrentUnitTypeBackend As String
        Dim VSAQuestion As String
        Dim CurrentUnitType As String
        Dim CurrentAnswer As Answer

        If SubUnitType Is Nothing Then Exit Sub

        CurrentUnitTypeBackend = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        Dim IfComponentGlazingBead As Boolean

        ' True when the component part is a glazing bead. This lets Component Part Kit, Spring
        ' Screen Conversion Kit and Parts units through the test below.
        IfComponentGlazingBead = CSSharedFunctions.CC_IsComponentPartsGlazingBead(SourceWindow)

        ' The test reads as: not Complete Unit, and not Sill Only, and (not one of the three
        ' kit/part types, or glazing bead). For example, "Mull Kit" passes. "Component Part Kit"
        ' passes only when IfComponentGlazingBead is True. "Complete Unit" never passes.
        If (CurrentUnitTypeBackend <> "Complete Unit") And (CurrentUnitTypeBackend <> "Sill Only") And (((CurrentUnitTypeBackend <> "Component Part Kit") And (CurrentUnitTypeBackend <> "Spring Screen Conversion Kit") And (CurrentUnitTypeBackend <> "Parts")) Or IfComponentGlazingBead = CBool("True")) Then
            ' The group ID comes from a custom string routine and is keyed from the window alone
            ' (no common object is passed).
            CurrentUnitType = CSSharedFunctions.CustomString("ReturnSubUnitTypeGroupID", Nothing, SourceWindow)

            '  **  For Bug 20090505 - Added the following statement to invoke the ReturnSubUnitTypeGroupID with the Value " " since the answer for Mull kit was
            '      changed from "Mullkit" to "Mull Kit". So the CurrentUnitType value returned was always "" causing all answers in this question to hide **
            '      Date & Time      :03/05/09 2:00 pm


            If (CurrentUnitTypeBackend = "Mull Kit") Then
                ' For "Mull Kit" the unit type itself replaces the group ID. Without this, the
                ' group lookup result would be used for the lookups below, and an empty result
                ' would skip the filtering entirely.
                CurrentUnitType = CurrentUnitTypeBackend
            End If


            ' An empty group ID leaves the question's visibility and answers untouched.
            If CurrentUnitType <> "" Then

                SubUnitType.Visible = True
                ' All answers are hidden first, so only those confirmed by the lookup end up
                ' visible.
                SubUnitType.HideAllAnswers()

                For Each CurrentAnswer In SubUnitType.Answers
                    ' The lookup is called with "203", the group ID, the unit type followed by a
                    ' comma, and the answer's backend name. For a Mull Kit unit that is "Mull
                    ' Kit", "Mull Kit," and the answer name. Only the exact string "True" shows
                    ' the answer.
                    VSAQuestion = CommonConstants.PK_LookupAttribute(SourceWindow, "203", CurrentUnitType, CurrentUnitTypeBackend & ",", CurrentAnswer.BackendName)

                    If VSAQuestion = "True" Then CurrentAnswer.Visible = True
                Next
            End If
        End If

        ValidateCurrentQuestion(SubUnitType, Nothing)
    End Sub

    ''' <summary>
    ''' For single-component unit types and stand-alone panel inserts, makes Factory Install Into
    ''' Another Line visible with answers Yes and No and default No.
    ''' </summary>
    Private Sub FilterFactoryInstallIntoAnotherLine(ByVal SourceWindow As AWindow, ByRef FactoryInstallIntoAnotherLine As Question)

        Dim CurrentUnitTypeBackend As String
        Dim IfComponentPartsInsert As Boolean

        If FactoryInstallIntoAnotherLine Is Nothing Then Exit Sub

        Dim ExpectedAnswerList As New List(Of String)
        Dim ExpectedDefaultList As New List(Of String)

        CurrentUnitTypeBackend = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        IfComponentPartsInsert = CSSharedFunctions.CC_IsStandAloneComponentPartsPanelInsert(SourceWindow)

        Dim IsLockedToNo As Boolean = False

        Select Case CurrentUnitTypeBackend
            ' These seven unit types are matched exactly, so any other spelling or extra space
            ' falls through to the insert check.
            Case "Sash Only", "Screen Only", "Glass Only", "Combination Only", "Jambliner Only", "Astragal Only", "Stationary Astragal Only"
                IsLockedToNo = True
        End Select

        ' The insert check can set the flag but never clear it, so either condition alone is
        ' enough.
        If IfComponentPartsInsert Then
            IsLockedToNo = True
        End If

        ' When the flag is False, both lists stay empty and the question's visibility is not set
        ' here.
        If IsLockedToNo Then
            FactoryInstallIntoAnotherLine.Visible = True
            ExpectedAnswerList.Add("Yes")
            ExpectedAnswerList.Add("No")

            ExpectedDefaultList.Add("No")
        End If

        ' The answer and default lists are handed to ValidateInternalAnswers on every path,
        ' including as empty lists.
        CSSharedFunctions.ValidateInternalAnswers(SourceWindow, FactoryInstallIntoAnotherLine, ExpectedAnswerList, ExpectedDefaultList)

        ' Unlike the other filters in this file, this call passes SourceWindow instead of Nothing.
        ValidateCurrentQuestion(FactoryInstallIntoAnotherLine, SourceWindow)
    End Sub

    ''' <summary>
    ''' Shows Which Line to Install only when Factory Install Into Another Line currently holds
    ''' "Yes".
    ''' </summary>
    Private Sub FilterWhichLinetoInstall(ByVal SourceWindow As AWindow, ByRef WhichLinetoInstall As Question)
        Dim CurrentFactoryInstallanotherlineAnswer As String

        If WhichLinetoInstall Is Nothing Then Exit Sub
        ' This reads the stored answer. If FilterFactoryInstallIntoAnotherLine changes that answer
        ' afterwards, this question reflects the earlier value until it is filtered again.
        CurrentFactoryInstallanotherlineAnswer = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Factory Install Into Another Line", True, "")

        If CurrentFactoryInstallanotherlineAnswer = "Yes" Then
            WhichLinetoInstall.Visible = True
        End If


        ValidateCurrentQuestion(WhichLinetoInstall, Nothing)
    End Sub

    ''' <summary>
    ''' For Component Part Kit units whose sub unit group contains "SASH", shows Component Part Sub
    ''' Unit with the answers the "203" lookup allows. For every other unit type, it hides the
    ''' question.
    ''' </summary>
    Private Sub FilterComponentPartSubUnit(ByVal SourceWindow As AWindow, ByRef ComponentPartSubUnit As Question)

        Dim CurrentUnitTypeBackend As String
        Dim ComponentPartCurrentUnitType As String
        Dim CurrentAnswer As Answer
        Dim VSAQuestion As String

        If ComponentPartSubUnit Is Nothing Then Exit Sub
        ' Step 15: Filter the Component Part Sub Unit Question
        ' Ready for Production 11/06/2008 Implementing FB 481
        ' Modified Sub Unit Type to Component Part Sub Unit    Date: 01/07/2009
        CurrentUnitTypeBackend = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")

        If CurrentUnitTypeBackend = "Component Part Kit" Then

            ComponentPartCurrentUnitType = CSSharedFunctions.CustomString("ReturnSubUnitTypeGroupID", Nothing, SourceWindow)
            ' Contains is case-sensitive, so only an upper-case "SASH" in the group ID matches. A
            ' Component Part Kit without it leaves the question's visibility unchanged, because
            ' only the Else branch hides it.
            If ComponentPartCurrentUnitType.Contains("SASH") Then

                ComponentPartSubUnit.Visible = True
                ComponentPartSubUnit.HideAllAnswers()

                For Each CurrentAnswer In ComponentPartSubUnit.Answers
                    ' The same "203" lookup is used as in FilterSubUnitType. Here the group ID
                    ' always comes from the custom string routine, with no Mull Kit substitution.
                    VSAQuestion = CommonConstants.PK_LookupAttribute(SourceWindow, "203", ComponentPartCurrentUnitType, CurrentUnitTypeBackend & ",", CurrentAnswer.BackendName)
                    If VSAQuestion = "True" Then CurrentAnswer.Visible = True
                Next
            End If
        Else
            ComponentPartSubUnit.Visible = False
        End If

        ValidateCurrentQuestion(ComponentPartSubUnit, Nothing)
        ' Answer locking runs after validation, on every path that gets past the Nothing check.
        LockUnitComponentPartAnswers(SourceWindow, ComponentPartSubUnit)

    End Sub

    ''' <summary>
    ''' Hides Kit Quantity on component part windows. Otherwise its visibility is left as it was.
    ''' </summary>
    Private Sub FilterComponentPartKitQty(ByVal SourceWindow As AWindow, ByRef KitQuantity As Question)

        Dim IfComponentParts As Boolean

        If KitQuantity Is Nothing Then Exit Sub

        ' Step 16: Filter the Component Part Kit Qty Question
        ' Ready for Production 11/06/2008 Implementing FB 481
        ' Added Kit Quantity Question Hide and Unlock Function   Date: 24/08/2009

        ' Kit quantity question not used in ComponentParts but used in other unit types
        IfComponentParts = CSSharedFunctions.CC_IsComponentParts(SourceWindow)

        If IfComponentParts = True Then
            KitQuantity.Visible = False
        End If

        ValidateCurrentQuestion(KitQuantity, Nothing)
        ' Validation and answer locking run whether or not the question was hidden.
        LockUnitComponentPartAnswers(SourceWindow, KitQuantity)
    End Sub

    ''' <summary>
    ''' Complete Kit is hidden unconditionally. It is still validated and passed to
    ''' LockUnitComponentPartAnswers.
    ''' </summary>
    Private Sub FilterComponentPartCompleteKit(ByVal SourceWindow As AWindow, ByRef CompleteKit As Question)
        If CompleteKit Is Nothing Then Exit Sub

        CompleteKit.Visible = False

        ValidateCurrentQuestion(CompleteKit, Nothing)
        LockUnitComponentPartAnswers(SourceWindow, CompleteKit)
    End Sub

    ''' <summary>
    ''' Shows Type of Part for bulk fasteners/adhesives, bulk paint and lineal stops/operator cover
    ''' windows. The "301" lookup picks which answers appear, and Latitude Series removes six of
    ''' them.
    ''' </summary>
    Private Sub FilterTypeOfPart(ByVal SourceWindow As AWindow, ByRef TypeOfPart As Question)
        Dim CurrentSeries As String

        Dim CurrentTypeOfPartBackendValue As String
        Dim PartTypeKey As String
        Dim QuestionKey As String
        Dim AnswerKey As String

        Dim IfBulkFastenerAdhesives As Boolean
        Dim IfBulkPaint As Boolean
        Dim IfLinealStopsOperatorCover As Boolean

        If TypeOfPart Is Nothing Then Exit Sub
        ' ToString is called directly on SeriesName, so SeriesName must be set.
        CurrentSeries = SourceWindow.SeriesName.ToString

        CurrentTypeOfPartBackendValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Lineal-Bulk Parts", "Type of Part", True, "")

        IfBulkPaint = CSSharedFunctions.CC_IsBulkPaint(SourceWindow)
        IfBulkFastenerAdhesives = CSSharedFunctions.CC_IsBulkFastenersAdhesives(SourceWindow)
        IfLinealStopsOperatorCover = CSSharedFunctions.CC_IsLinealStopsOperatorCover(SourceWindow)
        ' Sub Routine to check if FastenerAdhesives or Bulk Paint.
        If (IfBulkFastenerAdhesives Or IfBulkPaint Or IfLinealStopsOperatorCover) Then

            TypeOfPart.Visible = True
            TypeOfPart.HideAllAnswers()

            PartTypeKey = ""

            ' When more than one flag is true, fasteners/adhesives wins over paint, and paint over
            ' stops/operator covers. So the key depends on the first true flag only.
            If IfBulkFastenerAdhesives Then
                PartTypeKey = "Fasteners/Adhesives"
            ElseIf (IfBulkPaint) Then
                PartTypeKey = "Paint"
            Else
                ' Only the exact name "Ultra Series" selects the Ultra key. Every other series,
                ' including Latitude, uses the Heritage key.
                If Not CurrentSeries = "Ultra Series" Then
                    PartTypeKey = "Stops/Oper Covers Heritage"
                Else
                    PartTypeKey = "Stops/Oper Covers Ultra"
                End If
            End If

            QuestionKey = ""

            ' The current Type of Part value serves only as this guard. When it is Nothing, all
            ' answers stay hidden after HideAllAnswers.
            If CurrentTypeOfPartBackendValue IsNot Nothing Then
                For Each TypeOfPart_currentAnswer As Answer In TypeOfPart.Answers
                    AnswerKey = TypeOfPart_currentAnswer.BackendName
                    ' The key is the part type and the answer's backend name, with "-" as the last
                    ' argument. An answer is shown only when the result is exactly "True".
                    QuestionKey = CommonConstants.PK_LookupAttribute(SourceWindow, "301", PartTypeKey, AnswerKey, "-")

                    If (QuestionKey = "True") Then
                        TypeOfPart_currentAnswer.Visible = True
                    End If
                Next
            End If

            ' This runs after the lookup, so these six answers stay hidden on Latitude Series even
            ' if the table allows them. Each is looked up by name, without the Nothing checks that
            ' FilterTypeOfScrew uses for Screws.
            If CurrentSeries = "Latitude Series" Then
                TypeOfPart.Answers("Mull Strap").Visible = False
                TypeOfPart.Answers("Mull Connector").Visible = False
                TypeOfPart.Answers("Rebar").Visible = False
                TypeOfPart.Answers("Offset Mull Connector").Visible = False
                TypeOfPart.Answers("Installation Clip").Visible = False 'Changed in PP-266
                TypeOfPart.Answers("Mull Clip").Visible = False
            End If
        End If

        ValidateCurrentQuestion(TypeOfPart, Nothing)
    End Sub

    ''' <summary>
    ''' Shows Type of Screw for bulk fasteners/adhesives windows. The answers offered depend on the
    ''' Type of Part chosen: Screws, Shims, Plugs, Extension Jamb Clips or Sash Block.
    ''' </summary>
    Private Sub FilterTypeOfScrew(ByVal SourceWindow As AWindow, ByRef TypeOfScrew As Question)

        Dim IfBulkFastenerAdhesives As Boolean
        Dim CurrentTypeOfPartBackendValue As String

        If TypeOfScrew Is Nothing Then Exit Sub

        ' Find whether the window is a bulk fasteners/adhesives window
        CurrentTypeOfPartBackendValue = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Lineal-Bulk Parts", "Type of Part", True, "")
        ' The Type of Part value is read before the bulk check. This method therefore depends on
        ' FilterTypeOfPart's question already holding an answer.
        IfBulkFastenerAdhesives = CSSharedFunctions.CC_IsBulkFastenersAdhesives(SourceWindow)
        ' When the window is not bulk fasteners/adhesives, nothing is shown, and the method goes
        ' straight to validation.
        If IfBulkFastenerAdhesives Then

            ' Sub Routine Part: Type Of Screw


            ' Cases added for bug 1535
            ' Variable used for storing value of the backend key in the lineal type of part question.

            ' modified for task:2255
            ' modified for task:2254
            If (CurrentTypeOfPartBackendValue <> "Screws") And (CurrentTypeOfPartBackendValue <> "Shims") And (CurrentTypeOfPartBackendValue <> "Plugs") And (CurrentTypeOfPartBackendValue <> "Extension Jamb Clips") And (CurrentTypeOfPartBackendValue <> "Sash Block") Then Exit Sub

            ' For Screws, the existing answer set is kept. Only the answers that belong to the
            ' other four part types are hidden, and each is checked for Nothing first.
            If CurrentTypeOfPartBackendValue = "Screws" Then
                If TypeOfScrew.Answers("3/32 X 1 5/16 Shim") IsNot Nothing Then
                    TypeOfScrew.Answers("3/32 X 1 5/16 Shim").Visible = False
                End If

                If TypeOfScrew.Answers("1/8 X 1 5/16 Shim") IsNot Nothing Then
                    TypeOfScrew.Answers("1/8 X 1 5/16 Shim").Visible = False
                End If

                If TypeOfScrew.Answers("1/4 X 1 X 3 Shim") IsNot Nothing Then
                    TypeOfScrew.Answers("1/4 X 1 X 3 Shim").Visible = False
                End If

                If TypeOfScrew.Answers("3/8 Prep Plug") IsNot Nothing Then
                    TypeOfScrew.Answers("3/8 Prep Plug").Visible = False
                End If
                ' modified as a part of the task 2254
                If TypeOfScrew.Answers("3"" CTL") IsNot Nothing Then
                    TypeOfScrew.Answers("3"" CTL").Visible = False
                End If
                ' added as a part of the task:2255
                ' addedd for task 2254 ' replaced 1 for 3 for 2255
                If TypeOfScrew.Answers("3"" Sash Block") IsNot Nothing Then
                    TypeOfScrew.Answers("3"" Sash Block").Visible = False
                End If
                ' The question is made visible only after the non-screw answers have been hidden.
                TypeOfScrew.Visible = True


                ' added as a part of the task:2255
            ElseIf (CurrentTypeOfPartBackendValue = "Shims") Then
                ' Each remaining branch hides every answer and then shows back only its own by
                ' name, without a Nothing check, so those answer names must exist.
                TypeOfScrew.HideAllAnswers()
                TypeOfScrew.Answers("3/32 X 1 5/16 Shim").Visible = True
                TypeOfScrew.Answers("1/8 X 1 5/16 Shim").Visible = True
                TypeOfScrew.Answers("1/4 X 1 X 3 Shim").Visible = True
                TypeOfScrew.Visible = True

            ElseIf (CurrentTypeOfPartBackendValue = "Plugs") Then
                TypeOfScrew.HideAllAnswers()
                TypeOfScrew.Answers("3/8 Prep Plug").Visible = True
                TypeOfScrew.Visible = True

            ElseIf (CurrentTypeOfPartBackendValue = "Extension Jamb Clips") Then
                TypeOfScrew.HideAllAnswers()
                TypeOfScrew.Answers("3"" CTL").Visible = True
                TypeOfScrew.Visible = True

                ' For task:2255
            ElseIf (CurrentTypeOfPartBackendValue = "Sash Block") Then
                TypeOfScrew.HideAllAnswers()
                TypeOfScrew.Answers("3"" Sash Block").Visible = True
                TypeOfScrew.Visible = True
            End If
        End If

        ' For a bulk window whose part type is none of the five listed, the early Exit Sub returns
        ' before this line, so the question is not validated on that path.
        ValidateCurrentQuestion(TypeOfScrew, Nothing)
    End Sub

End Class
