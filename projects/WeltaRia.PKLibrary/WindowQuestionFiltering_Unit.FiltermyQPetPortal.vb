' Runs a guided, step-by-step question flow for a pet-portal door order. Each step makes a
' question visible, validates it, reads its current back-end value and reveals the next question
' only when that value qualifies. An answer that rules the order out fills the problem question
' with a locked message. A step left "Unanswered" fills the tip question with locked guidance for
' that step. The series name and the panel-only flag narrow some answer lists, and nothing happens
' unless every question argument is non-null and CC_IsCGImyQ returns True.
Imports System.Data.SqlClient
Imports WeltaRia.CommonLibrary.FormulaLibrary
Imports System.Data.OleDb
Imports WeltaRia.Interface
Imports WeltaRia.ClassLibrary
Imports WeltaRia.CommonLibrary
Imports WeltaRia.CommonLibrary.DataAccessInterface
Imports System.Runtime.InteropServices
Imports System.Math
Partial Public Class WindowQuestionFiltering_Unit
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Every message and tip is written through these shared ByRef questions, and the method only
    ''' ever sets a question's Visible to True. Whatever earlier run made a question visible or
    ''' filled its text, this method does not undo it.
    ''' </summary>
    Private Sub FiltermyQPetPortal(ByVal SourceWindow As AWindow, _
              ByRef myQDogSize As Question, _
              ByRef myQDogTip As Question, _
              ByRef myQRuhRohThereIsAProblem As Question, _
              ByRef myQPanelConstruction As Question, _
              ByRef myQNominalWidth As Question, _
              ByRef myQNominalHeight As Question, _
              ByRef myQGlass As Question, _
              ByRef myQExteriorColor As Question, _
              ByRef myQInteriorColor As Question, _
              ByRef myQLockStyle As Question, _
              ByRef myQLockSetHeadsUp As Question, _
              ByRef myQDoorHardware As Question, _
              ByRef myQHardwareHeadsUp As Question, _
              ByRef myQStormDoor As Question, _
              ByRef myQStormDoorHeadsUp As Question, _
              ByRef myQFencedYard As Question, _
              ByRef myQExteriorCasing As Question)


        'myQ Pet Portal
        If myQDogSize Is Nothing Then Exit Sub

        ' Each guard returns silently on the first missing question, so the flow runs only when
        ' all the questions it may touch are present. No partial flow is ever attempted.
        If myQDogTip Is Nothing Then Exit Sub

        If myQRuhRohThereIsAProblem Is Nothing Then Exit Sub

        If myQPanelConstruction Is Nothing Then Exit Sub

        If myQNominalWidth Is Nothing Then Exit Sub

        If myQNominalHeight Is Nothing Then Exit Sub

        If myQGlass Is Nothing Then Exit Sub

        If myQExteriorColor Is Nothing Then Exit Sub

        If myQInteriorColor Is Nothing Then Exit Sub

        If myQLockStyle Is Nothing Then Exit Sub

        If myQLockSetHeadsUp Is Nothing Then Exit Sub

        If myQDoorHardware Is Nothing Then Exit Sub

        If myQHardwareHeadsUp Is Nothing Then Exit Sub

        If myQStormDoor Is Nothing Then Exit Sub

        If myQStormDoorHeadsUp Is Nothing Then Exit Sub

        If myQFencedYard Is Nothing Then Exit Sub

        If myQExteriorCasing Is Nothing Then Exit Sub

        ' Both flags are computed once up front, but only bIsCGImyQ decides anything below. When
        ' it is False, the method ends without changing any question.
        Dim bIsCGImyQ As Boolean = CC_IsCGImyQ(SourceWindow)
        Dim bIsInspire As Boolean = CC_IsInspire(SourceWindow)

        If bIsCGImyQ = True Then

            ' The panel-only flag is read once and reused at each step where panel-only orders
            ' differ: the panel construction answers, the exterior casing visibility, both color
            ' lists and the panel-construction tip.
            Dim bIsCGImyQPanelOnly As Boolean = CC_IsCGImyQPanelOnly(SourceWindow) 'myQ Panel Only

            ' All answers below are read by this group's BackendName together with each question's
            ' DisplayName, so the group name string must match the window's group exactly.
            Dim myqQgpPetPortal As QuestionGroup = SourceWindow.QuestionGroups("myQ Pet Portal")

            'Initialize answers.
            Dim aDogSize As String
            ' These locals get values only on the branch that reaches them, so each one is
            ' compared only inside the branch that assigned it.
            Dim aNominalWidth As String
            Dim aNominalHeight As String
            Dim aPanelConstruction As String
            Dim aExteriorCasing As String
            Dim aExteriorColor As String
            Dim aInteriorColor As String
            Dim aLockStyle As String
            Dim aDoorHardware As String
            Dim aStormDoor As String
            Dim aFencedYard As String

            'Initialize questions. Each will be made visible after you examine their answer to the previous question.

            myQDogSize.Visible = True
            ' Dog size is always the first step: it is shown, validated and read before any other
            ' question is considered.
            ValidateCurrentQuestion(myQDogSize, SourceWindow)
            aDogSize = GetQuestionCurrentBackEndValue(SourceWindow, myqQgpPetPortal.BackendName, myQDogSize.DisplayName)

            ' Only this exact value moves the flow on to width. "Over 90 lbs" leads to the refund
            ' message, "Unanswered" to the tip, and any other value changes nothing more.
            If aDogSize = "Between 10 - 90 lbs" Then
                myQNominalWidth.Visible = True
                ValidateCurrentQuestion(myQNominalWidth, SourceWindow)
                aNominalWidth = GetQuestionCurrentBackEndValue(SourceWindow, myqQgpPetPortal.BackendName, myQNominalWidth.DisplayName)

                ' Width works the same way: only "36""" goes on to height. "32""", "34""" and
                ' "Other" get the refund message, "Unanswered" gets the tip, and any other string
                ' stops the flow silently.
                If aNominalWidth = "36""" Then
                    myQNominalHeight.Visible = True
                    ValidateCurrentQuestion(myQNominalHeight, SourceWindow)
                    aNominalHeight = GetQuestionCurrentBackEndValue(SourceWindow, myqQgpPetPortal.BackendName, myQNominalHeight.DisplayName)

                    ' Three heights continue the flow. For example, "7' 0""" reaches panel
                    ' construction, while "Taller than 8' 0""" falls to the ElseIf and shows the
                    ' refund message.
                    If aNominalHeight = "6' 8""" Or aNominalHeight = "7' 0""" Or aNominalHeight = "8' 0""" Then
                        ' The Extruded Aluminum/Pine answer is hidden for the Heritage Series and
                        ' for every panel-only order, whatever the series. This happens before
                        ' ValidateCurrentQuestion and the read, so both run against the narrowed
                        ' list.
                        myQPanelConstruction.Visible = True

                        'For Heritage we want to remove the Extruded Aluminum/Pine option from the myQPanelConstruction question
                        If SourceWindow.SeriesName = "Heritage Series" Or bIsCGImyQPanelOnly = True Then
                            myQPanelConstruction.Answers.SetVisible(False, "Extruded Aluminum/Pine")
                        End If

                        ValidateCurrentQuestion(myQPanelConstruction, SourceWindow)
                        aPanelConstruction = GetQuestionCurrentBackEndValue(SourceWindow, myqQgpPetPortal.BackendName, myQPanelConstruction.DisplayName)

                        ' Any answered value continues the flow, and the construction value itself
                        ' is not used again. When it is "Unanswered", the tip appears only for
                        ' orders that are not panel-only, so a panel-only order sees no tip here.
                        If aPanelConstruction <> "Unanswered" Then

                            'If myQ Panel Only, hide Exterior Casing
                            If bIsCGImyQPanelOnly = False Then
                                ' Panel-only orders skip making the casing visible. The casing is
                                ' still validated and read just below in every case, and the flow
                                ' goes on only if that read value is not "Unanswered".
                                myQExteriorCasing.Visible = True

                                'for Heritage we want to change the Brickmould images to new Heritage images
                                If SourceWindow.SeriesName = "Heritage Series" Then
                                    ' The help image is changed by answer key only for the
                                    ' Heritage Series. The key must exist in the casing answers,
                                    ' or the Item lookup is reached with a name that is not there.
                                    myQExteriorCasing.Answers.Item("2"" Brickmould").HelpImage = "QA\Milenix\Images\Casing\BM2.jpg"
                                End If
                            End If

                            ValidateCurrentQuestion(myQExteriorCasing, SourceWindow)
                            aExteriorCasing = GetQuestionCurrentBackEndValue(SourceWindow, myqQgpPetPortal.BackendName, myQExteriorCasing.DisplayName)

                            If aExteriorCasing <> "Unanswered" Then

                                ' Glass is validated here but never made visible or read by this
                                ' method. The flow goes on to exterior color whatever its value
                                ' is.
                                ValidateCurrentQuestion(myQGlass, SourceWindow)

                                myQExteriorColor.Visible = True
                                'Heritage Doors should not be offerred with Primed Exterior or Interior Colors as an option 
                                'but myQ Panel Only should show Primed as an option for Exterior Color
                                If SourceWindow.SeriesName = "Ultra Series" And bIsCGImyQPanelOnly = False Then
                                    ' Both Ultra branches do the same thing, so Primed is hidden
                                    ' for the Ultra Series whether or not the order is panel-only.
                                    ' A Heritage panel-only order matches no branch and keeps
                                    ' every exterior color answer.
                                    myQExteriorColor.Answers.SetVisible(False, "Primed")
                                ElseIf SourceWindow.SeriesName = "Ultra Series" And bIsCGImyQPanelOnly = True Then
                                    myQExteriorColor.Answers.SetVisible(False, "Primed")
                                ElseIf SourceWindow.SeriesName = "Heritage Series" And bIsCGImyQPanelOnly = False Then
                                    'Heritage Doors only have Primed Colors
                                    'The Hide All function will hide all the other possible answers then we reveal the ONLY ones that should be shown for HERITAGE  - Primed and Unanswered
                                    myQExteriorColor.HideAllAnswers()
                                    ' HideAllAnswers clears the list first, so for a Heritage
                                    ' order that is not panel-only, exactly these two answers stay
                                    ' visible. "Unanswered" has to be shown again so the question
                                    ' can still hold its empty state.
                                    myQExteriorColor.Answers.SetVisible(True, "Primed")
                                    myQExteriorColor.Answers.SetVisible(True, "Unanswered")
                                End If
                                ValidateCurrentQuestion(myQExteriorColor, SourceWindow)
                                aExteriorColor = GetQuestionCurrentBackEndValue(SourceWindow, myqQgpPetPortal.BackendName, myQExteriorColor.DisplayName)

                                If aExteriorColor <> "Unanswered" Then

                                    ' Interior color is narrowed by the same three series and
                                    ' panel-only cases as exterior color, and in the same order,
                                    ' before it is validated and read.
                                    myQInteriorColor.Visible = True

                                    'Heritage Doors should not be offerred with Primed Exterior or Interior Colors as an option
                                    If SourceWindow.SeriesName = "Ultra Series" And bIsCGImyQPanelOnly = False Then
                                        myQInteriorColor.Answers.SetVisible(False, "Primed")
                                    ElseIf SourceWindow.SeriesName = "Ultra Series" And bIsCGImyQPanelOnly = True Then
                                        myQInteriorColor.Answers.SetVisible(False, "Primed")
                                    ElseIf SourceWindow.SeriesName = "Heritage Series" And bIsCGImyQPanelOnly = False Then
                                        'Heritage Doors only have Primed Colors
                                        'The Hide All function will hide all the other possible answers then we reveal the ONLY ones that should be shown for HERITAGE  - Primed and Unanswered
                                        myQInteriorColor.HideAllAnswers()
                                        myQInteriorColor.Answers.SetVisible(True, "Primed")
                                        myQInteriorColor.Answers.SetVisible(True, "Unanswered")
                                    End If

                                    ValidateCurrentQuestion(myQInteriorColor, SourceWindow)
                                    aInteriorColor = GetQuestionCurrentBackEndValue(SourceWindow, myqQgpPetPortal.BackendName, myQInteriorColor.DisplayName)

                                    If aInteriorColor <> "Unanswered" Then

                                        ' Lock style only appears once both colors have a real
                                        ' answer.
                                        myQLockStyle.Visible = True
                                        ValidateCurrentQuestion(myQLockStyle, SourceWindow)
                                        aLockStyle = GetQuestionCurrentBackEndValue(SourceWindow, myqQgpPetPortal.BackendName, myQLockStyle.DisplayName)

                                        If aLockStyle <> "Unanswered" Then

                                            If aLockStyle = "Mortise" Then
                                                ' The mortise notice is extra text, not a stop. The
                                                ' flow goes on to door hardware either way, and
                                                ' choosing another lock later does not hide this
                                                ' notice here.
                                                myQLockSetHeadsUp.Visible = True
                                                myQLockSetHeadsUp.CurrentStringValue = "You may need new lock hardware since mortise locks are too big to fit around the portal.  This should be purchased prior to installation day."
                                                myQLockSetHeadsUp.Locked = True
                                                myQLockSetHeadsUp.CommonLocked = True
                                            End If
                                            ' Door hardware is reached for every answered lock
                                            ' style, mortise or not.
                                            myQDoorHardware.Visible = True
                                            ValidateCurrentQuestion(myQDoorHardware, SourceWindow)
                                            aDoorHardware = GetQuestionCurrentBackEndValue(SourceWindow, myqQgpPetPortal.BackendName, myQDoorHardware.DisplayName)

                                            If aDoorHardware <> "Unanswered" Then

                                                If aDoorHardware = "Handle & Thumb Operated Latch" Then
                                                    ' As with the lock notice, this message is shown
                                                    ' only for this exact hardware answer, and the storm
                                                    ' door step follows regardless.
                                                    myQHardwareHeadsUp.Visible = True
                                                    myQHardwareHeadsUp.CurrentStringValue = "You will need new knob or lever handle style hardware so that the portal can open and close.  This should be purchased prior to installation day."
                                                    myQHardwareHeadsUp.Locked = True
                                                    myQHardwareHeadsUp.CommonLocked = True
                                                End If
                                                ' The storm door question follows any answered
                                                ' hardware value.
                                                myQStormDoor.Visible = True
                                                ValidateCurrentQuestion(myQStormDoor, SourceWindow)
                                                aStormDoor = GetQuestionCurrentBackEndValue(SourceWindow, myqQgpPetPortal.BackendName, myQStormDoor.DisplayName)

                                                If aStormDoor <> "Unanswered" Then

                                                    If aStormDoor = "Storm/Screen Door" Then
                                                        ' This removal notice does not block the order: the
                                                        ' fenced-yard question is revealed right after it in
                                                        ' every case.
                                                        myQStormDoorHeadsUp.Visible = True
                                                        myQStormDoorHeadsUp.CurrentStringValue = "Your storm/screen door will need to be removed before or during installation so that your dog can use the portal.  There may be an additional fee to have the installer do this for you."
                                                        myQStormDoorHeadsUp.Locked = True
                                                        myQStormDoorHeadsUp.CommonLocked = True
                                                    End If
                                                    ' The fenced yard is the last step. Only "No"
                                                    ' produces the problem message, and "Yes" or any
                                                    ' other answered value ends the flow with no
                                                    ' message.
                                                    myQFencedYard.Visible = True
                                                    ValidateCurrentQuestion(myQFencedYard, SourceWindow)
                                                    aFencedYard = GetQuestionCurrentBackEndValue(SourceWindow, myqQgpPetPortal.BackendName, myQFencedYard.DisplayName)

                                                    If aFencedYard <> "Unanswered" Then

                                                        If aFencedYard = "No" Then
                                                            ' Unlike the size, width and height messages, this
                                                            ' text gives no refund instruction. It reuses the
                                                            ' problem question only as a warning.
                                                            myQRuhRohThereIsAProblem.Visible = True
                                                            myQRuhRohThereIsAProblem.CurrentStringValue = "myQ Pet Portal is only recommended for dogs who have a safe, contained outside space they can potty and play in."
                                                            myQRuhRohThereIsAProblem.Locked = True
                                                            myQRuhRohThereIsAProblem.CommonLocked = True
                                                        End If

                                                    End If
                                                End If
                                            ElseIf aDoorHardware = "Unanswered" Then
                                                ' Each "Unanswered" branch writes its own text to
                                                ' the single tip question. The tip therefore always
                                                ' shows the guidance for the deepest step reached,
                                                ' for example hardware here and lock style in the
                                                ' next branch.
                                                myQDogTip.Visible = True
                                                myQDogTip.CurrentStringValue = "Your existing hardware will be reused in your new door wherever possible.  Your door will be bored onsite during installation.  Not sure about types of hardware?  For additional information please click on the 'Help me choose' button."
                                                myQDogTip.Locked = True
                                                myQDogTip.CommonLocked = True
                                            End If

                                        ElseIf aLockStyle = "Unanswered" Then
                                            ' This is the same pattern as the hardware tip, with
                                            ' text about locks in place of hardware.
                                            myQDogTip.Visible = True
                                            myQDogTip.CurrentStringValue = "Your existing hardware will be reused in your new door wherever possible.  Your door will be bored onsite during installation.  Not sure about types of locks?  For additional information please click on the 'Help me choose' button."
                                            myQDogTip.Locked = True
                                            myQDogTip.CommonLocked = True
                                        End If

                                    ElseIf aInteriorColor = "Unanswered" Then
                                        ' The interior color tip mentions a customization fee when
                                        ' the interior color differs from the exterior, but this
                                        ' method charges nothing itself.
                                        myQDogTip.Visible = True
                                        myQDogTip.CurrentStringValue = "We want you to have options that reflect your personal taste.  If you like to see your exterior choice on the interior of the door as well, select the same color.  But if you want to change it up on the inside, go ahead, we don't mind but a customization fee and additional lead time applies.  For additional information please click on the 'Help me choose' button."
                                        myQDogTip.Locked = True
                                        myQDogTip.CommonLocked = True
                                    End If

                                ElseIf aExteriorColor = "Unanswered" Then

                                    ' This is reached only after the casing answer, so the color
                                    ' tip never appears before the casing step is done.
                                    myQDogTip.Visible = True
                                    myQDogTip.CurrentStringValue = "We know your door's color is an important style element in your home.  That's why we have curated a modern and elegant color palette for you to choose from.  For additional information please click on the 'Help me choose' button."
                                    myQDogTip.Locked = True
                                    myQDogTip.CommonLocked = True
                                End If
                            ElseIf aExteriorCasing = "Unanswered" Then

                                ' For a panel-only order the casing stays hidden, yet this tip can
                                ' still be shown when the read casing value is "Unanswered".
                                myQDogTip.Visible = True
                                myQDogTip.CurrentStringValue = "Casing is the moulding around the frame exterior of a door and adds that finishing touch to your new door.  Not sure about the right option for you?  For additional information please click on the 'Help me choose' button."
                                myQDogTip.Locked = True
                                myQDogTip.CommonLocked = True
                            End If
                            'myQ Panel Only
                        ElseIf aPanelConstruction = "Unanswered" And bIsCGImyQPanelOnly = False Then

                            ' This tip is only for orders that are not panel-only, as the ElseIf
                            ' above requires.
                            myQDogTip.Visible = True
                            myQDogTip.CurrentStringValue = "The myQ Pet Portal is available in two types of doors shown above.  Choose the material that best suits your home and taste.  For additional information please click on the 'Help me choose' button."
                            myQDogTip.Locked = True
                            myQDogTip.CommonLocked = True
                        End If

                    ElseIf aNominalHeight = "Shorter than 6' 8""" Or aNominalHeight = "Between 6' 8"" and 8' 0""" Or aNominalHeight = "Taller than 8' 0""" Then
                        ' Only these three height strings trigger the refund message. A height
                        ' value matching neither list nor "Unanswered" leaves both message
                        ' questions unchanged.
                        myQRuhRohThereIsAProblem.Visible = True
                        myQRuhRohThereIsAProblem.CurrentStringValue = "At this time myQ Pet Portal can only replace doors with a 6' 8"" (80 inches) or 8' 0"" (96 inches) nominal height.  We are sorry it didn't work out.  Please click 'Done' to start the refund process."
                        myQRuhRohThereIsAProblem.Locked = True
                        myQRuhRohThereIsAProblem.CommonLocked = True
                    ElseIf aNominalHeight = "Unanswered" Then
                        myQDogTip.Visible = True
                        myQDogTip.CurrentStringValue = "While you have that tape measure, let's also confirm how tall your door is.  Most standard doors are 6' 8"" or 8' 0"".  For additional information please click on the 'Help me choose' button."
                        myQDogTip.Locked = True
                        myQDogTip.CommonLocked = True
                    End If
                ElseIf aNominalWidth = "32""" Or aNominalWidth = "34""" Or aNominalWidth = "Other" Then
                    ' The width refund uses the same four steps as every other message: show it,
                    ' set its text, then set both Locked and CommonLocked.
                    myQRuhRohThereIsAProblem.Visible = True
                    myQRuhRohThereIsAProblem.CurrentStringValue = "At this time myQ Pet Portal can only replace doors with about a 36"" width.  We are sorry it didn't work out.  Please click 'Done' to start the refund process."
                    myQRuhRohThereIsAProblem.Locked = True
                    myQRuhRohThereIsAProblem.CommonLocked = True
                ElseIf aNominalWidth = "Unanswered" Then
                    ' The width tip is only reached after a qualifying dog size, so a user sees
                    ' the dog size guidance first.
                    myQDogTip.Visible = True
                    myQDogTip.CurrentStringValue = "Doors can vary greatly in size.  myQ Pet Portal is for homes with current doors that measure about 36"".  Measuring across the face, select the width that best represents your door.  For additional information please click on the 'Help me choose' button."
                    myQDogTip.Locked = True
                    myQDogTip.CommonLocked = True
                End If

            ElseIf aDogSize = "Over 90 lbs" Then
                ' A dog over the weight range ends the flow here, and no width, height or later
                ' question is made visible.
                myQRuhRohThereIsAProblem.Visible = True
                myQRuhRohThereIsAProblem.CurrentStringValue = "At this time, myQ Pet Portal only works for dogs between 10 and 90 lbs.  We are sorry it didn't work out.  Please click 'Done' to start the refund process."
                myQRuhRohThereIsAProblem.Locked = True
                myQRuhRohThereIsAProblem.CommonLocked = True
            ElseIf aDogSize = "Unanswered" Then
                ' The first tip is shown when dog size is still "Unanswered". It is the only
                ' question visible from this flow apart from dog size itself.
                myQDogTip.Visible = True
                myQDogTip.CurrentStringValue = "myQ Pet Portal can comfortably accomodate most dogs.  Not sure if your pup can fit?  Click the 'Help me choose' button for more information."
                myQDogTip.Locked = True
                myQDogTip.CommonLocked = True
            End If
        End If 'If bIsCGImyQ = True

    End Sub
End Class
