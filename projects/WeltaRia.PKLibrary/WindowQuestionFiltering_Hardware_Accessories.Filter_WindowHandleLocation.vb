' Filters the hardware and accessory questions of a window or door unit: each Filter_ method
' receives the unit and the Question objects it governs, returns at once if a question it needs is
' Nothing, reads the current back-end answers of other questions and the CC_ product checks, and
' then sets Visible and Locked on questions and their answers. Every method ends by passing each
' question it handled to ValidateCurrentQuestion, after all visibility changes are made. The
' methods share no fields, so each filter sees other questions' answers only as they stand when it
' is called. The two custom-approval methods follow one pattern: internal users edit the approval,
' and others see the approval fields read-only once it is Yes.
Option Explicit On

Imports ZALDETIA.Services.Data.OOCAL
Imports ZALDETIA.Services.Data
Imports WeltaRia
Imports System.Data.SqlClient

Imports System.Drawing




Partial Public Class WindowQuestionFiltering_Hardware_Accessories
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Chooses a handle lookup table from the product line and operation: Vivante casement or
    ''' French casement uses VV1, and Vista Luxe tilt-turn or hopper uses VLAL1 when the Hinging
    ''' back-end value is "VH", otherwise VLAL2. Any other unit gets no table, so its handle answers
    ''' are not filtered here.
    ''' </summary>
    Private Sub Filter_WindowHandleLocation(ByVal SourceWindow As AWindow, ByRef WindowHandleLocation As Question,
                                            ByRef SpecifyWindowHandleLocation As Question)
        ' This early exit also skips validation of SpecifyWindowHandleLocation, which is handled
        ' further down.
        If WindowHandleLocation Is Nothing Then Exit Sub

        'ENHC001014 - New Handle Location table - Huntersville Sash handle loc
        Dim blnISVivante As Boolean = CC_IsVivante(SourceWindow)
        Dim blnIsLuxe As Boolean = CC_IsVistaLuxeAL(SourceWindow)
        Dim blnIsCasement As Boolean = CC_IsCasement(SourceWindow)
        Dim blnIsFrenchCasement As Boolean = CC_IsFrenchCasement(SourceWindow)
        Dim blnIsTiltandTurn As Boolean = CC_IsTiltTurn(SourceWindow)
        Dim blnIsHopper As Boolean = CC_IsHopper(SourceWindow)
        Dim strHandleTable As String = ""
        ' Hinging is read for every unit, but it only decides between the two Luxe tables.
        Dim strVacfilt As String = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging")

        ' The Vivante test comes first, so the Luxe branch is reached only when this one fails.
        If blnISVivante And (blnIsCasement Or blnIsFrenchCasement) Then
            strHandleTable = "VV1"

        ElseIf blnIsLuxe And (blnIsTiltandTurn Or blnIsHopper) Then
            If strVacfilt = "VH" Then ''Added for PKSUP-935
                strHandleTable = "VLAL1"
            Else
                strHandleTable = "VLAL2"
            End If

        End If

        ' With no table, the question's visibility and answers are left as they were.
        If strHandleTable <> "" Then
            WindowHandleLocation.Visible = True
            ' Clearing every answer first means only answers the table marks "True" end up
            ' visible; any other lookup result, including an empty one, keeps the answer hidden.
            WindowHandleLocation.HideAllAnswers()
            Dim strAnswerAttrib As String = ""
            For Each Ans As Answer In WindowHandleLocation.Answers
                ' The lookup key is attribute 451, the chosen table and the answer's back-end
                ' name, so each answer is looked up on its own.
                strAnswerAttrib = CommonConstants.PK_LookupAttribute(SourceWindow, "451", strHandleTable, Ans.BackendName)
                If strAnswerAttrib = "True" Then
                    Ans.Visible = True
                End If


            Next

            ' Hides the Low and Medium answers when the unit is too short: each threshold is
            ' compared with half the height minus 6. For a height of 60, 30 - 6 = 24, so Low (20)
            ' stays and Medium (29.8125) is hidden. For a height of 50, the limit is 19 and both
            ' are hidden. Low stays only from a height of 52 and Medium only from 71.625.
            If blnISVivante Then 'change added to remove Low And medium options based on the height of the window
                Dim dblWinHt As Single = SourceWindow.Height
                Dim dblhingetobotcutout1 As Single = 6.0
                Dim dblLowLoc As Single = 20.0 'ENHC001171 - Update window handles conditions
                Dim dblmedLoc As Single = 29.8125 'ENHC001171 - Update window handles conditions
                Dim dblmidinside As Single = 0
                ' Half the unit height; the 6.0 offset is subtracted in both comparisons below.
                dblmidinside = dblWinHt / 2.00


                If dblLowLoc > (dblmidinside - dblhingetobotcutout1) Then
                    ' The answer is found by the exact string passed, so this text must match the
                    ' answer as SetVisible looks it up.
                    WindowHandleLocation.Answers.SetVisible(False, "Low - 18 1/2"" From Bottom Of Sash")
                End If
                If dblmedLoc > (dblmidinside - dblhingetobotcutout1) Then
                    WindowHandleLocation.Answers.SetVisible(False, "Medium - 28 5/16"" From Bottom Of Sash")
                End If

            End If
        End If


        ' Validation runs only after all visibility changes to the handle location question are
        ' made.
        ValidateCurrentQuestion(WindowHandleLocation)

        Dim strWindowHandleLocation As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Window Handle Location")
        ' The free-entry question is shown only when the chosen handle location is exactly
        ' "Specify"; otherwise it is left as it was.
        If strWindowHandleLocation = "Specify" Then
            SpecifyWindowHandleLocation.Visible = True
        End If


        ValidateCurrentQuestion(SpecifyWindowHandleLocation)

    End Sub

    ''' <summary>
    ''' Shows the custom hardware color questions when Hardware Color is "Custom Hardware Color".
    ''' Exterior doors and folding units always get the vendor and part-number questions. Internal
    ''' users get the approval question, and a Yes approval reveals the approved-by stamp, editable
    ''' notes, quote, add-on and lead-time questions. Non-internal users see only the approved-by
    ''' and notes questions, both locked, when approval is Yes.
    ''' </summary>
    Private Sub Filter_CustomHardwareColorQuestion(ByVal SourceWindow As AWindow, ByRef CustomHardwareColor As Question, ByRef CustomHardwareColorApproval As Question, ByRef CustomHardwareColorApprovedBy As Question, ByRef CustomHardwareColorApprovedByNotes As Question, ByRef CustomHardwareColorVendor As Question, ByRef CustomHardwareColorVendorPartNumber As Question, ByRef CustomHardwareColorVendorQuote As Question, ByRef CustomHardwareColorListAddon As Question, ByRef CustomHardwareColorShipListAddon As Question, ByRef CustomHardwareColorLeadTime As Question)

        ' All ten questions must exist; one missing question skips the whole filter, including its
        ' validation.
        If CustomHardwareColor Is Nothing Then Exit Sub
        If CustomHardwareColorApproval Is Nothing Then Exit Sub
        If CustomHardwareColorApprovedBy Is Nothing Then Exit Sub
        If CustomHardwareColorApprovedByNotes Is Nothing Then Exit Sub
        If CustomHardwareColorVendor Is Nothing Then Exit Sub
        If CustomHardwareColorVendorPartNumber Is Nothing Then Exit Sub
        If CustomHardwareColorVendorQuote Is Nothing Then Exit Sub
        If CustomHardwareColorListAddon Is Nothing Then Exit Sub
        If CustomHardwareColorShipListAddon Is Nothing Then Exit Sub
        If CustomHardwareColorLeadTime Is Nothing Then Exit Sub

        Dim strCustomHardwareColorQuestion As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Hardware Color")

        Dim blnIsExteriorDoor As Boolean = CC_IsExteriorDoor(SourceWindow)
        Dim blnIsFolder As Boolean = CC_IsFoldingDoorOrWindow(SourceWindow)

        ' Only an exact match on this answer triggers the custom questions; any other color leaves
        ' all ten as they were.
        If strCustomHardwareColorQuestion = "Custom Hardware Color" Then

            CustomHardwareColor.Visible = True
            ' For doors and folders the vendor fields appear before approval; other units get them
            ' only after a Yes approval, further down.
            If blnIsExteriorDoor Or blnIsFolder Then
                CustomHardwareColorVendor.Visible = True
                CustomHardwareColorVendorPartNumber.Visible = True
            End If

            If CC_IsInternal(SourceWindow) Then
                CustomHardwareColorApproval.Visible = True
                Dim strCustomHardwareColorApproval As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Hardware Color Approval")
                If CustomHardwareColorApprovedBy IsNot Nothing Then
                    Dim CuHCAB As String = CustomHardwareColorApprovedBy.CurrentStringValue
                    If strCustomHardwareColorApproval = "Yes" Then
                        CustomHardwareColorApprovedBy.Visible = True
                        ' Approved-by is locked both locally and through CommonLocked, so the user
                        ' cannot edit the stamp.
                        CustomHardwareColorApprovedBy.Locked = True
                        CustomHardwareColorApprovedBy.CommonLocked = CommonLock.CommonLockTrue
                        ' The stamp is written only when empty, so re-running the filter keeps the
                        ' first approver's user and time.
                        If CuHCAB = "" Then CustomHardwareColorApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        CustomHardwareColorApprovedByNotes.Visible = True
                        CustomHardwareColorApprovedByNotes.Locked = False
                        CustomHardwareColorApprovedByNotes.CommonLocked = CommonLock.CommonLockFalse
                        ' The vendor fields are set here only for units that did not already get
                        ' them above.
                        If Not (blnIsExteriorDoor Or blnIsFolder) Then
                            CustomHardwareColorVendor.Visible = True
                            CustomHardwareColorVendorPartNumber.Visible = True
                        End If
                        CustomHardwareColorVendorQuote.Visible = True
                        CustomHardwareColorListAddon.Visible = True
                        CustomHardwareColorShipListAddon.Visible = True
                        CustomHardwareColorLeadTime.Visible = True

                    ElseIf strCustomHardwareColorApproval = "No" Then
                        ' Clearing on No means a later Yes gets a fresh stamp from the empty-value
                        ' check above.
                        CustomHardwareColorApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Non-internal users cannot change approval; they see its result, with approved-by
                ' and notes both locked.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Hardware Color Approval", False) = "Yes" Then
                    CustomHardwareColorApprovedBy.Visible = True
                    CustomHardwareColorApprovedBy.Locked = True
                    CustomHardwareColorApprovedBy.CommonLocked = CommonLock.CommonLockTrue
                    CustomHardwareColorApprovedByNotes.Visible = True
                    CustomHardwareColorApprovedByNotes.Locked = True
                    CustomHardwareColorApprovedByNotes.CommonLocked = CommonLock.CommonLockTrue
                End If
            End If
        End If
        ' Validation covers all ten questions, whether or not they were made visible above.
        ValidateCurrentQuestion(CustomHardwareColor)
        ValidateCurrentQuestion(CustomHardwareColorApproval)
        ValidateCurrentQuestion(CustomHardwareColorApprovedBy)
        ValidateCurrentQuestion(CustomHardwareColorApprovedByNotes)
        ValidateCurrentQuestion(CustomHardwareColorVendor)
        ValidateCurrentQuestion(CustomHardwareColorVendorPartNumber)
        ValidateCurrentQuestion(CustomHardwareColorVendorQuote)
        ValidateCurrentQuestion(CustomHardwareColorListAddon)
        ValidateCurrentQuestion(CustomHardwareColorShipListAddon)
        ValidateCurrentQuestion(CustomHardwareColorLeadTime)
    End Sub

    ''' <summary>
    ''' Sets which escutcheon plate answers a door offers and the help image of each, in two
    ''' exclusive branches, then applies a rule for the Ashley Norton line that runs after them
    ''' whatever they did.
    ''' </summary>
    Private Sub Filter_DoorEscutcheonPlate(ByVal Sourcewindow As AWindow, ByRef DoorEscutcheonPlate As Question)
        If DoorEscutcheonPlate Is Nothing Then Exit Sub

        Dim blnIsVinyl As Boolean = CC_IsVinyl(Sourcewindow)
        Dim blnIsSlidingDoor As Boolean = CC_IsSlidingDoor(Sourcewindow)
        Dim blnIsMultiSlide As Boolean = CC_IsMultiSlide(Sourcewindow)
        Dim blnIsLiftandSlide As Boolean = CC_IsLiftandSlide(Sourcewindow)
        Dim blnIsExteriorDoor As Boolean = CC_IsExteriorDoor(Sourcewindow)
        Dim blnISVivante As Boolean = CC_IsVivante(Sourcewindow)
        Dim blnIsAshleyNorton As Boolean = CC_IsAshleyNorton(Sourcewindow)

        Dim strDoorHardware As String = GetQuestionCurrentBackEndValue(Sourcewindow, "Hardware-Accessories", "Door Hardware")
        Dim strDoorHandleType As String = GetQuestionCurrentBackEndValue(Sourcewindow, "Hardware-Accessories", "Door Handle Type")
        Dim strHandleStyle As String = GetQuestionCurrentBackEndValue(Sourcewindow, "Hardware-Accessories", "Handle Style")
        Dim strHardwareColor As String = GetQuestionCurrentBackEndValue(Sourcewindow, "Hardware-Accessories", "Hardware Color")
        Dim strUnitType As String = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Unit Type")

        ''SR00569 - removing the back and forth referencing
        If blnISVivante And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit" Or strUnitType = "Sash Only") And (blnIsExteriorDoor And strDoorHardware.Contains("Multi-Point Lock") And Not strHardwareColor = "Guts Only" And Not strDoorHandleType.Contains("No Handle - Guts Only") Or blnIsLiftandSlide And Not strHandleStyle = "") Then
            Dim Answer As Answer
            DoorEscutcheonPlate.Visible = True
            DoorEscutcheonPlate.Answers.SetVisible(False, "Bell Top")
            ' Each answer gets its help image by back-end name; any other answer keeps its image
            ' unchanged.
            For Each Answer In DoorEscutcheonPlate.Answers
                If Answer.BackendName = "Arch Top" Then
                    Answer.HelpImage = "QA\Milenix\Images\Hardware\ArchWindowBackplate.gif"


                ElseIf Answer.BackendName = "Bevel Edge" Then
                    Answer.HelpImage = "QA\Milenix\Images\Hardware\BevelEdgeWindow Backplate.gif"

                ElseIf Answer.BackendName = "Custom" Then
                    Answer.HelpImage = "QA\Milenix\Images\General\Custom.gif"

                End If
            Next

        ElseIf Not blnIsVinyl AndAlso (blnIsSlidingDoor And strDoorHardware.Contains("Multi-Point Lock") And Not strHardwareColor = "Guts Only" And Not strHardwareColor = "" Or blnIsMultiSlide And strDoorHardware.Contains("Multi") And strDoorHandleType.Contains("Lever w/")) Then

            ' Reached by non-vinyl units that are either sliding doors with a multi-point lock and
            ' a non-empty color other than "Guts Only", or multi-slides whose hardware contains
            ' "Multi" and whose handle type contains "Lever w/". These units never get Bevel Edge
            ' or Custom.
            Dim Answer As Answer
            DoorEscutcheonPlate.Visible = True
            DoorEscutcheonPlate.Answers.SetVisible(False, "Bevel Edge")
            DoorEscutcheonPlate.Answers.SetVisible(False, "Custom")
            For Each Answer In DoorEscutcheonPlate.Answers
                If Answer.BackendName = "Arch Top" Then
                    Answer.HelpImage = "QA\Milenix\Images\Hardware\Arch Top.jpg"

                ElseIf Answer.BackendName = "Bell Top" Then
                    Answer.HelpImage = "QA\Milenix\Images\Hardware\Bell Top.jpg"
                End If

            Next
            ' Dallas hardware or a Dallas handle type hides the whole question, even after its
            ' answers were set above.
            If strDoorHardware.Contains("Dallas") Or strDoorHandleType = "Dallas" Then
                DoorEscutcheonPlate.Visible = False
            End If

        End If
        ' This check follows the branches above and overrides their visibility: an Ashley Norton
        ' unit always shows the question, limited to Rectangular, Urban and City.
        If blnIsAshleyNorton Then
            DoorEscutcheonPlate.Visible = True
            DoorEscutcheonPlate.HideAllAnswers()
            DoorEscutcheonPlate.Answers.SetVisible(True, "Rectangular")
            DoorEscutcheonPlate.Answers.SetVisible(True, "Urban")
            DoorEscutcheonPlate.Answers.SetVisible(True, "City")
            ' ElseIf means only one answer is removed: Urban for solid brass, otherwise City for
            ' solid bronze.
            If strHardwareColor.Contains("Solid Brass") Then
                DoorEscutcheonPlate.Answers.SetVisible(False, "Urban")
            ElseIf strHardwareColor.Contains("Solid Bronze") Then
                DoorEscutcheonPlate.Answers.SetVisible(False, "City")
            End If
        Else
            ' For every other unit these three answers are hidden, whichever branch ran above.
            DoorEscutcheonPlate.Answers.SetVisible(False, "Rectangular")
            DoorEscutcheonPlate.Answers.SetVisible(False, "Urban")
            DoorEscutcheonPlate.Answers.SetVisible(False, "City")
        End If
        ValidateCurrentQuestion(DoorEscutcheonPlate, Sourcewindow)
    End Sub

    ''' <summary>
    ''' Shows the keyed cylinder only on Vivante exterior doors sold as Complete Unit or Mull Kit
    ''' with a multi-point lock and no guts-only color or handle. Unlike the escutcheon plate, Sash
    ''' Only units do not qualify.
    ''' </summary>
    Private Sub Filter_KeyedCylinder(ByVal Sourcewindow As AWindow, ByRef KeyedCylinder As Question)
        If KeyedCylinder Is Nothing Then Exit Sub

        Dim blnISVivante As Boolean = CC_IsVivante(Sourcewindow)
        Dim blnIsExteriorDoor As Boolean = CC_IsExteriorDoor(Sourcewindow)

        Dim strUnitType As String = GetQuestionCurrentBackEndValue(Sourcewindow, "Unit", "Unit Type")
        Dim strDoorHardware As String = GetQuestionCurrentBackEndValue(Sourcewindow, "Hardware-Accessories", "Door Hardware")
        Dim strHardwareColor As String = GetQuestionCurrentBackEndValue(Sourcewindow, "Hardware-Accessories", "Hardware Color")
        Dim strDoorHandleType As String = GetQuestionCurrentBackEndValue(Sourcewindow, "Hardware-Accessories", "Door Handle Type")

        If blnISVivante And blnIsExteriorDoor And (strUnitType = "Complete Unit" Or strUnitType = "Mull Kit") And strDoorHardware.Contains("Multi-Point Lock") And Not strHardwareColor = "Guts Only" And Not strDoorHandleType.Contains("No Handle - Guts Only") Then

            KeyedCylinder.Visible = True

        End If
        ValidateCurrentQuestion(KeyedCylinder, Sourcewindow)
    End Sub

    ''' <summary>
    ''' Handles the custom escutcheon plate questions in the same way as the custom hardware color
    ''' filter, but only for Vivante units whose escutcheon answer contains "Custom". Vendor and
    ''' part number appear for every such unit before approval, and the other-vendor question only
    ''' when the vendor is "Other".
    ''' </summary>
    Private Sub Filter_CustomDoorEscutcheonPlateQuestion(ByVal SourceWindow As AWindow, ByRef CustomDoorEscutcheonPlate As Question, ByRef CustomDoorEscutcheonPlateApproval As Question, ByRef CustomDoorEscutcheonPlateApprovedBy As Question, ByRef CustomDoorEscutcheonPlateApprovalComments As Question, ByRef CustomDoorEscutcheonPlateVendor As Question, ByRef CustomDoorEscutcheonPlateOtherVendor As Question, ByRef CustomDoorEscutcheonPlateVendorPartNumber As Question, ByRef CustomDoorEscutcheonPlateVendorQuote As Question, ByRef CustomDoorEscutcheonPlateListAddon As Question, ByRef CustomDoorEscutcheonPlateShipSetUpListAddon As Question, ByRef CustomDoorEscutcheonPlateLeadTime As Question)

        ' All eleven questions must exist; one missing question skips the filter and its
        ' validation.
        If CustomDoorEscutcheonPlate Is Nothing Then Exit Sub
        If CustomDoorEscutcheonPlateApproval Is Nothing Then Exit Sub
        If CustomDoorEscutcheonPlateApprovedBy Is Nothing Then Exit Sub
        If CustomDoorEscutcheonPlateApprovalComments Is Nothing Then Exit Sub
        If CustomDoorEscutcheonPlateVendor Is Nothing Then Exit Sub
        If CustomDoorEscutcheonPlateOtherVendor Is Nothing Then Exit Sub
        If CustomDoorEscutcheonPlateVendorPartNumber Is Nothing Then Exit Sub
        If CustomDoorEscutcheonPlateVendorQuote Is Nothing Then Exit Sub
        If CustomDoorEscutcheonPlateListAddon Is Nothing Then Exit Sub
        If CustomDoorEscutcheonPlateShipSetUpListAddon Is Nothing Then Exit Sub
        If CustomDoorEscutcheonPlateLeadTime Is Nothing Then Exit Sub
        Dim strDoorEscutcheonPlateQuestion As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Door Escutcheon Plate")
        Dim blnISVivante As Boolean = CC_IsVivante(SourceWindow)


        ' Contains matches any escutcheon answer that includes "Custom" anywhere in its text, not
        ' just an exact "Custom".
        If CC_IsVivante(SourceWindow) And strDoorEscutcheonPlateQuestion.Contains("Custom") Then
            CustomDoorEscutcheonPlate.Visible = True
            CustomDoorEscutcheonPlateVendor.Visible = True
            If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Door Escutcheon Plate Vendor") = "Other" Then
                CustomDoorEscutcheonPlateOtherVendor.Visible = True
            End If
            CustomDoorEscutcheonPlateVendorPartNumber.Visible = True

            If CC_IsInternal(SourceWindow) Then
                CustomDoorEscutcheonPlateApproval.Visible = True
                Dim strCustomDoorEscutcheonPlateApproval As String = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Door Escutcheon Plate Approval")
                If CustomDoorEscutcheonPlateApprovedBy IsNot Nothing Then
                    Dim CDEPAB As String = CustomDoorEscutcheonPlateApprovedBy.CurrentStringValue
                    If strCustomDoorEscutcheonPlateApproval = "Yes" Then
                        CustomDoorEscutcheonPlateApprovedBy.Visible = True
                        ' The approved-by stamp is locked both locally and through CommonLocked,
                        ' so users cannot edit it.
                        CustomDoorEscutcheonPlateApprovedBy.Locked = True
                        CustomDoorEscutcheonPlateApprovedBy.CommonLocked = CommonLock.CommonLockTrue
                        ' Written only when empty, so the first approval stamp is kept on later
                        ' runs.
                        If CDEPAB = "" Then CustomDoorEscutcheonPlateApprovedBy.CurrentStringValue = CustomString("ReturnUserTimeStamp", SourceWindow.ParentCommon, SourceWindow)
                        CustomDoorEscutcheonPlateApprovalComments.Visible = True
                        CustomDoorEscutcheonPlateApprovalComments.Locked = False
                        CustomDoorEscutcheonPlateApprovalComments.CommonLocked = CommonLock.CommonLockFalse
                        CustomDoorEscutcheonPlateVendorQuote.Visible = True
                        CustomDoorEscutcheonPlateListAddon.Visible = True
                        CustomDoorEscutcheonPlateShipSetUpListAddon.Visible = True
                        CustomDoorEscutcheonPlateLeadTime.Visible = True

                    ElseIf strCustomDoorEscutcheonPlateApproval = "No" Then
                        ' Clearing on No lets a later Yes write a fresh stamp.
                        CustomDoorEscutcheonPlateApprovedBy.CurrentStringValue = ""
                    End If
                End If
            Else
                ' Non-internal users see the approval result read-only: approved-by and comments
                ' are both locked.
                If GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Custom Door Escutcheon Plate Approval", False) = "Yes" Then
                    CustomDoorEscutcheonPlateApprovedBy.Visible = True
                    CustomDoorEscutcheonPlateApprovedBy.Locked = True
                    CustomDoorEscutcheonPlateApprovedBy.CommonLocked = CommonLock.CommonLockTrue
                    CustomDoorEscutcheonPlateApprovalComments.Visible = True
                    CustomDoorEscutcheonPlateApprovalComments.Locked = True
                    CustomDoorEscutcheonPlateApprovalComments.CommonLocked = CommonLock.CommonLockTrue
                End If
            End If
        End If
        ' All eleven questions are validated, whether or not they were made visible above.
        ValidateCurrentQuestion(CustomDoorEscutcheonPlate)
        ValidateCurrentQuestion(CustomDoorEscutcheonPlateApproval)
        ValidateCurrentQuestion(CustomDoorEscutcheonPlateApprovedBy)
        ValidateCurrentQuestion(CustomDoorEscutcheonPlateApprovalComments)
        ValidateCurrentQuestion(CustomDoorEscutcheonPlateVendor)
        ValidateCurrentQuestion(CustomDoorEscutcheonPlateOtherVendor)
        ValidateCurrentQuestion(CustomDoorEscutcheonPlateVendorPartNumber)
        ValidateCurrentQuestion(CustomDoorEscutcheonPlateVendorQuote)
        ValidateCurrentQuestion(CustomDoorEscutcheonPlateListAddon)
        ValidateCurrentQuestion(CustomDoorEscutcheonPlateShipSetUpListAddon)
        ValidateCurrentQuestion(CustomDoorEscutcheonPlateLeadTime)
    End Sub

End Class
