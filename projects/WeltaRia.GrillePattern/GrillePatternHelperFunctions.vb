Option Explicit On
Option Strict On

#Region " Imports "


Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.BasePatternLibrary
Imports ZALDETIA.WindowLibrary
Imports WeltaRia.Graphics
Imports System.Math
Imports System.Enum
#End Region

''' <summary>
''' Shared helpers only; the class keeps no state between calls.
''' </summary>
Public Class GrillePatternHelperFunctions


    ''' <summary>
    ''' This method Removes all invalid grille bars from the Top level Grille Bar List for unit
    ''' </summary>
    ''' <param name="alGrilleBars">CASE: MSSC-1738</param>
    ''' <remarks></remarks>
    Public Shared Sub RemoveInvalidGrilleBars(ByRef alGrilleBars As GrilleBarList)
        ' Removal waits for a second pass so alGrilleBars is not changed while it is being
        ' enumerated. A Nothing list is left as it is.
        Dim sInvalidGrilleBarList As GrilleBarList = New GrilleBarList
        Dim oGrilleBar As GrilleBar
        Dim iSegmentCount As Integer
        Dim oInvalidGrilleBar As GrilleBar

        If alGrilleBars IsNot Nothing Then
            For Each oGrilleBar In alGrilleBars
                iSegmentCount = 0

                iSegmentCount += oGrilleBar.GrilleBarSegments.Count
                iSegmentCount += oGrilleBar.GrilleBarSegmentsAirSpace.Count
                iSegmentCount += oGrilleBar.GrilleBarSegmentsForBOM.Count
                iSegmentCount += oGrilleBar.GrilleBarSegmentsInternal.Count

                ' A bar counts as empty only when all four of its segment lists are empty; a bar
                ' with any segment in any list is kept.
                If iSegmentCount = 0 Then
                    sInvalidGrilleBarList.Add(oGrilleBar)
                End If
            Next

            For Each oInvalidGrilleBar In sInvalidGrilleBarList
                alGrilleBars.Remove(oInvalidGrilleBar)
            Next
        End If
    End Sub
    ''' <summary>
    ''' Snaps to the nearest multiple of RoundTolerance, e.g. 7.3 with 0.5 gives 14.6, rounded to
    ''' 15, then 7.5. Math.Round sends exact halves to the even multiple, so 0.25 with 0.5 gives 0.
    ''' A tolerance of zero yields NaN, not an error.
    ''' </summary>
    Public Shared Function RoundNearest(ByVal Number As Single, ByVal RoundTolerance As Single) As Single
        RoundNearest = (RoundTolerance * CSng(System.Math.Round(Number / RoundTolerance)))
    End Function
    ''' <summary>
    ''' Rounds down unless the fractional part is strictly above RoundCutOff, e.g. 2.7 with 0.5
    ''' gives 3, 2.3 gives 2, and -2.3 gives -2. CInt throws OverflowException beyond the Integer
    ''' range.
    ''' </summary>
    Public Shared Function Round_CutOff(ByVal sNumber As Single, ByVal RoundCutOff As Single) As Integer
        Dim Decimal_Part As Single
        Dim Integer_Part As Integer

        ' CInt rounds to the nearest integer, so this difference lies between -0.5 and 0.5. Adding
        ' 1 to a negative result turns it into the fraction above the floor, e.g. 2.7 - 3 = -0.3,
        ' which becomes 0.7.
        Decimal_Part = sNumber - CInt(sNumber)
        If Decimal_Part < 0 Then
            Decimal_Part = 1 + Decimal_Part
        End If

        ' This is the floor: for -2.3 the fraction is 0.7, giving -3.
        Integer_Part = CInt(sNumber - Decimal_Part)

        ' A fraction equal to the cutoff stays rounded down.
        If Decimal_Part > RoundCutOff Then
            Integer_Part = Integer_Part + 1
        End If

        Return Integer_Part
    End Function

    ''' <summary>
    ''' This Method determines if there are any surrounds on the JoineryInfo structure.
    ''' </summary>
    Public Shared Function UnitHasSurround(ByVal JoineryI As BasePatternLibrary.JoineryInfo) As Boolean
        ' True when any of the interior, exterior or internal grilles has a surround.
        Dim bUnitHasSurround As Boolean

        If JoineryI.InteriorGrilles.SurroundSettings.HasSurround = True Then bUnitHasSurround = True
        If JoineryI.ExteriorGrilles.SurroundSettings.HasSurround = True Then bUnitHasSurround = True
        If JoineryI.InternalGrilles.SurroundSettings.HasSurround = True Then bUnitHasSurround = True

        Return bUnitHasSurround
    End Function

    Public Shared Sub GetCutLengthGlass(ByVal oGlass As Glass, ByRef GBStructure As BasePatternLibrary.BaseGrilleStructure)

        Dim SurroundOffsetfromGlassSill As Single
        Dim SurroundOffsetfromGlassSide As Single
        Dim SurroundOffsetfromGlassHead As Single
        Dim SurroundSillWidth As Single
        Dim SurroundSideWidth As Single
        Dim SurroundHeadWidth As Single

        Dim oCutLengthGlassSegs As New SegmentList

        ' Nothing in GBStructure changes unless drawing to cut length with a positive bar
        ' thickness.
        If GBStructure.DrawToCutLength = True And GBStructure.BarThickness > 0 Then
            oCutLengthGlassSegs = New SegmentList
            ' Once past the gate, earlier bars are always discarded, so an empty outline leaves an
            ' empty GBList.
            GBStructure.GBList = New GrilleBarList

            With GBStructure
                ' Coping offsets are the defaults. A surround replaces them with its own offsets
                ' from the DLO.
                SurroundOffsetfromGlassSill = .CopingOffsetSill
                SurroundOffsetfromGlassSide = .CopingOffsetSide
                SurroundOffsetfromGlassHead = .CopingOffsetHead
            End With

            Dim PSL As SegmentList
            ' Only the Glass start point measures from the glass segments; every other value uses
            ' the DO segments.
            Select Case GBStructure.CopingStartPoint
                Case BasePatternLibrary.DivisionStartPointEnum.Glass
                    PSL = oGlass.GlassSegments
                Case Else
                    PSL = oGlass.DOSegments
            End Select

            ' Without a surround the three widths stay 0.
            If GBStructure.SurroundSettings.HasSurround = True Then
                With GBStructure.SurroundSettings
                    SurroundOffsetfromGlassSill = .SurroundSillOffsetfromDLO
                    SurroundOffsetfromGlassSide = .SurroundSideOffsetfromDLO
                    SurroundOffsetfromGlassHead = .SurroundHeadOffsetfromDLO
                    SurroundSillWidth = .SurroundSillWidth
                    SurroundSideWidth = .SurroundSideWidth
                    SurroundHeadWidth = .SurroundHeadWidth
                End With
            End If

            If Not IsNothing(PSL) AndAlso PSL.Count > 0 Then

                GBStructure.GBList = DrawSurroundRoutines.DrawSurround( _
                    PSL, _
                    oGlass.GlassShape, _
                    SurroundOffsetfromGlassSill, SurroundOffsetfromGlassSide, SurroundOffsetfromGlassHead, _
                    SurroundSillWidth, SurroundSideWidth, SurroundHeadWidth, _
                    oCutLengthGlassSegs _
                    )
            End If

            ' GBStructure.Glass is replaced only when DrawSurround left segments in
            ' oCutLengthGlassSegs; otherwise the previous Glass is kept.
            If oCutLengthGlassSegs.Count > 0 Then
                GBStructure.Glass = New Glass
                DrawSurroundRoutines.GetOAValues( _
                         oCutLengthGlassSegs, _
                         GBStructure.Glass.DOStartX, GBStructure.Glass.DOStartY, GBStructure.Glass.DOWidth, GBStructure.Glass.DOHeight _
                         )

                ' Shape, facing, size and position come from the source glass. Only the DO extents
                ' and DOSegments describe the cut-length outline.
                GBStructure.Glass.GlassFacing = oGlass.GlassFacing
                GBStructure.Glass.GlassSegments = oGlass.GlassSegments
                GBStructure.Glass.GlassShape = oGlass.GlassShape
                GBStructure.Glass.Height = oGlass.Height
                GBStructure.Glass.StartX = oGlass.StartX
                GBStructure.Glass.StartY = oGlass.StartY
                GBStructure.Glass.Width = oGlass.Width
                GBStructure.Glass.DOSegments = oCutLengthGlassSegs
            End If

        End If

    End Sub

    ''' <summary>
    ''' ReDimNum is the upper bound, not the length, so 3 gives four elements. Zero discards all
    ''' contents; other values keep the existing elements, cutting off any above the new bound.
    ''' </summary>
    Public Shared Sub ResetArray(ByRef TempArray As Double(), ByVal ReDimNum As Integer)
        If ReDimNum = 0 Then
            ReDim TempArray(0)
        Else
            ReDim Preserve TempArray(ReDimNum)
        End If
    End Sub
    ''' <summary>
    ''' Same rules as the Double overload.
    ''' </summary>
    Public Shared Sub ResetArray(ByRef TempArray As Single(), ByVal ReDimNum As Integer)
        If ReDimNum = 0 Then
            ReDim TempArray(0)
        Else
            ReDim Preserve TempArray(ReDimNum)
        End If
    End Sub

    ''' <summary>
    ''' Used to verify that the 2 glass objects are the same
    ''' </summary>
    Public Shared Function GlassCompare(ByVal Glass1 As Glass, _
                                          ByVal Glass2 As Glass) As Boolean
        ' Compares references, so two separate Glass objects with equal values give False.
        Return (Glass1 Is Glass2)
    End Function
    Public Shared Function FindQuestionOnGlass(ByVal oQuestion As Question, ByVal alGlassToCheck As List(Of Glass)) As Glass
        '/////////////////////////////////////////////////////////////////////////////////////
        '// This function will find the Glass Base on and return for a given question
        '// given question.
        '/////////////////////////////////////////////////////////////////////////////////////

        If oQuestion IsNot Nothing AndAlso alGlassToCheck IsNot Nothing Then
            For Each oGlass As Glass In alGlassToCheck
                ' A glass matches only when it holds this very question object under its
                ' BackendName. The first such glass wins; Nothing when there is none or either
                ' input is Nothing.
                If oGlass.Questions.Item(oQuestion.BackendName) Is oQuestion Then
                    Return oGlass
                End If
            Next
        End If

        Return Nothing

    End Function

    ''' <summary>
    ''' Used to add a pattern limitation to the Pattern lims question
    ''' </summary>
    ''' <param name="oGlass">The glass object to add the limitation</param>
    ''' <param name="Text">The text to add (Note: :: will be added before the limitiation</param>
    ''' <remarks></remarks>
    Public Shared Sub AddPatternLimitation(ByVal oGlass As Glass, ByVal Text As String)
        'Check the input parameters
        If (oGlass Is Nothing) Then Exit Sub
        ' Without a Pattern Limitations question nothing changes. Each call appends "::" and the
        ' text, so calls with A then B end in "::A::B".
        If (oGlass.Questions("Pattern Limitations") Is Nothing) = True Then Exit Sub

        'Get the question
        Dim oQuestion As Question = oGlass.Questions("Pattern Limitations")

        'Add the text and :: to the CurrentStringValue
        oQuestion.CurrentStringValue = oQuestion.CurrentStringValue & "::" & Text

        'Set the Answaredby to Pattern
        oGlass.Questions("Pattern Limitations").AnsweredBy = AnsweredBy.Pattern

    End Sub

    ''' <summary>
    ''' Validates the current answer for all questions of the glass
    ''' </summary>
    ''' <param name="oGlass">The glass base object</param>
    ''' <param name="UnansweredInValid">True - Unanswered is not an answer option.  False - Counts as an answer option</param>
    Public Shared Sub ValidateCurrentAnswers(ByVal oGlass As Glass, ByVal UnansweredInValid As Boolean)
        ' //////////////////////////////////////////////////////////////
        ' Validates the Current answers of the referenced glass
        '   UnansweredInValid = True        then current answers of unanswered are NOT reset to -1
        '                     = False       then current answers of unanswered are reset to -1
        ' //////////////////////////////////////////////////////////////

        Dim oQuestion As Question

        ' // Test for a null reference
        If (oGlass Is Nothing = True) Then

            Exit Sub

        End If

        ' Loop through each question and validate the current answer
        For Each oQuestion In oGlass.Questions

            ' Each question is handled alone; see the rules of ValidateCurrentAnswer.
            ValidateCurrentAnswer(oQuestion, UnansweredInValid)

        Next

    End Sub
    ''' <summary>
    ''' Validates the current answer for all questions of the glass
    ''' </summary>
    ''' <param name="oGlass">The glass base object</param>
    Public Shared Sub ValidateCurrentAnswers(ByVal oGlass As Glass)
        ' // This will run ValidateCurrentAnswers with the UnansweredInValid parameter being set to False
        ValidateCurrentAnswers(oGlass, False)
    End Sub
    ''' <summary>
    ''' Validates the current answer of the question
    ''' </summary>
    ''' <param name="oQuestion">The question to be processed</param>
    Public Shared Sub ValidateCurrentAnswer(ByVal oQuestion As Question)
        ' // This will run ValidateCurrentAnswers with the UnansweredInValid parameter being set to False
        ValidateCurrentAnswer(oQuestion, False)
    End Sub
    ''' <summary>
    ''' Validates the current answer of the question
    ''' </summary>
    ''' <param name="oQuestion">The question to be processed</param>
    ''' <param name="UnansweredInValid">True - Unanswered is not an answer option.  False - Counts as an answer option</param>
    Public Shared Sub ValidateCurrentAnswer(ByVal oQuestion As Question, ByVal UnansweredInValid As Boolean)

        ' An unanswered question gets its first acceptable visible answer. An answered one keeps
        ' its answer while that answer is visible. If nothing qualifies, the question stays as it
        ' was.
        Dim oAnswer As Answer

        ' // Test for a null reference
        If (oQuestion Is Nothing = True) Then

            Exit Sub

        End If

        ' Test if the question is a Boolean or String
        Select Case CInt(oQuestion.QuestionType)
            ' Only question types 0 and 3 are processed; any other type is left untouched.
            Case 0, 3 ' questiontype.boolean| QuestionType.string

                ' Test if the question is already answered or not
                If (oQuestion.CurrentAnswer Is Nothing = True) Then

                    ' //Loop through the answers and set the current answer to the first valid answer
                    For Each oAnswer In oQuestion.Answers

                        ' //Check that the answer is visible
                        If (oAnswer.Visible = True) Then

                            ' //Check output of an answer validation
                            If (Not (oAnswer.BackendName <> "Unanswered" _
                                    OrElse UnansweredInValid = True) _
                            Or (oAnswer.BackendName <> "Unanswered")) Then

                                ' The condition above reduces to: accept when the name is not
                                ' Unanswered, or when UnansweredInValid is False. So False lets a
                                ' visible Unanswered answer be chosen, and True skips it.
                                oQuestion.SetCurrentAnswerAndAnsweredBy(oAnswer, AnsweredBy.Pattern)
                                Exit Sub
                            End If
                        End If
                    Next

                Else ' // The answer is already answered and needs to be validated

                    'Loop through ansers to find the current answer
                    For Each oAnswer In oQuestion.Answers

                        'Test to see if the Answer is the current answer
                        If (oAnswer.BackendName = oQuestion.CurrentAnswer.BackendName) Then

                            'If the current answer is visible. Leave it and get out of here.
                            If (oAnswer.Visible = True) Then Exit Sub

                            ' // Current answer is now Invisible. Get the next visible answer
                            For Each oNewAnswer As Answer In oQuestion.Answers

                                ' // Test if the Answer is visible
                                If (oNewAnswer.Visible = True) Then

                                    ' //Check output of an answer validation
                                    If (Not (oNewAnswer.BackendName <> "Unanswered" _
                                            OrElse UnansweredInValid = True) _
                                    Or (oNewAnswer.BackendName <> "Unanswered")) Then

                                        ' // Set the current answer to oNewAnswer
                                        oQuestion.SetCurrentAnswerAndAnsweredBy(oNewAnswer, AnsweredBy.Pattern)
                                        ' The replacement search starts from the first answer, not
                                        ' from the one after the hidden current answer.
                                        Exit Sub
                                    End If
                                End If

                                ' // Find the next Answer that is visible

                            Next

                            ' Only the first answer whose name matches is examined. If no visible
                            ' answer qualifies, the hidden current answer is kept.
                            Exit Sub
                        End If
                    Next

                End If

                ' // case option fall through
                Exit Select

        End Select

    End Sub

    ''' <summary>
    ''' Removes all duplicate elements from a sorted array
    ''' </summary>
    ''' <remarks>
    ''' Removes all duplicate elements from a sorted array
    ''' </remarks>
    Public Shared Sub RemoveDuplicates(ByRef sArray() As Single, Optional ByVal sTol As Single = 0.001)
        '/////////////////////////////////////////////////////////////////////////////////////
        '// This routine will remove all duplicate elements from a sorted array
        '//
        '/////////////////////////////////////////////////////////////////////////////////////
        Dim lDuplicateCheck As Boolean
        Dim i, j As Integer
        Dim lTempArray() As Single = Nothing

        ' Every element is compared with every kept value, so sorting is not needed. An empty
        ' array comes back as Nothing.
        For i = 0 To UBound(sArray)

            If lTempArray Is Nothing Then

                ReDim lTempArray(0)
                lTempArray(0) = sArray(i)

            Else
                lDuplicateCheck = False

                For j = 0 To UBound(lTempArray)

                    ' The tolerance is strict and not transitive. With 0.001, the input 1.0,
                    ' 1.0008, 1.0016 keeps 1.0 and 1.0016, because 1.0008 is dropped against 1.0
                    ' before it can be compared with 1.0016.
                    If Abs(sArray(i) - lTempArray(j)) < sTol Then

                        lDuplicateCheck = True
                        Exit For

                    End If
                Next

                If Not lDuplicateCheck Then

                    ' The array grows by one for each kept value, so the work grows with the
                    ' square of the length.
                    ReDim Preserve lTempArray(UBound(lTempArray) + 1)
                    lTempArray(UBound(lTempArray)) = sArray(i)

                End If

            End If

        Next

        ' The first occurrence of each value is kept, in the original order.
        sArray = lTempArray

    End Sub


    ''' <summary>
    ''' Searches for the the subUnit that houses the reference glass. When found the function
    ''' reutrns the Base window that represents that subunit
    ''' </summary>
    Private Shared Function FindGlassSubunit(ByVal oGlassToFind As Glass, ByVal BaseWindow As AWindow, ByRef oDefaultSubunit As AWindow) As AWindow


        ' Depth-first search. oDefaultSubunit is a fallback that every grille-bearing sash visited
        ' overwrites, so the last one visited wins.
        Dim FoundSubWindow As AWindow = Nothing

        ' Test for null reference
        If (oGlassToFind Is Nothing = True) OrElse (BaseWindow Is Nothing = True) Then _
            Return FoundSubWindow

        ' // This test will hopefully capture the next level up from the base glass

        If BaseWindow.SubUnitType = SubUnitTypes.Sash Then

            ' // test to see if this is the top subunit in the unit

            ' use the question group method to find a question in group (questions are all question)
            Dim oHeightQuestion As Question = Nothing
            ' Having this question is what marks a sash as carrying grilles.
            oHeightQuestion = BaseWindow.QuestionGroups.FindQuestion("Standard Grille Number High")

            If oHeightQuestion IsNot Nothing Then 'subunit has grilles
                oDefaultSubunit = BaseWindow
            End If

            ' //Test the Glass collection. Be SURE to test the subunit Types
            If (BaseWindow.glass.Contains(oGlassToFind) = True) Then
                ' Only sash subunits are checked for the glass.
                FoundSubWindow = BaseWindow
            End If

        End If

        ' Loop round checking the Base glasses of subunits and sub-subunits
        For Each oSubUnit As AWindow In BaseWindow.SubUnits

            ' The search stops at the first subunit that returns a window.
            Dim oChildFound As AWindow = FindGlassSubunit(oGlassToFind, oSubUnit, oDefaultSubunit)

            ' Found the calling sub unit
            If (oChildFound Is Nothing = False) Then Return oChildFound

        Next

        ' Not Found
        Return FoundSubWindow

    End Function


    ''' <summary>
    ''' Searches for the the subUnit that houses the reference glass. When found the function
    ''' reutrns the Base window that represents that subunit
    ''' </summary>
    Public Shared Function FindGlassSubunit(ByVal oGlassToFind As Glass, ByVal BaseWindow As AWindow) As AWindow
        ' A direct match takes precedence over the fallback. The fallback is the last
        ' grille-bearing sash in depth-first order, and Nothing is returned when neither exists.
        Dim oDefaultSubunit As AWindow = Nothing
        Dim dummy As AWindow = Nothing
        dummy = FindGlassSubunit(oGlassToFind, BaseWindow, oDefaultSubunit)

        If dummy Is Nothing AndAlso oDefaultSubunit IsNot Nothing Then

            dummy = oDefaultSubunit

        End If

        Return dummy

    End Function

    ''' <summary>
    ''' This function will convert a question value into an float and return it.
    ''' </summary>
    ''' <param name="oQuestion">The question being processed</param>
    ''' <returns>Value of question as a single</returns>
    Public Shared Function GetQuestionNumericValue(ByVal oQuestion As Question) As Single

        ' Set the return value to the minimum value
        GetQuestionNumericValue = Single.MinValue

        ' Verify that objects are OK
        If (oQuestion Is Nothing = True) Then Exit Function

        ' Determine the conversion type
        Select Case oQuestion.QuestionType

            ' Test for a Float type
            Case QuestionTypes.Float

                ' Assign the float value directly
                GetQuestionNumericValue = oQuestion.CurrentFloatValue

                ' Test for string and dropdown
            Case QuestionTypes.String, QuestionTypes.Dropdown

                ' Try to convert a string to a float
                Dim sDummy As String = ""
                ' The backend name of a current answer takes precedence over the string value.
                sDummy = oQuestion.CurrentStringValue

                ' Test the current answer
                If (oQuestion.CurrentAnswer Is Nothing = False) Then

                    ' When parsing fails, Single.MinValue is returned. Parsing follows the current
                    ' culture.
                    sDummy = oQuestion.CurrentAnswer.BackendName

                End If

                ' Attempt to convert the answer to a Float
                If Not Single.TryParse(sDummy, GetQuestionNumericValue) Then GetQuestionNumericValue = Single.MinValue

                ' Test for Boolean Type
            Case QuestionTypes.Boolean

                ' Test the boolean true/false value
                If (oQuestion.CurrentAnswer Is Nothing = False) Then

                    ' Set the return value to the answers float value
                    GetQuestionNumericValue = oQuestion.CurrentAnswer.FloatValue

                End If

            ' Other types, a Nothing question, and a Boolean question with no current answer all
            ' return Single.MinValue.
            Case Else

                ' Do nothing else


        End Select


    End Function


End Class
