' Loads the species, finish and color filter from PK library 1006 through the class factory and
' runs its color filtering on a casement unit whose user is a manufacturer. The unit comes from
' the bill of materials tests' helper over a local database, but its color question group is built
' by hand. Two questions are answered, and every question the filter might reveal is added hidden,
' so any True Visible read afterwards was set by FilterColorQuestions.
Imports WeltaRia
Imports Xunit

''' <summary>The window filters of the PK library's unit and species, finish and color tabs, loaded through the class factory as the configurator loads them.</summary>
Public Class WindowUnitFilteringTests

    <Fact>
    Public Sub AnInternalUserWhoApprovesTheFirstCustomScreenColorIsAskedItsColorCode()
        ' The factory's result is cast to the concrete filter type, so a wrong library ID or class
        ' name fails here rather than at the call.
        Dim filter = DirectCast(ClassFactoryTests.NewFactory().GetObject("pklibrary", "1006", "WindowQuestionFiltering_Species_Finish_Color", 0), WeltaRia.PKLibrary.WindowQuestionFiltering_Species_Finish_Color)
        Using database As New LocalDatabase()
            Dim unit As Window = BillOfMaterialsClassTests.NewUnit(database, "Casement", "Classic Series")
            Dim asUnit As AWindow = unit
            ' A manufacturer user is the internal user the test's name refers to.
            asUnit.UserObject = New ZALDETIA.User.clsUser With {.Manufacturer = True, .UserName = "Estimator"}
            Dim colorGroup As New QuestionGroup With {.BackendName = "Species-Finish-Color"}
            ' Each entry is "question|answer", split on the bar: the screen color answered 1st
            ' Custom Color and its approval answered Yes, each answer made current.
            For Each answered In {"Screen Color|1st Custom Color", "Custom Screen Color Approval|Yes"}
                Dim question As New Question With {.BackendName = answered.Split("|"c)(0), .QuestionType = QuestionTypes.Standard_Question, .Visible = True}
                question.Answers.Add(New Answer With {.BackendName = answered.Split("|"c)(1), .Visible = True})
                question.CurrentAnswer = question.Answers(0)
                colorGroup.Questions.Add(question)
            Next
            ' Added hidden, so that a shown question afterwards can only be the filter's doing.
            For Each name In {"Custom Screen Color", "Custom Screen Color Approved By", "Custom Screen Color Approval Comments", "Custom Screen Color List Add-on", "Custom Screen Color Shipping/Setup List Add-on"}
                colorGroup.Questions.Add(New Question With {.BackendName = name, .QuestionType = QuestionTypes.StringQuestion, .Visible = False})
            Next
            ' Ten code questions, five slots on each side, all hidden at the start.
            For Each side In {"Exterior", "Interior"}
                For Each slot In {"1st", "2nd", "3rd", "4th", "5th"}
                    colorGroup.Questions.Add(New Question With {.BackendName = slot & " Custom " & side & " Milenix Color Code", .QuestionType = QuestionTypes.StringQuestion, .Visible = False})
                Next
            Next
            asUnit.QuestionGroups.Add(colorGroup)

            filter.FilterColorQuestions(unit)

            ' A casement is no exterior-screen unit: its screen's custom colors take the interior codes.
            Assert.True(colorGroup.Questions("Custom Screen Color").Visible)
            Assert.True(colorGroup.Questions("1st Custom Interior Milenix Color Code").Visible)
            ' Only the first interior slot is shown, matching the first custom color chosen; the
            ' second slot stays hidden.
            Assert.False(colorGroup.Questions("2nd Custom Interior Milenix Color Code").Visible)
        End Using
    End Sub

End Class
