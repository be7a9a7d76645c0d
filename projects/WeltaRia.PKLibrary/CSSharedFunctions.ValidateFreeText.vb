' Cleans and reads answers in the window configuration model, and computes geometry for corner
' window sets. The ValidateFreeText overloads walk a window's question groups and sub-units, or a
' wrapping's question groups, and rewrite visible free-text answers in place. The addon-price
' functions look up one question and turn its numeric text into a Single, returning zero whenever
' something is missing. The GetQuestionCurrentBackEndValue overloads all end in the Question
' overload, which may first change the current answer through ValidateCurrentAnswer. The Corner_
' functions combine the corner angle, frame projection and boxed-corner mull width into one frame
' offset, and cache query results in a Hashtable property bag keyed by SQL text.
Imports WeltaRia
Imports WeltaRia.VSAPKLibrary
Imports WeltaRia.PKExtensionFunctions
Imports System.Windows.Forms
Imports Microsoft.VisualBasic
Imports System.Collections
Imports System
Imports ZALDETIA.PK.SharedLibrary
Imports System.Drawing.Imaging
Imports System.Text
Imports System.Runtime.InteropServices
Imports System.Data
Imports System.Configuration.ConfigurationManager
Imports WeltaRia.PKLibrary.NumericRoutines
Imports System.Globalization.CultureInfo
Imports ZALDETIA.PK
Imports System.Math
Imports System.Decimal
Imports WeltaRia.PKLibrary.VistaLuxe_7
Imports WeltaRia.PKLibrary.SharedDI
Imports WeltaRia.PKLibrary.QueryHelpers

Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region "                             Shared Functions"

