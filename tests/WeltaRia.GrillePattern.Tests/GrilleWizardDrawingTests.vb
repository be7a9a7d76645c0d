Option Strict Off

Imports System.Data
Imports System.IO
Imports WeltaRia
Imports WeltaRia.Grille
Imports ZALDETIA.Controls.RenderControl.Primes
Imports Xunit

''' <summary>
''' The grille wizard (WeltaRia.Grille's GrilleWizard.DoGrilles, its GrilleForm and drawing control) over a window group whose unit has a
''' pattern loaded through the class factory and laid out: the group draws its unit through PK
''' WeltaRia.GrillePattern's WindowDrawing, which draws each of the pattern's bars.
''' </summary>
Public Class GrilleWizardDrawingTests

    Private Shared ReadOnly BuildOutput As String = Path.GetFullPath(Path.Combine(AppDomain.CurrentDomain.BaseDirectory, "..", "..", "..", "..", "bin"))

    ''' <summary>
    ''' The PK library the unit runs in: WeltaRia.GrillePattern's class from the build output through the class
    ''' factory, handed this library and its query cache (the unit's product tree node); no other library answers.
    ''' </summary>
    Private Class DrawingLibrary
        Inherits AVSALibrary

        Public Overrides Function RunFunction(ByVal FunctionName As String, ByVal ParamArray Parameters() As Object) As Object
            Return Nothing
        End Function

        Public Overrides Function RunPKLibraryClassFunction(ByVal LibraryID As Integer, ByVal ClassName As String, ByVal FunctionName As String, ByVal ParamArray Parameters() As Object) As Object
            If LibraryID <> 220 Then Return Nothing
            Dim factory As New TelvoTia
            factory.Initialize(False, Nothing, BuildOutput, "Company", BuildOutput, Nothing, CompiledPKDLLTypes.VBNET, Nothing, Nothing,
                               -1, False, False, String.Empty, False, False, PKCacheLogLevels.None, False)
            Dim drawing As AVSAObject = factory.GetObject("pklibrary", "220", ClassName, 0)
            drawing.LibraryObject = Me
            drawing.PropertyBag = PropertyBag
            Return drawing.GetType().GetMethod(FunctionName).Invoke(drawing, Parameters)
        End Function
    End Class

    <Fact>
    Public Sub TheWizardShowsEachBarOfTheLaidOutPatternAsTheWindowDrawingDrewIt()
        Dim pattern = RectanglePatternTests.LoadPattern("1325", 20, 30)
        pattern.ApplyLayout()
        Dim tree As New DataTable
        tree.Columns.Add("NAME")
        tree.Columns.Add("PARENT", GetType(Integer))
        tree.Rows.Add("Casement", 0)
        Dim unit As AWindow = pattern.window
        unit.LibraryObject = New DrawingLibrary With {.PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
        unit.PropertyBag = New Hashtable
        unit.SubUnitName = "Unit"
        unit.SeriesName = "Casement Series"
        Dim group As New WindowGroup
        Dim windowset As New Windowset With {.ParentWindowGroup = group, .Name = "Casement"}
        Dim asSet As AWindowset = windowset
        asSet.Width = 20
        asSet.Height = 30
        group.WindowSets.Add(windowset)
        windowset.Windows.Add(unit)
        unit.ParentWindowset = windowset

        ' The wizard (GrilleWizard.DoGrilles) over the program's generic grille engine, one step for the pane:
        ' while its GrilleForm is up, the form's drawing control holds what it shows; then Finish.
        Dim engine As New clsGrilleEngine
        engine.Steps.Add(New [Step](unit, unit.glass(0)))
        Dim wizard As New GrilleWizard(engine)
        Dim bars As List(Of LayerContainer) = Nothing
        Dim timer As New System.Windows.Forms.Timer With {.Interval = 50}
        AddHandler timer.Tick,
            Sub()
                Dim form = System.Windows.Forms.Application.OpenForms.OfType(Of GrilleForm)().LastOrDefault()
                If form Is Nothing OrElse Not form.Visible Then Return
                timer.Stop()
                Dim control = form.Controls.Find("grilleWizardDrawControl1", True).OfType(Of GrilleWizardDrawControl)().Single()
                Dim shown = DirectCast(control.Controls(0), ZALDETIA.Controls.RenderControl.RenderControl).PrimeContainers
                bars = shown.Cast(Of PrimeContainer)().SelectMany(Function(c) c.oLayers.Cast(Of LayerContainer)()).Where(Function(l) l.sLayerName = "Grilles").ToList()
                wizard.OnBtnClick(WizardAction.Next)
            End Sub
        timer.Start()
        Dim asGroup As AWindowGroup = group
        Assert.True(wizard.DoGrilles(asGroup))

        ' Each bar is drawn as its outline, 3/4 wide about its centre line: the vertical bar at 10, the horizontal one at 15.
        Assert.Equal(2, bars.Count)
        Dim bounds = bars.Select(Function(l) l.oPrimes.Cast(Of DrawLine)().SelectMany(Function(d) {d.X1, d.X2})).Select(Function(xs) (Math.Round(xs.Min(), 3), Math.Round(xs.Max(), 3))).OrderBy(Function(b) b.Item2 - b.Item1).ToList()
        Assert.Equal((9.625, 10.375), bounds(0))
        Assert.Equal((0.0, 20.0), bounds(1))
    End Sub


    <Fact>
    Public Sub TheWindowDrawingDrawsARadiusBarAsTheArcItsSegmentSweeps()
        ' A half circle bar of radius 10: its segment starts at 0 radians and sweeps pi.
        Dim bar As New GrilleBar
        bar.GrilleBarSegments.Add(New RadiusSegment(10, 0, 0, 0, CSng(Math.PI)))

        Call New DrawingLibrary With {.PropertyBag = New Hashtable}.RunPKLibraryClassFunction(220, "WindowDrawing", "DrawGrilleBar", bar, Nothing, Nothing)

        Dim arc = DirectCast(DirectCast(bar.oPC.oLayers(0), LayerContainer).oPrimes(0), DrawArc)
        Assert.Equal((0.0, 180.0), (Math.Round(arc.StartAngle, 3), Math.Round(arc.EndAngle, 3)))
    End Sub
End Class
