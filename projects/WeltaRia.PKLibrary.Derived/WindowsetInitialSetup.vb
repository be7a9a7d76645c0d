' Customizes defaulting and load/save handling for window sets and their windows by overriding
' hooks of GeneratedScript_Defaulting. Window dimension defaulting runs in this order: question
' defaulting, an optional sliding-door stile-and-rail correction, change logic on one question,
' library filtering, base defaulting, and then a repair of hidden call answers. On load, stacked
' sets (Number High above 1) get their mull list rebuilt from the data access layer and linked to
' windows by grid position. Those mulls are then swapped for clones that carry the saved XML mull
' properties and whose positions match each window edge. Window serialization adds a hash flag and
' a sticky height element before the base output.
#Region " Imports "

Imports System.IO
Imports System.Xml
Imports System.IO.Path
Imports System.Collections.Specialized.CollectionsUtil
Imports ZALDETIA.Interface.CommonWindowUserInterface
Imports ZALDETIA.Controls.Wizard
Imports TormeVex
Imports TormeVex.AppConfig
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.Interface.HostApplicationInterface
Imports ZALDETIA.Interface.CommonWindowUserInterface.AWindowSetGroupUI
Imports WeltaRia
Imports WeltaRia.PK1
Imports WeltaRia.PK2
Imports WeltaRia.PK3
Imports WeltaRia.PK5
Imports WeltaRia.PK115
Imports WeltaRia.PK200

#End Region

Partial Public Class WindowsetInitialSetup
    Inherits GeneratedScript_Defaulting

#Region " Members "
    Private gWindowSet As Windowset
#End Region


