' Relabels, shows, hides, locks and fills the dimension entries of a windowset according to the
' kind of product each of its windows is. Each method loops over windowset.Windows and tests the
' window with CC_ predicates or question answers. The relabelling methods change DisplayName or
' Visible on the windowset's "TipToTip Measurement Type" answers and on dimensions whose
' BackendName contains "Frame". The individual sash, screen and glass methods write a computed
' Value, or -1 when it does not apply, and set visibility. Under GrowSize they lock a width or
' height whenever the window's "Call Width" or "Call Height" has a positive answer.
Imports WeltaRia.PK215683.CSSharedFunctions

Partial Public Class WindowDimensionLogic
    Inherits NonCS_DimensionLogic



    ''' <summary>
    ''' Runs only for windows that CC_IsStandAloneComponentPartsScreen accepts, and is shared by
    ''' component screens and screen retainers. A component product containing "Retractable" gets
    ''' "Screen Opening" labels. Every other product gets "Screen OSM" labels, including the case
    ''' where the question has no answer and the "" default is returned.
    ''' </summary>
    Private Sub SetLooseComponentScreenDimensions(ByVal windowset As AWindowset)
        'This subroutine is used for both component screens and screen retainers
        For Each forWindow As Window In windowset.Windows
            If CC_IsStandAloneComponentPartsScreen(forWindow) = True Then
                ' Component screens turn KeepGrowVisible off for the whole windowset, not only for
                ' the matching window.
                windowset.KeepGrowVisible = False

                Dim ComponentType As String = GetQuestionCurrentBackEndValue(forWindow, "Component Parts", "Component Product", True, "")

                'We want to relabel the frame width/height for screens and ScreenRetainer fascia/trim
                If ComponentType.Contains("Retractable") = False Then
                    ' Indexes the measurement-type dimension and its "Frame Size" answer by name,
                    ' so both must exist in the windowset for this line to work.
                    windowset.Dimensions("TipToTip Measurement Type").Answers("Frame Size").DisplayName = "Screen OSM"
                    For Each tmp As Dimension In windowset.Dimensions
                        If tmp.BackendName.Contains("Frame") Then
                            ' The label is rebuilt from BackendName and not from the current
                            ' DisplayName, so running this again gives the same label instead of
                            ' stacking replacements.
                            tmp.DisplayName = Replace(tmp.BackendName, "Frame", "Screen OSM")
                            If tmp.DisplayName.Contains("Overall") Then
                                ' Trim only removes spaces left at the ends of the label when
                                ' "Overall" is dropped. Spaces inside the label are kept.
                                tmp.DisplayName = Trim(Replace(tmp.DisplayName, "Overall", ""))
                            End If
                        End If
                    Next
                ElseIf ComponentType.Contains("Retractable") = True Then
                    'So retractable screens are the only screens that care about frame size. Non-Retractable screen dimensions are derived from those of the corresponding window, and for screen retainers the "frame size" dimension represents the window receiving the screen retainer
                    windowset.Dimensions("TipToTip Measurement Type").Answers("Frame Size").DisplayName = "Screen Opening"
                    ' Same rewrite as the non-retractable branch, but "Frame" becomes "Screen
                    ' Opening".
                    For Each tmp As Dimension In windowset.Dimensions
                        If tmp.BackendName.Contains("Frame") Then
                            tmp.DisplayName = Replace(tmp.BackendName, "Frame", "Screen Opening")
                            If tmp.DisplayName.Contains("Overall") Then
                                tmp.DisplayName = Trim(Replace(tmp.DisplayName, "Overall", ""))
                            End If
                        End If
                    Next
                End If

            End If
        Next
    End Sub

    ''' <summary>
    ''' Public counterpart of the screen relabelling for stand-alone component panel inserts. It
    ''' sets KeepGrowVisible to False and turns "Frame" labels into "Panel Insert" labels.
    ''' </summary>
    Public Sub SetLooseComponentPanelInsertDimensions(ByVal windowset As AWindowset)
        For Each forWindow As Window In windowset.Windows
            If CC_IsStandAloneComponentPartsPanelInsert(forWindow) = True Then
                windowset.KeepGrowVisible = False
                windowset.Dimensions("TipToTip Measurement Type").Answers("Frame Size").DisplayName = "Panel Insert Size"
                For Each tmp As Dimension In windowset.Dimensions
                    If tmp.BackendName.Contains("Frame") Then
                        ' Built from BackendName, so repeated calls give the same label.
                        tmp.DisplayName = Replace(tmp.BackendName, "Frame", "Panel Insert")
                        'If Custom Window present, do not remove the words "Overall"
                        If tmp.DisplayName.Contains("Overall") AndAlso Not windowset.Name.Contains("Custom") Then
                            ' Only windowsets whose Name does not contain "Custom" lose the word
                            ' "Overall".
                            tmp.DisplayName = Trim(Replace(tmp.DisplayName, "Overall", ""))
                        End If
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Handles two cases per window. When the Model answer exactly equals the replacement 1 7/16"
    ''' sash text, "Frame" labels become "Sash". For Latitude Series double hung studio windows, the
    ''' measurement type is labelled "Box Size" and frame dimensions return to their backend names.
    ''' </summary>
    Private Sub SetBarnSashDimensions(ByVal windowset As AWindowset)
        For Each forWindow As Window In windowset.Windows
            ' This is an exact string comparison, including the inch mark, so any other spelling
            ' of the model falls through to the studio check.
            If GetQuestionCurrentBackEndValue(forWindow, "Unit", "Model", False, "") = "Replacement : 1 7/16"" Sash" Then
                windowset.Dimensions("TipToTip Measurement Type").Answers("Frame Size").DisplayName = "Sash Size"
                For Each tmp As Dimension In windowset.Dimensions
                    If tmp.BackendName.Contains("Frame") Then
                        tmp.DisplayName = Replace(tmp.BackendName, "Frame", "Sash")
                        If tmp.DisplayName.Contains("Overall") Then
                            tmp.DisplayName = Trim(Replace(tmp.DisplayName, "Overall", ""))
                        End If
                    End If
                Next
            ElseIf CC_IsDoubleHungStudio(forWindow) And forWindow.SeriesName = "Latitude Series" Then
                'Sash Jamb Overall Width and Height are used by costing for calculating SJ costs.
                'The costing labels need to remain as "Box Size". We are adding a check to change the overall back to "J".
                windowset.Dimensions("TipToTip Measurement Type").Answers("Frame Size").DisplayName = "Box Size"
                ' For studio windows, this restores the backend label to frame dimensions whose
                ' DisplayName was earlier rewritten and no longer contains "Frame". Labels that
                ' still say "Frame" are left alone.
                For Each tmp As Dimension In windowset.Dimensions
                    If tmp.BackendName.Contains("Frame") And Not tmp.DisplayName.Contains("Frame") Then
                        tmp.DisplayName = tmp.BackendName
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' For lift and slide windows, this only hides the "Brickmould" measurement-type answer. No
    ''' labels are changed.
    ''' </summary>
    Private Sub SetLiftSlideDimensions(ByVal windowset As AWindowset)
        For Each forWindow As Window In windowset.Windows
            'OK, so for lift and slide the jamb size is only needed in one case.  And the answers for jamb type are just wrong.
            'So it is going to be hidden.
            If CC_IsLiftandSlide(forWindow) Then
                windowset.Dimensions("TipToTip Measurement Type").Answers("Brickmould").Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' For multi-slide windows, this renames the "Brickmould" answer and every dimension label that
    ''' contains "Brickmould" to daylight-frame wording.
    ''' </summary>
    Private Sub SetMultiSlideDimensions(ByVal windowset As AWindowset)
        For Each forWindow As Window In windowset.Windows
            If CC_IsMultiSlide(forWindow) Then
                windowset.Dimensions("TipToTip Measurement Type").Answers("Brickmould").DisplayName = "Daylight Frame Width"
                For Each tmp As Dimension In windowset.Dimensions
                    If tmp.DisplayName.Contains("Brickmould") Then
                        ' Works on DisplayName, not BackendName, so it adds to any earlier
                        ' relabelling. It stays the same on repeat because "Brickmould" is gone
                        ' after the first pass.
                        tmp.DisplayName = Replace(tmp.DisplayName, "Brickmould", "Daylight Frame")
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' For folding or multi-slide windows that are not other shapes, this always shows the
    ''' individual panel width and height. Their Locked state changes only when the windowset is in
    ''' GrowSize.
    ''' </summary>
    Private Sub SetIndividualPanelDimensionsFDFWMS(ByVal windowset As AWindowset)

        For Each forWindow As Window In windowset.Windows
            If (CC_IsFoldingDoorOrWindow(forWindow) Or CC_IsMultiSlide(forWindow)) And CC_IsOtherShape(forWindow) = False Then 'We don't care about Individual pane dimensions for other shapes
                Dim ipWidth As Dimension
                Dim ipHeight As Dimension
                Dim callWidth As Dimension
                Dim callHeight As Dimension

                ' These lookups are per window, not per windowset. Each result is checked for
                ' Nothing before use.
                ipWidth = forWindow.Dimensions("Individual Panel Width")
                ipHeight = forWindow.Dimensions("Individual Panel Height")

                callWidth = forWindow.Dimensions("Call Width")
                callHeight = forWindow.Dimensions("Call Height")

                If Not ipWidth Is Nothing Then ipWidth.Visible = True
                If Not ipHeight Is Nothing Then ipHeight.Visible = True

                ' Outside GrowSize, Locked keeps whatever value it already had.
                If windowset.GrowSize Then
                    ' Example: a Call Width answer of 36 locks the panel width. An answer of 0, or
                    ' no current answer, unlocks it.
                    If Not callWidth Is Nothing AndAlso Not callWidth.CurrentAnswer Is Nothing AndAlso callWidth.CurrentAnswer.FloatValue > 0 Then
                        If Not ipWidth Is Nothing Then
                            ipWidth.Locked = True
                        End If
                    Else
                        If Not ipWidth Is Nothing Then
                            ipWidth.Locked = False
                        End If
                    End If
                    ' Height follows the same rule, driven only by Call Height.
                    If Not callHeight Is Nothing AndAlso Not callHeight.CurrentAnswer Is Nothing AndAlso callHeight.CurrentAnswer.FloatValue > 0 Then
                        If Not ipHeight Is Nothing Then
                            ipHeight.Locked = True
                        End If
                    Else
                        If Not ipHeight Is Nothing Then
                            ipHeight.Locked = False
                        End If
                    End If
                End If
            End If
        Next
    End Sub

    ''' <summary>
    ''' For every glass subunit of windows that are neither folding nor multi-slide, this computes
    ''' the individual sash width and height. It shows and locks them only in the sash-only GrowSize
    ''' case.
    ''' </summary>
    Private Sub SetIndividualSashDimensions(ByVal windowset As AWindowset)
        For Each forWindow As Window In windowset.Windows
            If Not (CC_IsFoldingDoorOrWindow(forWindow) Or CC_IsMultiSlide(forWindow)) Then
                For Each forGlass As AWindow In FindSubUnits(forWindow, "Glass")
                    Dim sashWidth As Dimension
                    Dim sashHeight As Dimension

                    ' The sash dimensions belong to the glass subunit, while the question answers
                    ' and Enter By are read from the parent window.
                    sashWidth = forGlass.Dimensions("Individual Sash Width")
                    sashHeight = forGlass.Dimensions("Individual Sash Height")

                    Dim unitType As String
                    Dim UnitFrameType As String
                    unitType = GetQuestionCurrentBackEndValue(forWindow, "Unit", "Unit Type", True, "")
                    UnitFrameType = GetQuestionCurrentBackEndValue(forWindow, "Unit", "Frame Type", True, "")

                    Dim isSlidingDoor As Boolean = CC_IsSlidingDoor(forWindow)
                    Dim isCasement As Boolean = CC_IsCasement(forWindow)
                    Dim isDoubleHungWindow As Boolean = CC_IsDoubleHung(forWindow)
                    Dim isSingleHungWindow As Boolean = CC_IsSingleHung(forWindow)

                    Dim seriesName As String = forWindow.SeriesName

                    Dim showSash As Boolean = False

                    ' A sash value is computed when the unit is "Sash Only" or the frame type does
                    ' not mention "Direct Set", and only for Frame-shaped windows. Example: a
                    ' non-sash-only unit whose frame type contains "Direct Set" gets showSash
                    ' False.
                    If (unitType = "Sash Only" Or Not (UnitFrameType.Contains("Direct Set"))) AndAlso forWindow.Shape = WindowTypes.Frame Then
                        showSash = True
                    End If

                    Dim showSashOverrideGrowSize As Boolean = False
                    ' The visible, lockable case needs all three conditions: showSash, unit type
                    ' "Sash Only" and a GrowSize windowset.
                    If showSash And (unitType = "Sash Only") And windowset.GrowSize Then
                        showSashOverrideGrowSize = True
                    End If


                    Dim enterbyDim As Dimension
                    enterbyDim = forWindow.Dimensions("Enter By")
                    ' With no Enter By dimension, the override stays as computed above.
                    If Not enterbyDim Is Nothing Then
                        If Not enterbyDim.Answers("Sash Size") Is Nothing Then
                            If showSashOverrideGrowSize Then
                                ' Offers "Sash Size" as an Enter By choice only in the override
                                ' case. It is never hidden here.
                                enterbyDim.Answers("Sash Size").Visible = True
                            End If
                        End If
                        ' The override also needs the user to have picked "Sash Size" under Enter
                        ' By. Otherwise the sash fields are hidden further down.
                        If enterbyDim.CurrentAnswer Is Nothing OrElse Not enterbyDim.CurrentAnswerBackendName = "Sash Size" Then
                            showSashOverrideGrowSize = False
                        End If
                    End If

                    'Calculate sash OSM
                    If (showSashOverrideGrowSize Or showSash) AndAlso forGlass.glass.Count > 0 Then
                        If forGlass.SubUnitName.Contains("Upper") Then
                            If Not sashWidth Is Nothing Then sashWidth.Value = CustomValue("CalculateTopSashOSMWidth", forWindow.ParentCommon, forWindow)
                            If Not sashHeight Is Nothing Then sashHeight.Value = CustomValue("CalculateTopSashOSMHeight", forWindow.ParentCommon, forWindow)
                        ElseIf forGlass.SubUnitName.Contains("Lower") Then
                            If Not sashWidth Is Nothing Then sashWidth.Value = CustomValue("CalculateBottomSashOSMWidth", forWindow.ParentCommon, forWindow)
                            If Not sashHeight Is Nothing Then sashHeight.Value = CustomValue("CalculateBottomSashOSMHeight", forWindow.ParentCommon, forWindow)
                        Else
                            If Not sashWidth Is Nothing Then sashWidth.Value = CustomValue("CalculateSashOSMWidth", forWindow.ParentCommon, forWindow)
                            If Not sashHeight Is Nothing Then sashHeight.Value = CustomValue("CalculateSashOSMHeight", forWindow.ParentCommon, forWindow)
                        End If
                    Else
                        ' -1 marks the sash size as not applicable.
                        If Not sashWidth Is Nothing Then sashWidth.Value = -1
                        If Not sashHeight Is Nothing Then sashHeight.Value = -1
                    End If

                    ' showSash alone writes a Value but keeps the fields hidden. Only the override
                    ' case makes them visible and lockable.
                    If showSashOverrideGrowSize Then
                        If Not sashWidth Is Nothing Then sashWidth.Visible = True
                        If Not sashHeight Is Nothing Then sashHeight.Visible = True

                        'Attempt to figure out lock
                        If windowset.GrowSize Then
                            Dim callWidth As Dimension
                            Dim callHeight As Dimension

                            callWidth = forWindow.Dimensions("Call Width")
                            ' Same lock rule as the panel dimensions: a positive Call Width answer
                            ' locks the sash width.
                            If Not callWidth Is Nothing AndAlso Not callWidth.CurrentAnswer Is Nothing AndAlso callWidth.CurrentAnswer.FloatValue > 0 Then
                                If Not sashWidth Is Nothing Then sashWidth.Locked = True
                            Else
                                If Not sashWidth Is Nothing Then sashWidth.Locked = False
                            End If
                            callHeight = forWindow.Dimensions("Call Height")
                            ' A positive Call Height answer locks the sash height. A zero or
                            ' missing answer unlocks it.
                            If Not callHeight Is Nothing AndAlso Not callHeight.CurrentAnswer Is Nothing AndAlso callHeight.CurrentAnswer.FloatValue > 0 Then
                                If Not sashHeight Is Nothing Then sashHeight.Locked = True
                            Else
                                If Not sashHeight Is Nothing Then sashHeight.Locked = False
                            End If
                        End If


                    Else
                        ' Hiding does not touch Locked, so it keeps its previous state.
                        If Not sashWidth Is Nothing Then sashWidth.Visible = False
                        If Not sashHeight Is Nothing Then sashHeight.Visible = False
                    End If
                Next
            End If
        Next
    End Sub

    ''' <summary>
    ''' Same pattern as the sash method, but one screen width and height per window instead of per
    ''' glass subunit. Values come from the ReturnScreenOSMW and ReturnScreenOSMH custom values.
    ''' </summary>
    Private Sub SetIndividualScreenDimensions(ByVal windowset As AWindowset)
        For Each forWindow As Window In windowset.Windows

            Dim screenWidth As Dimension
            Dim screenHeight As Dimension

            screenWidth = forWindow.Dimensions("Individual Screen Width")
            screenHeight = forWindow.Dimensions("Individual Screen Height")

            Dim unitType As String = GetQuestionCurrentBackEndValue(forWindow, "Unit", "Unit Type", True, "")
            Dim screenType As String = GetQuestionCurrentBackEndValue(forWindow, "Hardware-Accessories", "Screen", True, "")
            Dim isExteriorDoor As Boolean = CC_IsExteriorDoor(forWindow)
            Dim isCasement As Boolean = CC_IsCasement(forWindow)
            Dim isDoubleHungWindow As Boolean = CC_IsDoubleHung(forWindow)
            Dim seriesName As String = forWindow.SeriesName
            Dim showScreen As Boolean = False

            ' A screen applies when the unit is "Screen Only", or when a screen answer exists that
            ' does not contain "No Screen", and only for Frame-shaped windows.
            If (unitType = "Screen Only" Or
               ((screenType <> "") And Not screenType.Contains("No Screen"))) AndAlso
               forWindow.Shape = WindowTypes.Frame Then

                showScreen = True
            End If
            'getting "Hide and Show Dimensions"

            Dim showScreenOverrideGrowSize As Boolean = False

            ' Only screen-only units in a GrowSize windowset can have the screen fields shown and
            ' locked.
            If (showScreen And unitType = "Screen Only" And windowset.GrowSize) Then
                showScreenOverrideGrowSize = True
            End If

            'get an answer from enter-by and show screen size
            Dim enterbyDim As Dimension
            enterbyDim = forWindow.Dimensions("Enter By")
            If Not enterbyDim Is Nothing Then
                If Not enterbyDim.Answers("Screen Size") Is Nothing Then
                    If showScreenOverrideGrowSize Then
                        enterbyDim.Answers("Screen Size").Visible = True
                    End If
                End If
                'Two issues there, if there isn't a curent answer, or the answer is the wrong backendname then put false at the end so the screen can be hided
                If enterbyDim.CurrentAnswer Is Nothing OrElse Not (enterbyDim.CurrentAnswerBackendName = "Screen Size") Then
                    showScreenOverrideGrowSize = False
                End If
            End If


            ' Example: a Frame window with a non-empty screen answer not containing "No Screen",
            ' outside GrowSize, gets screen values written but the fields stay hidden at the
            ' branch below.
            If showScreenOverrideGrowSize Or showScreen Then
                If Not screenWidth Is Nothing Then
                    screenWidth.Value = CustomValue("ReturnScreenOSMW", forWindow.ParentCommon, forWindow)
                End If

                If Not screenHeight Is Nothing Then
                    screenHeight.Value = CustomValue("ReturnScreenOSMH", forWindow.ParentCommon, forWindow)
                End If
            Else
                ' -1 marks the screen size as not applicable.
                If Not screenWidth Is Nothing Then screenWidth.Value = -1
                If Not screenHeight Is Nothing Then screenHeight.Value = -1
            End If

            If showScreenOverrideGrowSize Then
                If Not screenWidth Is Nothing Then screenWidth.Visible = True
                If Not screenHeight Is Nothing Then screenHeight.Visible = True

                'Attempt to figure out lock
                If windowset.GrowSize Then
                    Dim callWidth As Dimension
                    Dim callHeight As Dimension

                    callWidth = forWindow.Dimensions("Call Width")
                    ' A positive Call Width answer locks the screen width. Otherwise it is
                    ' unlocked.
                    If Not callWidth Is Nothing AndAlso Not callWidth.CurrentAnswer Is Nothing AndAlso callWidth.CurrentAnswer.FloatValue > 0 Then
                        If Not screenWidth Is Nothing Then screenWidth.Locked = True
                    Else
                        If Not screenWidth Is Nothing Then screenWidth.Locked = False
                    End If
                    callHeight = forWindow.Dimensions("Call Height")
                    ' A positive Call Height answer locks the screen height. Otherwise it is
                    ' unlocked.
                    If Not callHeight Is Nothing AndAlso Not callHeight.CurrentAnswer Is Nothing AndAlso callHeight.CurrentAnswer.FloatValue > 0 Then
                        If Not screenHeight Is Nothing Then screenHeight.Locked = True
                    Else
                        If Not screenHeight Is Nothing Then screenHeight.Locked = False
                    End If
                End If
            Else
                If Not screenWidth Is Nothing Then screenWidth.Visible = False
                If Not screenHeight Is Nothing Then screenHeight.Visible = False
            End If
        Next
    End Sub

    ''' <summary>
    ''' For each glass subunit, this fills the shape dimensions from a parametric description of the
    ''' first glass. It then decides whether glass sizes may be entered directly under GrowSize and
    ''' how they lock.
    ''' </summary>
    Private Sub SetIndividualGlassDimensions(ByVal windowset As AWindowset)
        For Each forWindow As Window In windowset.Windows
            Dim unitType As String = GetQuestionCurrentBackEndValue(forWindow, "Unit", "Unit Type", True, "")
            Dim isslidingDoor As Boolean = CC_IsSlidingDoor(forWindow)
            Dim isCasement As Boolean = CC_IsCasement(forWindow)
            Dim isDoubleHung As Boolean = CC_IsDoubleHung(forWindow)
            Dim isSingleHung As Boolean = CC_IsSingleHung(forWindow)
            Dim isDoubleSinglehungStudio As Boolean = CC_IsDoubleSingleHungStudio(forWindow)
            Dim isComponentPartGlass As Boolean = CC_IsStandAloneComponentPartsGlass(forWindow)
            Dim seriesName As String = forWindow.SeriesName

            For Each forGlass As AWindow In FindSubUnits(forWindow, "Glass")
                Dim glassWidth As Dimension
                Dim glassHeight As Dimension
                glassWidth = forGlass.Dimensions("Glass Width")
                glassHeight = forGlass.Dimensions("Glass Height")
                ' Starts from a fresh GeneralShapeParametric, replaced only when the subunit has
                ' glass. The library call may also return Nothing, which the shape checks below
                ' allow for.
                Dim eGP As New GeneralShapeParametric
                If forGlass.glass.Count > 0 Then
                    ' Only glass(0) is described, so a subunit with several glasses takes its
                    ' shape values from the first one.
                    eGP = LibraryObject.RunPKLibraryClassFunction(1027, "BillOfMaterials_Glass", "GenerateADPFromGlass", New Object() {forGlass.glass(0)})
                End If

                ' Each shape dimension is shown with its value only when that value is positive
                ' and fits the shape. Otherwise it is hidden with Value -1.
                For Each shapeDim As Dimension In forGlass.Dimensions
                    Select Case shapeDim.BackendName
                        Case "Glass Short Side"
                            ' Short side is never shown for octagons, even when positive.
                            If Not eGP Is Nothing AndAlso eGP.ShortSide > 0 AndAlso eGP.Shape <> ExtendedShapes.Octagon Then
                                shapeDim.Value = eGP.ShortSide
                                shapeDim.Visible = True
                            Else
                                shapeDim.Value = -1
                                shapeDim.Visible = False
                            End If
                        Case "Glass Radius"
                            ' A single radius shows only when there is no major radius. Example:
                            ' Radius 15, MajorRadius 20, MinorRadius 10 hides Radius and shows
                            ' Minor 10 and Major 20.
                            If Not eGP Is Nothing AndAlso eGP.Radius > 0 AndAlso eGP.MajorRadius <= 0 Then
                                shapeDim.Value = eGP.Radius
                                shapeDim.Visible = True
                            Else
                                shapeDim.Value = -1
                                shapeDim.Visible = False
                            End If
                        Case "Glass Minor Radius"
                            ' A minor radius is only meaningful alongside a positive major radius.
                            If Not eGP Is Nothing AndAlso eGP.MinorRadius > 0 AndAlso eGP.MajorRadius > 0 Then
                                shapeDim.Value = eGP.MinorRadius
                                shapeDim.Visible = True
                            Else
                                shapeDim.Value = -1
                                shapeDim.Visible = False
                            End If
                        Case "Glass Major Radius"
                            If Not eGP Is Nothing AndAlso eGP.MajorRadius > 0 Then
                                shapeDim.Value = eGP.MajorRadius
                                shapeDim.Visible = True
                            Else
                                shapeDim.Value = -1
                                shapeDim.Visible = False
                            End If
                    End Select
                Next

                Dim showGlassOverrideGrowSize As Boolean = False

                ' Sash-only, glass-only and grille-only units in a GrowSize windowset may enter
                ' sizes by glass.
                If (unitType = "Sash Only" Or unitType = "Glass Only" Or unitType = "Grille Only") AndAlso windowset.GrowSize Then
                    showGlassOverrideGrowSize = True
                End If
                Dim isPocket As Boolean = CC_IsPocketWindow(forWindow)
                Dim enterbyDim As Dimension
                enterbyDim = forWindow.Dimensions("Enter By")
                ' Pocket windows never have the plain "Glass Size" Enter By answer made visible
                ' here.
                If Not isPocket AndAlso Not enterbyDim Is Nothing AndAlso Not enterbyDim.Answers("Glass Size") Is Nothing Then
                    If showGlassOverrideGrowSize Then
                        enterbyDim.Answers("Glass Size").Visible = True
                    End If
                End If

                ' Double hung, single hung and pocket windows can also offer "Glass Size (Maintain
                ' Frame Height)", but only while the window's Sash Split Value is negative.
                If isDoubleHung Or isSingleHung Or isPocket Then
                    Dim sashSplit As Dimension
                    sashSplit = forWindow.Dimensions("Sash Split")
                    If Not sashSplit Is Nothing AndAlso sashSplit.Value < 0 AndAlso Not enterbyDim Is Nothing AndAlso Not enterbyDim.Answers("Glass Size (Maintain Frame Height)") Is Nothing Then
                        If showGlassOverrideGrowSize Then
                            enterbyDim.Answers("Glass Size (Maintain Frame Height)").Visible = True
                        End If

                    End If
                End If

                'Locking in glass width and height.
                If Not enterbyDim Is Nothing AndAlso (enterbyDim.CurrentAnswer Is Nothing OrElse Not enterbyDim.CurrentAnswerBackendName.Contains("Glass Size")) Then
                    ' The test uses Contains, so both "Glass Size" and "Glass Size (Maintain Frame
                    ' Height)" keep the override. A missing Enter By dimension leaves the override
                    ' unchanged.
                    showGlassOverrideGrowSize = False
                End If

                If showGlassOverrideGrowSize AndAlso windowset.GrowSize Then
                    Dim callWidth As Dimension
                    Dim callHeight As Dimension

                    callWidth = forWindow.Dimensions("Call Width")
                    ' Width locks when Call Width is positive, except when Enter By is "Glass Size
                    ' (Maintain Frame Height)". In that case width stays editable. Example: Call
                    ' Width 36 with plain "Glass Size" locks the glass width.
                    If Not callWidth Is Nothing AndAlso Not callWidth.CurrentAnswer Is Nothing AndAlso callWidth.CurrentAnswer.FloatValue > 0 Then
                        If Not enterbyDim Is Nothing AndAlso Not enterbyDim.CurrentAnswer Is Nothing AndAlso _
                        enterbyDim.CurrentAnswerBackendName = "Glass Size (Maintain Frame Height)" Then
                            If Not glassWidth Is Nothing Then glassWidth.Locked = False
                        Else
                            If Not glassWidth Is Nothing Then glassWidth.Locked = True
                        End If
                    Else
                        If Not glassWidth Is Nothing Then glassWidth.Locked = False

                    End If
                    callHeight = forWindow.Dimensions("Call Height")
                    ' Height has no such exception and locks whenever Call Height has a positive
                    ' answer. This method never changes glass width or height Visible.
                    If Not callHeight Is Nothing AndAlso Not callHeight.CurrentAnswer Is Nothing AndAlso callHeight.CurrentAnswer.FloatValue > 0 Then
                        If Not glassHeight Is Nothing Then glassHeight.Locked = True
                    Else
                        If Not glassHeight Is Nothing Then glassHeight.Locked = False
                    End If
                End If
            Next
        Next
    End Sub

End Class