#Region "             Validation Functions"

    '**********************************************************************
    '*                     ValidateFreeText Function                      *
    '**********************************************************************
    '* Revision History (Started March 31, 2011)                          *
    '* 03/31/2011 - Read Text box value and replace all the odd ascii     *
    '* characters. (ex. en dash, thinkdash, etc).                         *
    '**********************************************************************
    Public Shared Sub ValidateFreeText(ByVal oWindow As AWindow)
        Dim oQG As QuestionGroup
        Dim oQ As Question
        Dim oSubUnit As AWindow
        ' Cleans every question of every group on this window, then recurses into each sub-unit,
        ' so nested sub-units at any depth are also cleaned.
        For Each oQG In oWindow.QuestionGroups
            For Each oQ In oQG.Questions
                ValidateFreeText(oQ)
            Next
        Next
        ' Sub-units are handled after the window's own questions, depth first.
        For Each oSubUnit In oWindow.SubUnits
            ValidateFreeText(oSubUnit)
        Next
    End Sub
    '**********************************************************************
    '*                     ValidateFreeText Function                      *
    '**********************************************************************
    '* Revision History (Started July 2008)                        *
    '* 07/18/2008 - Read Text box value and replace all the odd ascii     *
    '* characters. (ex. en dash, thinkdash, etc).                         *
    '**********************************************************************
    Public Shared Sub ValidateFreeText(ByVal oWrap As AVSAWrapping)
        Dim oQG As QuestionGroup
        Dim oQ As Question
        ' Unlike the window overload, only the wrapping's own question groups are visited; there
        ' are no sub-units to recurse into here.
        For Each oQG In oWrap.QuestionGroups
            For Each oQ In oQG.Questions
                ValidateFreeText(oQ)
            Next
        Next
    End Sub
    '******************************************************************************
    '*                               ValidateFreeText                             *
    '******************************************************************************
    '* Revision History (Started June 2008)                            *
    '* 07/06/2008 - grab the current string value, replace odd characters
    '*              like en dash, non-breaking space and fraction signs, trim
    '*              spaces and then set old value with the cleaned value          *
    '******************************************************************************
    Private Shared Sub ValidateFreeText(ByRef oQuestion As Question)
        If oQuestion Is Nothing Then Exit Sub
        ' Only visible free-text questions with a non-null value are changed; every other question
        ' type is left alone.
        If (oQuestion.QuestionType = QuestionTypes.FreeText) Then
            If Not (oQuestion.Visible = True) Then
                Return
            End If

            Dim strCleanValue As String
            If oQuestion.CurrentStringValue Is Nothing Then Exit Sub
            strCleanValue = oQuestion.CurrentStringValue
            ' The replacements run in a fixed order and Trim runs last, so that spaces added or
            ' uncovered by the earlier steps are removed at the ends.
            strCleanValue = strCleanValue.Replace("–", "-") 'en dash
            strCleanValue = strCleanValue.Replace(ChrW(&HA0), " ") 'non-breaking space
            ' Each fraction sign gains a leading space so that it separates from a whole number.
            ' For example "5½" becomes "5 1/2", while "½" becomes " 1/2" and is then trimmed to
            ' "1/2".
            strCleanValue = strCleanValue.Replace("¼", " 1/4")
            strCleanValue = strCleanValue.Replace("½", " 1/2")
            strCleanValue = strCleanValue.Replace("¾", " 3/4")
            ' VB Trim strips only ordinary spaces at both ends, which is why the non-breaking
            ' space is turned into a plain space first.
            strCleanValue = Trim(strCleanValue)
            ' The value is written back only when cleaning changed it, so an unchanged answer is
            ' never reassigned.
            If (Not (strCleanValue = oQuestion.CurrentStringValue)) Then
                oQuestion.CurrentStringValue = strCleanValue
            End If
        End If
    End Sub
    '******************************************************************************
    '*                           ValidateFreeText_AllUpper                        *
    '******************************************************************************
    '* Revision History (Started June 2008)                            *
    '* 07/06/2008 - grab the current string value and force it to all
    '*              upper case
    '******************************************************************************
    Private Shared Sub ValidateFreeText_AllUpper(ByRef oQuestion As Question)
        Dim strValue As String
        Dim strFormattedValue As String

        If (oQuestion Is Nothing) = True Then
            Return
        End If
        strValue = oQuestion.CurrentStringValue
        If strValue Is Nothing Then Exit Sub
        ' ToUpper uses the current culture's casing rules; a null value was already rejected
        ' above, so the call always has a string.
        strFormattedValue = strValue.ToUpper
        If (Not (strFormattedValue = strValue)) Then
            oQuestion.CurrentStringValue = strFormattedValue
        End If
    End Sub
    '******************************************************************************
    '*                              ValidateAddonPrice                            *
    '******************************************************************************
    '* Revision History (Started July 2008)                            *
    '* 07/18/2008 - adjust the value to show two decimal places if the value is
    '*              numeric
    '******************************************************************************
    Private Shared Sub ValidateAddonPrice(ByRef oQuestion As Question)
        If (oQuestion Is Nothing) = True Then
            Return
        End If
        Dim dblRoundedValue As Decimal
        Dim strValue As String
        Dim strRoundedValue As String
        Dim blnOK As Boolean
        strValue = oQuestion.CurrentStringValue
        ' An answer that is exactly "$0.00" is left as is and never parsed.
        If (strValue = "$0.00") = True Then
            Return
        End If
        If IsNumeric(strValue) Then
            strRoundedValue = ""
            dblRoundedValue = 0.0
            blnOK = True
            Try
                ' The trial conversion inside Try guards against text that IsNumeric accepts but
                ' CDec cannot convert; on failure the answer is left untouched.
                dblRoundedValue = CDec(strValue)
            Catch
                blnOK = False
            End Try

            If blnOK = False Then
                Exit Sub
            End If

            dblRoundedValue = CDec(strValue)
            ' Rounds to cents with midpoints going away from zero. For example "12.345" becomes
            ' 12.35, then "12.35", then "$12.35"; "2.005" becomes "$2.01".
            dblRoundedValue = Decimal.Round(dblRoundedValue, 2, MidpointRounding.AwayFromZero)
            strRoundedValue = dblRoundedValue.ToString("F2")
            If dblRoundedValue >= Decimal.Zero Then
                strRoundedValue = "$" & strRoundedValue
            Else
                ' For a negative value F2 gives "-3.50"; Mid from position 2 drops the minus sign,
                ' so the result is "-$3.50" with the sign before the dollar symbol.
                strRoundedValue = "-$" & Mid(strRoundedValue, 2)
            End If

            ' Writes back only when the formatted text differs, so "$12.35" entered again is not
            ' reassigned.
            If (Not (strRoundedValue = strValue)) Then
                oQuestion.CurrentStringValue = strRoundedValue
            End If
        End If
    End Sub
    '**********************************************************************
    '*                     ReturnWrappingAddonPrice Function                         *
    '**********************************************************************
    '* Revision History (Started July 2008)                        *
    '* 07/18/2008 - return a wrapping addon price
    '**********************************************************************
    Public Shared Function ReturnWrappingAddonPrice(ByVal oWindow As Window, ByVal strQuestionGroup As String, ByVal strQuestion As String, Optional ByVal bCheckVisibility As Boolean = False)
        Dim oQG As QuestionGroup
        Dim oQ As Question
        Dim sngPrice As Single = 0.0
        Dim oSMG As MullHelpers.SubMullGroup
        Dim oWindow_Copy = oWindow
        ' Climbs ParentWindow links to the top-level window, because only that window carries the
        ' wrapping and the mull group lookup.
        While Not oWindow_Copy.ParentWindow Is Nothing
            oWindow_Copy = oWindow_Copy.ParentWindow
        End While
        Dim oWrap As AVSAWrapping = oWindow_Copy.ParentWrapping
        If oWrap Is Nothing Then Return (sngPrice)
        ' When a group is found with at least one entry, only the window that is its first entry
        ' gets the price; every other window gets 0, so the wrapping price is counted once per
        ' group. With no group, or an empty one, the fixed value 999998 is returned instead.
        oSMG = MullHelpers.GetSMGFromWindow(oWindow_Copy)
        If oSMG IsNot Nothing AndAlso oSMG.WIDs.Count > 0 Then
            If Not oWindow Is oSMG.WIDs.Item(0) Then Return (0)
        Else
            Return (999998)
        End If

        ' A missing group or question yields 0 rather than an exception.
        oQG = oWrap.QuestionGroups.Item(strQuestionGroup)
        If oQG Is Nothing Then
            Return (sngPrice)
        End If
        oQ = oQG.Questions.Item(strQuestion)
        If oQ Is Nothing Then
            Return (sngPrice)
        End If
        ' VB And binds tighter than Or, so this reads as (Visible And check) Or (Not check). Zero
        ' is returned only when a visibility check was asked for and the question is hidden.
        If (oQ.Visible = True And (bCheckVisibility = True) Or (bCheckVisibility = False)) = False Then
            Return (sngPrice)
        End If
        Dim strValue As String = oQ.CurrentStringValue
        ' Non-numeric text yields 0. Text such as "12.5" goes through Decimal and is stored as the
        ' Single 12.5.
        If IsNumeric(strValue) Then
            Dim bOK As Boolean = True
            Try
                sngPrice = CDec(strValue)
            Catch
                bOK = False
            End Try
            If bOK Then
                sngPrice = CDec(strValue)
            End If
        End If
        ' The function has no declared return type, so callers receive an Object holding a Single.
        Return (sngPrice)
    End Function
    '**********************************************************************
    '*                     ReturnWindowAddonPrice Function                         *
    '**********************************************************************
    '* Revision History (Started July 2008)                        *
    '* 07/18/2008 - return a window addon price
    '**********************************************************************
    Public Shared Function ReturnWindowAddonPrice(ByVal oWindow As Window, ByVal strQuestionGroup As String, ByVal strQuestion As String, Optional ByVal bCheckVisibility As Boolean = False)
        Dim oQG As QuestionGroup
        Dim oQ As Question
        Dim sngPrice As Single = 0.0
        ' Same lookup as the wrapping version, but it reads directly from the given window's own
        ' question groups, with no climb to a parent and no mull-group gate.
        oQG = oWindow.QuestionGroups.Item(strQuestionGroup)
        If oQG Is Nothing Then
            Return (sngPrice)
        End If
        oQ = oQG.Questions.Item(strQuestion)
        If oQ Is Nothing Then
            Return (sngPrice)
        End If
        If (oQ.Visible = True And (bCheckVisibility = True) Or (bCheckVisibility = False)) = False Then
            Return (sngPrice)
        End If
        Dim strValue As String = oQ.CurrentStringValue
        If IsNumeric(strValue) Then
            Dim bOK As Boolean = True
            Try
                sngPrice = CDec(strValue)
            Catch
                bOK = False
            End Try
            If bOK Then
                sngPrice = CDec(strValue)
            End If
        End If
        Return (sngPrice)
    End Function
    '**********************************************************************
    '*                     ReturnGrilleAppAddonPrice Function                         *
    '**********************************************************************
    '* Revision History (Started July 2008)                        *
    '* 07/18/2008 - return a grille app addon price
    '**********************************************************************
    Public Shared Function ReturnGrilleAppAddonPrice(ByVal oWindow As Window, ByVal strQuestion As String, ByVal bCheckVisibility As Boolean)
        Dim oQ As Question
        Dim sngPrice As Single = 0.0
        ' Returns 0 if the window, its ParentCommon or its grille-app object is missing; the
        ' question is then read straight from the grille-app's question list.
        If oWindow Is Nothing Then Return (sngPrice)
        If oWindow.ParentCommon Is Nothing Then Return (sngPrice)
        If oWindow.Grilleapp Is Nothing Then Return (sngPrice)
        oQ = oWindow.Grilleapp.Questions(strQuestion)
        If oQ Is Nothing Then
            Return (sngPrice)
        End If
        If (oQ.Visible = True And (bCheckVisibility = True) Or (bCheckVisibility = False)) = False Then
            Return (sngPrice)
        End If
        Dim strValue As String = oQ.CurrentStringValue
        If IsNumeric(strValue) Then
            Dim bOK As Boolean = True
            Try
                sngPrice = CDec(strValue)
            Catch
                bOK = False
            End Try
            If bOK Then
                sngPrice = CDec(strValue)
            End If
        End If
        Return (sngPrice)
    End Function
    '**********************************************************************
    '*                     ReturnGlassObjectAddonPrice Function         *
    '**********************************************************************
    '* Revision History (Started July 2008)                        *
    '* 07/19/2008 - return a glass object addon price
    '**********************************************************************
    Public Shared Function ReturnGlassObjectAddonPrice(ByVal oGlassSU As AWindow, ByVal strQuestion As String, Optional ByVal bCheckVisibility As Boolean = False)
        Dim oG As Glass
        Dim oQ As Question
        Dim strValue As String
        Dim bOK As Boolean
        Dim sngPrice As Single
        Dim sngAddonPrice As Single = 0.0
        ' Only sub-units of glass type contribute; any other sub-unit type returns 0.
        If oGlassSU.SubUnitType = SubUnitTypes.Glass Then
            If oGlassSU.glass.Count > 0 Then
                For Each oG In oGlassSU.glass
                    oQ = oG.Questions.Item(strQuestion)
                    ' Each glass item whose question exists and passes the visibility rule adds
                    ' its numeric value. For example, items answering "10" and "5.5" give a total
                    ' of 15.5; non-numeric answers add nothing.
                    If Not oQ Is Nothing AndAlso (oQ.Visible = True And (bCheckVisibility = True) Or (bCheckVisibility = False)) Then
                        strValue = oQ.CurrentStringValue
                        If IsNumeric(strValue) Then
                            sngPrice = 0.0
                            bOK = True
                            Try
                                sngPrice = CDec(strValue)
                            Catch
                                bOK = False
                            End Try
                            If bOK Then
                                sngPrice = CDec(strValue)
                            End If
                            sngAddonPrice = sngAddonPrice + sngPrice
                        End If
                    End If
                Next
            End If
        End If
        Return (sngAddonPrice)
    End Function

