' Exercises the limitation calculator that the class factory creates from PK library 225, checking
' the approval answers and limitation messages it leaves on a VSACommon for a unit built in
' memory. The calculator is held as Object, so each test either calls CalculateLimitations late
' bound or reaches one non-public step (the radius geometry step or the overrideable sizing
' limitation) through reflection. A LocalDatabase supplies the unit's DataAccess. A VSALibrary
' whose PropertyBag is keyed by the tree query text supplies the unit's product tree node.
' StateQuestion adds the approval questions whose CurrentAnswer the calculator is expected to set.
Imports System.Collections
Imports System.Data
Imports WeltaRia
Imports Xunit

''' <summary>The limitations (CalcLimitations, PK library 225), created by the class factory as the configurator does.</summary>
Public Class LimitationTests

    ''' <summary>A question whose answers, all hidden, are the approval states.</summary>
    Private Shared Function StateQuestion(ByVal window As AWindow, ByVal groupName As String, ByVal questionName As String) As Question
        ' The question starts with no current answer; the tests read CurrentAnswer after the
        ' calculator runs, so it is expected to pick one of the four answers added here.
        Dim oQuestion As New Question With {.BackendName = questionName, .QuestionType = QuestionTypes.Standard_Question}
        ' The assertions compare against these exact backend names, so renaming one here changes
        ' what the tests can match.
        For Each state In {"None Required", "Needs Approval", "Approved", "Not Approved"}
            ' Every answer is hidden; the tests check only which answer is current, never
            ' visibility.
            oQuestion.Answers.Add(New Answer With {.BackendName = state, .Visible = False})
        Next
        ' The helper always adds a new group, so each call in this file passes a distinct group
        ' name ("Unit", "Bogus Group").
        window.QuestionGroups.Add(New QuestionGroup With {.BackendName = groupName})
        ' The question is added through the group found by its backend name, which is the group
        ' just added.
        window.QuestionGroups(groupName).Questions.Add(oQuestion)
        Return oQuestion
    End Function

    <Fact>
    Public Sub ARequestForDrawingsFromADealerNeedsTheManufacturersApprovalAndNoSizeApproval()
        Using database As New LocalDatabase()
            ' GetObject takes the library name, the library ID and the class name; the result is
            ' typed Object, so CalculateLimitations below is bound at run time by name.
            Dim limits As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "225", "CalcLimitations", 0)
            Dim unit As New Window
            ' asUnit is the same Window seen through its AWindow type, used to set that type's
            ' members.
            Dim asUnit As AWindow = unit
            ' The windowset's name is the drawings request the test name refers to.
            Dim windowset As New Windowset With {.Name = "Request For Drawings", .DisplayName = "Request For Drawings"}
            windowset.Windows.Add(unit)
            ' Both directions of the windowset link are set explicitly: the unit is in Windows and
            ' its ParentWindowset points back.
            asUnit.ParentWindowset = windowset
            asUnit.SeriesName = "Classic Series"
            asUnit.SubUnitName = "Unit"
            asUnit.ShortDescription = "Double Hung"
            asUnit.Width = 29
            asUnit.Height = 58.5
            ' Each of these members gets an empty instance rather than being left Nothing.
            asUnit.PropertyBag = New Hashtable
            asUnit.Dimensions = New DimensionList
            asUnit.Grilleapp = New clsGrilleApp
            asUnit.GrilleQuestionGroup = New GrilleQuestionGroup
            ' Open returns a LocalDataAccess on this test's temporary database, whose folder is
            ' deleted when the Using block disposes it.
            asUnit.DataAccess = database.Open()
            ' The library's query cache holds the unit's product tree node, as the shared functions
            ' keep it (their local queries go through Jet's OLE DB, which Mono lacks).
            Dim tree As New DataTable
            ' One row with NAME "Double Hung" and PARENT 0 is the unit's whole tree node.
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Double Hung", 0)
            ' The key must equal the query text character for character, since the Hashtable finds
            ' the table by string equality.
            asUnit.LibraryObject = New VSALibrary With {.PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            unit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Component Parts"})
            ' FloatValue carries the quantity as a number, 1, while BackendName carries its text.
            unit.QuestionGroups("Component Parts").Questions.Add(New Question With {.BackendName = "Quantity", .CurrentAnswer = New Answer With {.BackendName = "1", .FloatValue = 1}})
            ' The returned questions are kept so the assertions can read their CurrentAnswer after
            ' the run.
            Dim sizeApproval = StateQuestion(unit, "Unit", "Milenix Size Approval")
            Dim approvalProcess = StateQuestion(unit, "Bogus Group", "Milenix Approval Process")
            ' The common shares the unit's LibraryObject and starts with an empty
            ' WrappingQuestionGroups list; the unit is its only window.
            Dim common As New VSACommon With {.WrappingQuestionGroups = New QuestionGroupList, .LibraryObject = asUnit.LibraryObject}
            common.Windows.Add(unit)

            limits.CalculateLimitations(common)

            ' No step asked for a size approval; a dealer's drawings request waits for the manufacturer's.
            Assert.Equal("None Required", sizeApproval.CurrentAnswer.BackendName)
            ' Besides the two answers, at least one limitation message must begin with
            ' "Manufacturer Note".
            Assert.Equal("Needs Approval", approvalProcess.CurrentAnswer.BackendName)
            Assert.Contains(common.LimitationErrors, Function(l) l.Message.StartsWith("Manufacturer Note"))
        End Using
    End Sub

    <Fact>
    Public Sub AnArchedDoubleHungsUpperGlassWithAShortSideUnderTwoInchesIsLimited()
        Using database As New LocalDatabase()
            ' As in the first test, the calculator comes from library 225 by class name and is
            ' held as Object.
            Dim limits As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "225", "CalcLimitations", 0)
            Dim unit As New Window
            Dim asUnit As AWindow = unit
            Dim windowset As New Windowset With {.Name = "Double Hung", .DisplayName = "Double Hung"}
            windowset.Windows.Add(unit)
            asUnit.ParentWindowset = windowset
            asUnit.SeriesName = "Classic Series"
            asUnit.SubUnitName = "Unit"
            ' HalfRound makes the unit arched, the premise of the test name.
            asUnit.Shape = WindowTypes.HalfRound
            asUnit.Width = 36
            asUnit.Height = 60
            asUnit.PropertyBag = New Hashtable
            asUnit.Dimensions = New DimensionList
            asUnit.DataAccess = database.Open()
            Dim tree As New DataTable
            tree.Columns.Add("NAME")
            tree.Columns.Add("PARENT", GetType(Integer))
            tree.Rows.Add("Double Hung", 0)
            asUnit.LibraryObject = New VSALibrary With {.PropertyBag = New Hashtable From {{"SELECT NAME, PARENT FROM Tree WHERE ID = 0", tree}}}
            ' The upper glass sub-unit is linked both ways: its ParentWindow is the unit and it is
            ' in the unit's SubUnits.
            Dim upper As New Window
            DirectCast(upper, AWindow).SubUnitName = "Upper Glass"
            DirectCast(upper, AWindow).ParentWindow = unit
            asUnit.SubUnits.Add(upper)
            ' The upper pane's outline: its left side a vertical line 1.5" long, below the pane's top.
            Dim pane As New Glass With {.Width = 34, .Height = 20}
            pane.GlassSegments.Add(New LineSegment(0, 0, 34, 0))
            pane.GlassSegments.Add(New LineSegment(34, 0, 34, 1.5F))
            pane.GlassSegments.Add(New LineSegment(0, 1.5F, 0, 0))
            pane.GlassSegments.Add(New LineSegment(0, 1.5F, 34, 1.5F))
            DirectCast(upper, AWindow).glass.Add(pane)
            Dim common As New VSACommon With {.WrappingQuestionGroups = New QuestionGroupList, .LibraryObject = asUnit.LibraryObject}
            common.Windows.Add(unit)

            ' GetMethod needs NonPublic Or Instance to find a non-public instance method; Invoke
            ' passes common and an empty string as the method's two arguments.
            limits.GetType().GetMethod("CalculateLimitations_RadiusGeo", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(limits, New Object() {common, ""})

            ' The predicate passes if any limitation's message includes the text; the doubled
            ' quote inside the literal is a single inch mark.
            Assert.Contains(common.LimitationErrors, Function(l) l.Message.Contains("minimum 2"" Short Side"))
        End Using
    End Sub

    <Fact>
    Public Sub AnOldWorldClassicArchedDoubleHungNeedsAThreeInchUpperShortSide()
        Using database As New LocalDatabase()
            Dim limits As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "225", "CalcLimitations", 0)
            ' NewUnit builds the unit on the given database with its windowset, series and the
            ' model "Old World Classic"; shape and size are then overridden.
            Dim unit As Window = BillOfMaterialsClassTests.NewUnit(database, "Double Hung", "Classic Series", "Model", "Old World Classic")
            Dim asUnit As AWindow = unit
            asUnit.Shape = WindowTypes.HalfRound
            asUnit.Width = 36
            asUnit.Height = 60
            Dim upper As New Window
            DirectCast(upper, AWindow).SubUnitName = "Upper Glass"
            DirectCast(upper, AWindow).ParentWindow = unit
            asUnit.SubUnits.Add(upper)
            ' The upper pane's short side is 2.5" long: enough for most models, not for this one.
            Dim pane As New Glass With {.Width = 34, .Height = 20}
            pane.GlassSegments.Add(New LineSegment(0, 0, 34, 0))
            ' Both sides measure 2.5 here: above the 2 inch minimum of the previous test, but
            ' under the 3 inch minimum this model is expected to get.
            pane.GlassSegments.Add(New LineSegment(34, 0, 34, 2.5F))
            pane.GlassSegments.Add(New LineSegment(0, 2.5F, 0, 0))
            pane.GlassSegments.Add(New LineSegment(0, 2.5F, 34, 2.5F))
            DirectCast(upper, AWindow).glass.Add(pane)
            ' The common is read from the unit's ParentCommon rather than built here, so the
            ' limitation errors land on the unit's own common.
            Dim common As VSACommon = asUnit.ParentCommon

            limits.GetType().GetMethod("CalculateLimitations_RadiusGeo", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(limits, New Object() {common, ""})

            Assert.Contains(common.LimitationErrors, Function(l) l.Message.Contains("minimum 3"" Short Side"))
        End Using
    End Sub

    <Fact>
    Public Sub ASizeLimitationStaysUnapprovedWhileOneUnitOfTheGroupIsNotApproved()
        Dim limits As Object = ClassFactoryTests.NewFactory().GetObject("pklibrary", "225", "CalcLimitations", 0)
        Dim common As New VSACommon With {.WrappingQuestionGroups = New QuestionGroupList}
        ' Two units: the first answers "Approve Size Limitations" with an empty string, the second
        ' with "Yes".
        For Each approval In {"", "Yes"}
            Dim unit As New Window
            unit.QuestionGroups.Add(New QuestionGroup With {.BackendName = "Internal Use"})
            unit.QuestionGroups("Internal Use").Questions.Add(New Question With {.BackendName = "Approve Size Limitations", .QuestionType = QuestionTypes.Standard_Question, .CurrentAnswer = New Answer With {.BackendName = approval}})
            common.Windows.Add(unit)
        Next
        ' args is kept in a variable because Invoke copies ByRef results back into the array;
        ' args(2) starts as an empty string and is read after the call.
        Dim args As Object() = {"Unit is too wide.", common, ""}

        ' The sizing limitation is invoked with a message, the common and the state slot that the
        ' method writes back.
        limits.GetType().GetMethod("AddWindowLimitation_Sizing_Overrideable", Reflection.BindingFlags.NonPublic Or Reflection.BindingFlags.Instance).Invoke(limits, args)

        ' The first unit's approval is unanswered, so the group is not approved.
        Assert.Equal("Needs Approval", args(2))
    End Sub

End Class
