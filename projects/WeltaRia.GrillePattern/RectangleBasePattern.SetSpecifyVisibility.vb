Imports WeltaRia.Interface
Imports System.Math
Imports ZALDETIA.Framework.Extensions

Partial Public MustInherit Class RectangleBasePattern
    Inherits PatternLibrary

    ''' <summary>
    ''' Hides every numbered Vertical/Horizontal Specify question, then shows back only as many
    ''' as the division type, the measuring type and the joinery call for.
    ''' </summary>
    Public Overrides Sub SetSpecifyVisibility(ByVal oGlass As Glass)
        Dim f As Single, iGrillePt As Integer, oCurrentJoiney As JoineryInfoRectangle
        Dim oGrillePaneList As New GrilleBarList
        Dim strCustomSpecifyType As String = ""
        oCurrentJoiney = GetJoineryTypeForPatternRectangle(oGlass)
        f = Grilleapp.BarThickness

        '//Set default of "Custom Specify" questions to invisible
        iGrillePt = 1
        ' Stops at the first missing number, so the questions must be numbered from 1 without
        ' gaps; any after a gap stay as they were.
        Do While Not oGlass.Questions("Vertical Specify " & iGrillePt) Is Nothing
            oGlass.Questions("Vertical Specify " & iGrillePt).Visible = False
            iGrillePt = iGrillePt + 1
        Loop
        iGrillePt = 1
        Do While Not oGlass.Questions("Horizontal Specify " & iGrillePt) Is Nothing
            oGlass.Questions("Horizontal Specify " & iGrillePt).Visible = False
            iGrillePt = iGrillePt + 1
        Loop

        If Not oGlass.Questions("Custom Specify Type") Is Nothing Then
            '//For placement direction format selection question
            If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
                '//If the Division pattern is specify then display these
                oGlass.Questions("Custom Specify Type").Visible = True
            Else
                oGlass.Questions("Custom Specify Type").Visible = False
            End If
            '//Custom specify type (value used to decide which questions get turned on/off)
            If InStr(oGlass.Questions("Grille Division Type").CurrentStringValue, "Specify") > 0 Then
                ' Stays empty when the division type has no "Specify", which falls to the Case
                ' Else below and shows no position questions.
                strCustomSpecifyType = oGlass.Questions("Custom Specify Type").CurrentStringValue
            End If
            If Not oGlass.Questions("Custom Specify Direction") Is Nothing Then
                ' This Visible was set just above, so the direction is only preset or shown
                ' for "Specify" division types.
                If oGlass.Questions("Custom Specify Type").Visible = True Then
                    Select Case strCustomSpecifyType
                        Case "Daylight Opening", "CL Coordinates from OS Unit (Continuous)", "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)", "CL Coordinates from OS Glass (Continuous)"
                            'filter the answers 
                            oGlass.Questions("Custom Specify Direction").Answers.ShowAllAnswers()
                            ' All answers are shown first so the filter starts from the full
                            ' list on every call.
                            FilterUnanswered(oGlass, oGlass.Questions("Custom Specify Direction"))
                            Select Case oCurrentJoiney.CustomSpecifyDirectionApplicable
                                Case BasePatternLibrary.CustomSpecifyDirections.lefttoright_bottomtotop
                                    oGlass.Questions("Custom Specify Direction").Visible = False
                                    ' The joinery fixes the direction, so the user is not
                                    ' asked and the answer is marked as a system default.
                                    oGlass.Questions("Custom Specify Direction").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Custom Specify Direction").Answers("Left to Right, Bottom to Top"), AnsweredBy.SystemDefault)
                                Case BasePatternLibrary.CustomSpecifyDirections.lefttoright_toptobottom
                                    oGlass.Questions("Custom Specify Direction").Visible = False
                                    oGlass.Questions("Custom Specify Direction").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Custom Specify Direction").Answers("Left to Right, Top to Bottom"), AnsweredBy.SystemDefault)
                                Case Else
                                    oGlass.Questions("Custom Specify Direction").Visible = True
                            End Select
                        Case Else
                            '//For Pvc Products that have only Left to Right, Top to Bottom for Daylight Opening, Daylight Opening is an "Outside to Outside" between the UNIT's exterior walls.
                            '//Daylight Openings is measured from UNIT's left OS to right OS and top OS to bottom OS.
                            If strCustomSpecifyType = "Daylight Opening (Left to Right, Top to Bottom)" Then
                                '//make sure Left to Right, Top to Bottom option is available.
                                oGlass.Questions("Custom Specify Direction").Answers("Left to Right, Top to Bottom").Visible = True
                                ' The answer is made visible just before it is set, because it
                                ' may have been hidden by an earlier filter.
                                oGlass.Questions("Custom Specify Direction").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Custom Specify Direction").Answers("Left to Right, Top to Bottom"), AnsweredBy.SystemDefault)
                                oGlass.Questions("Custom Specify Direction").Visible = False
                            Else
                                ' Every other specify type, such as Hub(s) Width, is preset to
                                ' Left to Right, Bottom to Top.
                                oGlass.Questions("Custom Specify Direction").SetCurrentAnswerAndAnsweredBy(oGlass.Questions("Custom Specify Direction").Answers("Left to Right, Bottom to Top"), AnsweredBy.SystemDefault)
                                oGlass.Questions("Custom Specify Direction").Visible = False
                            End If
                    End Select
                Else
                    oGlass.Questions("Custom Specify Direction").Visible = False
                End If
            End If

            '//Determine the number of Wide/High Vertical/Horizontal sections.
            Dim iNumHigh As Integer, iNumWide As Integer
            ' A float answer assigned to an Integer is rounded by VB, with halves going to
            ' even (2.5 becomes 2).
            iNumWide = oGlass.Questions("Number Wide").CurrentFloatValue
            iNumHigh = oGlass.Questions("Number High").CurrentFloatValue
            ' When counts are read outside to outside, both counts go up by one, so Number
            ' Wide 2 becomes 3.
            If oCurrentJoiney.WideHighReference = BasePatternLibrary.WideHighReference.Outside_to_Outside Then '//number Wide always 1 more than number of verticals
                iNumWide += 1
                iNumHigh += 1
            End If
            Select Case strCustomSpecifyType
                Case "CL Coordinates from OS Unit", "CL Coordinates from OS Glass (Baseline)"
                    '//No force trunc required

                Case "Daylight Opening", "Daylight Opening (Left to Right, Top to Bottom)", "CL Coordinates from OS Glass (Continuous)", "CL Coordinates from OS Unit (Continuous)" '' GATE 5 Issue 33 - 10-Dec-2007
                    '//Count one extra wide and high. Picture Window is one complete unit and dividers make up one extra unit.
                    If iNumWide > 1 Then iNumWide = iNumWide + 1 ' Number of High/Wide starts with 2 for 2x2
                    If iNumHigh > 1 Then iNumHigh = iNumHigh + 1

                Case "Hub(s) Width", "Outside to Outside"
                    '//For outside to outside symmetrical & Hub width placed at the U/L of the symmetrical pattern.
                    '//Hub(s) Width & Outside to Outside measurement, dimension entered centerline to centerline of half the Hub, rather than from OS to OS
                    '//to make the calculation easier the minus off 1 and divide by 2 formula is taken away
                    If iNumWide Mod 2 = 0 Then
                        ' Only half of a symmetrical pattern needs positions. Number Wide 4
                        ' gives 1 and then 2, so one vertical question; 5 gives 2 and then 3,
                        ' so two.
                        iNumWide = ((iNumWide / 2) - 1)
                    Else
                        iNumWide = (iNumWide - 1) / 2
                    End If
                    iNumWide = iNumWide + 1
                    If iNumHigh Mod 2 = 0 Then
                        iNumHigh = ((iNumHigh / 2) - 1)
                    Else
                        iNumHigh = (iNumHigh - 1) / 2
                    End If
                    iNumHigh = iNumHigh + 1
                Case Else
                    ' Unknown or empty specify types show no position questions.
                    iNumWide = 0
                    iNumHigh = 0
            End Select

            '//Display the number of custom specify question
            For iGrillePt = 1 To iNumWide - 1
                ' Counts larger than the defined questions are skipped rather than failing; a
                ' count of 0 runs no loop.
                If Not oGlass.Questions("Vertical Specify " & iGrillePt) Is Nothing Then
                    oGlass.Questions("Vertical Specify " & iGrillePt).Visible = True
                End If
            Next
            For iGrillePt = 1 To iNumHigh - 1
                If Not oGlass.Questions("Horizontal Specify " & iGrillePt) Is Nothing Then
                    oGlass.Questions("Horizontal Specify " & iGrillePt).Visible = True
                End If
            Next
        End If
    End Sub

End Class
