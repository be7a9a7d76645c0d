Imports System.Drawing
Imports System.Reflection
Imports WeltaRia
Imports WeltaRia.PKLibrary
Imports Xunit

''' <summary>The wrapping's casing filter (PK library 1007) and the grille filter (PK library 1008), created by the class factory as the configurator runs them by ID.</summary>
Public Class CasingAndGrilleFilteringTests

    ''' <summary>Runs one of the filter's own members as its entry point calls it.</summary>
    Private Shared Sub Run(ByVal filter As Object, ByVal member As String, ByVal ParamArray arguments() As Object)
        Try
            filter.GetType().GetMethod(member, BindingFlags.NonPublic Or BindingFlags.Instance).Invoke(filter, arguments)
        Catch ex As TargetInvocationException
            Runtime.ExceptionServices.ExceptionDispatchInfo.Capture(ex.InnerException).Throw()
        End Try
    End Sub

    Private Shared Function Answered(ByVal name As String, ByVal current As String, ByVal ParamArray answers() As String) As Question
        Dim q As New Question With {.BackendName = name, .QuestionType = QuestionTypes.Standard_Question, .Visible = True}
        For Each answer In answers
            q.Answers.Add(New Answer With {.BackendName = answer, .Visible = True})
        Next
        If current IsNot Nothing Then q.CurrentAnswer = q.Answers(current)
        Return q
    End Function

    <Fact>
    Public Sub TheOnePieceFlatCasingOfAHeritageMullGroupOffersTheBackBand()
        Dim filter = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1007", "WrappingQuestionFiltering_Casing", 0)
        Dim wrapping As New VSAWrapping
        wrapping.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Casing-Jambs-Trim", .Name = "Casing-Jambs-Trim"})
        ' The casing as the bill of materials names it (WoodAddExteriorCasingParts_GetProfile: BU922 is the 3 1/2" flat casing's one-piece form).
        Dim casing = Answered("Exterior Casing/Accessories", "3 1/2"" Flat Casing (BU922)", "3 1/2"" Flat Casing (BU922)")
        wrapping.QuestionGroups("Casing-Jambs-Trim").Questions.Add(casing)
        Dim backBand = Answered("Back Band", "No", "Yes", "Yes, Narrow (BU905)", "No")
        backBand.Visible = False

        Run(filter, "Validate_BackBandQuestion", wrapping, Nothing, casing, "Heritage Series", backBand)

        Assert.True(backBand.Visible)
        Assert.True(backBand.Answers("Yes").Visible)
        Assert.False(backBand.Answers("Yes, Narrow (BU905)").Visible)
    End Sub

    <Fact>
    Public Sub AWoodRemovableGrilleOffersTheInteriorBarProfileOnAWoodUnitButNotOnAVinylOne()
        Dim filter = ClassFactoryTests.NewFactory().GetObject("pklibrary", "1008", "GrilleAppQuestionFiltering_Grids", 0)
        For Each series In {"Heritage Series", "Latitude Series"}
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            asUnit.SeriesName = series
            Dim grille As New clsGrilleApp With {.GAI = 5, .window = unit}
            Dim interior = Answered("Bar Profile - Interior", Nothing, "Ovolo", "Beveled")
            interior.Visible = False
            grille.Questions.Add(interior)
            Dim exterior = Answered("Bar Profile - Exterior", Nothing, "Beveled")
            exterior.Visible = False
            grille.Questions.Add(exterior)

            Run(filter, "FilterBarProfile", grille)

            ' Vinyl, like Vivante, VistaLuxe AL and glass alone, takes no interior bar profile.
            Assert.Equal(series = "Heritage Series", interior.Visible)
            Assert.False(exterior.Visible)
        Next
    End Sub

    <Fact>
    Public Sub ARadiusDividedClockwiseSortsItsPointsFromTheArcsStartWhateverTheirAngles()
        ' An arch from 200 degrees clockwise over the top to 340 degrees, points at 190, 90 and 350 degrees about its center.
        Dim around = Function(degrees As Double) New PointF(CSng(10 + 5 * Math.Cos(degrees * Math.PI / 180)), CSng(10 + 5 * Math.Sin(degrees * Math.PI / 180)))
        Dim points As New List(Of PointF) From {around(190), around(350), around(90)}

        ' As ParseDLOSegments sorts the points that split a radius DLO segment.
        points.Sort(New GrilleAppQuestionFiltering_Grids.SegmentCompare(GrilleAppQuestionFiltering_Grids.SegmentCompare.SortDirection.RadiusClockwise,
                                                                         New PointF(10, 10), around(200), around(340)))

        Assert.Equal({around(190), around(90), around(350)}, points)
    End Sub

End Class
