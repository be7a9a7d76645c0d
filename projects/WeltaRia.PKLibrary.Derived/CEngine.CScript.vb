Option Strict On
Option Explicit On


Imports System.Collections.Generic
Imports System.Text.RegularExpressions
Imports System.Globalization
Imports ZALDETIA.Foundation.ALib

Partial Public Class GrilleRatingScript
  Inherits GeneratedScript_TransformLogic


  ''' <summary>
  ''' Represents a question that is required for iSC 5.5 score.  Usually questions from SA Form 2
  ''' </summary>
  ''' <remarks></remarks>
  Partial Private Class CSRatingRequiredQuestion
    ''' <summary>
    ''' Question group name for the question (null for dimensions or echelon-level questions).
    ''' </summary>
    ''' <remarks></remarks>
    Public QuestionGroupName As String
    ''' <summary>
    ''' Question simple name for the question (question must belong to form 2 or 20C).
    ''' </summary>
    ''' <remarks></remarks>
    Public QuestionName As String
    ''' <summary>
    ''' True if the item is a dimension rather than a question.
    ''' </summary>
    ''' <remarks></remarks>
    Public IsDimension As Boolean
    ''' <summary>
    ''' A group of unit IDs for units that groups that MAY allow the answer.  Filtering on AnswersPerGroup
    ''' may also be necessary.
    ''' </summary>
    ''' <remarks></remarks>
    Public GroupsAllowingAnyAnswer As HashSet(Of Integer)
    ''' <summary>
    ''' A list of units generic groups which match a question's current answer (Key).
    ''' </summary>
    ''' <remarks></remarks>
    Public GroupsAllowingAnswer As Dictionary(Of String, HashSet(Of Integer))

    ''' <summary>
    ''' Finds the object which matches the required question.  Null if not found.
    ''' </summary>
    ''' <param name="SourceWindow"></param>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function FindQuestion(ByVal SourceWindow As AWindow) As ICommonQAndA
      Dim qd As ICommonQAndA = Nothing
      ' QuestionGroupName is not used for dimensions. d and q start as Nothing, so a lookup that
      ' doesn't set them returns Nothing.
      If Me.IsDimension Then
        Dim d As Dimension = Nothing
        SourceWindow.FindDimension(Me.QuestionName, d)
        qd = d
      Else
        Dim qg As QuestionGroup = Nothing
        Dim q As Question = Nothing
        SourceWindow.FindQuestion(Me.QuestionGroupName, Me.QuestionName, qg, q)
        qd = q
      End If
      Return qd
    End Function

    ''' <summary>
    ''' Based on the object, find what groups *allow* the group.  If the object is null or
    ''' not present, only groups that allow any answer (regardless of the answer) are returned,
    ''' otherwise, allowing answers are also given.
    ''' </summary>
    ''' <returns></returns>
    ''' <remarks></remarks>
    Public Function GetGroupsForCurrentAnswer(ByVal qd As ICommonQAndA) As HashSet(Of Integer)
      Dim sAnswer As String = Nothing
      If qd IsNot Nothing Then
        Select Case qd.QuestionType
          Case QuestionTypes.FitToFight, QuestionTypes.Category
            ' With no current answer, sAnswer stays Nothing and only the any-answer groups are
            ' returned.
            If qd.CurrentAnswer IsNot Nothing Then
              sAnswer = qd.CurrentAnswer.BackendName
            End If
          Case QuestionTypes.Float
            ' A Float item may be a Question or a Dimension. Any other kind leaves sAnswer
            ' Nothing.
            Dim qFloat As Question = TryCast(qd, Question)
            If qFloat IsNot Nothing Then
              ' Invariant culture keeps the key format the same on every machine, for example a
              ' dot as the decimal mark rather than a comma. Keys in GroupsAllowingAnswer must
              ' be written the same way to match.
              sAnswer = qFloat.CurrentFloatValue.ToString(CultureInfo.InvariantCulture)
            Else
              Dim d As Dimension = TryCast(qd, Dimension)
              If d IsNot Nothing Then
                sAnswer = d.Value.ToString(CultureInfo.InvariantCulture)
              End If
            End If
          Case QuestionTypes.Remark
            ' Only a Question supplies remark text, and the text is used as a key exactly as
            ' stored.
            Dim q As Question = TryCast(qd, Question)
            If q IsNot Nothing Then
              sAnswer = q.CurrentStringValue
            End If
        End Select
      End If

      GetGroupsForCurrentAnswer = Nothing
      ' TryGetValue writes straight into the return value. If the any-answer set is empty, the
      ' caller gets the dictionary's own set, not a copy, so changing it would change
      ' GroupsAllowingAnswer. GroupsAllowingAnswer must not be null here.
      If sAnswer IsNot Nothing AndAlso GroupsAllowingAnswer.TryGetValue(sAnswer, GetGroupsForCurrentAnswer) Then
        If GroupsAllowingAnyAnswer.Count = 0 Then
          Return GetGroupsForCurrentAnswer
        Else
          ' A fresh set is built before the union, so neither GroupsAllowingAnyAnswer nor the
          ' dictionary entry is changed.
          Dim result2 As New HashSet(Of Integer)(GroupsAllowingAnyAnswer)
          result2.UnionWith(GetGroupsForCurrentAnswer)
          Return result2
        End If
      End If

      ' Reached when there is no answer or the answer is not a key. The caller gets the shared
      ' GroupsAllowingAnyAnswer instance itself, so it must be set (not null).
      Return GroupsAllowingAnyAnswer
    End Function
  End Class


  ''' <summary>
  ''' Describes the grille pattern for a unit
  ''' </summary>
  ''' <remarks></remarks>
  Private Class BaseGrillePatterns

    ''' <summary>
    ''' The values have gaps, so don't assume consecutive numbers when storing or comparing them.
    ''' </summary>
    Enum BasePatterns
      None = 0
      Rectangle = 1
      Prairie = 2
      DoublePrairie = 3
      Ladder = 5
      Sunburst = 10
      Renaissance = 12
      Gothic = 13
      Special = 20
    End Enum

    Private m_eBasePattern As BasePatterns

    Public Property BasePatternType As BasePatterns
      Get
        Return m_eBasePattern
      End Get
      Set(ByVal value As BasePatterns)
        m_eBasePattern = value
      End Set
    End Property

    ''' <summary>
    ''' builds the base pattern type from features based on pattern identification.
    ''' This data is explicitly in the attached term categories
    ''' </summary>
    ''' <param name="oGP">grille pattern object to evaluate</param>
    ''' <remarks></remarks>
    Sub New(ByVal oGP As AGrillePattern)
      Select Case oGP.GPI
        Case 0 : m_eBasePattern = BasePatterns.None 'WrongPattern

        Case 1 : m_eBasePattern = BasePatterns.Rectangle 'BrickWall
        Case 25 : m_eBasePattern = BasePatterns.Rectangle 'Staggered Brickwall
        Case 27 : m_eBasePattern = BasePatterns.Rectangle 'Staggered Brickwall Narrowly
        Case 30 : m_eBasePattern = BasePatterns.Rectangle 'Single Null Row
        Case 2 : m_eBasePattern = BasePatterns.Prairie 'Prairie
        Case 4 : m_eBasePattern = BasePatterns.Prairie 'Bloc
        Case 26 : m_eBasePattern = BasePatterns.Prairie 'Offset Prairies
        Case 28 : m_eBasePattern = BasePatterns.Prairie 'Offset Bloc
        Case 29 : m_eBasePattern = BasePatterns.Prairie 'Null Prairie / grille
        Case 3 : m_eBasePattern = BasePatterns.DoublePrairie 'Double Prairie
        Case 5, 6, 61, 7, 8, 17, 62 : m_eBasePattern = BasePatterns.Ladder 'ladders
        Case 10 : m_eBasePattern = BasePatterns.Sunburst 'open sunburst
        Case 11 : m_eBasePattern = BasePatterns.Sunburst 'closed sunburst
        Case 14 : m_eBasePattern = BasePatterns.Sunburst 'thornburst1 - extends to corner
        Case 15 : m_eBasePattern = BasePatterns.Sunburst 'thornburst2 - offset
        Case 16 : m_eBasePattern = BasePatterns.Sunburst 'spray
        Case 12 : m_eBasePattern = BasePatterns.Renaissance 'top renaissance
        Case 13 : m_eBasePattern = BasePatterns.Gothic 'gothic
        ' Any GPI not listed above, including unknown codes, becomes Special.
        Case Else
          m_eBasePattern = BasePatterns.Special
      End Select

      'catch overrides
      Select Case oGP.ParentGrillePatternID
        Case GrillePatternID.None : m_eBasePattern = BasePatterns.None 'WrongPattern
        Case GrillePatternID.Rectangle : m_eBasePattern = BasePatterns.Rectangle 'BrickWall
        Case GrillePatternID.Prairie : m_eBasePattern = BasePatterns.Prairie 'Prairie
        Case GrillePatternID.Ladder : m_eBasePattern = BasePatterns.Ladder 'ladders
        Case GrillePatternID.Sunburst : m_eBasePattern = BasePatterns.Sunburst 'sunbursts
        Case GrillePatternID.Renaissance : m_eBasePattern = BasePatterns.Renaissance 'top renaissance
        Case GrillePatternID.Gothic : m_eBasePattern = BasePatterns.Gothic 'gothic
        Case GrillePatternID.Special : m_eBasePattern = BasePatterns.Special ' special
      End Select
    End Sub

  End Class ' Class BaseGrillePatterns


End Class
