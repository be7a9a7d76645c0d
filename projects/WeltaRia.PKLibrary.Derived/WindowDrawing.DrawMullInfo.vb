' Adds labelled overlay layers to window drawings. Three kinds of overlay are drawn: per-mull info
' tags, unit and frame designations, and handle location marks. DrawMullInfo collects the distinct
' mulls of all windows and reads flags from the property bag and from the first window's parent
' wrapping. For each mull it builds up to four layer containers, each pairing a coloured region
' from DrawMullInfo_Shadow with centred text from DrawMullInfo_Text. Only the layer chosen by the
' "Show Mull Info on Drawing" answer is left visible. DrawUnitDesignation and DrawHandleLocation
' each walk the windows on their own and stop entirely at the first window in an excluded
' category. Within one mull iteration, the label text s and colour c carry over from one label
' stage to the next.
Imports System.Drawing
Imports ZALDETIA.Controls
Imports ZALDETIA.Controls.RenderControl.Primes

Partial Public Class WindowDrawing
    Inherits GeneratedScript_Drawing
    ''' <summary>
    ''' Every layer this method makes is attached to a mull's oPC. Windows(0) is read only after the
    ''' empty check, and a non-empty mull list means at least one window exists by then.
    ''' </summary>
    Private Sub DrawMullInfo(ByVal SourceCommon As VSACommon)
        ' Becomes true if any window's unit type is "Mull Kit" and is never reset. It later adds
        ' the KIT or NO KIT suffix to every mull label.
        Dim bFlagFinalPassCustomPKCodeEncountered As Boolean = False
        ' The Contains checks keep each mull object once even when more than one window lists it,
        ' so each mull gets exactly one set of layers.
        Dim alMulls As New MullList
        For Each oWin As AWindow In SourceCommon.Windows
            For Each oMull As Mull In oWin.TopMulls
                If alMulls.Contains(oMull) = False Then alMulls.Add(oMull)
            Next oMull
            For Each oMull As Mull In oWin.RightMulls
                If alMulls.Contains(oMull) = False Then alMulls.Add(oMull)
            Next oMull

            ' Field service windows are judged by their "Replacement Item" answer instead of "Unit
            ' Type", so a replacement mull kit also sets the flag.
            Dim UnitType As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Unit", "Unit Type", True, "")
            If CC_IsFieldService(oWin) Then
                UnitType = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Unit", "Replacement Item", True, "")
            End If
            If UnitType = "Mull Kit" Then bFlagFinalPassCustomPKCodeEncountered = True
        Next oWin

        'Do not process a unit just for the sake of units that may or not have mulls.
        If alMulls.Count <= 0 Then Exit Sub

        ' Comes from the property bag, not from the windows. When set, it suppresses the casing,
        ' type and options layers and changes how the mull label layer is shown.
        Dim bIsFlagFinalPassCustomPKCodeSet As Boolean = False
        Dim BagValue As Hashtable = SourceCommon.PropertyBag
        If BagValue IsNot Nothing Then
            Const sFlagFinalPassCustomPKCode As String = "Flag for Final Pass Custom PK Code"
            If BagValue.Contains(sFlagFinalPassCustomPKCode) Then
                'Note: Flagging for Final Pass Processing Custom is done in the appropriate OtherMilenixItem Script, and carries over after that.
                If BagValue(sFlagFinalPassCustomPKCode) = True Then
                    bIsFlagFinalPassCustomPKCodeSet = True
                End If
            End If
        End If

        ' Holds the selected answer's back-end value, which later decides the one label layer left
        ' visible. The Show flags below decide only which layers get built at all.
        Dim sLabel As String = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceCommon.Windows(0).ParentWrapping, "Casing-Jambs-Trim", "Show Mull Info on Drawing", True, "")
        Dim bShowInteriorMullCasing As Boolean = False
        Dim bShowMullType As Boolean = False
        Dim bShowMullOptions As Boolean = False
        ' Never set to false in this method, so the mull label layer is built for every mull.
        Dim bShowMullInfo As Boolean = True 'default true
        If SourceCommon.Windows(0).ParentWrapping IsNot Nothing Then
            ' Each visible answer of the question enables building its matching layer. A hidden
            ' answer, or a hidden or missing question, leaves that layer unbuilt.
            Dim QG As QuestionGroup = SourceCommon.Windows(0).ParentWrapping.QuestionGroups("Casing-Jambs-Trim")
            If QG IsNot Nothing Then
                Dim Q As Question = QG.Questions("Show Mull Info on Drawing")
                If Q IsNot Nothing AndAlso Q.Visible = True Then
                    For Each MullInfo As Answer In Q.Answers
                        If MullInfo.Visible = True Then
                            Select Case MullInfo.BackendName
                                Case "Interior Mull Casing"
                                    bShowInteriorMullCasing = True
                                Case "Mull Type"
                                    bShowMullType = True
                                Case "Mull Options"
                                    bShowMullOptions = True
                            End Select
                        End If
                    Next MullInfo
                End If
            End If
        End If
        'Go through and on each Mull Tag display the Mull Type.
        'If as part of custom processing during final pass we encountered a Mull Kit, be sure to set SEPARATE PK CODE FLAG 
        If bIsFlagFinalPassCustomPKCodeSet = True Then
            ' With the final-pass flag set, the mull label is the only layer still built.
            bShowInteriorMullCasing = False
            bShowMullType = False
            bShowMullOptions = False
        End If
        ' Without a sub mull group on the first window, the method ends here and no mull gets any
        ' layer, not even its label.
        Dim Casing As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(SourceCommon.Windows(0))
        If Casing Is Nothing Then Exit Sub

        ' Only mulls that appear as keys in this dictionary can receive casing text and colour;
        ' all others keep blank white casing tags.
        Dim dictMilenixInteriorMullCasingInfo As Dictionary(Of Mull, CommonConstants.MilenixInteriorMullCasingInfo) = CSSharedFunctions.GetInteriorMullCasingInfo(Casing)
        For Each oMull As Mull In alMulls
            Dim s As String = ""
            Dim c As Color = Color.White

            If bShowInteriorMullCasing Then
                s = ""
                c = Color.White
                ' And binds tighter than AndAlso, so the check reads (series match And not Visual)
                ' AndAlso key present. The dictionary is only indexed after ContainsKey succeeds.
                Dim kv As Boolean = (SourceCommon.Windows(0).SeriesName = "VistaLuxe Collection")
                If kv And oMull.MullType <> MullTypes.None AndAlso dictMilenixInteriorMullCasingInfo.ContainsKey(oMull) = True Then
                    Dim qInteriorMullCasing As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Interior Mull Casing")
                    If qInteriorMullCasing IsNot Nothing AndAlso qInteriorMullCasing.Visible = True AndAlso qInteriorMullCasing.CurrentAnswer IsNot Nothing AndAlso qInteriorMullCasing.CurrentAnswer.Visible = True Then
                        Dim sMullCasing As String = qInteriorMullCasing.CurrentAnswer.DisplayName
                        'choose an AnswerName
                        If sMullCasing = "" Then
                            'do nothing, leave s blank
                        Else
                            'remove wrapper text
                            s = sMullCasing
                            ' Strips the wrapper so the size can match the cases below. For
                            ' example, "Standard (9/16")" becomes 9/16" with its inch mark kept,
                            ' which selects light green. A size matching no case keeps the
                            ' stripped text in white.
                            s = Replace(s, "Standard (", "")
                            s = Replace(s, ")", "")
                            'select display color based on size
                            Select Case s
                                Case "5/16"""
                                    ' A 5/16" casing whose info text starts with "Full" is
                                    ' labelled 5/16" (Full) in red; any other 5/16" casing stays
                                    ' unsuffixed in pink.
                                    If dictMilenixInteriorMullCasingInfo(oMull).ToString().StartsWith("Full") = True Then
                                        s &= " (Full)"
                                        c = Color.Red
                                    Else
                                        c = Color.Pink
                                    End If
                                Case "9/16"""
                                    c = Color.LightGreen
                                Case "13/16"""
                                    c = Color.Cyan
                                Case "1 11/16"""
                                    c = Color.Yellow
                                Case "Flush"
                                    c = Color.Orange
                            End Select
                        End If
                    End If
                End If

                ' Visual mulls (MullType None) get no casing layer even when the text was left
                ' blank.
                If oMull.MullType <> MullTypes.None Then
                    'add mull label layer for mulls
                    Dim cMullLayerContainer As New LayerContainer("Mull Info - Interior Mull Casing")
                    cMullLayerContainer.AddPrime(DrawMullInfo_Shadow(oMull, c))
                    cMullLayerContainer.AddPrime(DrawMullInfo_Text(oMull, s))
                    ' The layer is always built when enabled but hidden unless sLabel selects it,
                    ' and the final-pass flag hides it regardless. Or evaluates both sides, which
                    ' only reads values here.
                    If (sLabel = "Interior Mull Casing") = False Or bIsFlagFinalPassCustomPKCodeSet = True Then
                        cMullLayerContainer.Invisible = True
                    End If
                    oMull.oPC.AddLayer(cMullLayerContainer)
                End If
            End If

            'display the Mull Type
            c = Color.White 'Set Default Color for Mull Type if Interior Mull Casing was not applied.

            ' The enum name is the fallback text for any type not listed below, and such types
            ' keep the white colour.
            s = oMull.MullType.ToString
            Select Case oMull.MullType
                Case MullTypes.Factory
                    s = "Factory"
                    c = Color.LightGreen
                    'special case for corner integral lm's
                    If oMull.SelectedMullOption IsNot Nothing AndAlso _
                       oMull.SelectedMullOption.BackendName.Contains("Integral") Then
                        c = Color.Cyan
                    End If
                Case MullTypes.Field
                    s = "Field"
                    c = Color.Yellow
                Case MullTypes.None
                    s = "Visual"
                    c = Color.Pink
                Case MullTypes.Specify
                    ' Specify mulls are shown as "Common" in red.
                    s = "Common"
                    c = Color.Red
            End Select
            If bShowMullType = True Then
                s = s
                Dim cMullLayerContainer As New LayerContainer("Mull Info - Mull Type")
                cMullLayerContainer.AddPrime(DrawMullInfo_Shadow(oMull, c))
                cMullLayerContainer.AddPrime(DrawMullInfo_Text(oMull, s))
                If (sLabel = "Mull Type") = False Or bIsFlagFinalPassCustomPKCodeSet = True Then
                    cMullLayerContainer.Invisible = True
                End If
                oMull.oPC.AddLayer(cMullLayerContainer)
            End If

            'build the mull label
            If bShowMullOptions = True Then
                s = s
                ' Visual mulls keep "Visual" as their text. All other types start empty and append
                ' a leading space before each part. For example, option "Steel Stiffener Mull"
                ' gives " Steel Stiffener", which is then shortened to " Steel".
                If oMull.MullType <> MullTypes.None Then s = ""

                If oMull.MullType <> MullTypes.None AndAlso oMull.SelectedMullOption IsNot Nothing Then
                    Dim sMullType As String = Replace(oMull.SelectedMullOption.DisplayName, " Mull", "")
                    Dim bIsACustomMull As Boolean = False
                    ' When the current answer already contains the option name, it is treated as
                    ' custom and the name is not appended, so it does not appear twice.
                    If oMull.CurrentAnswer IsNot Nothing AndAlso oMull.CurrentAnswer.DisplayName.Contains(sMullType) Then bIsACustomMull = True
                    If bIsACustomMull = False Then
                        s &= " " & sMullType
                    End If
                    'abbreviate it in case it is too long
                    s = Replace(s, "Steel Stiffener", "Steel")
                    s = Replace(s, "Reinforced", "Reinf")
                End If
                'just show the answer dimension in case the answer is "Custom"
                If oMull.CurrentAnswer IsNot Nothing Then
                    ' Compares ToString with "Custom" but appends DisplayName. Horizontal mulls
                    ' report Height and vertical mulls Width, rounded to the nearest 1/64. For
                    ' example, 1.23 / 0.015625 = 78.72, which rounds to 79 and gives 1.234375
                    ' before fraction formatting. Any other orientation leaves s unchanged.
                    If oMull.CurrentAnswer.ToString = "Custom" Then
                        Dim Dimension As String
                        Select Case oMull.MullOrientation
                            Case MullOrientations.Horizontal
                                Dimension = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(oMull.Height, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest))
                                s = s & " " & oMull.CurrentAnswer.DisplayName.ToString & " " & Dimension & """"
                            Case MullOrientations.Vertical
                                Dimension = CommonConstants.Num2Frac(SharedLibrary.MathHelpers.Round(oMull.Width, 0.015625, TormeVex.GeneralMath.RoundDirection.Nearest))
                                s = s & " " & oMull.CurrentAnswer.DisplayName.ToString & " " & Dimension & """"
                        End Select
                    Else
                        Dim sTemp As String = oMull.CurrentAnswer.DisplayName.ToString
                        ' Both parts must be present. For example, "Steel - 2 Depth" becomes "x
                        ' 2".
                        If sTemp.Contains("Steel -") And sTemp.Contains(" Depth") Then
                            sTemp = Replace(sTemp, "Steel -", "x")
                            sTemp = Replace(sTemp, " Depth", "")
                        End If
                        ' For example, "Reinforced Kit w/ Offset Connector" becomes "Reinf
                        ' (Offset)".
                        If sTemp.Contains("Reinforced Kit") Then
                            sTemp = Replace(sTemp, "Reinforced Kit", "Reinf")
                            sTemp = Replace(sTemp, "w/ Rectangular Connector", "(Rect)")
                            sTemp = Replace(sTemp, "w/ Offset Connector", "(Offset)")
                        End If
                        s = s & " " & sTemp
                    End If

                End If

                ' Uses the mull type colour from above even when the type layer itself was not
                ' built.
                Dim cMullLayerContainer As New LayerContainer("Mull Info - Mull Options")
                cMullLayerContainer.AddPrime(DrawMullInfo_Shadow(oMull, c))
                cMullLayerContainer.AddPrime(DrawMullInfo_Text(oMull, s))
                If (sLabel = "Mull Options") = False Or bIsFlagFinalPassCustomPKCodeSet = True Then
                    cMullLayerContainer.Invisible = True
                End If
                oMull.oPC.AddLayer(cMullLayerContainer)
            End If


            If bShowMullInfo = True Then

                'This outputs the specific L or R for a mull.
                s = Split(oMull.VisualIndicator, ":")(0)

                'Special for LM/RM on Lysander Line we need to check they are corners.
                Dim bIsaLysanderCornerMull As Boolean = False
                ' A corner is recognised by the selected option's back-end name containing
                ' "Corner". Visual mulls never count as corners.
                If oMull.MullType <> MullTypes.None AndAlso oMull.SelectedMullOption IsNot Nothing AndAlso oMull.SelectedMullOption.BackendName.Contains("Corner") Then
                    bIsaLysanderCornerMull = True

                End If
                'At this time we don't need the word mulls to be thrown onto every mull label.
                Dim bShowMull As Boolean = True
                If bIsaLysanderCornerMull = True Then
                    s &= " CORNER"

                End If

                'Include mull kit information if there is a mull kit (threshold) on this unit.
                If bFlagFinalPassCustomPKCodeEncountered Then
                    Dim q As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Include Mull Kit For This Mull")
                    If q IsNot Nothing AndAlso q.Visible = True AndAlso q.CurrentAnswer IsNot Nothing AndAlso q.CurrentAnswer.Visible = True AndAlso q.CurrentAnswerBackendName = "Specify" Then
                        s &= ", KIT"
                        Dim qS As ExtensibleMullQuestion = oMull.QuestionsForSelectedOption("Include Steel Stiffener")
                        If qS IsNot Nothing AndAlso qS.Visible = True AndAlso qS.CurrentAnswer IsNot Nothing AndAlso qS.CurrentAnswer.Visible = True Then
                            If qS.CurrentAnswerBackendName = "Yes" Then
                                ' Checking EndsWith("KIT") tells whether this is the first item,
                                ' which takes a space; any later item takes a slash.
                                If s.EndsWith("KIT") Then
                                    s &= " "
                                Else
                                    s &= "/"
                                End If
                                s &= "STEEL"
                            End If
                        End If
                        qS = oMull.QuestionsForSelectedOption("Include Steel Stiffener Hardware")
                        If qS IsNot Nothing AndAlso qS.Visible = True AndAlso qS.CurrentAnswer IsNot Nothing AndAlso qS.CurrentAnswer.Visible = True Then
                            If qS.CurrentAnswerBackendName = "Yes" Then
                                If s.EndsWith("KIT") Then
                                    s &= " "
                                Else
                                    s &= "/"
                                End If
                                s &= "HDWR"
                            End If
                        End If
                        qS = oMull.QuestionsForSelectedOption("Include Mull Casing/Cover")
                        If qS IsNot Nothing AndAlso qS.Visible = True AndAlso qS.CurrentAnswer IsNot Nothing AndAlso qS.CurrentAnswer.Visible = True Then
                            If qS.CurrentAnswerBackendName = "Yes" Then
                                If s.EndsWith("KIT") Then
                                    s &= " "
                                Else
                                    s &= "/"
                                End If
                                s &= "CVRS"
                            End If
                        End If
                        ' A kit with none of the three items answered Yes is marked "KIT ?".
                        If s.EndsWith("KIT") Then
                            s &= " ?"
                        End If
                    Else
                        s &= ", NO KIT"
                    End If
                End If

                Dim cMullLayerContainer As New LayerContainer("Mull Info - Mull Label")

                'No mull tag on anything but Mull Labels unless you need to specify a Kit, a corner mull or any other special circumstance.
                If bIsFlagFinalPassCustomPKCodeSet = False Then
                    cMullLayerContainer.AddPrime(DrawMullInfo_Shadow(oMull, c))
                End If
                cMullLayerContainer.AddPrime(DrawMullInfo_Text(oMull, s))
                ' For kit or corner labels, the layer stays visible when sLabel is "Mull Label",
                ' "No" or empty, and it is never hidden while the final-pass flag is set.
                If bFlagFinalPassCustomPKCodeEncountered Or bIsaLysanderCornerMull Then
                    If (sLabel = "Mull Label" Or sLabel = "No" Or sLabel = "") = False And bIsFlagFinalPassCustomPKCodeSet = False Then
                        cMullLayerContainer.Invisible = True
                    End If

                Else
                    ' Ordinary labels show only when sLabel is "Mull Label" and the final-pass
                    ' flag is clear.
                    If (sLabel = "Mull Label") = False Or bIsFlagFinalPassCustomPKCodeSet Then
                        cMullLayerContainer.Invisible = True
                    End If
                End If

                oMull.oPC.AddLayer(cMullLayerContainer)

            End If
        Next
    End Sub

    ''' <summary>
    ''' Builds a closed four-line rectangle around the mull's centreline, 0.75 to each side and
    ''' inset 0.75 from each end, filled and outlined in one colour. For example, a vertical mull
    ''' from StartY 0 to EndY 40 gives a 1.5-wide box spanning 0.75 to 39.25. A mull shorter than
    ''' 1.5 gives an inverted box.
    ''' </summary>
    Private Function DrawMullInfo_Shadow(ByVal oMull As Mull, ByVal Color As System.Drawing.Color) As RenderControl.Primes.DrawRegion
        Dim retval As New RenderControl.Primes.DrawRegion
        Dim Offset As Single = 0.75

        If oMull.MullOrientation = MullOrientations.Vertical Then
            Dim X As Single = oMull.StartX + (oMull.EndX - oMull.StartX) / 2

            retval.AddLine(X + Offset, oMull.EndY - Offset, X + Offset, oMull.StartY + Offset)
            retval.AddLine(X + Offset, oMull.StartY + Offset, X - Offset, oMull.StartY + Offset)
            retval.AddLine(X - Offset, oMull.StartY + Offset, X - Offset, oMull.EndY - Offset)
            retval.AddLine(X - Offset, oMull.EndY - Offset, X + Offset, oMull.EndY - Offset)
        Else
            ' Horizontal and any non-vertical mull use the Y midpoint and span along X.
            Dim Y As Single = oMull.StartY + (oMull.EndY - oMull.StartY) / 2

            retval.AddLine(oMull.EndX - Offset, Y + Offset, oMull.EndX - Offset, Y - Offset)
            retval.AddLine(oMull.EndX - Offset, Y - Offset, oMull.StartX + Offset, Y - Offset)
            retval.AddLine(oMull.StartX + Offset, Y - Offset, oMull.StartX + Offset, Y + Offset)
            retval.AddLine(oMull.StartX + Offset, Y + Offset, oMull.EndX - Offset, Y + Offset)
        End If

        retval.Fill = Color
        retval.LineStyle = 1
        retval.LineColor = Color

        Return retval
    End Function
    ''' <summary>
    ''' Places the text at the mull's centre as a zero-length dimension line with its lines hidden,
    ''' so only the size 14 black text shows. Vertical mulls use the Horizontal dimension
    ''' orientation and all others use Vertical.
    ''' </summary>
    Private Function DrawMullInfo_Text(ByVal oMull As Mull, ByVal strText As String) As RenderControl.Primes.DrawDimensionLine
        Dim Orientation As RenderControl.Primes.DimensionOrientation = RenderControl.Primes.DimensionOrientation.Vertical
        If oMull.MullOrientation = MullOrientations.Vertical Then Orientation = RenderControl.Primes.DimensionOrientation.Horizontal
        Dim retval As New RenderControl.Primes.DrawDimensionLine(oMull.StartX + oMull.Width / 2, oMull.StartY + oMull.Height / 2, oMull.StartX + oMull.Width / 2, oMull.StartY + oMull.Height / 2, 0, strText, 14, Color.Black, "Arial", 1, Orientation)
        retval.ShowLines = False

        Return retval
    End Function

    ''' <summary>
    ''' Draws each window's unit number, in red, when it contains a dot. It also draws a hidden
    ''' frame layer reading "FRAME" plus the part before the first dot, so "3.1" gives "FRAME 3".
    ''' </summary>
    Private Sub DrawUnitDesignation(ByVal SourceCommon As VSACommon)

        If SourceCommon Is Nothing Then Exit Sub

        Dim UnitNumber As String
        Dim FrameDesignation As String

        ' One component-parts window anywhere suppresses designations for every window, before
        ' anything is drawn.
        For Each oWin As AWindow In SourceCommon.Windows
            If CC_IsComponentPartsOtherComponent(oWin) Then Exit Sub
        Next

        For Each oWin As AWindow In SourceCommon.Windows
            ' Exits the whole method at the first excluded window, so windows before it keep their
            ' layers and windows after it get none. Or evaluates every predicate.
            If CC_IsOtherMilenixItem(oWin) Or
               CC_IsOtherMilenixPart(oWin) Or
               CC_IsCustomUnit(oWin) Or
               CC_IsLinealBulkParts(oWin) Or
               CC_IsSpecialOrderItem(oWin) Or
               CC_IsComponentPartsOtherComponent(oWin) Or
               CC_IsTestItem(oWin) Or
               CC_IsStandAloneComponentParts(oWin) Then
                Exit Sub
            End If

            'Show the Unit Designation
            UnitNumber = oWin.VisualIndicator

            If UnitNumber.Contains(".") Then
                Dim QuestionLayerContainerBase As New RenderControl.Primes.LayerContainer("Unit Number")
                Dim tmpTextQuestion As New RenderControl.Primes.DrawDimensionLine( _
                    oWin.StartX + oWin.Width / 2, oWin.StartY + oWin.Height / 2, oWin.StartX + oWin.Width / 2, oWin.StartY + oWin.Height / 2, _
                    0, UnitNumber, 16, Color.Red, "Arial", 0, RenderControl.Primes.DimensionOrientation.Vertical)
                tmpTextQuestion.ShowLines = False
                QuestionLayerContainerBase.AddPrime(tmpTextQuestion)
                oWin.oPC.AddLayer(QuestionLayerContainerBase)
            End If

            'Show the Frame Designation
            FrameDesignation = ""
            ' A missing group or question leaves the designation empty, which contains no dot, so
            ' no frame layer is made.
            If oWin.QuestionGroups("Unit") IsNot Nothing AndAlso _
               oWin.QuestionGroups("Unit").Questions("Frame Designation") IsNot Nothing Then
                FrameDesignation = oWin.QuestionGroups("Unit").Questions("Frame Designation").CurrentStringValue
            End If

            If FrameDesignation.Contains(".") Then
                Dim strTemp As String
                strTemp = "FRAME " & Split(FrameDesignation, ".")(0)
                Dim LayerContainer As New RenderControl.Primes.LayerContainer("Frame Number")
                ' Drawn at size 8 in blue, 2.5 off the window centre in Y, so it does not sit on
                ' the unit number.
                Dim tmpTextQuestion As New RenderControl.Primes.DrawDimensionLine(oWin.StartX + oWin.Width / 2, oWin.StartY + oWin.Height / 2 - 2.5, oWin.StartX + oWin.Width / 2, oWin.StartY + oWin.Height / 2 - 2.5, 0, strTemp, 8, Color.Blue, "Arial", 1, RenderControl.Primes.DimensionOrientation.Vertical)
                tmpTextQuestion.ShowLines = False
                LayerContainer.AddPrime(tmpTextQuestion)
                ' The frame layer is added but hidden by default.
                LayerContainer.Invisible = True
                oWin.oPC.AddLayer(LayerContainer)
            End If
        Next

    End Sub

    ''' <summary>
    ''' Places "O" handle marks on windows with a handle location answer. It stops at the first
    ''' window that is excluded or fails CC_IsVivante, and earlier windows keep their marks.
    ''' </summary>
    Private Sub DrawHandleLocation(ByVal SourceCommon As VSACommon)

        If SourceCommon Is Nothing Then Exit Sub
        Dim HandleLocation As String
        Dim Hinge As String

        For Each oWin As AWindow In SourceCommon.Windows
            If CC_IsOtherMilenixItem(oWin) Or _
               CC_IsOtherMilenixPart(oWin) Or _
               CC_IsSpecialOrderItem(oWin) Or _
               CC_IsCustomUnit(oWin) Or _
               CC_IsOtherShape(oWin) Or _
               CC_IsLinealBulkParts(oWin) Or _
               CC_IsComponentPartsOtherComponent(oWin) Or _
               CC_IsTestItem(oWin) Or _
               CC_IsStandAloneComponentParts(oWin) Or _
               Not (CC_IsVivante(oWin)) Then
                Exit Sub
            End If

            HandleLocation = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Hardware-Accessories", "Window Handle Location", True, "")

            If HandleLocation <> "" Then
                Hinge = CSSharedFunctions.GetQuestionCurrentBackEndValue(oWin, "Unit", "Hinging", True, "")

                Dim LayerContainer As New RenderControl.Primes.LayerContainer("Handle Location")
                Dim DrawHandleDim As RenderControl.Primes.DrawDimensionLine

                ' Height is measured from StartY. "Low" is checked first and gives 20, "Medium"
                ' gives 29.8125, and any other non-empty location stays at mid-height.
                Dim ypos As Single = oWin.Height / 2
                If HandleLocation.Contains("Low") Then
                    ypos = 20
                Else
                    If HandleLocation.Contains("Medium") Then
                        ypos = 29.8125
                    End If
                End If

                ' LR-L and LR-R hinges get two marks 1.765625 either side of the horizontal
                ' centre.
                If Hinge = "LR-L" Or Hinge = "LR-R" Then
                    'for lr-l or lr-r hinged units draw two handles offset from each other
                    DrawHandleDim = New RenderControl.Primes.DrawDimensionLine( _
                       oWin.StartX + oWin.Width / 2 - 1.765625, _
                       oWin.StartY + ypos, _
                       oWin.StartX + oWin.Width / 2 - 1.765625, _
                       oWin.StartY + ypos, _
                       0, _
                       "O", _
                       1, _
                       Color.Black, _
                       "Arial", _
                       0, _
                       RenderControl.Primes.DimensionOrientation.Vertical)

                    DrawHandleDim.ShowLines = False
                    LayerContainer.AddPrime(DrawHandleDim)

                    DrawHandleDim = New RenderControl.Primes.DrawDimensionLine( _
                       oWin.StartX + oWin.Width / 2 + 1.765625, _
                       oWin.StartY + ypos, _
                       oWin.StartX + oWin.Width / 2 + 1.765625, _
                       oWin.StartY + ypos, _
                       0, _
                       "O", _
                       1, _
                       Color.Black, _
                       "Arial", _
                       0, _
                       RenderControl.Primes.DimensionOrientation.Vertical)

                    DrawHandleDim.ShowLines = False
                    LayerContainer.AddPrime(DrawHandleDim)
                    oWin.oPC.AddLayer(LayerContainer)
                Else
                    ' An "L" hinge puts the mark 3.59375 in from the right edge (StartX + Width).
                    If Hinge = "L" Then
                        DrawHandleDim = New RenderControl.Primes.DrawDimensionLine( _
                         oWin.StartX + oWin.Width - 3.59375, _
                         oWin.StartY + ypos, _
                         oWin.StartX + oWin.Width - 3.59375, _
                         oWin.StartY + ypos, _
                         0, _
                         "O", _
                         1, _
                         Color.Black, _
                         "Arial", _
                         0, _
                         RenderControl.Primes.DimensionOrientation.Vertical)

                        DrawHandleDim.ShowLines = False
                        LayerContainer.AddPrime(DrawHandleDim)
                        oWin.oPC.AddLayer(LayerContainer)
                    Else
                        ' Any other hinge value, including empty, puts the mark 3.59375 in from
                        ' the left edge.
                        DrawHandleDim = New RenderControl.Primes.DrawDimensionLine( _
                         oWin.StartX + 3.59375, _
                         oWin.StartY + ypos, _
                         oWin.StartX + 3.59375, _
                         oWin.StartY + ypos, _
                         0, _
                         "O", _
                         1, _
                         Color.Black, _
                         "Arial", _
                         0, _
                         RenderControl.Primes.DimensionOrientation.Vertical)

                        DrawHandleDim.ShowLines = False
                        LayerContainer.AddPrime(DrawHandleDim)
                        oWin.oPC.AddLayer(LayerContainer)
                    End If
                End If

            End If
        Next
    End Sub


End Class