#End Region

#Region "                     Get Current Back End Value"

    Public Shared Function GetQuestionCurrentBackEndValue(ByVal oW As WeltaRia.AWindow, ByVal strQG As String, ByVal strQ As String,
      Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String

        ' Finds the group and question on the window and hands the question, which may be Nothing,
        ' to the Question overload; a missing window or group gives "".
        If oW Is Nothing = False Then
            Dim oQG As QuestionGroup = oW.QuestionGroups.Item(strQG)

            If oQG Is Nothing = False Then
                Dim oQ As Question = oQG.Questions.Item(strQ)

                Return (GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, strStringValue))
            End If
        End If

        Return ("")

    End Function
    Public Shared Function GetQuestionCurrentBackEndValue(ByVal oWrap As WeltaRia.VSAWrapping, ByVal strQG As String, ByVal strQ As String,
      Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String
        ' Same routing as the window overload, but the group is looked up on the wrapping.
        If (oWrap Is Nothing = False) Then
            Dim oQG As QuestionGroup = oWrap.QuestionGroups.Item(strQG)
            If (oQG Is Nothing = False) Then
                Dim oQ As Question = oQG.Questions.Item(strQ)
                Return (GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, strStringValue))
            End If

        End If
        Return ("")
    End Function
    Public Shared Function GetQuestionCurrentBackEndValue(ByVal oGrilleApp As WeltaRia.AGrilleApp, ByVal strQ As String,
      Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String
        ' A grille-app with no questions returns "" without looking up the question.
        If (oGrilleApp Is Nothing = False AndAlso oGrilleApp.Questions.Count > 0) Then
            Dim oQ As Question = oGrilleApp.Questions.Item(strQ)
            Return (GetQuestionCurrentBackEndValue(oQ, bCheckVisiblity, strStringValue))
        Else
            Return ("")
        End If

    End Function
    Public Shared Function GetQuestionCurrentBackEndValue(ByVal oQ As WeltaRia.Question,
      Optional ByVal bCheckVisiblity As Boolean = False, Optional ByRef strStringValue As String = "") As String
        If oQ Is Nothing = False Then
            ' Runs before the back-end name is read and can change CurrentAnswer, so the value
            ' returned reflects a visible answer where one exists.
            ValidateCurrentAnswer(oQ)
            ' strStringValue is ByRef and receives the back-end name even when the visibility test
            ' below makes the function return "". It is left unchanged only when the question is
            ' Nothing.
            strStringValue = oQ.CurrentAnswerBackendName
            If (Not strStringValue Is Nothing) Then
                If bCheckVisiblity Then
                    ' A question counts as visible if either its Visible flag is set or its
                    ' common-logic value is Visible.
                    If (oQ.Visible = True Or oQ.CommonLogicValue = CommonLogicValues.Visible) Then
                        Return (strStringValue)
                    End If
                Else
                    Return (strStringValue)
                End If
            End If
        End If
        Return ("")
    End Function
    Public Shared Sub ValidateCurrentAnswer(ByVal oQ As Question)
        ' Requires a non-null question. If there is no current answer, the first visible answer
        ' becomes current; if none is visible, CurrentAnswer stays Nothing.
        If oQ.CurrentAnswer Is Nothing Then
            For Each oa As Answer In oQ.Answers
                If oa.Visible Then
                    oQ.CurrentAnswer = oa
                    Exit For
                End If
            Next
        Else
            ' Only the first answer whose StringValue matches the current text is considered. If
            ' it is visible nothing changes, and if no answer matches, the current answer is also
            ' left as is.
            For Each oa As Answer In oQ.Answers
                If oQ.CurrentStringValue = oa.StringValue Then
                    If oa.Visible Then
                        Exit For
                    Else
                        ' The matched answer is hidden, so the first visible answer in list order
                        ' replaces it; Exit Sub stops the outer loop from checking any more
                        ' matches.
                        For Each oa2 As Answer In oQ.Answers
                            If oa2.Visible Then
                                oQ.CurrentAnswer = oa2
                                Exit For
                            End If
                        Next
                        Exit Sub
                    End If
                End If
            Next

        End If
    End Sub
    Public Shared Function GetGrilleAppBackEndValue(ByVal oGrilleApp As WeltaRia.AGrilleApp) As String
        If oGrilleApp Is Nothing = False Then
            ' Maps each grille-app index to a fixed back-end name; an unlisted index, or a missing
            ' grille-app, gives "".
            Select Case oGrilleApp.GAI
                Case GrillAppIndex.NOGA
                    Return ("None")
                Case GrillAppIndex.GrilleBetweenGlass
                    Return ("Wood Removable")
                Case GrillAppIndex.GrilleInBetweenAirSpace
                    Return ("Grids In Airspace")
                Case GrillAppIndex.Perfect_Divided_Lites
                    Return ("Performance Divided Lites")
                Case GrillAppIndex.True_Divided_Lites
                    Return ("True Divided Lites")
                Case Else
                    Return ("")
            End Select
        End If
        Return ("")
    End Function
    Public Shared Function GetGrilleAppBackEndValue(ByVal oWindow As WeltaRia.Window) As String
        If oWindow Is Nothing = False AndAlso oWindow.Grilleapp Is Nothing = False Then

            ' Delegates to the grille-app overload only when the window has a grille-app.
            Return (GetGrilleAppBackEndValue(oWindow.Grilleapp))
        End If
        Return ("")

    End Function

#End Region

    '******************************************************************************
    '*                               FillAttributeDataset                         *
    '******************************************************************************
    '* Revision History (Started June 2008)                            *
    '* 07/06/2008 - create function
    '******************************************************************************
    Private Shared Sub FillAttributeDataset(ByVal strSQL As String, ByRef oDT As DataTable, ByVal oLibrary As VSALibrary)
        Dim bQuery As Boolean = True
        ' The property bag acts as a cache keyed by the SQL text itself, so the same query string
        ' returns the stored table without another database call.
        Dim oData As Object = GetDataSet(strSQL, oLibrary)

        If (Not IsNothing(oData)) Then
            Try
                ' A cached entry that is not a DataTable makes the cast throw; bQuery stays True,
                ' so the query runs again and the entry is replaced.
                oDT = CType(oData, DataTable)
                bQuery = False
            Catch ex As Exception
                'do nothing, cast did not work
            End Try
        End If
        If bQuery Then
            ' Only the first table of the returned DataSet is used. If no tables come back, oDT
            ' keeps the value it had on entry.
            Dim oPKData As New PKDataAccess(oLibrary)
            Dim oDS As DataSet = oPKData.ExecuteQuery(strSQL)
            If (oDS Is Nothing = False AndAlso oDS.Tables.Count > 0) Then
                oDT = oDS.Tables(0)
            End If
            ' Stores the result under the SQL key, replacing any unusable entry, so later calls
            ' with the same SQL hit the cache.
            AddToPropertyBag(oLibrary.PropertyBag, strSQL, oDT)
        End If

    End Sub

    '******************************************************************************
    '*                               GetDataSet                         *
    '******************************************************************************
    '* Revision History (Started October 2008)                            *
    '* 10/16/2008 - create function
    '******************************************************************************
    Private Shared Function GetDataSet(ByVal Model As String, ByVal oLibrary As AVSALibrary)

        Dim args(1) As Object
        Dim value As Object

        args(0) = oLibrary.PropertyBag
        args(1) = Model

        'XE "Property Bag:Verifying a Keyword Exists"
        value = FindProperty(oLibrary.PropertyBag, Model)
        ' The function has no declared return type and returns the bag's value for the key as
        ' Object, or Nothing when the key is absent.
        Return value

    End Function
#Region "                      Property Bag Functions "

    '******************************************************************************
    '*                         AddToPropertyBag                                  *
    '******************************************************************************
    '* Revision History (Started February 2007)                            *
    '* 02/05/2007 - add the key value pair object to property bag, or replace
    '*              the value if the key already exists
    '******************************************************************************
    Public Shared Sub AddToPropertyBag(ByVal APropertyBag As Hashtable, ByVal Key As Object, ByVal Value As Object)
        'XE "Property Bag:Adding a Key and Value to the Property Bag"
        If APropertyBag.Contains(Key) = True Then
            ' Writing to an existing key replaces its value, so a key never appears twice; the bag
            ' itself must not be Nothing.
            APropertyBag.Item(Key) = Value
        Else
            APropertyBag.Add(Key, Value)
        End If
    End Sub
    '******************************************************************************
    '*                         FindProperty                                       *
    '******************************************************************************
    '* Revision History (Started February 2007)                            *
    '* 02/05/2007 - check to see if the key exists in the property bag and
    '*              then find return the value or nothing based on the existence
    '*              of the key in the property bag
    '******************************************************************************
    Public Shared Function FindProperty(ByVal APropertyBag As Hashtable, ByVal FindKey As Object) As Object
        Dim objValue As Object = Nothing
        'XE "Property Bag:Getting a Value from the Property Bag"
        If Not IsNothing(APropertyBag) Then
            ' The Hashtable indexer returns Nothing for a missing key, so both a missing bag and a
            ' missing key give Nothing.
            objValue = APropertyBag.Item(FindKey)
        End If
        Return objValue
    End Function


#End Region
    Public Shared Function Corner_ReturnOverallFrameOffsetOnCorner(ByRef windowset As AWindowset) As Single
        Dim ret As Single = 0.0
        If windowset.Windows.Count > 0 Then
            ' The projection is negated here, so a positive frame projection pulls the offset
            ' inward.
            Dim sngFrameProjection As Single = -Corner_ReturnFrameProjection(windowset)
            ' Each side of the corner takes half the corner angle.
            Dim sngAngle As Single = Corner_ReturnCornerAngle(windowset) / 2.0
            Dim bny As Boolean = Corner_ReturnIsInvertedCorner(windowset)
            ' sin(90 − a)/sin(a) is cot(a), so the offset is −projection × cot(a). For a 90°
            ' corner a = 45, cot = 1, and a projection of 1.0625 gives −1.0625; at 135°, a = 67.5
            ' and cot ≈ 0.4142. An angle of 0 divides by zero and gives a non-finite Single rather
            ' than an exception.
            ret = (Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(90 - sngAngle)) * sngFrameProjection / Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(sngAngle)))
            ' The boxed-corner width is added before any sign flip, so an inverted corner negates
            ' the whole sum.
            ret = ret + Corner_ReturnBoxedCornerMullWidth(windowset)
            If bny Then
                ret = -ret
            End If
        End If
        Return ret
    End Function
    Public Shared Function Corner_ReturnBoxedCornerMullWidth(ByRef windowset As AWindowset) As Single
        Dim ret As Single = 0.0
        Dim d As Dimension = windowset.Dimensions.Item("Corner Connection Type")
        ' Applies only when the connection-type dimension exists, is visible, has an answer whose
        ' back-end name starts with "Boxed Corner", and the corner is not inverted; otherwise the
        ' width is 0.
        If Not d Is Nothing AndAlso Not d.CurrentAnswer Is Nothing AndAlso d.Visible Then
            If d.CurrentAnswer.BackendName.StartsWith("Boxed Corner") AndAlso Corner_ReturnIsInvertedCorner(windowset) = False Then
                Dim sngAngle As Single = Corner_ReturnCornerAngle(windowset) / 2.0

                Dim sngMullWidth As Single = 0.0
                ' A "Boxed Corner" answer that is neither Mull nor Post leaves the mull width at
                ' 0, so the result is also 0.
                If d.CurrentAnswer.BackendName = "Boxed Corner Mull" Then
                    sngMullWidth = BB_ReturnFrameDepth(windowset)
                ElseIf d.CurrentAnswer.BackendName = "Boxed Corner Post" Then
                    Dim bLami_Glass As Boolean = False
                    Dim wl As New WindowList
                    ' Walks the windows in order. Each "Side 1" window restarts the list with
                    ' itself; the first window at any other location is appended and ends the
                    ' walk. The list therefore holds the last "Side 1" seen plus that window, and
                    ' windows without a location answer are skipped.
                    For Each w As AWindow In windowset.Windows
                        Dim dc As Dimension = w.Dimensions.Item("Corner Unit Location")
                        If dc Is Nothing = False AndAlso dc.CurrentAnswer Is Nothing = False Then
                            Select Case dc.CurrentAnswerBackendName
                                Case "Side 1"
                                    wl.Clear()
                                    wl.Add(w)
                                Case Else
                                    wl.Add(w)
                                    Exit For
                            End Select
                        End If
                    Next

                    For Each w As AWindow In wl
                        Dim bTriple As Boolean
                        Dim bThickDouble As Boolean
                        Dim bLaminatedGlass As Boolean
                        Dim sngGlassThickness As Single
                        Dim strFractionalThickness As String
                        Dim strGlass As String
                        Dim strGlassThickness As String
                        Dim strValue As String
                        ' These lookups return "" rather than Nothing when a question is missing
                        ' or hidden, so Contains and Frac2Num below always get a string.
                        strGlassThickness = GetQuestionCurrentBackEndValue(w, "Glass", "Glass Thickness", True)
                        strFractionalThickness = GetQuestionCurrentBackEndValue(w, "Glass", "Fractional Glass Thickness", True)
                        sngGlassThickness = CommonConstants.Frac2Num(strFractionalThickness)
                        strGlass = GetQuestionCurrentBackEndValue(w, "Glass", "Glass", True)
                        bTriple = False
                        ' A window counts as triple glazed if the thickness answer says so, the
                        ' glass name contains "Triple", or the fractional thickness exceeds 1.
                        If strGlassThickness = "Triple Glazed" Or strGlass.Contains("Triple") Or sngGlassThickness > 1 Then
                            bTriple = True
                        End If
                        bThickDouble = CC_Is118ThickDBL(w)
                        bLaminatedGlass = False
                        ' Any glass sub-unit whose glass type is one of the four listed Lami types
                        ' marks the window as laminated.
                        For Each woSub As WeltaRia.AWindow In CommonConstants.FindSubUnits(w, "Glass")
                            strValue = GetQuestionCurrentBackEndValue(woSub, "Glass", "Glass Type", True)
                            Select Case strValue
                                Case "Lami43", "Lami43-TE", "Lami56", "Lami56-TE"
                                    bLaminatedGlass = True
                            End Select
                        Next
                        ' A single qualifying window in the list is enough to select the wider
                        ' post value.
                        If bTriple Or bThickDouble Or bLaminatedGlass Then
                            bLami_Glass = True
                        End If
                    Next
                    If bLami_Glass Then
                        sngMullWidth = 2.0
                    Else
                        sngMullWidth = 1.678
                    End If
                End If

                ' The chosen width is scaled by cot of the half angle, the same way the projection
                ' is; for a 90° corner a 1.678 post stays 1.678.
                ret = (Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(90 - sngAngle)) * sngMullWidth / Sin(SharedLibrary.MathHelpers.ConvertDegreesToRadians(sngAngle)))
            End If
        End If
        Return ret
    End Function
    Public Shared Function Corner_ReturnFrameProjection(ByRef windowset As AWindowset) As Single
        Dim ret As Single = 0.0
        If windowset.Windows.Count > 0 Then
            Dim bon As Boolean = False
            Dim bAccentPlus As Boolean = False
            Dim strCasingType As String
            ' Only the first window of the set decides the projection.
            If windowset.Windows.Item(0).SeriesName = "VistaLuxe Collection" AndAlso CC_IsComplementaryProducts(windowset.Windows.Item(0)) = False Then
                bon = True
                ' Either of the two named frame styles selects the larger VistaLuxe projection.
                If GetQuestionCurrentBackEndValue(windowset.Windows.Item(0), "Unit", "Frame Style", True) = "Accent Plus" Or GetQuestionCurrentBackEndValue(windowset.Windows.Item(0), "Unit", "Frame Style", True) = "Accent 2.0" Then
                    bAccentPlus = True
                End If

            End If
            If bon Then
                If bAccentPlus Then
                    ret = 1.4375
                Else
                    ret = 1.0625
                End If
            ElseIf windowset.Windows.Item(0).SeriesName = "Ultra Series" AndAlso CC_IsCasementProduct(windowset.Windows.Item(0)) Then
                ret = 1.305
            End If
            ' The casing answer is read from the first window's parent wrapping and applies to any
            ' series; stucco casing subtracts 1.25, so 1.0625 becomes −0.1875.
            strCasingType = GetQuestionCurrentBackEndValue(windowset.Windows.Item(0).ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True)
            If strCasingType = "Stucco Casing (B8329)" Then
                ret = ret - 1.25
            End If
        End If
        Return ret
    End Function
    Public Shared Function Corner_ReturnIsInvertedCorner(ByRef windowset As AWindowset) As Boolean
        Dim ret As Boolean = False
        Dim d As Dimension = windowset.Dimensions.Item("Corner Unit Type")
        If Not d Is Nothing AndAlso Not d.CurrentAnswer Is Nothing AndAlso d.Visible Then
            ' True only for a visible, answered corner-type dimension whose back-end name is
            ' "Inverted"; everything else gives False.
            Select Case d.CurrentAnswerBackendName
                Case "Inverted"
                    ret = True
            End Select
        End If
        Return ret
    End Function
    Public Shared Function Corner_ReturnCornerAngle(ByRef windowset As AWindowset) As Single
        Dim ret As Single = 0.0
        Dim strCornerAngle As String
        Dim sAngle As Single = 0.0
        Dim d As Dimension = windowset.Dimensions.Item("Corner Angle")
        ' A missing, unanswered or hidden "Corner Angle" dimension gives 0, which makes the
        ' callers' cotangent non-finite.
        If Not d Is Nothing AndAlso Not d.CurrentAnswer Is Nothing AndAlso d.Visible Then
            strCornerAngle = d.CurrentAnswerBackendName
            If strCornerAngle = "Custom" Then
                ' For a "Custom" answer the angle comes from the custom dimension's Value, which
                ' needs only to exist and be visible; if it is hidden the angle stays 0.
                d = windowset.Dimensions("Custom Corner Angle")
                If Not d Is Nothing AndAlso d.Visible Then
                    sAngle = d.Value
                End If
            Else
                ' For any other answer, the numeric Value of the corner-angle dimension itself is
                ' used, not its back-end name.
                sAngle = d.Value
            End If
        End If
        ret = sAngle
        Return ret
    End Function
#End Region
End Class
