' Decides which site-verification questions a window shows for the pet portal product, picks the
' catalog answer that matches the quote's price book, and reveals two helper questions on
' development servers. FiltermyQPetPortalSiteVerification runs a fixed sequence: it checks that
' every question passed in exists, stops unless the window is myQ and not Inspire, then shows and
' validates questions in order. Some answers are read back from the pet portal and
' site-verification question groups to choose what comes next. From those answers it trims the
' jamb depth choices and totals the measured distances into a locked cord cover length.
Imports System.Data.SqlClient
Imports System.Math
Imports WeltaRia
Imports WeltaRia.PKLibrary.CommonConstants
Imports WeltaRiaInterface
Imports WeltaRia.Interface.Data.DataAccessInterface
Imports WeltaRia.DataAccess

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Each ByRef question must already exist; any Nothing among the 32 makes the method return
    ''' before it changes anything.
    ''' </summary>
    Public Sub FiltermyQPetPortalSiteVerification(SourceWindow As AWindow, byRef myQHinging As Question, byRef myQDoorWidth As Question, byRef myQDoorHeight As Question, byRef myQDoorThickness As Question, byRef myQFrameWidth As Question, byRef myQFrameHeight As Question, byRef myQJambDepth As Question, byRef myQHinge1 As Question, byRef myQHinge2 As Question, byRef myQHinge3 As Question, byRef myQHinge4 As Question, byRef myQHingeLength As Question, byRef myQHingeWidth As Question, byRef myQHingeThickness As Question, byRef myQMeasurementsEligible As Question, byRef myQWhyNotEligible As Question, byRef myQNearestOutlet As Question, byRef myQMiddleHinge2BaseBoard As Question, byRef myQMiddleHinge2DoorCasing As Question, byRef myQDoorCasingCorner2Corner As Question, byRef myQDoor2BaseBoard As Question, byRef myQDoor2Outlet As Question, byRef myQBaseBoard2Outlet As Question, byRef myQCordCoverNeeded As Question, byRef myQInstallerDrillHole As Question, byRef myQInstallerCoverWiring As Question, byRef myQOldDoor As Question, byRef myQOldStorm As Question, byRef myQWIFI As Question, byRef myQOutletOutside As Question, byRef myQFlatArea As Question, byRef myQAdditionalNotes As Question)

        If myQHinging Is Nothing Then
            Return
        End If
        If myQDoorWidth Is Nothing Then
            Return
        End If
        If myQDoorHeight Is Nothing Then
            Return
        End If
        If myQDoorThickness Is Nothing Then
            Return
        End If
        If myQFrameWidth Is Nothing Then
            Return
        End If
        If myQFrameHeight Is Nothing Then
            Return
        End If
        If myQJambDepth Is Nothing Then
            Return
        End If
        If myQHinge1 Is Nothing Then
            Return
        End If
        If myQHinge2 Is Nothing Then
            Return
        End If
        If myQHinge3 Is Nothing Then
            Return
        End If
        If myQHinge4 Is Nothing Then
            Return
        End If
        If myQHingeLength Is Nothing Then
            Return
        End If
        If myQHingeWidth Is Nothing Then
            Return
        End If
        If myQHingeThickness Is Nothing Then
            Return
        End If
        If myQMeasurementsEligible Is Nothing Then
            Return
        End If
        If myQWhyNotEligible Is Nothing Then
            Return
        End If
        If myQNearestOutlet Is Nothing Then
            Return
        End If
        If myQMiddleHinge2BaseBoard Is Nothing Then
            Return
        End If
        If myQMiddleHinge2DoorCasing Is Nothing Then
            Return
        End If
        If myQDoorCasingCorner2Corner Is Nothing Then
            Return
        End If
        If myQDoor2BaseBoard Is Nothing Then
            Return
        End If
        If myQDoor2Outlet Is Nothing Then
            Return
        End If
        If myQBaseBoard2Outlet Is Nothing Then
            Return
        End If
        If myQCordCoverNeeded Is Nothing Then
            Return
        End If
        If myQInstallerDrillHole Is Nothing Then
            Return
        End If
        If myQInstallerCoverWiring Is Nothing Then
            Return
        End If
        If myQOldDoor Is Nothing Then
            Return
        End If
        If myQOldStorm Is Nothing Then
            Return
        End If
        If myQWIFI Is Nothing Then
            Return
        End If
        If myQOutletOutside Is Nothing Then
            Return
        End If
        If myQFlatArea Is Nothing Then
            Return
        End If
        If myQAdditionalNotes Is Nothing Then
            Return
        End If

        ' Both product flags are read up front, and the two checks below must both pass before any
        ' question is touched.
        Dim IsCGImyQ As Boolean = CSSharedFunctions.CC_IsCGImyQ(SourceWindow)
        Dim IsInspire As Boolean = CSSharedFunctions.CC_IsInspire(SourceWindow)

        If IsCGImyQ = False Then
            'This function is only valid for myQ
            Exit Sub
        End If

        If IsInspire = True Then
            'This function is only valid for myQ Inspire Non-Custom
            Exit Sub
            'In contrast, we need to show these questions for myQ Inspire Custom
        End If

        ' The panel-only flag decides whether the jamb depth, eligibility and outlet block further
        ' down runs at all.
        Dim IsCGImyQPanelOnly As Boolean = CSSharedFunctions.CC_IsCGImyQPanelOnly(SourceWindow)

        ' These two groups are only used for their BackendName, which locates stored answers:
        ' qgPet for the door panel construction and storm door answers, qgPetSite for the answers
        ' given on this site-verification page.
        Dim qgPet As QuestionGroup = SourceWindow.QuestionGroups(CSSharedConsts.myQ_PetPortalQuestionGroupName)
        Dim qgPetSite As QuestionGroup = SourceWindow.QuestionGroups(CSSharedConsts.myQ_PetPortalSiteVerificationQuestionGroupName)

        ' These six questions are shown and validated for every window that passes the product
        ' checks, whether or not it is panel-only.
        myQHinging.Visible = True
        ValidateCurrentQuestion(myQHinging, SourceWindow)

        myQDoorWidth.Visible = True
        ValidateCurrentQuestion(myQDoorWidth, SourceWindow)

        myQDoorHeight.Visible = True
        ValidateCurrentQuestion(myQDoorHeight, SourceWindow)

        myQDoorThickness.Visible = True
        ValidateCurrentQuestion(myQDoorThickness, SourceWindow)

        myQFrameWidth.Visible = True
        ValidateCurrentQuestion(myQFrameWidth, SourceWindow)

        myQFrameHeight.Visible = True
        ValidateCurrentQuestion(myQFrameHeight, SourceWindow)

        ' Panel-only windows skip jamb depth, measurement eligibility, nearest outlet and the cord
        ' cover calculation entirely.
        If IsCGImyQPanelOnly = False Then

            Dim localDoorPanelConstruction As String = GetQuestionCurrentBackEndValue(SourceWindow, qgPet.BackendName, "Please select a door panel construction", True)
            'Show Jamb Depth based on door panel construction

            myQJambDepth.Visible = True
            ' Filter the jamb depth choices based on Extruded or Wrapped
            If localDoorPanelConstruction.Contains("Extruded") Then
                ' The hinging answer is looked up by the hinging question's display name in the
                ' site-verification group, so it reflects what was already chosen above.
                Dim HingingFillAnswerBackEnd As String = GetQuestionCurrentBackEndValue(SourceWindow, qgPetSite.BackendName, myQHinging.DisplayName, True)
                ' Choices are hidden by their answer names before the validation call that ends
                ' this block. For example, Extruded with an INSIDE hinging answer hides 4 9/16, 6
                ' 9/16 and 5 1/4, while any other hinging answer hides 5 1/16 instead of 5 1/4.
                myQJambDepth.Answers.SetVisible(False, "4 9/16""")
                myQJambDepth.Answers.SetVisible(False, "6 9/16""")
                If HingingFillAnswerBackEnd.Contains("INSIDE") Then
                    myQJambDepth.Answers.SetVisible(False, "5 1/4""")
                Else
                    myQJambDepth.Answers.SetVisible(False, "5 1/16""")
                End If
            Else
                ' Any construction whose value does not contain Extruded, including an empty one,
                ' hides 5 1/16, 5 1/4 and 7 1/16.
                myQJambDepth.Answers.SetVisible(False, "5 1/16""")
                myQJambDepth.Answers.SetVisible(False, "5 1/4""")
                myQJambDepth.Answers.SetVisible(False, "7 1/16""")
            End If
            ValidateCurrentQuestion(myQJambDepth, SourceWindow)

            'Show Measurements Eligibility
            myQMeasurementsEligible.Visible = True
            ValidateCurrentQuestion(myQMeasurementsEligible, SourceWindow)

            ' The reason question is shown only when the eligibility answer's back-end value is
            ' exactly "No". Any other value leaves its visibility as it was.
            If GetQuestionCurrentBackEndValue(SourceWindow, qgPetSite.BackendName, myQMeasurementsEligible.DisplayName, True) = "No" Then
                myQWhyNotEligible.Visible = True
                ValidateCurrentQuestion(myQWhyNotEligible, SourceWindow)
            End If


            'Show Closest Outlet, calculate lenght of cord cover needed, if appllicable
            myQNearestOutlet.Visible = True
            ValidateCurrentQuestion(myQNearestOutlet, SourceWindow)

            ' The nearest outlet answer picks which distance questions are shown and summed.
            ' currentfloat collects that running total in the unit the questions report.
            Dim selectedNearestOutlet As String = GetQuestionCurrentBackEndValue(SourceWindow, qgPetSite.BackendName, myQNearestOutlet.DisplayName, True)
            Dim currentfloat As Single = 0

            ' Only the exact values "Hinge Side" and "Strike Side" match. Anything else shows no
            ' distance question and leaves the cord cover question unchanged.
            Select Case selectedNearestOutlet
                Case "Hinge Side"

                    myQMiddleHinge2BaseBoard.Visible = True
                    ValidateCurrentQuestion(myQMiddleHinge2BaseBoard, SourceWindow)
                    ' A distance is added only when it is greater than minusOne, so values at or
                    ' below it never reduce the total.
                    If myQMiddleHinge2BaseBoard.CurrentFloatValue > minusOne Then
                        currentfloat += myQMiddleHinge2BaseBoard.CurrentFloatValue
                    End If

                    myQDoor2Outlet.Visible = True
                    ValidateCurrentQuestion(myQDoor2Outlet, SourceWindow)
                    If myQDoor2Outlet.CurrentFloatValue > minusOne Then
                        currentfloat += myQDoor2Outlet.CurrentFloatValue
                    End If

                    myQBaseBoard2Outlet.Visible = True
                    ValidateCurrentQuestion(myQBaseBoard2Outlet, SourceWindow)
                    If myQBaseBoard2Outlet.CurrentFloatValue > minusOne Then
                        ' Worked example: distances of 12, 30 and 6 add up to 48, and the cord
                        ' cover question then receives the string "48".
                        currentfloat += myQBaseBoard2Outlet.CurrentFloatValue
                    End If

                    myQCordCoverNeeded.Visible = True
                    ' The total is written as text, then locked both locally and through
                    ' CommonLocked, so the computed length is not edited by hand.
                    myQCordCoverNeeded.CurrentStringValue = CStr(currentfloat)
                    myQCordCoverNeeded.Locked = True
                    myQCordCoverNeeded.CommonLocked = CommonLock.True

                ' The strike side route sums five distances, not three: the casing and baseboard
                ' legs run around the door before reaching the outlet.
                Case "Strike Side"

                    myQMiddleHinge2DoorCasing.Visible = True
                    ValidateCurrentQuestion(myQMiddleHinge2DoorCasing, SourceWindow)
                    If myQMiddleHinge2DoorCasing.CurrentFloatValue > minusOne Then
                        currentfloat += myQMiddleHinge2DoorCasing.CurrentFloatValue
                    End If

                    myQDoorCasingCorner2Corner.Visible = True
                    ValidateCurrentQuestion(myQDoorCasingCorner2Corner, SourceWindow)
                    If myQDoorCasingCorner2Corner.CurrentFloatValue > minusOne Then
                        currentfloat += myQDoorCasingCorner2Corner.CurrentFloatValue
                    End If

                    myQDoor2BaseBoard.Visible = True
                    ValidateCurrentQuestion(myQDoor2BaseBoard, SourceWindow)
                    If myQDoor2BaseBoard.CurrentFloatValue > minusOne Then
                        currentfloat += myQDoor2BaseBoard.CurrentFloatValue
                    End If

                    myQDoor2Outlet.Visible = True
                    ValidateCurrentQuestion(myQDoor2Outlet, SourceWindow)
                    If myQDoor2Outlet.CurrentFloatValue > minusOne Then
                        currentfloat += myQDoor2Outlet.CurrentFloatValue
                    End If

                    myQBaseBoard2Outlet.Visible = True
                    ValidateCurrentQuestion(myQBaseBoard2Outlet, SourceWindow)
                    If myQBaseBoard2Outlet.CurrentFloatValue > minusOne Then
                        currentfloat += myQBaseBoard2Outlet.CurrentFloatValue
                    End If

                    myQCordCoverNeeded.Visible = True
                    myQCordCoverNeeded.CurrentStringValue = CStr(currentfloat)
                    myQCordCoverNeeded.Locked = True
                    myQCordCoverNeeded.CommonLocked = CommonLock.True

            End Select

        End If

        ' From here on the questions are shown for panel-only windows too, because this code runs
        ' after the panel-only block closes.
        myQInstallerDrillHole.Visible = True
        ValidateCurrentQuestion(myQInstallerDrillHole, SourceWindow)

        myQInstallerCoverWiring.Visible = True
        ValidateCurrentQuestion(myQInstallerCoverWiring, SourceWindow)

        myQOldDoor.Visible = True
        ValidateCurrentQuestion(myQOldDoor, SourceWindow)

        ' The old storm door question appears only when the pet portal group's storm/screen door
        ' answer is exactly "Storm/Screen Door".
        If GetQuestionCurrentBackEndValue(SourceWindow, qgPet.BackendName, "Is there a storm/screen door on the current door?", True) = "Storm/Screen Door" Then
            myQOldStorm.Visible = True
            ValidateCurrentQuestion(myQOldStorm, SourceWindow)
        End If

        myQWIFI.Visible = True
        ValidateCurrentQuestion(myQWIFI, SourceWindow)

        myQOutletOutside.Visible = True
        ValidateCurrentQuestion(myQOutletOutside, SourceWindow)

        myQFlatArea.Visible = True
        ValidateCurrentQuestion(myQFlatArea, SourceWindow)

        myQAdditionalNotes.Visible = True
        ValidateCurrentQuestion(myQAdditionalNotes, SourceWindow)

    End Sub

    ''' <summary>
    ''' Selects the Catalog answer whose FloatValue equals the quote's PriceBook and makes it the
    ''' current answer, showing it even if it had been hidden.
    ''' </summary>
    Public Sub SetCatalog(ByVal SourceWindow As AWindow, ByRef Catalog As Question)
        If Catalog Is Nothing Then Exit Sub

        'if not running in front end then exit because everything else can modify PKData
        If RemoteMode And DataAccess.PKVersion <> "-1" Then Exit Sub

        ' Without a library object and quote there is no price book to compare against, so the
        ' catalog is left as it is.
        If LibraryObject Is Nothing OrElse LibraryObject.Quote Is Nothing Then Exit Sub
        Dim answer As Answer

        ' If no answer matches, the lookup below searches for an answer named "Undefined", and the
        ' method ends if there is none.
        Dim CatalogBackEndValue As String = "Undefined"

        ' When several answers share the price book value, the last one in the collection wins.
        ' The exception is a "2011" answer, which ends the search at once when the user's security
        ' XML carries the Milenix_Use2011Pricing flag set to 1.
        For Each loopanswer As Answer In Catalog.Answers
            If loopanswer.FloatValue = LibraryObject.Quote.PriceBook Then
                CatalogBackEndValue = loopanswer.BackendName

                'This portion of the code below addresses a pricing issue for a customer.  They want the legacy 1992 catalog to filter by default to 2011
                If CatalogBackEndValue = "2011" Then
                    'We will honor the legacy 1992 catalog and only set the catalog answer to 2011, if the user has the special security XML flag set
                    If SourceWindow.ParentCommon IsNot Nothing AndAlso SourceWindow.ParentCommon.UserSecurityXML IsNot Nothing AndAlso SourceWindow.ParentCommon.UserSecurityXML.Contains("<Milenix_Use2011Pricing value=""1""") Then
                        'If the user has the special security XML value set to 1, then we will set the catalog answer to 2011
                        Exit For
                    End If
                End If

            End If
        Next

        ' The answer is found again by back-end name, not kept from the loop, so the default
        ' "Undefined" passes through the same lookup.
        answer = Catalog.Answers(CatalogBackEndValue)

        If answer Is Nothing Then Exit Sub
        ' Visibility is set before the answer becomes current, so a match that other filtering had
        ' hidden can still be selected.
        answer.Visible = True
        Catalog.CurrentAnswer = answer
    End Sub
    ''' <summary>
    ''' Reveals the display units helper only when both shared checks are true. Because And does not
    ''' short-circuit, both checks always run. This method never hides the question.
    ''' </summary>
    Private Sub SetDisplayUnitsHelper(ByVal SourceWindow As AWindow, ByRef DisplayUnitsHelper As Question)
        If DisplayUnitsHelper Is Nothing Then Exit Sub

        If CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow) And
        CSSharedFunctions.CC_MakeDisplayUnitsHelperVisible(SourceWindow) Then
            DisplayUnitsHelper.Visible = True
        End If

    End Sub
    ''' <summary>
    ''' Works the same way as the display units helper but uses the quick codes check; it can only
    ''' make the question visible, never hide it.
    ''' </summary>
    Private Sub SetQuickCodesHelper(ByVal SourceWindow As AWindow, ByRef DisplayQuickCodesHelper As Question)
        If DisplayQuickCodesHelper Is Nothing Then Exit Sub

        If CSSharedFunctions.CC_IsUserOnDevServer(SourceWindow) And
        CSSharedFunctions.CC_MakeQuickCodesHelperVisible(SourceWindow) Then
            DisplayQuickCodesHelper.Visible = True
        End If

    End Sub

End Class
