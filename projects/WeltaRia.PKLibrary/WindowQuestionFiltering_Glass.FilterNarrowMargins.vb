' Sets which glass questions and answers are visible on a window for narrow margins, logo bug and
' fractional glass thickness. Each routine returns at once when its question is Nothing. Otherwise
' it reaches the unit window above SourceWindow and reads back-end answers, mostly from the unit
' window and some from SourceWindow. It then shows or hides the question and its answers, and ends
' with ValidateCurrentQuestion so the selected answer fits what is left visible. The fractional
' thickness routine also turns unit traits into a configuration code, uses that code as a lookup
' key, and afterwards syncs corner units.
Imports ZALDETIA.Components.DataComponent6
Imports WeltaRia
Imports System.Data.SqlClient

Partial Public Class WindowQuestionFiltering_Glass
    Inherits VSAPKLibrary

    Private Sub FilterNarrowMargins(ByVal SourceWindow As AWindow, ByRef NarrowMargins As Question)

        If NarrowMargins Is Nothing Then Exit Sub

        ' SourceWindow must be a Window or a type derived from it, because CType throws
        ' InvalidCastException on any other AWindow.
        Dim tmpUnitWindow As Window = CType(SourceWindow, Window)

        ' get Unit Window
        Do While tmpUnitWindow.ParentWindow IsNot Nothing
            ' The loop follows ParentWindow links until there is no parent, so the answers below
            ' are read from the root unit window even when SourceWindow is nested.
            tmpUnitWindow = CType(tmpUnitWindow.ParentWindow, Window)
        Loop

        ' Get applicable attribute values...

        Dim NumOfPieces As Integer = 0
        Dim strNumOfPieces As String

        strNumOfPieces = GetQuestionCurrentBackEndValue(tmpUnitWindow, "Item Information", "Number of Pieces of Glass Required")
        ' Both the converted number and the raw string are kept, because the visibility test below
        ' treats a zero count and an empty answer alike as no glass pieces.
        NumOfPieces = Frac2Num(strNumOfPieces)

        Dim boolCustomConfig = CC_IsCustomUnit(tmpUnitWindow)
        Dim boolOtherShape = CC_IsOtherShape(tmpUnitWindow)
        Dim boolStandAloneCompPartsGlass = CC_IsStandAloneComponentPartsGlass(tmpUnitWindow)

        Dim strGlassShape As String = "    "

        If boolCustomConfig = True Then
            strGlassShape = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Shape")
        End If

        Dim strFacility As String
        Dim strGlassThickness As String
        Dim strFractionalGlassThickness As String
        Dim strPanelStyle As String

        strFacility = GetQuestionCurrentBackEndValue(tmpUnitWindow, "Glass", "Glass")
        strGlassThickness = GetQuestionCurrentBackEndValue(tmpUnitWindow, "Glass", "Glass Thickness")
        strFractionalGlassThickness = GetQuestionCurrentBackEndValue(tmpUnitWindow, "Glass", "Fractional Glass Thickness")
        strPanelStyle = GetQuestionCurrentBackEndValue(tmpUnitWindow, "Unit", "Panel Style")

        ' In VB And binds tighter than Or, so a stand-alone component-parts glass unit qualifies
        ' on its own. For example, stand-alone with zero pieces still shows the question, while a
        ' custom unit with "" pieces does not. Or and And evaluate both sides.
        If ((boolCustomConfig = True Or boolOtherShape = True Or strPanelStyle = "Custom Panel Style w/ Glass")) And Not (NumOfPieces = 0 Or strNumOfPieces = "") Or boolStandAloneCompPartsGlass = True Then

            ' This routine only ever sets Visible to True; when the condition fails the question
            ' keeps whatever visibility it already had.
            NarrowMargins.Visible = True

            ' "Yes" is hidden for single or triple glazing, or for any fractional thickness other
            ' than 5/8", 1/2" or empty. For example, 3/4" hides it.
            If strGlassThickness = "Triple Glazed" Or strGlassThickness = "Single Glazed" Or strFacility = "Single Glazed" Or Not (strFractionalGlassThickness = "5/8""" Or strFractionalGlassThickness = "1/2""" Or strFractionalGlassThickness = "") Then
                If Not NarrowMargins.Answers("Yes") Is Nothing Then NarrowMargins.Answers("Yes").Visible = False
            End If

        End If

        ' Runs after every visibility change so that a selected answer that is now hidden is
        ' handled by validation.
        ValidateCurrentQuestion(NarrowMargins) ' The answer shall be selected here depending on the source window

    End Sub

    Private Sub FilterLogoBug(ByVal SourceWindow As AWindow, ByRef LogoBug As Question)

        If LogoBug Is Nothing Then Exit Sub

        ' Declare repeatable question variables.
        Dim FullVisibleList As New System.Collections.Generic.List(Of String)
        ' Both lists go to ValidateInternalAnswers. The visible list holds four answers and the
        ' value list only "Standard", and both stay empty when the glass test below fails.
        Dim FullValueList As New System.Collections.Generic.List(Of String)
        Dim tmpUnitWindow As Window = CType(SourceWindow, Window)

        ' Get Unit Window
        Do While tmpUnitWindow.ParentWindow IsNot Nothing
            tmpUnitWindow = CType(tmpUnitWindow.ParentWindow, Window)
        Loop

        ' Get relevant backend values.
        Dim strGlassType = GetQuestionCurrentBackEndValue(tmpUnitWindow, "Glass", "Glass")
        ' Tempered and Glass Type are read from SourceWindow itself, unlike the glass answer,
        ' which comes from the unit window.
        Dim strTempered = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Tempered")
        Dim strGlassTypeSelect = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass Type")

        ' Make Visibility Adjustments Depending on Conditions
        If strGlassType <> "" And strGlassType.Contains("No Glass") = False Then
            ' Standard Visible if Parent's  Glass is not N/A

            LogoBug.Visible = True

            '' Add initial values to lists.
            FullVisibleList.Add("Standard")
            FullValueList.Add("Standard")

            FullVisibleList.Add("No Logo")
            FullVisibleList.Add("Low Profile Tempered Bug")
            FullVisibleList.Add("No Logo and Low Profile Tempered Bug")

            ' Not applies before And, so the tempered-bug answers are hidden only when Tempered
            ' lacks "Yes" and Glass Type is not "Custom".
            If Not strTempered.Contains("Yes") And strGlassTypeSelect <> "Custom" Then
                'Tempered Bug answers are only available where the parent's glass is tempered or the glass type is custom
                LogoBug.Answers("Low Profile Tempered Bug").Visible = False
                LogoBug.Answers("No Logo and Low Profile Tempered Bug").Visible = False
            End If

        End If

        'Validate answer
        ValidateInternalAnswers(SourceWindow, LogoBug, FullVisibleList, FullValueList)
        ' The internal answer lists are applied before the final answer validation.
        ValidateCurrentQuestion(LogoBug) ' The answer shall be selected here depending on the source window

    End Sub


    Private Sub FilterFractionalGlassThickness(ByVal SourceWindow As AWindow, ByRef FractionalGlassThickness As Question)

        If FractionalGlassThickness Is Nothing Then Exit Sub

        ' The unit window is reached through GetParentWindow here instead of the ParentWindow loop
        ' the other routines use.
        Dim UnitWin As AWindow = GetParentWindow(SourceWindow)

        Dim Ans As Answer
        Dim strGlassThickness As String
        Dim strPanelStyle As String
        Dim strFrameStyle As String
        ' An empty configuration code means no branch below matched, and the Select later hides
        ' the whole question.
        Dim strUnitConfig As String = ""
        Dim strModel As String
        Dim StrDPrating As String
        Dim strNumOfPieces As String

        Dim strVisibility As String = ""
        Dim intNumofPieces As Integer
        intNumofPieces = 0

        strNumOfPieces = GetQuestionCurrentBackEndValue(UnitWin, "Item Information", "Number of Pieces of Glass Required")
        intNumofPieces = Frac2Num(strNumOfPieces)

        Dim boolCustomConfig = CC_IsCustomUnit(UnitWin)
        Dim boolOtherShape = CC_IsOtherShape(UnitWin)
        Dim boolStandAloneCompPartsGlass = CC_IsStandAloneComponentPartsGlass(UnitWin)
        Dim boolCornerUnit = CC_IsMiteredCorner(UnitWin)
        Dim boolCornerPost = CC_IsBoxedCornerPost(UnitWin)
        Dim boolNoPostCornerUnit = CC_IsMiteredCornerWithoutPost(UnitWin)
        Dim boolCC_IsVistaLuxeAL = CC_IsVistaLuxeAL(UnitWin)

        strGlassThickness = GetQuestionCurrentBackEndValue(UnitWin, "Glass", "Glass Thickness")
        strPanelStyle = GetQuestionCurrentBackEndValue(UnitWin, "Unit", "Panel Style")
        strFrameStyle = GetQuestionCurrentBackEndValue(UnitWin, "Unit", "Frame Style")
        strModel = GetQuestionCurrentBackEndValue(UnitWin, "Unit", "Model")
        StrDPrating = GetQuestionCurrentBackEndValue(UnitWin, "Component Parts", "Minimum DP Rating For Glass")

        ' The VistaLuxe AL branch is tested first, so an other-shape VistaLuxe AL unit gets C5 or
        ' C6 even when it would also meet the regular-unit condition.
        If StrDPrating = "VistaLuxe AL" Or (boolOtherShape And boolCC_IsVistaLuxeAL) Then
            If strGlassThickness = "Triple Glazed" Then 'changed from Mixed Glazed
                strUnitConfig = "C5"
            Else
                strUnitConfig = "C6"
            End If

            'Logic for all regular units

        ElseIf (boolCustomConfig = True Or boolOtherShape = True Or strPanelStyle = "Custom Panel Style w/ Glass") And Not (intNumofPieces = 0 Or strNumOfPieces = "") Or boolStandAloneCompPartsGlass = True Then

            If strGlassThickness = "Triple Glazed" Then
                strUnitConfig = "C3"
            ElseIf strGlassThickness = "Double Glazed" Then
                strUnitConfig = "C2"
            ElseIf strGlassThickness = "Single Glazed" Then
                strUnitConfig = "C4"
            Else
                ' Any thickness not named above, including an empty answer, falls to C1.
                strUnitConfig = "C1"
            End If

        ElseIf (boolNoPostCornerUnit = True And (strGlassThickness = "Specify")) Then

            ' This branch is reached only for a mitered corner without a post whose thickness is
            ' "Specify". Here the series and frame style, or else the model, choose V3 or V2.
            If (UnitWin.SeriesName = "VistaLuxe Collection") And Not (CC_IsComplementaryProducts(UnitWin)) Then
                If strFrameStyle = "Accent Plus" Or strFrameStyle = "Accent 2.0" Or strFrameStyle = "Flush" Or strFrameStyle = "" Then
                    strUnitConfig = "V3"
                Else
                    strUnitConfig = "V2"
                End If
            Else
                ' A model name containing "EP" or "XL" anywhere selects V3.
                If strModel.Contains("EP") = True Or strModel.Contains("XL") = True Then
                    strUnitConfig = "V3"
                Else
                    strUnitConfig = "V2"
                End If
            End If

        End If

        Select Case strUnitConfig

            Case ""
                FractionalGlassThickness.Visible = False

            Case Else
                ' All answers are hidden first and then reshown one by one. Only an exact "True"
                ' from attribute table "373", keyed by configuration code and answer back-end
                ' name, shows an answer.
                FractionalGlassThickness.HideAllAnswers()

                For Each Ans In FractionalGlassThickness.Answers
                    strVisibility = PK_LookupAttribute(SourceWindow, "373", strUnitConfig, Ans.BackendName)

                    If strVisibility = "True" Then
                        Ans.Visible = True
                    End If
                Next

        End Select

        ' VB names are case-insensitive, so strDPrating is the same variable as StrDPrating above.
        If boolStandAloneCompPartsGlass = True And Not strDPrating = "VistaLuxe AL" Then
            ' unlike the other units, this one does have a 1 1/8 option when double glazed
            If strGlassThickness = "Double Glazed" AndAlso FractionalGlassThickness.Visible = True Then
                ' This runs after the lookup, so it shows 1 1/8" whatever the table says, but only
                ' when the question was not hidden by the empty-code case.
                FractionalGlassThickness.Answers("1 1/8""").Visible = True
            End If
        End If

        ValidateCurrentQuestion(FractionalGlassThickness, SourceWindow)

        If boolCornerUnit = True Or boolCornerPost = True Then
            ' Corner sync runs after validation, so the value copied to the linked unit is the one
            ' that has already been validated.
            SyncCornerUnitQA(SourceWindow, "Glass", FractionalGlassThickness.BackendName)
        End If

    End Sub


End Class
