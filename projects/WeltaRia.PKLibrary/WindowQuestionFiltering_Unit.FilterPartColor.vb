' Filters the options of a lineal or bulk part order line from answers already given on the same
' window. The color filter reads the weatherstrip and part type answers from the "Lineal-Bulk
' Parts" group, reduces them to one key, and keeps only the color answers that the attribute
' lookup marks for that key. The length filter checks the part category helpers and a casing
' answer from the parent wrapping window to decide whether "Part Length" is shown. Both exit at
' once on a null question, and neither ever hides the question itself.
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports ZALDETIA.WindowClassLibrary

Partial Public Class WindowQuestionFiltering_Unit
    Inherits VSAPKLibrary

#Region "START PART 33"

    ''' <summary>
    ''' Dept is the key passed to the attribute lookup; an empty Dept leaves the color answers'
    ''' visibility as it was.
    ''' </summary>
    Private Sub FilterPartColor(ByVal SourceWindow As AWindow, ByRef PartColor As Question)

        If PartColor Is Nothing Then Exit Sub

        Dim Dept As String
        Dim PartVal As String
        Dim PartType As String
        Dim ValidPartColor As Boolean
        Dim strColor As String
        Dim objAns As WeltaRia.Answer

        PartVal = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Lineal-Bulk Parts", "Type of Weatherstrip", True, "")
        PartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Lineal-Bulk Parts", "Type of Part", True, "")

        Dept = ""
        strColor = ""

        ' ValidPartColor only affects whether the question is made visible below, not which colors
        ' are kept.
        ValidPartColor = CSSharedFunctions.CC_IsLinealWeatherstrip(SourceWindow)
        ' Contains matches substrings and the first matching branch wins, so order matters: a
        ' value holding both "91010" and "91012" gets "WSTP91010".
        If PartVal.Contains("91010") Then
            Dept = "WSTP91010"
        ElseIf PartVal.Contains("91012") Then
            Dept = "WSTP91012"
        ElseIf PartVal.Contains("91013") Then
            Dept = "WSTP91013"
        ElseIf PartVal.Contains("91014") Then
            Dept = "WSTP91014"
            'Desert Shield
        ElseIf PartVal.Contains("91001") Then
            Dept = "WSTP91001"
        ElseIf PartVal.Contains("91002") Then
            Dept = "WSTP91002"
            'Desert Contour
        ElseIf PartVal.Contains("91023") Then
            Dept = "WSTP91023"
        ElseIf PartVal.Contains("91022") Then
            Dept = "WSTP91022"
            'Evercoat
        ElseIf PartVal.Contains("91024") Then
            Dept = "WSTP91024"
            'D Shape
        ElseIf PartVal.Contains("B5048") Then
            Dept = "WSTPB5048"
        ElseIf PartVal.Contains("B5047") Then
            Dept = "WSTPB5047"
        ElseIf PartVal.Contains("B5046") Then
            Dept = "WSTPB5046"

            'Flipper
        ElseIf PartVal.Contains("B5151") Then
            Dept = "WSTPB5151"
        ElseIf PartVal.Contains("B5152") Then
            Dept = "WSTPB5152"
            'Nylon
        ElseIf PartVal.Contains("B5172") Then
            Dept = "WSTPB5172"
            'B Shape
        ElseIf PartVal.Contains("B5148") Then
            Dept = "WSTPB5148"
        ElseIf PartVal.Contains("B5809") Then
            Dept = "WSTPB5809"
            'Clip
        ElseIf PartType = "Plugs" Then
            Dept = "Plugs"
        ElseIf PartType = "Extension Jamb Clips" Then
            Dept = "Extension Jamb Clips"
        ElseIf PartType = "Weep Covers" Then
            Dept = "Weep Covers"
            'Blocks
        ElseIf PartVal.Contains("B5046") Then
            Dept = "WSTPB5046"
        ElseIf PartVal.Contains("B5157") Then
            Dept = "WSTPB5157"
        ElseIf PartVal.Contains("B5257") Then
            Dept = "WSTPB5257"
        ElseIf PartVal.Contains("B5706") Then
            Dept = "WSTPB5706"

        ElseIf PartVal.Contains("B5091") Then
            Dept = "WSTPB5091"

        ElseIf PartVal.Contains("B5099") Then
            Dept = "WSTPB5099"
            'Flat
        ElseIf PartVal.Contains("B5054") Then
            Dept = "WSTPB5054"

        ElseIf PartVal.Contains("B5188") Then
            Dept = "WSTPB5188"

        ElseIf PartVal.Contains("B5187") Then
            Dept = "WSTPB5187"

        ElseIf PartVal.Contains("B5186") Then
            Dept = "WSTPB5186"

        ElseIf PartVal.Contains("B5051") Then
            Dept = "WSTPB5051"

        ElseIf PartVal.Contains("B5052") Then
            Dept = "WSTPB5052"

            'B Shape
        ElseIf PartVal.Contains("B5704") Then
            Dept = "WSTPB5704"

        ElseIf PartVal.Contains("B5325") Then
            Dept = "WSTPB5325"

        ElseIf PartVal.Contains("B5089") Then
            Dept = "WSTPB5089"

            'Sash Block
        ElseIf PartType = "Sash Block" Then
            Dept = "Sash Block"
        ElseIf PartType = "Mull Clip" Then
            Dept = "Mull Clip"
        End If
        ' A non-empty PartVal is enough on its own to show the question; the question is never set
        ' hidden here.
        If ValidPartColor = True Or PartType = "Plugs" Or PartType = "Extension Jamb Clips" Or PartType = "Weep Covers" Or PartType = "Sash Block" Or PartType = "Mull Clip" Or PartVal <> "" Then
            PartColor.Visible = True
        End If

        If Dept <> "" Then

            ' Everything is hidden first, so only answers the lookup approves end up visible, and
            ' a key with no approved answers leaves none visible.
            PartColor.HideAllAnswers()

            For Each objAns In PartColor.Answers
                ' Only the exact string "True" shows an answer; any other result, including the
                ' "-" passed as the last argument, keeps it hidden.
                strColor = CommonConstants.PK_LookupAttribute(SourceWindow, "300", Dept, objAns.BackendName, "-")
                If strColor = "True" Then
                    objAns.Visible = True
                End If
            Next
        End If
        ' Validation runs on every path past the null check, including when Dept stayed empty and
        ' no filtering took place.
        ValidateCurrentQuestion(PartColor, Nothing)
    End Sub


    Private Sub FilterPartLength(ByVal SourceWindow As AWindow, ByRef PartLength As Question)

        If PartLength Is Nothing Then Exit Sub

        Dim strExtCasing As String
        Dim strPartType As String
        Dim ScGrp As QuestionGroup
        Dim scQstn As Question

        strPartType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Lineal-Bulk Parts", "Type of Part", True, "")
        ' The casing answer comes from the parent wrapping window, not from SourceWindow.
        strExtCasing = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow.ParentWrapping, "Casing-Jambs-Trim", "Exterior Casing/Accessories", True, "")

        ' Fasteners/adhesives are excluded unless the part type contains "Tape" or equals "Rebar";
        ' for example, a fastener part of type "Rebar" still passes, provided it is not paint and
        ' the casing does not contain "Plug".
        If CSSharedFunctions.CC_IsLinealBulkParts(SourceWindow) And Not (CSSharedFunctions.CC_IsBulkFastenersAdhesives(SourceWindow) And Not (strPartType.Contains("Tape") Or strPartType = "Rebar")) And Not CSSharedFunctions.CC_IsBulkPaint(SourceWindow) And Not strExtCasing.Contains("Plug") Then
            ScGrp = SourceWindow.QuestionGroups("Lineal-Bulk Parts")
            If ScGrp IsNot Nothing Then
                ' This sets Visible on "Part Length" in the group and never on the PartLength
                ' argument; when the conditions fail, nothing is hidden.
                scQstn = ScGrp.Questions("Part Length")
                scQstn.Visible = True
            End If
        End If
    End Sub


#End Region

End Class
