' Classifies a screen colour for a window product as either "Stock Color" or "Milenix Supplied" by
' matching the product code against fixed groups. Each group has its own list of accepted colour
' names. For two groups of codes, the answer also depends on the screen type and finish answers
' read from the window, and a wrap screen can count as stock. Codes not listed in any group keep
' the default result.
Imports System.Drawing.Printing
Imports System.Math
Imports ZALDETIA.Data
Imports ZALDETIA.Debug
Imports ZALDETIA.DesignTools
Imports ZALDETIA.Language
Imports WeltaRia
Imports WeltaRia.ICSSharedFunctions
Imports ZALDETIA.Tools
Imports ZALDETIA.Widgets
Imports ZALDETIA.Widgets.Drawing


Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

    ''' <summary>
    ''' Returns "Stock Color" only when a Case branch sets it. In every other path, including an
    ''' unknown code or a colour outside the branch's list, it returns the initial value.
    ''' </summary>
    Public Shared Function RiteScreenStockColor(ByVal oWindow As ParadigmPlus.AWindow, ByVal strProductCode As String, ByVal strScreenColor As String) As String

        ' Default result. The "D2" group and any unmatched product code return this unchanged.
        Dim strColor As String = "Milenix Supplied"
        Dim strScreenType As String
        Dim strCCOMColor As String
        Dim strCCOMFrame As String
        Dim bFrameSolid As Boolean
        Dim strScreenFin As String
        Dim strFrameFin As String

        ' VB compares these codes with exact string equality, so case and any surrounding spaces
        ' must match the listed codes.
        Select Case strProductCode

            Case "CS", "C2", "C3", "AW", "A2", "A3", "C7", "C8", "C9", "A7", "A8", "A9", "VS", "SS", "PO"

                ' Reads the current back-end answers for screen type and the two finish questions.
                ' These drive the wrap-screen handling below.
                strScreenType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
                strCCOMColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Match All Interior Colors", True, "")
                strCCOMFrame = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color", True, "")
                bFrameSolid = CC_IsWoodScreen(oWindow)
                strScreenFin = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Finish", True, "")
                strFrameFin = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Frame Finish", True, "")

                ' A solid frame whose finish contains "Primed" or "Clear" passes that finish to
                ' the screen. That value is neither "" nor "Unfinished", so the wrap-screen rules
                ' below cannot apply.
                If bFrameSolid And (strFrameFin.Contains("Primed") Or strFrameFin.Contains("Clear")) Then strScreenFin = strFrameFin


                ' Promotes the screen type to the colour only when no colour was passed and the
                ' screen is unfinished. For example, an empty colour with a type containing "Wrap
                ' Screen" and finish "" becomes that type, so the second branch of the next test
                ' matches.
                If strScreenType.Contains("Wrap Screen") And strScreenColor = "" And (strScreenFin = "" Or strScreenFin = "Unfinished") Then
                    strScreenColor = strScreenType
                End If

                ' And binds tighter than Or. The test is true for a listed colour on a non-wrap
                ' screen type, or for a colour containing "Wrap Screen" with an empty or
                ' "Unfinished" finish. A listed colour such as "White" on a wrap screen type is
                ' therefore not stock.
                If CBool(strScreenColor = "Beige" Or strScreenColor = "Rustic" Or strScreenColor = "Sand" Or strScreenColor = "White" _
                    Or strScreenColor = "Coal Black" Or strScreenColor = "Truffle") And Not strScreenType.Contains("Wrap Screen") _
                    Or strScreenColor.Contains("Wrap Screen") And (strScreenFin = "" Or strScreenFin = "Unfinished") Then

                    strColor = "Stock Color"
                End If

            ' Repeats the same finish and wrap-screen rules as the previous group for another set
            ' of codes.
            Case "FC", "F3", "F7", "F8", "IC", "DH", "D5", "DS", "D1", "SL", "S1", "MG", "M2", "OW", "O2", "TT", "TH", "SD"

                strScreenType = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Screen", True, "")
                strCCOMColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Match All Interior Colors", True, "")
                strCCOMFrame = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Color", True, "")
                bFrameSolid = CC_IsWoodScreen(oWindow)
                strScreenFin = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Screen Finish", True, "")
                strFrameFin = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Interior Frame Finish", True, "")

                If bFrameSolid And (strFrameFin.Contains("Primed") Or strFrameFin.Contains("Clear")) Then strScreenFin = strFrameFin


                ' Same promotion as above. It must run before the stock test so that an empty
                ' colour can match through the wrap-screen branch.
                If strScreenType.Contains("Wrap Screen") And strScreenColor = "" And (strScreenFin = "" Or strScreenFin = "Unfinished") Then strScreenColor = strScreenType

                ' Same precedence as the earlier test: a listed colour on a non-wrap type, or an
                ' unfinished wrap screen.
                If CBool(strScreenColor = "Beige" Or strScreenColor = "Rustic" Or strScreenColor = "Sand" Or strScreenColor = "White" _
                    Or strScreenColor = "Coal Black" Or strScreenColor = "Truffle") And Not strScreenType.Contains("Wrap Screen") _
                    Or strScreenColor.Contains("Wrap Screen") And (strScreenFin = "" Or strScreenFin = "Unfinished") Then

                    strColor = "Stock Color"
                End If

            ' No assignment here, so these codes always return the default.
            Case "D2", "D3", "D4", "NL", "NR", "NS"

                'Milenix Suplied SP Screen

            Case "99"
                'wood screen is milenix supplied primed...deals with Wood Screen option
                If strScreenColor = "Beige" Or strScreenColor = "Rustic" Or strScreenColor = "Sand" Or strScreenColor = "White" _
                    Or strScreenColor = "Coal Black" Or strScreenColor = "Truffle" Then
                    ' Only the six plain colour names count as stock for this code. Screen type
                    ' and finish answers are not read.
                    strColor = "Stock Color"
                End If

            ' These groups use the same six colour names. Exit Select leaves the default in place
            ' when the colour is not listed.
            Case "44", "45", "46", "64", "65", "66", "67", "4X", "4Y", "4Z", "6W", "6X", "6Y", "6Z"

                If Not (strScreenColor = "Beige" Or strScreenColor = "Rustic" Or strScreenColor = "Sand" Or strScreenColor = "White" _
                    Or strScreenColor = "Coal Black" Or strScreenColor = "Truffle") Then
                    ' Leaving the Select skips straight to the return with the default value.
                    Exit Select
                Else
                    strColor = "Stock Color"
                End If

            Case "U4", "U5", "U6", "54", "55", "56", "57"

                If Not (strScreenColor = "Beige" Or strScreenColor = "Rustic" Or strScreenColor = "Sand" Or strScreenColor = "White" _
                    Or strScreenColor = "Coal Black" Or strScreenColor = "Truffle") Then
                    Exit Select
                Else
                    strColor = "Stock Color"
                End If

            Case "UL", "U1", "U2", "5L", "5M", "51", "52", "UX", "UY", "UZ", "5W", "5X", "5Y", "5Z"

                If Not (strScreenColor = "Beige" Or strScreenColor = "Rustic" Or strScreenColor = "Sand" Or strScreenColor = "White" _
                    Or strScreenColor = "Coal Black" Or strScreenColor = "Truffle") Then
                    Exit Select
                Else
                    strColor = "Stock Color"
                End If

            Case "FL", "FR", "F2"

                If Not (strScreenColor = "Beige" Or strScreenColor = "Rustic" Or strScreenColor = "Sand" Or strScreenColor = "White" _
                    Or strScreenColor = "Coal Black" Or strScreenColor = "Truffle") Then
                    Exit Select

                Else
                    strColor = "Stock Color"
                End If

            ' This group also accepts any colour whose text contains "Oak" or "Cherry", such as a
            ' name with a species word in it, besides the six plain names.
            Case "KD", "K2", "KH", "KC", "KA", "KS", "KL", "KR", "CV", "AV", "DV", "RH", "HH", "HR", "VL", "VR", "RL", "RR", "SV", "SR", "PS", "S2", "RS", "H2", "HS", "BU", "SH"

                If Not (strScreenColor = "Beige" Or strScreenColor = "Rustic" Or strScreenColor = "Sand" Or strScreenColor = "White" _
                    Or strScreenColor = "Coal Black" Or strScreenColor = "Truffle" Or strScreenColor.Contains("Oak") Or strScreenColor.Contains("Cherry")) Then

                    ' Any colour that is not a listed name and does not contain "Oak" or "Cherry"
                    ' keeps the default.
                    Exit Select
                Else
                    strColor = "Stock Color"
                End If



            ' The G, 4P and SP groups use a longer list of eight names that adds "Black" and
            ' "Bronze". "Black" alone matches here but not in the six-name groups above.
            Case "G1", "G2"

                If strScreenColor = "White" Or strScreenColor = "Sand" Or strScreenColor = "Rustic" Or strScreenColor = "Black" _
                    Or strScreenColor = "Coal Black" Or strScreenColor = "Bronze" Or strScreenColor = "Truffle" Or strScreenColor = "Beige" Then

                    strColor = "Stock Color"
                End If

            Case "G3"
                If strScreenColor = "White" Or strScreenColor = "Sand" Or strScreenColor = "Rustic" Or strScreenColor = "Black" _
                    Or strScreenColor = "Coal Black" Or strScreenColor = "Bronze" Or strScreenColor = "Truffle" Or strScreenColor = "Beige" Then

                    strColor = "Stock Color"
                End If

            Case "GD", "GS"
                If strScreenColor = "White" Or strScreenColor = "Sand" Or strScreenColor = "Rustic" Or strScreenColor = "Black" _
                    Or strScreenColor = "Coal Black" Or strScreenColor = "Bronze" Or strScreenColor = "Truffle" Or strScreenColor = "Beige" Then

                    strColor = "Stock Color"
                End If

            ' Same eight-name list, written as a negated test with Exit Select. The outcome
            ' matches the direct tests in the neighbouring groups.
            Case "4P", "4A", "41", "42", "47", "48", "4H", "4T", "4R"

                If Not (strScreenColor = "White" Or strScreenColor = "Sand" Or strScreenColor = "Rustic" Or strScreenColor = "Black" _
                    Or strScreenColor = "Coal Black" Or strScreenColor = "Bronze" Or strScreenColor = "Truffle" Or strScreenColor = "Beige") Then

                    Exit Select
                Else
                    strColor = "Stock Color"
                End If

            ' Same eight-name list as the G groups.
            Case "SP", "PA"

                If strScreenColor = "White" Or strScreenColor = "Sand" Or strScreenColor = "Rustic" Or strScreenColor = "Black" _
                    Or strScreenColor = "Coal Black" Or strScreenColor = "Bronze" Or strScreenColor = "Truffle" Or strScreenColor = "Beige" Then

                    strColor = "Stock Color"
                End If


        End Select


        ' Holds either "Stock Color" or the initial default. No other value is ever assigned.
        Return strColor


    End Function

End Class
