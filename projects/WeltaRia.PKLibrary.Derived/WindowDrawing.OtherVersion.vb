' Another version of members of WindowDrawing that its built pieces also hold: those are built, these are not (see README).
Partial Public Class WindowDrawing

    ''' <summary>
    ''' Writes out the overriden drawing for an Arch BOB around the Marketing logo/glass picture
    ''' </summary>
    ''' <param name="window">The window being drawn</param>
    ''' <remarks></remarks>
    Public Overrides Sub BeforeWindowDrawMe(ByVal window As WeltaRia.AWindow)
        ' DrawingOverriden adds the marketing image layer as it runs and returns True, so this
        ' hook draws nothing more and the base hook is skipped.
        If Me.DrawingOverriden(window) Then

        Else
            MyBase.BeforeWindowDrawMe(window)
        End If
    End Sub

    ''' <summary>
    ''' Same rule as BeforeWindowDrawMe for indexed drawing: the marketing image layer takes the
    ''' place of the base's step before drawing.
    ''' </summary>
    Public Overrides Sub BeforeIndexedWindowDrawMe(ByVal SourceWindow As WeltaRia.AWindow, ByVal DrawSection As Integer)
        If Me.DrawingOverriden(SourceWindow) Then

        Else
            MyBase.BeforeIndexedWindowDrawMe(SourceWindow, DrawSection)
        End If
    End Sub

    ''' <summary>
    ''' Same rule for sectioned drawing, so all three Before hooks put the same image layer on the
    ''' window.
    ''' </summary>
    Public Overrides Sub BeforeSectionedWindowDrawMe(ByVal SourceWindow As WeltaRia.AWindow, ByVal DrawSection As WeltaRia.DrawingSection)
        If Me.DrawingOverriden(SourceWindow) Then

        Else
            MyBase.BeforeSectionedWindowDrawMe(SourceWindow, DrawSection)
        End If
    End Sub

    ''' <summary>
    ''' Adds nothing after the base drawing; the marketing image was already laid down by the Before
    ''' hooks.
    ''' </summary>
    Public Overrides Sub AfterWindowDrawMe(ByVal window As AWindow)
        MyBase.AfterWindowDrawMe(window)
    End Sub

    ''' <summary>
    ''' Shared tail of the three common drawing hooks: the approval labels, then the QA display
    ''' names. The empty check guards DrawApprovalDesignation, which reads Windows(0).
    ''' </summary>
    Private Sub CommonDrawMe_Combined(ByVal SourceCommon As WeltaRia.AVSACommon)

        If SourceCommon.Windows.Count = 0 Then Exit Sub

        Me.DrawApprovalDesignation(SourceCommon)
        AppendQADisplayNames(SourceCommon)
    End Sub

    Public Overrides Sub CommonDrawMe(ByVal SourceCommon As WeltaRia.AVSACommon)
        ' Returns before the base runs when there are no windows; the sectioned and indexed hooks
        ' below call the base regardless and rely on the check inside CommonDrawMe_Combined.
        If SourceCommon.Windows.Count = 0 Then Exit Sub
        MyBase.CommonDrawMe(SourceCommon)
        Me.CommonDrawMe_Combined(SourceCommon)
    End Sub

    Public Overrides Sub SectionedCommonDrawMe(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal DrawSection As DrawingSection)
        MyBase.SectionedCommonDrawMe(SourceCommon, DrawSection)
        Me.CommonDrawMe_Combined(SourceCommon)
    End Sub

    Public Overrides Sub IndexedCommonDrawMe(ByVal SourceCommon As WeltaRia.AVSACommon, ByVal DrawSection As Integer)
        MyBase.IndexedCommonDrawMe(SourceCommon, DrawSection)
        Me.CommonDrawMe_Combined(SourceCommon)
    End Sub

    ''' <summary>
    ''' Clears the window's drawing primes, then adds one "Marketing Image" layer: an outline sized
    ''' by the shape attribute and a picture chosen by the windowset's tree. It returns True in
    ''' every case, which the Before hooks read as "skip the base drawing".
    ''' </summary>
    Public Function DrawingOverriden(ByVal SourceWindow As WeltaRia.Window) As Boolean
        SourceWindow.oPC.ClearPrimes()

        ' The default picture stays when the marketing branch finds no help image; in the order
        ' processing and field service trees it is replaced by whatever the attribute lookup
        ' returns.
        Dim MarketingPict As String = "\\fileserver.example\Milenix\Images\General\DefaultImage.jpg"

        'set model type for drawing picture based on tree not questionnaire name
        Dim strModelType As String = ""
        Dim strModelType2 As String = "" 'set to component type for model home kits
        Dim tempstring As String = SourceWindow.ParentWindowset.TreeID.ToString

        ' Maps the tree ID to a tree name; any other tree keeps its numeric text, matches neither
        ' branch below and leaves the model type empty, so no outline or picture is set.
        If SourceWindow.ParentWindowset.TreeID.ToString = "107" Then
            tempstring = "Marketing and Sales Tools"
        ElseIf SourceWindow.ParentWindowset.TreeID.ToString = "108" Then
            tempstring = "Order Processing"
        ElseIf SourceWindow.ParentWindowset.TreeID.ToString = "109" Then
            tempstring = "Field Service"
        End If

        If tempstring = "Marketing and Sales Tools" Then
            strModelType = GetQuestionCurrentBackEndValue(SourceWindow, SourceWindow.ParentWindowset.Name, "Item", True, "")
            If Not SourceWindow.QuestionGroups(SourceWindow.ParentWindowset.Name) Is Nothing Then
                If Not SourceWindow.QuestionGroups(SourceWindow.ParentWindowset.Name).Questions("Item") Is Nothing Then
                    If Not SourceWindow.QuestionGroups(SourceWindow.ParentWindowset.Name).Questions("Item").CurrentAnswer Is Nothing Then
                        ' The help image text gets "\\" put in front to form the picture's path;
                        ' an empty help image keeps the default picture.
                        If SourceWindow.QuestionGroups(SourceWindow.ParentWindowset.Name).Questions("Item").CurrentAnswer.HelpImage <> "" Then
                            MarketingPict = "\\" & SourceWindow.QuestionGroups(SourceWindow.ParentWindowset.Name).Questions("Item").CurrentAnswer.HelpImage
                        End If
                    End If
                End If
            End If
        ElseIf tempstring = "Order Processing" Or tempstring = "Field Service" Then
            ' In these trees the windowset's name is the model type, and the picture path comes
            ' from the attribute lookup for that name instead of a help image.
            strModelType = SourceWindow.ParentWindowset.Name
            'get picture through the attributes table
            MarketingPict = PK_LookupAttribute(SourceWindow, "15", strModelType, "-", "-")
        End If

        ' A model home kit takes its picture from the "Component Type" answer's help image, and
        ' below it takes its outline from the component type's shape, not from the kit itself.
        If strModelType = "Model Home Kit" Then 'get model type for appropriate company by looking at component type
            strModelType2 = GetQuestionCurrentBackEndValue(SourceWindow, SourceWindow.ParentWindowset.Name, "Component Type", True, "")
            If Not SourceWindow.QuestionGroups(SourceWindow.ParentWindowset.Name) Is Nothing Then
                If Not SourceWindow.QuestionGroups(SourceWindow.ParentWindowset.Name).Questions("Component Type") Is Nothing Then
                    If Not SourceWindow.QuestionGroups(SourceWindow.ParentWindowset.Name).Questions("Component Type").CurrentAnswer Is Nothing Then
                        If SourceWindow.QuestionGroups(SourceWindow.ParentWindowset.Name).Questions("Component Type").CurrentAnswer.HelpImage <> "" Then
                            MarketingPict = "\\" & SourceWindow.QuestionGroups(SourceWindow.ParentWindowset.Name).Questions("Component Type").CurrentAnswer.HelpImage
                        End If
                    End If
                End If
            End If
        End If

        'Get the appropriate shape for this model type
        Dim strShape As String = ""
        ' Declared As Object, so AddLine and SetImage below are bound at run time.
        Dim drawrgn As Object = New ZALDETIA.Controls.RenderControl.Primes.DrawRegion

        ' Each shape is a closed rectangle from the origin, drawn as four lines; e.g. "Landscape"
        ' is 50 wide and 35 high, while an empty shape or "PortraitFENMERO" gives 35 wide by 50
        ' high. A shape name not listed adds no lines.
        If strModelType <> "" Then
            'set the marketing drawing image options based on shape
            If strModelType <> "Model Home Kit" Then 'don't draw the shape for the main drawing if model home kit
                strShape = PK_LookupAttribute(SourceWindow, "30", strModelType, "-", "-")
            ElseIf strModelType = "Model Home Kit" Then
                strShape = PK_LookupAttribute(SourceWindow, "30", strModelType2, "-", "-")
            End If

            'Just to be safe it will still default to a portrait if strShape is not available
            If strShape = "Landscape" Then
                drawrgn.AddLine(0, 0, 0, 35)
                drawrgn.AddLine(0, 35, 50, 35)
                drawrgn.AddLine(50, 35, 50, 0)
                drawrgn.AddLine(50, 0, 0, 0)
            ElseIf strShape = "PortraitFENMERO" Or strShape = "" Then
                drawrgn.AddLine(0, 0, 0, 50)
                drawrgn.AddLine(0, 50, 35, 50)
                drawrgn.AddLine(35, 50, 35, 0)
                drawrgn.AddLine(35, 0, 0, 0)
            ElseIf strShape = "Portrait" Then
                drawrgn.AddLine(0, 0, 0, 45)
                drawrgn.AddLine(0, 45, 35, 45)
                drawrgn.AddLine(35, 45, 35, 0)
                drawrgn.AddLine(35, 0, 0, 0)
            ElseIf strShape = "Square" Then
                drawrgn.AddLine(0, 0, 0, 50)
                drawrgn.AddLine(0, 50, 50, 50)
                drawrgn.AddLine(50, 50, 50, 0)
                drawrgn.AddLine(50, 0, 0, 0)
            ElseIf strShape = "Tall Rectangle" Then
                drawrgn.AddLine(0, 0, 0, 60)
                drawrgn.AddLine(0, 60, 30, 60)
                drawrgn.AddLine(30, 60, 30, 0)
                drawrgn.AddLine(30, 0, 0, 0)
            ElseIf strShape = "Wide Rectangle" Then
                drawrgn.AddLine(0, 0, 0, 25)
                drawrgn.AddLine(0, 25, 60, 25)
                drawrgn.AddLine(60, 25, 60, 0)
                drawrgn.AddLine(60, 0, 0, 0)
            ElseIf strShape = "Large Rectangle" Then
                drawrgn.AddLine(0, 0, 0, 45)
                drawrgn.AddLine(0, 45, 80, 45)
                drawrgn.AddLine(80, 45, 80, 0)
                drawrgn.AddLine(80, 0, 0, 0)
            End If

        End If

        ' With no model type the region gets neither lines nor an image, but the layer is still
        ' added.
        If strModelType <> "" Then
            'change the logo image based on accepted names
            drawrgn.SetImage(MarketingPict)
        End If

        Dim DrawingImageRegion As New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("Marketing Image")
        DrawingImageRegion.AddPrime(drawrgn)
        'add in to layer
        SourceWindow.oPC.oLayers.Add(DrawingImageRegion)
        Return True
    End Function

    ''' <summary>
    ''' Scans every window for its shape and approval state, then draws at most one of "NOT
    ''' APPROVED", "PENDING APPROVAL" or "APPROVED", in that order of priority, plus "UNDECIDED
    ''' OPTION" when any window has an undecided selection.
    ''' </summary>
    Private Sub DrawApprovalDesignation(ByVal SourceCommon As WeltaRia.VSACommon)
        'get the approval status for the whole project
        Dim DrawApproved As Boolean = False
        Dim DrawPending As Boolean = False
        Dim DrawNotApproved As Boolean = False
        Dim DrawUndecided As Boolean = False
        ' Dev and test server status is read once, from the first window, and used for every
        ' window.
        Dim IsDev As Boolean = CC_IsUserOnDevServer(SourceCommon.Windows(0))
        Dim IsTest As Boolean = CC_IsUserOnTestServer(SourceCommon.Windows(0))

        Dim strModelType As String
        Dim strShape As String

        'add diagonal text on top of jamb
        'the namespace aliases'dont help - this class imports ClassLibrary;
        'because it inherited from ClassLibrary, so there is an ambigous coordinate point class
        Dim wheight As Single = -999
        Dim x1 As Single
        Dim x2 As Single
        Dim y As Single = -999
        x1 = 0
        x2 = 0

        'additional positioning
        Dim addy1 As Single = 0
        Dim addy2 As Single = 0

        For Each win As WeltaRia.AWindow In SourceCommon.Windows
            strModelType = ""

            ' The tree and the windowset name come from the first window on every pass; only the
            ' "Item" answer is read from the window of the current pass.
            Dim tempstring As String = SourceCommon.Windows(0).ParentWindowset.TreeID.ToString
            'set model type for drawing picture based on tree not questionnaire name (since more than one questionnaire possible for tree)
            If SourceCommon.Windows(0).ParentWindowset.TreeID.ToString = "107" Then
                tempstring = "Marketing and Sales Tools"
            ElseIf SourceCommon.Windows(0).ParentWindowset.TreeID.ToString = "108" Then
                tempstring = "Order Processing"
            ElseIf SourceCommon.Windows(0).ParentWindowset.TreeID.ToString = "109" Then
                tempstring = "Field Service"
            End If


            If tempstring = "Marketing and Sales Tools" Then
                strModelType = GetQuestionCurrentBackEndValue(win, SourceCommon.Windows(0).ParentWindowset.Name, "Item", True, "")

            ElseIf tempstring = "Order Processing" Or tempstring = "Field Service" Then
                strModelType = SourceCommon.Windows(0).ParentWindowset.Name

            End If
            'Get the appropriate shape for this model type
            If strModelType <> "" Then 'if there is an item for this project
                strShape = PK_LookupAttribute(SourceCommon.Windows(0), "30", strModelType, "-", "-")

                'Just to be safe it will still default to a portrait if strShape is not available
                If strShape = "Landscape" Then
                    wheight = 35
                    y = 50
                    x1 = 12
                    addy2 = -10

                ElseIf strShape = "PortraitFENMERO" Or strShape = "" Then
                    wheight = 50
                    y = 35

                ElseIf strShape = "Portrait" Then
                    wheight = 45
                    y = 35
                    x1 = -10
                    addy2 = 15


                ElseIf strShape = "Square" Then
                    wheight = 50
                    y = 50
                    addy2 = 4
                    addy1 = 5


                ElseIf strShape = "Tall Rectangle" Then
                    wheight = 60
                    y = 30

                ElseIf strShape = "Wide Rectangle" Then
                    wheight = 25
                    y = 60

                ElseIf strShape = "Large Rectangle" Then
                    wheight = 45
                    y = 80
                    x1 = 37
                    addy2 = -30
                    addy1 = -25

                End If

            End If


            Dim strMilenixApprovedProcess As String = GetQuestionCurrentBackEndValue(win, "Bogus Group", "Milenix Approval Process", False, "")
            ' Flags only turn on, so one window needing approval makes the whole project pending
            ' unless another is not approved. In the ElseIf, And binds tighter than Or, so "Not
            ' Approved" alone is enough, while the four restriction checks count only on a dev or
            ' test server; Or does not short-circuit, so all four run whenever the answer is not
            ' "Needs Approval".
            If strMilenixApprovedProcess = "Needs Approval" Then
                DrawPending = True
            ElseIf strMilenixApprovedProcess = "Not Approved" Or _
                   (CC_IsNotApprovedLowClearances(win) Or _
                              CC_IsNotApprovedRoadRestrictions(win) Or
                              CC_IsNotApprovedSeasonalRoadLimits(win) Or
                              CC_IsNotApprovedLocationTimeRestrictions(win)) And
                   (IsDev Or IsTest) Then 'or we are on the dev or test server
                DrawNotApproved = True
            ElseIf strMilenixApprovedProcess = "Approved" Then
                DrawApproved = True
            End If

            ' Read for every window whatever its approval answer, so the undecided label is
            ' independent of the approval flags.
            Dim boolIsUndecidedSelected As Boolean = CC_IsUndecidedSelected(win)
            If boolIsUndecidedSelected = True Then
                DrawUndecided = True
            End If

        Next

        ' Each label is a dimension line with ShowLines off, so only its 16-point text shows; red
        ' marks not approved, blue pending and green approved.
        If DrawNotApproved Then
            Dim DrawingImageRegion As New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("Milenix Approval")
            Dim DimStr As New ZALDETIA.Controls.RenderControl.Primes.DrawDimensionLine(wheight / 2 + x1, y + addy2, wheight / 2 + x2, y + addy1, 0, "NOT APPROVED", 16, System.Drawing.Color.Red, "Arial", 0, ZALDETIA.Controls.RenderControl.Primes.DimensionOrientation.Auto)
            DimStr.ShowLines = False
            DrawingImageRegion.AddPrime(DimStr)
            'add in to layer
            SourceCommon.oPC.AddLayer(DrawingImageRegion)

        ElseIf DrawPending Then
            Dim DrawingImageRegion2 As New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("Milenix Approval")
            Dim DimStr2 As New ZALDETIA.Controls.RenderControl.Primes.DrawDimensionLine(wheight / 2 + x1, y + addy2, wheight / 2 + x2, y + addy1, 0, "PENDING APPROVAL", 16, System.Drawing.Color.Blue, "Arial", 0, ZALDETIA.Controls.RenderControl.Primes.DimensionOrientation.Auto)
            DimStr2.ShowLines = False
            DrawingImageRegion2.AddPrime(DimStr2)
            'add in to layer
            SourceCommon.oPC.AddLayer(DrawingImageRegion2)

        ElseIf DrawApproved Then
            Dim DrawingImageRegion3 As New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("Milenix Approval")
            Dim DimStr3 As New ZALDETIA.Controls.RenderControl.Primes.DrawDimensionLine(wheight / 2 + x1, y + addy2, wheight / 2 + x2, y + addy1, 0, "APPROVED", 16, System.Drawing.Color.Green, "Arial", 0, ZALDETIA.Controls.RenderControl.Primes.DimensionOrientation.Auto)
            DimStr3.ShowLines = False
            DrawingImageRegion3.AddPrime(DimStr3)
            'add in to layer
            SourceCommon.oPC.AddLayer(DrawingImageRegion3)
        End If

        ' Drawn independently of the approval label and shifted by 5 in y at both ends, so both
        ' labels can show at once.
        If DrawUndecided Then
            Dim DrawingImageRegion4 As New ZALDETIA.Controls.RenderControl.Primes.LayerContainer("Milenix Approval")
            Dim DimStr4 As New ZALDETIA.Controls.RenderControl.Primes.DrawDimensionLine(wheight / 2 + x1, y + addy2 + 5, wheight / 2 + x2, y + addy1 + 5, 0, "UNDECIDED OPTION", 16, System.Drawing.Color.Blue, "Arial", 0, ZALDETIA.Controls.RenderControl.Primes.DimensionOrientation.Auto)
            DimStr4.ShowLines = False
            DrawingImageRegion4.AddPrime(DimStr4)
            'add in to layer
            SourceCommon.oPC.AddLayer(DrawingImageRegion4)
        End If


    End Sub

    ''' <summary>
    ''' Keeps the base result and only ever turns it to True: the unit's own "Glass Strength" answer
    ''' of "Tempered", or that of any Leaf sub unit, makes it True. SourceGlass reaches only the
    ''' base call, so one tempered leaf marks every lite of the window.
    ''' </summary>
    Public Overrides Function IsGlassTempered(ByVal SourceWindow As WeltaRia.AWindow, ByVal SourceGlass As WeltaRia.Glass) As Boolean
        Dim bResult As Boolean = MyBase.IsGlassTempered(SourceWindow, SourceGlass)
        If Not IsNothing(SourceWindow.QuestionGroups("Glass")) AndAlso _
           Not IsNothing(SourceWindow.QuestionGroups("Glass").Questions("Glass Strength")) Then
            If SourceWindow.QuestionGroups("Glass").Questions("Glass Strength").CurrentAnswerBackendName = "Tempered" Then bResult = True
        End If
        Dim swToTest As Window
        For Each swToTest In SourceWindow.SubUnits
            If swToTest.SubUnitType = SubUnitTypes.Leaf Then
                If Not IsNothing(swToTest.QuestionGroups("Glass")) AndAlso _
                           Not IsNothing(swToTest.QuestionGroups("Glass").Questions("Glass Strength")) Then
                    If swToTest.QuestionGroups("Glass").Questions("Glass Strength").CurrentAnswerBackendName = "Tempered" Then bResult = True
                End If
            End If
        Next swToTest
        Return bResult
    End Function





End Class
