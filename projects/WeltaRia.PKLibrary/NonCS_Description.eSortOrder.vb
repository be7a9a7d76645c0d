Option Strict Off
Option Explicit On

Imports System.Globalization
Imports System.Xml
Imports System.Xml.XPath
Imports WeltaRia.DataAccess
Imports System.Collections
Imports System.Collections.Generic
Imports WeltaRia.PKEnumerations
Imports System.Security.AccessControl

Partial Public Class NonCS_Description
    Inherits VSAPKLibrary

#Region "Enums"

    Public Enum eSortOrder
        Ascending
        Descending
        NotSet
    End Enum

    Public Enum ParentObjectType
        Window
        SubUnit
        Wrap
    End Enum

    Enum SortelvoTecum
        Ascending
        Descending
    End Enum

    Enum ItemDisplayType
        KeyAndValue
        KeyOnly
        ValueOnly
    End Enum

    Enum ItemType
        Product
        Dimension
        Question
        Mull
        Grille
        Text
    End Enum

    Enum SegmentKeyType
        Window
        Windowset
        Wrapping
        Windowgroup
        Common
        Glass
        Mull
        Text
    End Enum

    Enum DescriptionSourceType
        Common
        Windowgroup
        Other
    End Enum

#End Region


#Region "Classes"

#Region "EDI Items and Dictionary"

#Region "EDIItem class"
    Partial Class EDIItem

        ''' <summary>
        ''' As a Single, whole numbers are exact only up to 16,777,216. The +1 steps in
        ''' EDIDictionary.Add depend on staying within that range.
        ''' </summary>
        Public UniqueID As Single = 0

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' EDI Specific Properties which make this the behemoth beast of a class that it is...
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        Private _EDIQuestionName As String = ""
        Private _EDIAnswerValue As String = ""
        Private _EDIShowItem As Boolean = False
        Private _EDIShowOverride As Integer = -1

        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
        '' Constructor(s)
        ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

        Public Sub New(ByVal MullQ As ExtensibleMullQuestion, ByVal QGName As String, ByVal Prefix As String)

            ' The backend name is used for both QuestionName and QuestionBackendName.
            Me.New(QGName, MullQ.BackendName, MullQ.BackendName, MullQ.DisplayName, MullQ.Visible, Prefix)

            ' do we need the case here?
            Select Case MullQ.QuestionType
                ' Question types not listed here keep the empty answer strings set by the
                ' chained constructor.
                Case QuestionTypes.Mull, QuestionTypes.Grille
                    ' With no current answer, AnswerValue and AnswerDisplayName stay as empty
                    ' strings rather than Nothing.
                    If Not (MullQ.CurrentAnswer Is Nothing) Then
                        Me.AnswerValue = MullQ.CurrentAnswerBackendName
                        Me.AnswerDisplayName = MullQ.CurrentAnswer.DisplayName
                    End If

                    ' do we need to save the values into strings for the purpose of exporting to the UI?

                Case QuestionTypes.FloatingPoint
                    ' G9 with the invariant culture always writes '.' as the decimal
                    ' separator, so the exported value does not depend on the machine's
                    ' locale.
                    Me.AnswerValue = MullQ.CurrentFloatValue.ToString("G9", CultureInfo.InvariantCulture)
                    ' The display text uses the current culture, so it can differ from
                    ' AnswerValue. For example, 1.5 may show as "1,5".
                    Me.AnswerDisplayName = MullQ.CurrentFloatValue.ToString
                Case QuestionTypes.FreeForm
                    Me.AnswerValue = MullQ.CurrentStringValue
                    Me.AnswerDisplayName = MullQ.CurrentStringValue
            End Select

        End Sub

        Public Sub New(ByVal QGName As String, ByVal QName As String, ByVal QBackend As String, ByVal QDisplay As String, ByVal QVisibility As Boolean, ByVal Prefix As String)

            ' The answer value and answer display name default to empty strings, never
            ' Nothing.
            Me.New(QGName, QName, QBackend, QDisplay, QVisibility, "", "", Prefix)

        End Sub

        Public Sub New(ByVal QGName As String, ByVal QName As String, ByVal QBackend As String, ByVal QDisplay As String, ByVal QVisibility As Boolean, ByVal QAnswer As String, ByVal QAnswerDisplay As String, ByVal Prefix As String)

            QuestionGroupName = QGName
            QuestionName = QName
            IsQuestionVisible = QVisibility
            AnswerValue = QAnswer
            KeyPrefix = Prefix

            QuestionBackendName = QBackend
            QuestionDisplayName = QDisplay
            AnswerDisplayName = QAnswerDisplay

        End Sub


    End Class
#End Region

#Region "EDIDictionary class"
    Class EDIDictionary
        Inherits Dictionary(Of String, EDIItem)

        Public Sub New()
            MyBase.New()
        End Sub

        ' this version of the add method calculates the key automatically
        Public Overloads Sub Add(ByVal value As EDIItem)
            ' The key is read from the item, and the item is then stored under value.Key after
            ' any collision bump.
            Add(value.Key, value)
        End Sub

        ' this version of the add method allows the key to be specified externally.
        Public Overloads Sub Add(ByVal key As String, ByVal value As EDIItem)
            ' if we run into this problem, we really have a few options.
            ' we could overwrite the existing value (which we absolutely do NOT want to do, FYI)
            ' then we could drop the value on the floor and forget about it. (DON'T DO THIS EITHER)
            ' we could tag the item with another multiplier so that the data is not lost in the export.
            If Me.ContainsKey(key) Then
                ' The loop ends only when value.Key matches no stored key, so it relies on Key
                ' changing as UniqueID grows. It runs at least once after a collision, so a
                ' clash at UniqueID 0 stores the item with UniqueID 1 or higher.
                Do
                    ' This changes the caller's own item, which keeps the raised UniqueID
                    ' after the call.
                    value.UniqueID += 1
                Loop While ContainsKey(value.Key)
                key = value.Key
            End If
            ' it seems like we've done all we can do to make a unique key....
            ' now we add the value in as usual.
            MyBase.Add(key, value)
        End Sub

    End Class

    ''' <summary>
    ''' used to send a set of changes to be made to an EDI datastream before export
    ''' </summary>
    ''' <remarks></remarks>
    Public Class EDIOverrides
        Public RemoveQuestionGroups As IDictionary(Of String, String)
        Public RenameQuestion As IDictionary(Of String, String)
        Public RemoveQuestion As IDictionary(Of String, String)
        Public RemoveQuestionAnswer As IDictionary(Of String, String)
        Public RenameQuestionAnswer As IDictionary(Of String, String)
        Public AddQuestionGroups As IDictionary(Of String, String)
        Public AddQuestion As IDictionary(Of String, String)

        ''' <summary>
        ''' Every list starts empty, so callers can add entries without checking for Nothing.
        ''' </summary>
        Public Sub New()
            RemoveQuestion = New Dictionary(Of String, String)
            RemoveQuestionAnswer = New Dictionary(Of String, String)
            RemoveQuestionGroups = New Dictionary(Of String, String)
            RenameQuestion = New Dictionary(Of String, String)
            RenameQuestionAnswer = New Dictionary(Of String, String)
            AddQuestionGroups = New Dictionary(Of String, String)
            AddQuestion = New Dictionary(Of String, String)
        End Sub

    End Class

#End Region

#End Region
#End Region
End Class
