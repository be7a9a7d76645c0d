' Adds the top-down operation marks for one window unit to a layer: swinging leaves, folding
' panels, pivot leaves, and the dividing lines between panels. The one method reads the unit's
' Operation answer to fix a base y and a signed opening angle. It then takes one of three branches
' picked by the shared door-type checks: standard hinged units, folding doors or windows, and
' pivot doors. Each leaf is built by AddTopViewDoorPanelLine from an anchor x, the base y, a width
' and an angle, and each result is appended to the layer passed in. Nothing is drawn unless the
' Unit question group exists and its Operation question exists and is visible.
Imports WeltaRia
Imports System.Drawing
Imports ZALDETIA.Controls.RenderControl.Primes
Imports ZALDETIA.Controls.RenderControl

Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing

#Region "Top Down"


    ''' <summary>
    ''' Its only output is the primes it appends through oLayer.AddPrime. sngStartY is where the
    ''' unit's strip starts and sBaseWidth is its depth: divider lines run from sngStartY to
    ''' sngStartY + sBaseWidth, and inswing leaves are anchored on the far edge. oWindow supplies
    ''' StartX, Width, EndX, ProductType, the Unit questions, and the parent windowset that gives
    ''' the folding panel count.
    ''' </summary>
    Private Sub DrawTopDownOperation(ByVal oWindow As ParadigmPlus.Window, ByRef oLayer As LayerContainer, ByVal sngStartY As Single, ByVal sBaseWidth As Single)
        ' Stays 0 unless the parent windowset has a "Number of Panels Wide" layout question, and
        ' the folding branch draws nothing at all while it is 0.
        Dim sngNumberOfPanels As Single
        Dim iNumDoors As Integer
        ' May be Nothing; the check below then skips every drawing step and the method returns
        ' with the layer unchanged.
        Dim oUnitQuestionGroup As QuestionGroup = oWindow.QuestionGroups.Item("Unit")
        ' Despite its name this holds a horizontal distance: the slack between a panel's full
        ' width and its projected open width, used only in the folding branch when "Floating
        ' Panels" is "Yes".
        Dim sngNothingAngle As Single
        ' This first instance is never added to the layer; both divider loops replace it with a
        ' fresh region before each line is added.
        Dim oDrawRegion As New DrawRegion(PrimeFill.None)

        ' Every later step is nested inside this check and the two below, so a missing group, a
        ' missing Operation question or a hidden one leaves the layer untouched.
        If Not oUnitQuestionGroup Is Nothing Then

            Dim oOperationQuestion As Question = oUnitQuestionGroup.Questions.Item("Operation")
            If Not oOperationQuestion Is Nothing Then
                If oOperationQuestion.Visible = True Then
                    Dim bIsFoldingDoorOrWindow As Boolean
                    Dim bIsPivotDoor As Boolean
                    Dim sngBaseY As Single
                    Dim sngDoorAngle As Single
                    Dim sngAngle As Single

                    ' These two results choose the branch at the If below. The order of checks
                    ' there means a unit reported as both folding and pivot is handled as folding.
                    bIsPivotDoor = CSSharedFunctions.CC_IsPivotDoor(oWindow)
                    bIsFoldingDoorOrWindow = CSSharedFunctions.CC_IsFoldingDoorOrWindow(oWindow)

                    ' Inswing anchors leaves on the far edge of the strip (sngStartY +
                    ' sBaseWidth), and every other answer anchors them on sngStartY. With
                    ' sngStartY = 100 and sBaseWidth = 6, inswing gives 106 and anything else
                    ' gives 100.
                    If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                        sngBaseY = sngStartY + sBaseWidth
                    Else
                        sngBaseY = sngStartY
                    End If

                    ' Get the door angle that represents how far open.  This is the number of degrees, not
                    ' the rendering x and y for the door's lowest point for the stile
                    sngDoorAngle = 15
                    ' The same precedence as the branch test: folding wins over pivot, so the
                    ' angle is 20 for folding, 30 for pivot-only, and 15 otherwise.
                    If bIsFoldingDoorOrWindow Then
                        sngDoorAngle = 20
                    ElseIf bIsPivotDoor Then
                        sngDoorAngle = 30
                    End If

                    ' The sign carries the swing side into every leaf below. A pivot door gives
                    ' sngAngle = 30 for Inswing and -30 otherwise, so a right-anchored leaf drawn
                    ' with 180 - sngAngle gets 150 or 210 degrees.
                    If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                        sngAngle = sngDoorAngle
                    Else
                        sngAngle = -sngDoorAngle
                    End If

                    Dim oFixedSideQuestion As Question
                    Dim oHingingQuestion As Question
                    Dim oSwingDirQuestion As Question
                    Dim sDoorPanelOpenDirection As String
                    Dim sHingeDirection As String
                    Dim iNumberOfDividers As Integer
                    Dim sngDoorWidth As Single
                    Dim iCurrentDoor As Integer
                    Dim sngCurrentOpenDistance As Single
                    Dim sngCurrentDoorWidth As Single
                    Dim sngCurrentStartX As Single
                    ' Though named as counts, these are Single. The folding branch fills them from
                    ' CurrentFloatValue and uses them as loop bounds.
                    Dim iNumberOfRightDoors As Single
                    Dim iNumberOfLeftDoors As Single

                    ' Standard hinged branch: plain swing doors and windows that are neither
                    ' folding nor pivot.
                    If bIsFoldingDoorOrWindow = False AndAlso bIsPivotDoor = False Then
                        ' Get Hinging Question
                        oHingingQuestion = oUnitQuestionGroup.Questions.Item("Hinging")
                        ' Read here but used only after the Hinging Select below, where it can add
                        ' a further leaf for a venting sidelite.
                        oSwingDirQuestion = oUnitQuestionGroup.Questions.Item("Sidelite Operation")
                        If Not oHingingQuestion Is Nothing Then
                            ' The sidelite leaves and the split lines further down also sit inside
                            ' this block, so a missing or hidden Hinging question suppresses them
                            ' as well as the leaves.
                            If oHingingQuestion.Visible = True Then
                                ' There is no Case Else, so an answer not listed here draws no
                                ' leaf; the sidelite and split steps after the Select still run.
                                Select Case oHingingQuestion.CurrentAnswerBackendName
                                    ' Throughout this Select, a leaf anchored at the left edge
                                    ' uses sngAngle and a leaf anchored at the right edge uses 180
                                    ' - sngAngle, so the two mirror each other about the vertical.
                                    Case "L" ' Hinge stile on left
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            ' For "L" the inswing leaf is anchored at the right
                                            ' edge and the outswing leaf at the left edge, each as
                                            ' wide as the whole unit. Width 36 at StartX 0 with
                                            ' inswing gives anchor 36 and angle 165.
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width, 180 - sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width, sngAngle))
                                        End If
                                    ' The mirror image of "L": inswing anchors at the left edge
                                    ' and outswing at the right edge, with the full unit width.
                                    Case "R" ' Hinge stile on right
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width, 180 - sngAngle))
                                        End If
                                    ' Draws nothing here; the Select simply falls through to the
                                    ' sidelite and split steps.
                                    Case "V" ' Vertical move (pocketing, shading)
                                        ' Nothing needed..let the prime in the shapes determine this.  No drawing logic needed.

                                    Case "B" ' Bifold
                                        ' Two half-width leaves, one anchored at each outer edge,
                                        ' opening toward each other. The code draws them the same
                                        ' way for both swing directions.
                                        oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 2, sngAngle))
                                        oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 2, 180 - sngAngle))

                                    ' Two half-width leaves from the outer edges. On inswing the
                                    ' left leaf gets half the angle; on outswing the right leaf
                                    ' does. With inswing 15, that is 7.5 on the left and 165 on
                                    ' the right.
                                    Case "AL" ' Accent on the left
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 2, sngAngle / 2))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 2, 180 - sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 2, sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 2, 180 - sngAngle / 2))
                                        End If

                                    ' Swaps which leaf gets the half angle compared with "AL": on
                                    ' inswing the right leaf opens at 180 - sngAngle/2, and on
                                    ' outswing the left leaf opens at sngAngle/2.
                                    Case "AR" ' Accent on the right
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 2, sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 2, 180 - sngAngle / 2))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 2, sngAngle / 2))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 2, 180 - sngAngle))
                                        End If

                                    ' Only one half-width leaf is drawn, at the right edge for
                                    ' inswing and at the left edge for outswing; the other half
                                    ' gets no mark.
                                    Case "ASL" ' Active Stationary Left 
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 2, 180 - sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 2, sngAngle))
                                        End If

                                    ' The single half-width leaf is anchored at the unit's
                                    ' midpoint, StartX + Width/2. Its angle depends on the swing:
                                    ' sngAngle for inswing, 180 - sngAngle otherwise.
                                    Case "ASR" ' Active Stationary Right
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 2, sngBaseY, oWindow.Width / 2, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 2, sngBaseY, oWindow.Width / 2, 180 - sngAngle))
                                        End If

                                    ' Also anchored at the midpoint, but with the angles the other
                                    ' way round from "ASR": inswing uses 180 - sngAngle and
                                    ' outswing uses sngAngle.
                                    Case "SAL" ' Stationary Active Left
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 2, sngBaseY, oWindow.Width / 2, 180 - sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 2, sngBaseY, oWindow.Width / 2, sngAngle))
                                        End If

                                    ' One half-width leaf from the left edge for inswing or from
                                    ' the right edge for outswing.
                                    Case "SAR" ' Stationary Active Right
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 2, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 2, 180 - sngAngle))
                                        End If

                                    ' Third-width leaves. Inswing anchors one at the right edge
                                    ' and one at the one-third mark with half the angle. Outswing
                                    ' anchors one at the left edge and one at the two-thirds mark
                                    ' with 180 - sngAngle/2. With width 90, the anchors are 90 and
                                    ' 30, or 0 and 60.
                                    Case "AASL" ' Accent Active Stationary Left   
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 3, sngBaseY, oWindow.Width / 3, sngAngle / 2))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 3, sngAngle))
                                            ' 2 * Width / 3 gives the two-thirds mark; with Width
                                            ' 90 the anchor is StartX + 60.
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 2 * oWindow.Width / 3, sngBaseY, oWindow.Width / 3, 180 - sngAngle / 2))
                                        End If

                                    ' Same anchors as "AASL", but the half angle moves to the
                                    ' other leaf: inswing halves the right-edge leaf, and outswing
                                    ' halves the left-edge leaf.
                                    Case "AASR" ' Accent Active Stationary Right
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 3, 180 - sngAngle / 2))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 3, sngBaseY, oWindow.Width / 3, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 3, sngAngle / 2))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 2 * oWindow.Width / 3, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                        End If

                                    ' Two third-width leaves at the outer edges, one opening in
                                    ' from each side. Both swing directions produce the same pair
                                    ' of calls, only listed in a different order.
                                    Case "ASALR" ' Active Stationary Active Left Right
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 3, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 3, sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                        End If

                                    ' On inswing both third-width leaves use 180 - sngAngle,
                                    ' anchored at the right edge and at the one-third mark. On
                                    ' outswing both use sngAngle, anchored at the left edge and at
                                    ' the two-thirds mark.
                                    Case "ASALL" ' Active Stationary Active Left Left          
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 3, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 3, sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 2 * oWindow.Width / 3, sngBaseY, oWindow.Width / 3, sngAngle))
                                        End If

                                    ' Both swing directions anchor the two third-width leaves at
                                    ' the one-third and two-thirds marks, with 180 - sngAngle at
                                    ' the first and sngAngle at the second.
                                    Case "ASARL" ' Active Stationary Active Right Left  
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 2 * oWindow.Width / 3, sngBaseY, oWindow.Width / 3, sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 3, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 3, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 2 * oWindow.Width / 3, sngBaseY, oWindow.Width / 3, sngAngle))
                                        End If

                                    ' Inswing anchors at the two-thirds mark and the left edge,
                                    ' both with sngAngle. Outswing anchors at the one-third mark
                                    ' and the right edge, both with 180 - sngAngle.
                                    Case "ASARR" ' Active Stationary Active Right Right     
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 2 * oWindow.Width / 3, sngBaseY, oWindow.Width / 3, sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 3, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 3, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                        End If

                                    ' One third-width leaf, from the right edge for inswing or
                                    ' from the left edge for outswing.
                                    Case "ASSL" ' Active Stationary Stationary Left 
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 3, sngAngle))
                                        End If

                                    ' One third-width leaf, at the two-thirds mark with sngAngle
                                    ' for inswing, or at the one-third mark with 180 - sngAngle
                                    ' otherwise.
                                    Case "ASSR" ' Active Stationary Stationary Right
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 2 * oWindow.Width / 3, sngBaseY, oWindow.Width / 3, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 3, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                        End If

                                    ' Two third-width leaves. Inswing draws 180 - sngAngle at the
                                    ' two-thirds mark and half the angle at the left edge.
                                    ' Outswing draws sngAngle at the one-third mark and 180 -
                                    ' sngAngle/2 at the right edge.
                                    Case "SAAL" ' Stationary Active Active Left                   
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 2 * oWindow.Width / 3, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 3, sngAngle / 2))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 3, sngBaseY, oWindow.Width / 3, sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 3, 180 - sngAngle / 2))
                                        End If

                                    ' Same anchors as "SAAL", but the half angle moves to the
                                    ' other leaf in each swing direction.
                                    Case "SAAR" ' Stationary Active Active Right
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 2 * oWindow.Width / 3, sngBaseY, oWindow.Width / 3, 180 - sngAngle / 2))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 3, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 3, sngBaseY, oWindow.Width / 3, sngAngle / 2))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                        End If

                                    ' One third-width leaf, at the two-thirds mark with 180 -
                                    ' sngAngle for inswing, or at the one-third mark with sngAngle
                                    ' otherwise.
                                    Case "SASL" ' Stationary Active Stationary Left        
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 2 * oWindow.Width / 3, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 3, sngBaseY, oWindow.Width / 3, sngAngle))
                                        End If

                                    ' Mirror of "SASL": inswing anchors at the one-third mark with
                                    ' sngAngle, and outswing at the two-thirds mark with 180 -
                                    ' sngAngle.
                                    Case "SASR" ' Stationary Active Stationary Right
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 3, sngBaseY, oWindow.Width / 3, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 2 * oWindow.Width / 3, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                        End If

                                    ' One third-width leaf, at the one-third mark opening 180 -
                                    ' sngAngle for inswing, or at the two-thirds mark with
                                    ' sngAngle otherwise.
                                    Case "SSAL" ' Stationary Stationary Active Left 
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 3, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 2 * oWindow.Width / 3, sngBaseY, oWindow.Width / 3, sngAngle))
                                        End If

                                    ' One third-width leaf from an outer edge: the left edge for
                                    ' inswing or the right edge for outswing.
                                    Case "SSAR" ' Stationary Stationary Active Right
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 3, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 3, 180 - sngAngle))
                                        End If

                                    ' Quarter-width leaves from here on. Inswing anchors at the
                                    ' right edge and at the midpoint with half the angle. Outswing
                                    ' anchors at the left edge and at the midpoint with 180 -
                                    ' sngAngle/2. With width 120, the anchors are 120 and 60, or 0
                                    ' and 60.
                                    Case "AASSL" ' Accent Active Stationary Stationary Left                                           
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 2, sngBaseY, oWindow.Width / 4, sngAngle / 2))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 4, sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 2, sngBaseY, oWindow.Width / 4, 180 - sngAngle / 2))
                                        End If

                                    ' Same anchors as "AASSL", but the half angle moves to the
                                    ' other leaf.
                                    Case "AASSR" ' Accent Active Stationary Stationary Right
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 4, 180 - sngAngle / 2))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 2, sngBaseY, oWindow.Width / 4, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 4, sngAngle / 2))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 2, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                        End If

                                    ' Both swing directions produce the same two quarter-width
                                    ' leaves, one at each outer edge.
                                    Case "ASSALR" ' Active Stationary Stationary Active Left Right               
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 4, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 4, sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                        End If

                                    ' Both swing directions anchor quarter-width leaves at the
                                    ' one-quarter mark (180 - sngAngle) and the three-quarter mark
                                    ' (sngAngle); only the call order differs.
                                    Case "ASSARL" ' Active Stationary Stationary Active Right Left                                        
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 3 * oWindow.Width / 4, sngBaseY, oWindow.Width / 4, sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 4, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 4, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 3 * oWindow.Width / 4, sngBaseY, oWindow.Width / 4, sngAngle))
                                        End If

                                    ' One quarter-width leaf, from the right edge for inswing or
                                    ' from the left edge for outswing.
                                    Case "ASSSL" ' Active Stationary Stationary Stationary Left   
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 4, sngAngle))
                                        End If

                                    ' One quarter-width leaf, at the three-quarter mark with
                                    ' sngAngle for inswing, or at the one-quarter mark with 180 -
                                    ' sngAngle otherwise.
                                    Case "ASSSR" ' Active Stationary Stationary Stationary Right
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 3 * oWindow.Width / 4, sngBaseY, oWindow.Width / 4, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 4, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                        End If

                                    ' Two quarter-width leaves at the one-quarter and
                                    ' three-quarter marks. The swing direction decides which of
                                    ' the two gets the half angle.
                                    Case "SAASL" ' Stationary Active Active Stationary Left                                              
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 3 * oWindow.Width / 4, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 4, sngBaseY, oWindow.Width / 4, sngAngle / 2))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 4, sngBaseY, oWindow.Width / 4, sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 3 * oWindow.Width / 4, sngBaseY, oWindow.Width / 4, 180 - sngAngle / 2))
                                        End If

                                    ' Same anchors as "SAASL", with the half angle on the other
                                    ' leaf in each swing direction.
                                    Case "SAASR" ' Stationary Active Active Stationary Right                           
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 3 * oWindow.Width / 4, sngBaseY, oWindow.Width / 4, 180 - sngAngle / 2))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 4, sngBaseY, oWindow.Width / 4, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 4, sngBaseY, oWindow.Width / 4, sngAngle / 2))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 3 * oWindow.Width / 4, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                        End If

                                    ' One quarter-width leaf, at the three-quarter mark opening
                                    ' 180 - sngAngle for inswing, or at the one-quarter mark with
                                    ' sngAngle otherwise.
                                    Case "SASSL" ' Stationary Active Stationary Stationary Left        
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 3 * oWindow.Width / 4, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 4, sngBaseY, oWindow.Width / 4, sngAngle))
                                        End If

                                    ' One quarter-width leaf anchored at the midpoint, with
                                    ' sngAngle for inswing and 180 - sngAngle otherwise.
                                    Case "SASSR" ' Stationary Active Stationary Stationary Right
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 2, sngBaseY, oWindow.Width / 4, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 2, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                        End If

                                    ' Inswing draws a quarter-width leaf at the midpoint with 180
                                    ' - sngAngle and one at the left edge with half the angle.
                                    ' Outswing draws one at the midpoint with sngAngle and one at
                                    ' the right edge with 180 - sngAngle/2.
                                    Case "SSAAL" ' Stationary Stationary Active Accent Left                       
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 2, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 4, sngAngle / 2))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 2, sngBaseY, oWindow.Width / 4, sngAngle))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 4, 180 - sngAngle / 2))
                                        End If

                                    ' Same anchors as "SSAAL", with the half angle on the other
                                    ' leaf.
                                    Case "SSAAR" ' Stationary Stationary Active Accent Right
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 2, sngBaseY, oWindow.Width / 4, 180 - sngAngle / 2))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 4, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 2, sngBaseY, oWindow.Width / 4, sngAngle / 2))
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                        End If

                                    ' One quarter-width leaf at the midpoint. Only the angle
                                    ' changes with swing: 180 - sngAngle for inswing, sngAngle
                                    ' otherwise.
                                    Case "SSASL" ' Stationary Stationary Active Stationary Left  
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 2, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 2, sngBaseY, oWindow.Width / 4, sngAngle))
                                        End If

                                    ' One quarter-width leaf, at the one-quarter mark with
                                    ' sngAngle for inswing, or at the three-quarter mark with 180
                                    ' - sngAngle otherwise.
                                    Case "SSASR" ' Stationary Stationary Active Stationary Right    
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 4, sngBaseY, oWindow.Width / 4, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 3 * oWindow.Width / 4, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                        End If

                                    ' One quarter-width leaf, at the one-quarter mark with 180 -
                                    ' sngAngle for inswing, or at the three-quarter mark with
                                    ' sngAngle otherwise.
                                    Case "SSSAL" ' Stationary Stationary Stationary Active Left   
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width / 4, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + 3 * oWindow.Width / 4, sngBaseY, oWindow.Width / 4, sngAngle))
                                        End If

                                    ' One quarter-width leaf from an outer edge: the left edge for
                                    ' inswing or the right edge for outswing.
                                    Case "SSSAR" ' Stationary Stationary Stationary Active Right                                                 
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width / 4, sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width / 4, 180 - sngAngle))
                                        End If

                                    ' This and every remaining case have empty bodies. Listing
                                    ' them draws no leaf but makes the intent of each code
                                    ' explicit.
                                    Case "SDLT"  ' Sash drawing left to right
                                        ' No logic needed

                                    Case "AF" 'Awning Focused

                                    ' Like "AF" above it, these awning and focused codes down to
                                    ' "FAAFR" add nothing to the layer.
                                    Case "FA" 'Focused - Awning

                                    Case "AFS" 'Awning filled back side

                                    Case "FAS" 'Focused front side

                                    Case "SFA" 'Stationary Focused (outswing ) Active (outswing)

                                    Case "SAF" 'Stationary Awning Focused

                                    Case "AFA" 'Awning Focused - Awning

                                    Case "FAAFL" '2nd door hinged left

                                    Case "FAAFR" '2nd door hinged right

                                    ' The tilt, pivot, vertical hung and slider codes below are
                                    ' listed only to show that they add no leaf.
                                    Case "TL" 'Tilt Left
                                        ' No arcs to draw

                                    Case "TR" 'Tilt Right
                                        ' No arcs to draw

                                    Case "TNL" 'Tilt Left (Old style up)
                                        ' No arcs to draw

                                    Case "TNR" 'Tilt Right (Old style up)
                                        ' No arcs to draw

                                    Case "SMTNL" 'Sash Bottom Tilt Left
                                        ' No arcs to draw

                                    Case "SMTNR" 'Sash Bottom Tilt Right
                                        ' No arcs to draw

                                    Case "IL" 'Pivot Left
                                        ' No arcs to draw

                                    Case "IR" 'Pivot Right
                                        ' No arcs to draw

                                    Case "VH" 'Vertical Hung
                                        ' No arcs to draw

                                    Case "S" 'Slider
                                        ' No arcs to draw

                                    Case "SS" 'Slider
                                        ' No arcs to draw

                                    Case "SSS" 'Slider
                                        ' No arcs to draw

                                    Case "SSSS" 'Slider
                                        ' No arcs to draw

                                End Select

                                ' Runs after the Hinging Select, so a sidelite leaf is added on
                                ' top of whatever the hinging code drew. A missing or hidden
                                ' Sidelite Operation question adds nothing.
                                If Not oSwingDirQuestion Is Nothing Then
                                    If oSwingDirQuestion.Visible = True Then
                                        Select Case oSwingDirQuestion.CurrentAnswerBackendName
                                            ' Same geometry as Hinging "L": a full-width leaf at
                                            ' the right edge for inswing or at the left edge
                                            ' otherwise.
                                            Case "Venting - Hinge Left"
                                                If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                                    oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width, 180 - sngAngle))
                                                Else
                                                    oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width, sngAngle))
                                                End If

                                            ' Same geometry as Hinging "R". Any other sidelite
                                            ' answer falls out of the Select with nothing drawn.
                                            Case "Venting - Hinge Right"
                                                If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                                    oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY, oWindow.Width, sngAngle))
                                                Else
                                                    oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY, oWindow.Width, 180 - sngAngle))
                                                End If
                                        End Select
                                    End If
                                End If


                                ' Get the number of splits between the doors on the unit.  
                                iNumDoors = 0
                                ' The count set here is the number of split lines drawn inside the
                                ' unit, not the number of doors. Product types not listed keep 0
                                ' and get no split.
                                Select Case oWindow.ProductType
                                    ' These two product types are listed only to leave the count
                                    ' at 0.
                                    Case ParadigmPlus.ProductTypes.DoorSegmentedGridPattern, ParadigmPlus.ProductTypes.DoorSimulatedDivided
                                        ' No split here
                                    Case ParadigmPlus.ProductTypes.DoorSegmentedGridded, ParadigmPlus.ProductTypes.DoorStandard, _
                                        ParadigmPlus.ProductTypes.DoorCutout2Lite, ParadigmPlus.ProductTypes.DoorCutoutFullLite
                                        ' We have two doors here
                                        iNumDoors = 1
                                    ' Two split lines divide the unit into thirds.
                                    Case ParadigmPlus.ProductTypes.DoorSplitVision, ParadigmPlus.ProductTypes.DoorCutout4Lite
                                        iNumDoors = 2
                                    ' Three split lines divide the unit into quarters.
                                    Case ParadigmPlus.ProductTypes.DoorSegmentedPrecisionBar, ParadigmPlus.ProductTypes.DoorSegmentedSDL
                                        iNumDoors = 3
                                End Select

                                ' Draw the split within a section for a pair or unequal pair
                                For iCurrentDoor = 1 To iNumDoors

                                    ' A new region per split makes each line its own prime on the
                                    ' layer.
                                    oDrawRegion = New DrawRegion(PrimeFill.None)
                                    ' Each split is a vertical line from sngStartY to sngStartY +
                                    ' sBaseWidth at StartX + i * Width / (n + 1). With n = 3 and
                                    ' Width 120, the lines fall at 30, 60 and 90.
                                    oDrawRegion.AddLine(oWindow.StartX + iCurrentDoor * oWindow.Width / (iNumDoors + 1), sngStartY, oWindow.StartX + iCurrentDoor * oWindow.Width / (iNumDoors + 1), sngStartY + sBaseWidth)
                                    oLayer.AddPrime(oDrawRegion)
                                Next
                            End If
                        End If
                    ElseIf bIsFoldingDoorOrWindow = True Then


                        ' Folding branch. Both answers are compared with "Yes" below: "Floating
                        ' Panels" picks the paired-fold layout, and "Stationary Panels" = "Yes"
                        ' suppresses the opening leaves.
                        sDoorPanelOpenDirection = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Stationary Panels", True, "")
                        sHingeDirection = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Floating Panels", True, "")
                        ' The existing question variables are reused here to hold the left and
                        ' right panel counts. Both must exist for anything in this branch to be
                        ' drawn.
                        oHingingQuestion = oUnitQuestionGroup.Questions.Item("Number of Left Panels")
                        oFixedSideQuestion = oUnitQuestionGroup.Questions.Item("Number of Right Panels")

                        ' Either check failing leaves sngNumberOfPanels at 0, which the guard
                        ' below turns into drawing nothing for folding units.
                        If Not oWindow.ParentWindowset Is Nothing AndAlso Not oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide") Is Nothing Then
                            sngNumberOfPanels = oWindow.ParentWindowset.LayoutQuestions.Item("Number of Panels Wide").CurrentFloatValue
                        End If

                        ' Requiring a positive panel count also keeps the divisions below from
                        ' dividing by zero.
                        If Not oHingingQuestion Is Nothing AndAlso Not oFixedSideQuestion Is Nothing AndAlso sngNumberOfPanels > 0 Then
                            ' sngDoorWidth is the full, even panel pitch and is used only for the
                            ' divider positions.
                            sngDoorWidth = oWindow.Width / sngNumberOfPanels
                            ' The leaf width is narrowed by 12 for the floating layout and by 6
                            ' otherwise. With Width 120 and 4 panels, that gives 27 or 28.5
                            ' against a pitch of 30.
                            If sHingeDirection = "Yes" Then
                                sngCurrentDoorWidth = (oWindow.Width - 12) / sngNumberOfPanels
                            Else
                                sngCurrentDoorWidth = (oWindow.Width - 6) / sngNumberOfPanels
                            End If
                            ' The constant converts the degree angle to radians for Math.Cos. Abs
                            ' makes the horizontal reach the same for both swings. With folding
                            ' angle 20 and leaf width 27, the open distance is about 0.9397 × 27 ≈
                            ' 25.37.
                            sngCurrentOpenDistance = Math.Cos((0.017453292519943295) * Math.Abs(sngAngle)) * sngCurrentDoorWidth
                            ' The panel pitch minus one leaf's horizontal reach. For the example
                            ' above, 30 - 25.37 ≈ 4.63.
                            sngNothingAngle = sngDoorWidth - sngCurrentOpenDistance
                            If sHingeDirection = "Yes" Then
                                If sngNumberOfPanels > 0 Then
                                    ' Scaled by half the panel count, one share per folding pair.
                                    ' With 4 panels, 4.63 × 2 ≈ 9.26 is the shift applied to every
                                    ' panel below.
                                    sngNothingAngle = sngNothingAngle * (sngNumberOfPanels / 2)
                                    ' Panels are handled in pairs that fold toward each other.
                                    ' Only indexes 1 to 8 match a case, so any panels past the
                                    ' eighth get no leaf.
                                    For iCurrentDoor = 1 To sngNumberOfPanels
                                        Select Case iCurrentDoor
                                            Case 1, 3, 5, 7
                                                ' Odd panels start at (i - 1) times the open
                                                ' distance plus the shift, with sngAngle. For the
                                                ' example, panel 1 starts at 9.26 and panel 3 at
                                                ' 25.37 × 2 + 9.26 ≈ 60.0.
                                                sngCurrentStartX = (sngCurrentOpenDistance * (iCurrentDoor - 1)) + sngNothingAngle
                                                oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + sngCurrentStartX, sngBaseY, sngCurrentDoorWidth, sngAngle))
                                            Case 2, 4, 6, 8
                                                ' Even panels start at i times the open distance
                                                ' plus the shift, so panel 2 lands at 50.74 + 9.26 ≈
                                                ' 60.0. It meets panel 3 there and opens with the
                                                ' mirrored angle.
                                                sngCurrentStartX = (sngCurrentOpenDistance * iCurrentDoor) + sngNothingAngle
                                                ' Both outcomes make the same call, so the last even
                                                ' panel is drawn exactly like the other even panels.
                                                If iCurrentDoor = sngNumberOfPanels Then
                                                    oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + sngCurrentStartX, sngBaseY, sngCurrentDoorWidth, 180 - sngAngle))
                                                Else
                                                    oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + sngCurrentStartX, sngBaseY, sngCurrentDoorWidth, 180 - sngAngle))
                                                End If
                                            ' Panel indexes above 8 land here and draw nothing.
                                            Case Else

                                        End Select
                                    Next
                                End If
                            ElseIf sDoorPanelOpenDirection <> "Yes" Then
                                ' First draw the panels we know will open (right or left based on open direction of the panels)
                                iNumberOfLeftDoors = oHingingQuestion.CurrentFloatValue
                                ' Left panels are laid out from StartX and right panels from EndX,
                                ' each group using its own count and the same open distance.
                                iNumberOfRightDoors = oFixedSideQuestion.CurrentFloatValue
                                Dim sPrimaryPanel As String
                                ' Only checked for the last panel of each group, and only when
                                ' that panel has an odd index; it sets how far that panel opens.
                                sPrimaryPanel = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWindow, "Unit", "Primary Panel", True, "")
                                If iNumberOfLeftDoors > 0 Then
                                    ' Left panels alternate like the floating layout but with no
                                    ' shift: odd panels start at (i - 1) times the open distance
                                    ' with sngAngle, and even panels start at i times it with 180
                                    ' - sngAngle.
                                    For iCurrentDoor = 1 To iNumberOfLeftDoors
                                        Select Case iCurrentDoor
                                            Case 1, 3, 5, 7
                                                sngCurrentStartX = (sngCurrentOpenDistance * (iCurrentDoor - 1))
                                                ' For 3 left panels, panel 3 starts at 2 × open
                                                ' distance. It opens at sngAngle when the primary
                                                ' panel answer contains "Right", and otherwise at
                                                ' double the angle, for example 40 instead of 20.
                                                If iCurrentDoor = iNumberOfLeftDoors Then
                                                    If sPrimaryPanel.Contains("Right") = True Then
                                                        oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + sngCurrentStartX, sngBaseY, sngCurrentDoorWidth, sngAngle))
                                                    Else
                                                        oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + sngCurrentStartX, sngBaseY, sngCurrentDoorWidth, sngAngle * 2))
                                                    End If
                                                Else
                                                    oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + sngCurrentStartX, sngBaseY, sngCurrentDoorWidth, sngAngle))
                                                End If
                                            Case 2, 4, 6, 8
                                                ' Panels 1 and 2 pair at twice the open distance, so
                                                ' with 25.37 the pair meets at StartX + 50.74.
                                                sngCurrentStartX = (sngCurrentOpenDistance * iCurrentDoor)
                                                oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + sngCurrentStartX, sngBaseY, sngCurrentDoorWidth, 180 - sngAngle))
                                            Case Else

                                        End Select
                                    Next
                                End If
                                ' Right panels mirror the left ones from EndX: each offset is
                                ' subtracted, and the angles are swapped between odd and even
                                ' panels.
                                If iNumberOfRightDoors > 0 Then
                                    For iCurrentDoor = 1 To iNumberOfRightDoors
                                        Select Case iCurrentDoor
                                            Case 1, 3, 5, 7
                                                sngCurrentStartX = (sngCurrentOpenDistance * (iCurrentDoor - 1))
                                                ' For the last odd right panel, a primary panel
                                                ' answer containing "Left" keeps 180 - sngAngle;
                                                ' otherwise it opens at 180 - 2 × sngAngle, for
                                                ' example 140 for folding inswing.
                                                If iCurrentDoor = iNumberOfRightDoors Then
                                                    If sPrimaryPanel.Contains("Left") = True Then
                                                        oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.EndX - sngCurrentStartX, sngBaseY, sngCurrentDoorWidth, 180 - sngAngle))
                                                    Else
                                                        oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.EndX - sngCurrentStartX, sngBaseY, sngCurrentDoorWidth, 180 - sngAngle * 2))
                                                    End If
                                                Else
                                                    oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.EndX - sngCurrentStartX, sngBaseY, sngCurrentDoorWidth, 180 - sngAngle))
                                                End If
                                            Case 2, 4, 6, 8
                                                sngCurrentStartX = (sngCurrentOpenDistance * iCurrentDoor)
                                                ' The even right panel opens with sngAngle, the
                                                ' mirror of 180 - sngAngle used for even left
                                                ' panels.
                                                oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.EndX - sngCurrentStartX, sngBaseY, sngCurrentDoorWidth, sngAngle))
                                            Case Else

                                        End Select

                                    Next
                                End If

                            Else
                                ' no doors open so we just need the stationary panels

                            End If

                            ' One divider between each pair of neighbouring panels, placed at the
                            ' full pitch rather than the narrowed leaf width. Four panels over 120
                            ' give lines at 30, 60 and 90, whether or not any panel was drawn
                            ' open.
                            iNumberOfDividers = sngNumberOfPanels - 1
                            For iCurrentDoor = 1 To iNumberOfDividers
                                oDrawRegion = New DrawRegion(PrimeFill.None)

                                ' Each divider spans the strip depth from sngStartY to sngStartY +
                                ' sBaseWidth, at StartX + i * sngDoorWidth.
                                oDrawRegion.AddLine(oWindow.StartX + iCurrentDoor * sngDoorWidth, sngStartY, oWindow.StartX + iCurrentDoor * sngDoorWidth, sngStartY + sBaseWidth)
                                oLayer.AddPrime(oDrawRegion)
                            Next
                        End If

                    Else

                        ' Pivot leaves are pushed 7 units off the base: toward sngStartY for
                        ' inswing and away from it otherwise.
                        Dim iOffset As Single = 7

                        ' Pivot doors handle only "L" and "R" below; any other Hinging answer, or
                        ' a missing or hidden question, draws nothing for this unit.
                        oHingingQuestion = oUnitQuestionGroup.Questions.Item("Hinging") ' for pivot door

                        If Not oHingingQuestion Is Nothing Then
                            If oHingingQuestion.Visible = True Then
                                Select Case oHingingQuestion.CurrentAnswerBackendName
                                    Case "L" ' Hinge stile on left
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            ' Same anchor x and angle as the standard "L" case,
                                            ' but at sngBaseY - 7 for inswing and sngBaseY + 7
                                            ' otherwise. With pivot angle 30 and inswing, that is
                                            ' anchor x StartX + Width at angle 150.
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY - iOffset, oWindow.Width, 180 - sngAngle))
                                        Else
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY + iOffset, oWindow.Width, sngAngle))
                                        End If
                                    Case "R" ' Hinge stile on right
                                        If oOperationQuestion.CurrentAnswerBackendName = "Inswing" Then
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX, sngBaseY - iOffset, oWindow.Width, sngAngle))
                                        Else
                                            ' Mirror of the "L" pivot case: inswing anchors at the
                                            ' left edge with sngAngle, and outswing at the right
                                            ' edge with 180 - sngAngle, each with the same 7-unit
                                            ' offset.
                                            oLayer.AddPrime(AddTopViewDoorPanelLine(oWindow.StartX + oWindow.Width, sngBaseY + iOffset, oWindow.Width, 180 - sngAngle))
                                        End If
                                End Select

                            End If
                        End If


                    End If
                End If
            End If
        End If


    End Sub

#End Region

End Class