#Region " Defaulting Process "


    ''' <summary>
    ''' Runs the base defaulting first, so every dimension has already been defaulted before it is
    ''' dispatched on its BackendName below.
    ''' </summary>
    Public Overrides Sub WindowsetDimensionDefaulting(ByVal windowset As WeltaRia.AWindowset)
        MyBase.WindowsetDimensionDefaulting(windowset)


        For Each oDimension As Dimension In windowset.Dimensions
            Dim strDimensionName As String = oDimension.BackendName

            Select Case strDimensionName

                Case "Overall Frame Width"

                Case "Overall Frame Height"

            End Select
        Next

    End Sub


    ''' <summary>
    ''' Selects the Modify Stiles and Rails answer of the parent window to match its Panel Style
    ''' question, then reruns the panel style dimension filtering from library class 1009 on that
    ''' parent.
    ''' </summary>
    Private Sub CorrectSlidingDoorToStileAndRailDimensions(SourceWindow As AWindow)
        If SourceWindow IsNot Nothing Then
            Dim Q As String
            Dim panelOption As String
            ' All of the answer work targets the parent returned here, not SourceWindow;
            ' SourceWindow is used again only for the unlock check.
            Dim ParentWindow As AWindow = CSSharedFunctions.GetParentWindow(SourceWindow, SubUnitTypes.None)

            Dim arrParamsPnlStyle() As Object = {ParentWindow}

            ' When the parent has no such dimension, the answer mapping is skipped but the
            ' filtering below still runs.
            Dim oDimension As Dimension = ParentWindow.Dimensions("Modify Stiles and Rails")

            If oDimension IsNot Nothing Then
                panelOption = ""
                ' Reads the Panel Style back-end value from the Unit group; only the two stile
                ' values below change the answer, and any other value leaves the current answer as
                ' it is.
                Q = CSSharedFunctions.GetQuestionCurrentBackEndValue(ParentWindow, "Unit", "Panel Style", True, panelOption)
                If Q = "Regular Stiles" Then
                    'R&S import from the profile database translates to "Regular Stiles" and "Wide Stiles"
                    If oDimension.Answers("Regular Stiles") IsNot Nothing Then
                        oDimension.CurrentAnswer = oDimension.Answers("Regular Stiles")
                    End If
                ElseIf Q = "Wide Stiles" Then
                    If oDimension.Answers("Wide Stiles") IsNot Nothing Then
                        oDimension.CurrentAnswer = oDimension.Answers("Wide Stiles")
                    End If
                End If

                ' Clears AnsweredBy and forces both the dimension and its current answer visible;
                ' this needs CurrentAnswer to be set, whether or not the mapping above changed it.
                oDimension.AnsweredBy = AnsweredBy.None
                oDimension.Visible = True
                oDimension.CurrentAnswer.Visible = True

            End If

            ' The unlock flag picks which filtering routine runs: the _Copy variant when
            ' dimensions are unlocked, the plain one otherwise; both receive only the parent
            ' window.
            Dim bCCIsUnlockDimensions As Boolean = CSSharedFunctions.CC_IsUnlockDimensions(SourceWindow)

            If bCCIsUnlockDimensions Then
                LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "DimensionFilters_PanelStyle_Copy", arrParamsPnlStyle)
            Else
                LibraryObject.RunPKLibraryClassFunction(1009, "WindowQuestionFiltering_PanelStyle", "DimensionFilters_PanelStyle", arrParamsPnlStyle)
            End If
        End If
    End Sub

    ''' <summary>
    ''' Order matters here: questions are defaulted and change logic is fired before library
    ''' filtering and base dimension defaulting, so the filtering sees current question answers and
    ''' the hidden-answer repair at the end sees the filtered visibility.
    ''' </summary>
    Public Overrides Sub WindowDimensionDefaulting(ByVal window As WeltaRia.AWindow)

        ' Calls the two-argument overload of question defaulting, not the one-argument override
        ' further down.
        WindowQuestionDefaulting(window, False)


        'Adding call to function that corrects dimensions for 
        'sliding door to stile and rail duplication
        If CSSharedFunctions.CC_RunSlidingDoorToStileAndRailDoorWorkflows(window) Then
            ' Runs only when the shared sliding-door workflow check returns True for this window.
            CorrectSlidingDoorToStileAndRailDimensions(window)
        End If

        ' The nested loops fire Before, QuestionChangeLogic and After for just one question, the
        ' first question of the first group that has any; both Exit For statements stop the scan
        ' there. That question is passed as both the old and the new value.
        Dim bQuestionFound As Boolean
        For Each oQuestionGroup As QuestionGroup In window.QuestionGroups
            bQuestionFound = False
            For Each oQuestion As Question In oQuestionGroup.Questions
                LibraryObject.BeforeWindowQuestionChangeLogic(oQuestion, oQuestion, window)
                window.QuestionChangeLogic(oQuestion, oQuestion)
                LibraryObject.AfterWindowQuestionChangeLogic(oQuestion, oQuestion, window)
                bQuestionFound = True
                Exit For
            Next
            If bQuestionFound Then
                Exit For
            End If
        Next

        ' Standard filtering from library class 215 applies only to a top-level window that
        ' belongs to a windowset; windows with a parent window skip it.
        If window.ParentWindow Is Nothing AndAlso window.ParentWindowset IsNot Nothing Then
            LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "StandardWindowDimensionFiltering", New Object() {window.ParentWindowset, window})
        End If

        ' Base dimension defaulting runs after the filtering, so it defaults against the answers
        ' that the filtering left visible.
        MyBase.WindowDimensionDefaulting(window)


        For Each oDimension As Dimension In window.Dimensions
            Select Case oDimension.BackendName

                Case "Call Width", "Call Height"


                    ' If the current answer has been hidden, it is replaced with the first visible
                    ' answer; when no answer is visible the loop body never runs and the hidden
                    ' answer stays selected. Example: if the current answer is hidden and B and C
                    ' are visible, B becomes current.
                    If oDimension.CurrentAnswer IsNot Nothing AndAlso oDimension.Answers(oDimension.CurrentAnswer.BackendName).Visible = False Then
                        For Each oAnswer As Answer In oDimension.Answers.GetVisibleAnswers

                            oDimension.CurrentAnswer = oAnswer
                            ' Changing Call Width reruns the standard filtering for a top-level
                            ' window so other dimensions follow the new width; a changed Call
                            ' Height does not trigger it.
                            If oDimension.BackendName = "Call Width" Then
                                If window.ParentWindow Is Nothing AndAlso window.ParentWindowset IsNot Nothing Then
                                    LibraryObject.RunPKLibraryClassFunction(215, "WindowDimensionLogic", "StandardWindowDimensionFiltering", New Object() {window.ParentWindowset, window})
                                End If
                            End If

                            Exit For
                        Next
                    End If


                Case "Call Height"


                Case "Frame Width"


                Case "Frame Height"

            End Select
        Next

    End Sub

    ''' <summary>
    ''' Adds nothing to the base question defaulting.
    ''' </summary>
    Public Overrides Sub WindowQuestionDefaulting(ByVal window As WeltaRia.AWindow)

        MyBase.WindowQuestionDefaulting(window)

    End Sub

    ''' <summary>
    ''' Loads the base serialization first and returns its message unchanged; the mull steps below
    ''' only rewire mull objects and never alter the message.
    ''' </summary>
    Public Overrides Function LoadWindowsetPKSerialization(ByVal windowset As AWindowset, ByVal windowsetnode As System.Xml.XmlNode) As String
        Dim strLoadMessage As String = MyBase.LoadWindowsetPKSerialization(windowset, windowsetnode)

        ' The listed product types return right after the base load, so their mulls stay as the
        ' base loaded them.
        Select Case windowset.ProductType
            Case ProductTypes.DestinationHP, ProductTypes.DestinationVP, ProductTypes.StandardHP, ProductTypes.StandardVP, ProductTypes.Standard37
                'dont need to apply mulls
                Return strLoadMessage
        End Select

        If windowset IsNot Nothing Then
            ' Mulls are rebuilt only when the Number High layout question exists and its value
            ' exceeds 1; a set that is one window high keeps the loaded mulls.
            If windowset.LayoutQuestions("Number High") IsNot Nothing AndAlso windowset.LayoutQuestions("Number High").CurrentFloatValue > 1 Then
                'Stack or Stack configurations
                ApplyStackConfigurationMulls(windowset)
                ' The three steps must run in this order: the mull list is rebuilt, windows are
                ' linked to those new mulls by grid position, and FindMatchingMulls then uses each
                ' window's mull references as keys, so it only finds mulls created in the first
                ' step.
                SetWindowMulls(windowset)

                Dim XmlNodeMulLlList As XmlNode
                ' Saved mull data is read from the mulls child of the windowset node; without that
                ' child, the windows keep the freshly built mulls.
                XmlNodeMulLlList = windowsetnode.SelectSingleNode("mulls")
                If XmlNodeMulLlList IsNot Nothing Then
                    FindMatchingMulls(windowset, XmlNodeMulLlList)
                End If
            End If
        End If

        Return strLoadMessage
    End Function

    ''' <summary>
    ''' Links every grid position a window occupies, so a window spanning several cells is linked
    ''' once per cell and may collect mulls from each.
    ''' </summary>
    Private Sub SetWindowMulls(ByVal windowset As AWindowset)
        For Each oWindow As AWindow In windowset.Windows
            For Each gp As GridPosition In oWindow.GridPositions
                Call Me.SetWindowMulls(oWindow, windowset, gp.Column, gp.Row)
            Next
        Next
    End Sub

    ''' <summary>
    ''' Splits the windowset mulls by orientation: Vertical mulls go into Hmulls and drive top and
    ''' bottom links, while Horizontal mulls go into Vmulls and drive left and right links. Indices
    ''' come straight from the grid position, so both lists must hold enough mulls for them. Each
    ''' link is made both ways: the window property is set and the window is added to the mull's
    ''' matching side list.
    ''' </summary>
    Private Sub SetWindowMulls(ByRef oWindow As Window, ByRef windowset As AWindowset, ByRef iColumn As Integer, ByRef iRow As Integer)
        Dim Hmulls As New MullList
        Dim Vmulls As New MullList
        For Each m As Mull In windowset.mulls
            Select Case m.MullOrientation
                Case MullOrientations.Vertical
                    Hmulls.Add(m)
                Case MullOrientations.Horizontal
                    Vmulls.Add(m)
            End Select
        Next

        If Hmulls.Count > 0 Then
            ' The top/bottom index is row plus column. Example: row 1, column 2 gives end index 3
            ' and begin index 2. Row 0 uses only the end index, and the last row (NumberHigh - 1)
            ' uses only the begin index.
            Dim endMullIdx As Integer = iRow + iColumn
            Dim beginMullIdx As Integer = endMullIdx - 1

            'window is on the top row
            If iRow = 0 Then
                'has a bottom mull only
                oWindow.TopMull = Hmulls(endMullIdx)
                Hmulls(endMullIdx).BottomWindows.Add(oWindow)
            ElseIf iRow = windowset.NumberHigh - 1 Then
                'has a top mull only
                oWindow.BottomMull = Hmulls(beginMullIdx)
                Hmulls(beginMullIdx).TopWindows.Add(oWindow)
            Else        'in the middle
                oWindow.BottomMull = Hmulls(beginMullIdx)
                Hmulls(beginMullIdx).TopWindows.Add(oWindow)
                oWindow.TopMull = Hmulls(endMullIdx)
                Hmulls(endMullIdx).BottomWindows.Add(oWindow)
            End If
        End If

        If Vmulls.Count > 0 Then
            ' Left/right indices depend on the column only. Example: column 1 in a set three wide
            ' links LeftMull to index 0 and RightMull to index 1, while column 0 takes only index
            ' 0 as its RightMull.
            Dim endMullIdx As Integer = iColumn
            Dim beginMullIdx As Integer = endMullIdx - 1

            'window is on the most left column
            If iColumn = 0 Then
                'has a right mull only
                oWindow.RightMull = Vmulls(endMullIdx)
                Vmulls(endMullIdx).LeftWindows.Add(oWindow)
            ElseIf iColumn = windowset.NumberWide - 1 Then
                'has a left mull only
                oWindow.LeftMull = Vmulls(beginMullIdx)
                Vmulls(beginMullIdx).RightWindows.Add(oWindow)
            Else
                'in the middle
                oWindow.LeftMull = Vmulls(beginMullIdx)
                Vmulls(beginMullIdx).RightWindows.Add(oWindow)

                oWindow.RightMull = Vmulls(endMullIdx)
                Vmulls(endMullIdx).LeftWindows.Add(oWindow)

            End If
        End If
    End Sub

    ''' <summary>
    ''' Discards all current mulls and rebuilds the list from the mulls returned by
    ''' GetWindowSetVMulls for the set's width. It then appends NumberHigh - 1 mulls from
    ''' GetWindowSetHMull per column. Example: a set 2 wide and 3 high appends 2 x 2 = 4 such mulls.
    ''' </summary>
    Private Sub ApplyStackConfigurationMulls(ByVal windowset As AWindowset)
        Dim oHMull As Mull = Nothing

        'reset mulls collections
        windowset.mulls.Clear()

        'add for vmulls
        windowset.mulls = windowset.DataAccess.GetWindowSetVMulls(windowset.WSID, windowset.NumberWide, 1)

        For w As Integer = 0 To windowset.NumberWide - 1
            'add Hmulls
            For numberHigh As Integer = 0 To windowset.NumberHigh - 2
                ' One GetWindowSetHMull call is made per column and row gap, and the results are
                ' appended in column order.
                oHMull = windowset.DataAccess.GetWindowSetHMull(windowset.WSID)
                windowset.mulls.Add(oHMull)
            Next
        Next
    End Sub

#Region "Handles the configuration mulls for new unit"
    ''' <summary>
    ''' This event is triggered after the MULL xml node has been imported from ASX by
    ''' the framework.
    ''' Here we need to find if there are any existing mulls and if 
    ''' so we will take the properties from the existing mull and use the
    ''' property values if the windows match
    ''' </summary>
    ''' <param name="windowset"></param>
    ''' <param name="alMullNodes"></param>
    ''' <remarks></remarks>
    Private Sub FindMatchingMulls(ByVal windowset As AWindowset, ByVal alMullNodes As XmlNode)
        Dim alMulls, alNewMulls As MullList
        alMulls = New MullList
        ' Position tolerance for every edge comparison below: a mull start within 0.03125 of the
        ' window point counts as a match. Example: a window EndX of 24.00 against a mull StartX of
        ' 24.02 differs by 0.02, which matches.
        Dim fThreshold As Single = 0.03125F
        ' Collects the matched clones and becomes the windowset mull list at the end, so mulls
        ' that no window matched are dropped and a side with no match still points at the old
        ' mull.
        alNewMulls = New MullList
        Dim windowStartX As Single = 0
        Dim windowStartY As Single = 0

        'alMulls will contain the XML deserialized mull
        If windowset Is Nothing OrElse alMullNodes Is Nothing Then Exit Sub

        ' Maps each current mull to its candidate clones, one per saved XML mull node, so a window
        ' side can be resolved from the mull it was linked to. The mull list must not hold the
        ' same object twice, since Dictionary.Add throws on a duplicate key.
        Dim dMull As New Dictionary(Of Mull, MullList)
        For Each newMull As Mull In windowset.mulls
            alMulls = GetMullData(windowset, alMullNodes, newMull)
            dMull.Add(newMull, alMulls)
        Next

        ' Each of the four sides follows the same steps with a different probe point: right uses
        ' (EndX, StartY), left uses (StartX, StartY), top uses (StartX, EndY) and bottom uses
        ' (StartX, StartY).
        For Each oWindow As AWindow In windowset.Windows
            If oWindow.RightMull IsNot Nothing AndAlso dMull.ContainsKey(oWindow.RightMull) Then
                alMulls = dMull(oWindow.RightMull)

                'find position to check
                windowStartX = oWindow.EndX
                windowStartY = oWindow.StartY

                'now look for a mull match
                For Each oMull As Mull In alMulls
                    ' Candidates whose X extent exceeds their Value are treated as base mulls and
                    ' skipped; the top and bottom checks compare the Y extent instead.
                    If oMull.EndX - oMull.StartX > oMull.Value Then
                        'skip, this is a base mull
                        Continue For
                    End If

                    ' A candidate matches when, on each axis, its start lies within the tolerance
                    ' of the probe point or the point falls inside its start-end span.
                    If Math.Abs(oMull.StartX - windowStartX) < fThreshold OrElse
                        (windowStartX <= oMull.EndX AndAlso windowStartX >= oMull.StartX) Then
                        If Math.Abs(oMull.StartY - windowStartY) < fThreshold OrElse
                        (windowStartY <= oMull.EndY AndAlso windowStartY >= oMull.StartY) Then
                            ' Only the first candidate with a given MullID is stored, so all
                            ' windows matching that ID share one instance. If several candidates
                            ' match, the window ends up pointing at the last one, while each
                            ' matched mull lists the window.
                            If alNewMulls(oMull.MullID) Is Nothing Then
                                alNewMulls.Add(oMull)
                            End If
                            oWindow.RightMull = alNewMulls(oMull.MullID)
                            ' The Contains check keeps a window from being listed twice on the
                            ' same mull side.
                            If Not oWindow.RightMull.LeftWindows.Contains(CType(oWindow, IMulled)) Then
                                oWindow.RightMull.LeftWindows.Add(oWindow)
                            End If
                        End If
                    End If
                Next
            End If

            If oWindow.LeftMull IsNot Nothing AndAlso dMull.ContainsKey(oWindow.LeftMull) Then
                alMulls = dMull(oWindow.LeftMull)

                'find position to check
                windowStartX = oWindow.StartX
                windowStartY = oWindow.StartY

                'now look for a mull match
                For Each oMull As Mull In alMulls
                    If oMull.EndX - oMull.StartX > oMull.Value Then
                        'skip, this is a base mull
                        Continue For
                    End If

                    If Math.Abs(oMull.StartX - windowStartX) < fThreshold OrElse
                        (windowStartX <= oMull.EndX AndAlso windowStartX >= oMull.StartX) Then
                        If Math.Abs(oMull.StartY - windowStartY) < fThreshold OrElse
                        (windowStartY <= oMull.EndY AndAlso windowStartY >= oMull.StartY) Then
                            If alNewMulls(oMull.MullID) Is Nothing Then
                                alNewMulls.Add(oMull)
                            End If
                            oWindow.LeftMull = alNewMulls(oMull.MullID)
                            If Not oWindow.LeftMull.RightWindows.Contains(CType(oWindow, IMulled)) Then
                                oWindow.LeftMull.RightWindows.Add(oWindow)
                            End If
                        End If
                    End If
                Next
            End If

            ' Top links probe at the window's EndY and skip candidates whose Y extent exceeds
            ' their Value.
            If oWindow.TopMull IsNot Nothing AndAlso dMull.ContainsKey(oWindow.TopMull) Then
                alMulls = dMull(oWindow.TopMull)

                'find position to check
                windowStartX = oWindow.StartX
                windowStartY = oWindow.EndY

                'now look for a mull match
                For Each oMull As Mull In alMulls
                    If oMull.EndY - oMull.StartY > oMull.Value Then
                        'skip, this is a base mull
                        Continue For
                    End If

                    If Math.Abs(oMull.StartX - windowStartX) < fThreshold OrElse
                        (windowStartX <= oMull.EndX AndAlso windowStartX >= oMull.StartX) Then
                        If Math.Abs(oMull.StartY - windowStartY) < fThreshold OrElse
                        (windowStartY <= oMull.EndY AndAlso windowStartY >= oMull.StartY) Then
                            If alNewMulls(oMull.MullID) Is Nothing Then
                                alNewMulls.Add(oMull)
                            End If
                            oWindow.TopMull = alNewMulls(oMull.MullID)
                            If Not oWindow.TopMull.BottomWindows.Contains(CType(oWindow, IMulled)) Then
                                oWindow.TopMull.BottomWindows.Add(oWindow)
                            End If
                        End If
                    End If
                Next
            End If

            ' Bottom links probe the window's start corner, the same point used for left links.
            If oWindow.BottomMull IsNot Nothing AndAlso dMull.ContainsKey(oWindow.BottomMull) Then
                alMulls = dMull(oWindow.BottomMull)

                'find position to check
                windowStartX = oWindow.StartX
                windowStartY = oWindow.StartY

                'now look for a mull match
                For Each oMull As Mull In alMulls
                    If oMull.EndY - oMull.StartY > oMull.Value Then
                        'skip, this is a base mull
                        Continue For
                    End If

                    If Math.Abs(oMull.StartX - windowStartX) < fThreshold OrElse
                        (windowStartX <= oMull.EndX AndAlso windowStartX >= oMull.StartX) Then
                        If Math.Abs(oMull.StartY - windowStartY) < fThreshold OrElse
                        (windowStartY <= oMull.EndY AndAlso windowStartY >= oMull.StartY) Then
                            If alNewMulls(oMull.MullID) Is Nothing Then
                                alNewMulls.Add(oMull)
                            End If
                            oWindow.BottomMull = alNewMulls(oMull.MullID)
                            If Not oWindow.BottomMull.TopWindows.Contains(CType(oWindow, IMulled)) Then
                                oWindow.BottomMull.TopWindows.Add(oWindow)
                            End If
                        End If
                    End If
                Next
            End If
        Next

        'Now remove the old mulls and replace with the updated copies
        windowset.mulls = alNewMulls
    End Sub

    ''' <summary>
    ''' GetMullData method loads the raw mull data
    ''' </summary>
    ''' <param name="alMullNodes"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Private Function GetMullData(ByVal windowset As AWindowset, ByVal alMullNodes As XmlNode, ByVal oExistingMull As Mull) As MullList
        Dim oInvariantCultureInfo As IFormatProvider = System.Globalization.CultureInfo.InvariantCulture
        Dim alMulls As New MullList
        ' Builds one candidate per child node by cloning the existing mull, so each candidate
        ' keeps the existing mull's answers and options and only the saved properties below are
        ' overwritten.
        For Each mullNode As XmlNode In alMullNodes.ChildNodes
            Dim oMull As Mull
            oMull = oExistingMull.Clone
            Dim MullID As Guid
            Dim CurrentAnswerID As Guid
            Dim CurrentAnswerName As String = ""
            Dim fCurrentAnswerFound As Boolean = False

            Dim MullIDNode As XmlNode = mullNode.SelectSingleNode("mullid")

            ' The mullid, mulltype, value, width and height nodes are read without a null check,
            ' so each saved mull node must contain them; every value comes from the node's first
            ' attribute.
            MullID = New Guid(GetAttrValue(MullIDNode, 0))

            oMull.MullID = MullID

            Dim AnsweredByNode As XmlNode = mullNode.SelectSingleNode("answeredby")
            If AnsweredByNode IsNot Nothing Then
                oMull.AnsweredBy = CType(Convert.ToInt32(GetAttrValue(AnsweredByNode, 0)), AnsweredBy)
            End If

            Dim visualIndicatorNode As XmlNode = mullNode.SelectSingleNode("visualindicator")
            If visualIndicatorNode IsNot Nothing Then
                oMull.VisualIndicator = GetAttrValue(visualIndicatorNode, 0)
            End If

            'The mull type dictates if the answer will be used or not
            Dim MullTypeNode As XmlNode = mullNode.SelectSingleNode("mulltype")
            oMull.MullType = CType(Convert.ToInt32(GetAttrValue(MullTypeNode, 0)), MullTypes)

            'from the answers collection get the value to set
            Dim CurrentAnswerIDNode As XmlNode = mullNode.SelectSingleNode("currentanswerid")
            If CurrentAnswerIDNode IsNot Nothing Then
                CurrentAnswerID = New Guid(GetAttrValue(CurrentAnswerIDNode, 0))
            Else
                CurrentAnswerID = Guid.Empty
            End If

            ' An empty or missing answer ID clears the answer, while a non-empty ID that matches
            ' none of the clone's answers leaves the cloned current answer in place.
            If CurrentAnswerID <> Guid.Empty Then
                'get the name value
                Dim CurrentAnswerNameNode As XmlNode = mullNode.SelectSingleNode("answername")
                If CurrentAnswerNameNode IsNot Nothing Then
                    CurrentAnswerName = GetAttrValue(CurrentAnswerNameNode, 0)
                Else
                    CurrentAnswerName = "Unknown"
                End If

                'the enumertator does not work with ansered values set this sepertley
                For Each oAnswer As Answer In oMull.Answers
                    If oAnswer.ID = CurrentAnswerID Then
                        oMull.CurrentAnswer = oAnswer
                        fCurrentAnswerFound = True
                        Exit For
                    End If
                Next
            Else
                'clear the answer 
                oMull.CurrentAnswer = Nothing
            End If

            Dim lockedNode As XmlNode = mullNode.SelectSingleNode("locked")
            If lockedNode IsNot Nothing Then
                ' Convert.ToBoolean accepts True or False text in any letter case; any other text
                ' throws a FormatException.
                oMull.Locked = Convert.ToBoolean(GetAttrValue(lockedNode, 0))
            End If

            Dim valueNode As XmlNode = mullNode.SelectSingleNode("value")
            'use the culture info to handle existing data generated from US commas for decimal
            oMull.Value = CType(Convert.ToDouble(GetAttrValue(valueNode, 0), oInvariantCultureInfo), Single)

            Dim TopLeftXNode As XmlNode = mullNode.SelectSingleNode("startx")
            If TopLeftXNode IsNot Nothing Then
                oMull.StartX = CType(Convert.ToDouble(GetAttrValue(TopLeftXNode, 0), oInvariantCultureInfo), Single)
            End If

            Dim TopLeftYNode As XmlNode = mullNode.SelectSingleNode("starty")
            If TopLeftYNode IsNot Nothing Then
                oMull.StartY = CType(Convert.ToDouble(GetAttrValue(TopLeftYNode, 0), oInvariantCultureInfo), Single)
            End If

            Dim visualIndicatorNode2 As XmlNode = mullNode.SelectSingleNode("visualindicator")
            If visualIndicatorNode2 IsNot Nothing Then
                oMull.VisualIndicator = GetAttrValue(visualIndicatorNode2, 0)
            End If

            Dim widthNode As XmlNode = mullNode.SelectSingleNode("width")
            oMull.Width = CType(Convert.ToDouble(GetAttrValue(widthNode, 0), oInvariantCultureInfo), Single)

            Dim heightNode As XmlNode = mullNode.SelectSingleNode("height")
            oMull.Height = CType(Convert.ToDouble(GetAttrValue(heightNode, 0), oInvariantCultureInfo), Single)

            Dim compareValueToleranceNode As XmlNode = mullNode.SelectSingleNode("CompareValueTolerance")
            If compareValueToleranceNode IsNot Nothing Then
                oMull.CompareValueTolerance = CType(Convert.ToDouble(GetAttrValue(compareValueToleranceNode, 0), oInvariantCultureInfo), Single)
            End If


            'Setting previous box for when importing other products that do not have previous box info
            oMull.PreviousBox = New ZALDETIA.Controls.RenderControl.ZALDETIARectangleF(oMull.StartX, oMull.StartY, oMull.Width, oMull.Height)

            'now started importing the mull options and questions
            If windowset.LibraryObject.ParadigmPlusAppConfig.UseExtendedMullDatabaseStructure Then
                ' The custom answer, custom flag, questions and option are read only when the app
                ' config enables the extended mull structure; otherwise the clone keeps its own
                ' values for them.
                Dim node As XmlNode = mullNode.SelectSingleNode("MullCustomAnswer")
                If node IsNot Nothing Then
                    oMull.MullCustomAnswer = CType(Convert.ToInt32(GetAttrValue(node, 0)), MullCustomAnswer)
                End If

                node = mullNode.SelectSingleNode("customvalue")
                If node IsNot Nothing Then
                    ' Boolean.Parse throws on any text other than True or False, ignoring letter
                    ' case and surrounding white space.
                    oMull.IsCustom = [Boolean].Parse(GetAttrValue(node, 0))
                End If

                node = mullNode.SelectSingleNode("xmullquestions")
                If node IsNot Nothing Then
                    oMull.LoadQuestionSerialization(node)
                End If

                'get teh existing option
                If oMull.MullType <> MullTypes.None Then
                    node = mullNode.SelectSingleNode("selectedmulloption")
                    If node IsNot Nothing Then
                        Dim MullOptionID As Integer
                        Dim MullOptionName As String = ""

                        ' The option node carries the option ID in its first attribute and a name
                        ' in its second; the option is matched by comparing that ID to
                        ' MullOption.MullID.
                        MullOptionID = Convert.ToInt32(GetAttrValue(node, 0))
                        MullOptionName = GetAttrValue(node, 1)

                        fCurrentAnswerFound = False
                        For Each oOption As MullOption In oMull.MullOptions
                            If oOption.MullID = MullOptionID Then
                                oMull.SelectedMullOption = oOption
                                fCurrentAnswerFound = True
                                Exit For
                            End If
                        Next

                        'set a defualt if not answer was selected
                        If oMull.SelectedMullOption Is Nothing Then
                            ' The fallback to the first option applies only while
                            ' SelectedMullOption is still Nothing, so an option already selected
                            ' on the cloned mull survives a failed match; with no options at all
                            ' it stays Nothing.
                            If oMull.MullOptions.Count > 0 Then
                                oMull.SelectedMullOption = oMull.MullOptions(0)
                            End If
                        End If
                    End If
                Else
                    ' A mull of type None gets no answer and no option and is flagged as custom.
                    oMull.CurrentAnswer = Nothing
                    oMull.IsCustom = True
                    oMull.SelectedMullOption = Nothing
                End If
            End If
            alMulls.Add(oMull)
        Next
        Return alMulls
    End Function

    ''' <summary>
    ''' Returns the value of the attribute at position Count, which is an index rather than a count;
    ''' the node must exist and have at least Count + 1 attributes.
    ''' </summary>
    Private Function GetAttrValue(ByVal node As XmlNode, ByVal Count As Integer) As String
        Dim attrColl As XmlNamedNodeMap
        attrColl = node.Attributes
        Return attrColl.Item(Count).Value
    End Function

#End Region


    ''' <summary>
    ''' Adds to the window property bag before delegating to the base, and for divided-head units
    ''' writes an extra element ahead of the base output.
    ''' </summary>
    Public Overrides Function GetWindowPKSerialization(ByVal window As WeltaRia.AWindow, ByVal XmlWriter As System.Xml.XmlWriter, ByVal ForStandard As Boolean, ByVal ForHashCode As Boolean) As String
        If ForHashCode Then
            Dim oPropertyBagTable As Hashtable = window.PropertyBag
            If oPropertyBagTable IsNot Nothing Then
                ' The flag is added only on a hash-code pass and only when absent, since
                ' Hashtable.Add would throw on an existing key; it stays in the bag afterwards.
                Dim strKey As String = "Flag for Final Pass Custom PK Code"
                If Not oPropertyBagTable.Contains(strKey) Then
                    oPropertyBagTable.Add(strKey, True)
                End If
            End If
        End If

        'For Sales Order Merge functionality, we added a sticky height property to the
        'PK to be serialized in the order state file. This allows us to serialize a divided 
        'head stick height so that during order state import, we know whether to use small 
        'majik to append the stick to the next window in the set or big majik to append 
        'separately. For divided heads, a stick height implies small majik while a stick 
        'implies big majik since simple units should not be using window-level divided head
        'logic. If we change this logic, we must change CombineOrders 'NonStandardXML' 
        ' to 'XMLCustomConfiguration'.
        If window.SubUnitType = SubUnitTypes.None AndAlso _
            window.ProductConfiguration = ProductConfigurations.DividedHead _
            Then

            ' The element is written before the base serialization runs, so it comes before
            ' anything the base writes to the same writer.
            XmlWriter.WriteStartElement("stickyheight", Nothing)

            ' WriteRaw emits the value without escaping, so StickyHeight is written verbatim as
            ' the element text.
            XmlWriter.WriteRaw(window.StickyHeight)

            XmlWriter.WriteEndElement()

        End If

        Return MyBase.GetWindowPKSerialization(window, XmlWriter, ForStandard, ForHashCode)

    End Function


#End Region

End Class
