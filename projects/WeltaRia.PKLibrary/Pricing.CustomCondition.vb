Imports System.Text

Imports TormeVex
Imports WeltaRia

Partial Public Class Pricing
    Inherits GeneratedScript_Pricing

#Region "Paradigm Included Functions"
    ''' <summary>Called in lieu of the normal Paradigm condition logic for all CustomCondition pricing points.
    ''' No Paradigm native condition logic will occur unless base.CustomCondition is called. </summary>
    Protected Overrides Function CustomCondition(ByVal FunctionName As String, ByVal Params As NonCS_Pricing.CustomPricingConditionParam) As Boolean
        'AUTOGEN: Calls the base function if this part was not changed manually
        'START: CUSTOM LOGIC
        Select Case FunctionName
            Case "MultiWideCasementPricingXX"
                If Params.Window IsNot Nothing Then
                    If Params.Window.ParentWindowset IsNot Nothing Then
                        ' Returning here skips the base logic, so a casement that belongs to a
                        ' window set always evaluates False. Only a stand-alone window falls
                        ' through to the base condition below.
                        Exit Function
                    End If
                End If
                Exit Select

            Case Else
                Dim oWindow As Window = DirectCast(Params.Window, Window)
                ' A call with no window is evaluated against the first window in m_Common.
                If oWindow Is Nothing Then oWindow = DirectCast(m_Common.Windows(0), Window)
                'pass the sub/mull if that is what this call is for.
                If Params.SubUnit IsNot Nothing Then
                    Select Case FunctionName
                        Case "IsSubUnitIncluded", "IsSubUnitIncludedUnit", "IsSubUnitIncludedFrame", "IsSubUnitIncludedSash", "IsSubUnitIncludedGlass", "IsSubUnitIncludedScreen", "IsSubUnitIncludedCombo", "IsSubUnitIncludedGrille"
                            ' Only the IsSubUnitIncluded family is evaluated on the subunit. Every
                            ' other condition uses the parent window.
                            oWindow = DirectCast(Params.SubUnit, Window)
                    End Select
                End If

                ' This branch always returns the library result. The base condition is never run
                ' for these names.
                Return CBool(LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomCondition", FunctionName, oWindow))
        End Select
        Return MyBase.CustomCondition(FunctionName, Params)
    End Function


    ''' <summary> Called in lieu of the normal Paradigm value logic for all CustomValue pricing points.
    ''' No Paradigm native value logic will occur unless base.CustomValue is called. </summary>
    Protected Overrides Function CustomValue(ByVal FunctionName As String, ByVal Params As NonCS_Pricing.CustomPricingValueParam) As Single
        'AUTOGEN: Calls the base function if this part was not changed manually
        'START: CUSTOM LOGIC
        Dim oWindow As Window = DirectCast(Params.Window, Window)

        If oWindow Is Nothing Then oWindow = DirectCast(m_Common.Windows(0), Window)

        If Params.Mull IsNot Nothing Then
            ' Mull pricing goes to CustomMullValue and returns here, before any subunit handling.
            Return CSng(oWindow.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomMullValue", FunctionName, DirectCast(m_Common, VSACommon), Params.Mull))
        End If
        If oWindow IsNot Nothing Then
            'VSA-8884 10-AUG-22   For PB 6 track subunit in the Params.Window location.
            If Params.SubUnit IsNot Nothing Then
                Select Case FunctionName
                    '3-16-22 - added various pricing points including ReturnForgentGlassSpacerPrice
                    '             Add here if you need to write custom value script for other pricing points.
                    Case "GetLitePricing",
                         "ReturnHighPerformanceGlassPrice", "ReturnPDLPrice", "ReturnTDLPrice", "ReturnDiamondLitesPrice", "ReturnGIAPrice", "ReturnWoodGrillePrice", "ReturnPDLSpeciesPrice",
                         "ReturnTDLSpeciesPrice", "ReturnWoodGrilleSpeciesPrice",
                         "ReturnTDLGlassPrice", "ReturnTDLLitesOver3SqFtPrice", "ReturnLiteFinishPrice",
                         "ReturnGlassPrice", "ReturnNewGlassPrice", "ReturnGlassBasePrice", "ReturnGlassPriceDeduct", "TestingOnlyUser", "ReturnPreservePrice", "ReturnALitesPrice", "ReturnBLitesPrice", "ReturnCLitesPrice",
                         "ReturnDLitesPrice", "ReturnELitesPrice", "ReturnFLitesPrice", "ReturnGlassBasePrice",
                         "ReturnCustomGlassTypeAddonPrice", "ReturnMilenixQuotedCostPrice", "ReturnCustomGlassSpacerAddonPrice", "ReturnGlazingBeadPrice", "ReturnGlassLaminateColorPrice", "ReturnCustomGridPatternAddonPrice",
                         "ReturnGlassSpacerPrice", "ReturnImpactGlassPrice", "ReturnImpactRaisedPanelPrice", "ReturnCustomStileRailDoorPrice", "ReturnFoldingWindowPanelPrice", "ReturnSecondBarLitePrice",
                         "ReturnGardenAireStileRailPrice", "ReturnBeveledPanelEdgePrice", "ReturnDowelPrice",
                         "ReturnShipGlassLooseAddonPrice", "ReturnForgentGlassPrice", "ReturnForgentGlassSpacerPrice", "ReturnForgentGlassPreservePrice", "ReturnNonStandardXDPanelCharge", "ReturnForgentBasePriceByFormula", "ReturnForgentBasePriceByFormulaImpact", "ReturnForgentGlassImpactPrice",
                         "ReturnRaisedMouldingPrice", "ReturnGlassLogoBugPrice", "ReturnPivotDoorBasePrice"

                        oWindow = DirectCast(Params.SubUnit, Window)
                    'VSA-11069    15-JUN-23 - pass in subunit.if PB is 6 track subunit in the Params.Window location.
                    Case "ReturnVistaLuxeXDPanelPrice", "ReturnExteriorDoorPanelPrice", "ReturnOversizedDoorPanelPrice", "ReturnMultiSlideStileRailPanelPrice"
                        If LibraryObject.Quote IsNot Nothing Then
                            ' Only price book 6 and above price these panels per subunit. With no
                            ' quote, or an older book, the parent window is priced.
                            If LibraryObject.Quote.PriceBook >= 6 Then
                                oWindow = DirectCast(Params.SubUnit, Window)
                            End If
                        End If
                End Select
            End If
            ' After the swap above this runs through the subunit's own LibraryObject, not the
            ' parent window's.
            Return CSng(oWindow.LibraryObject.RunPKLibraryClassFunction(200, "CSSharedFunctions", "CustomValue", FunctionName, DirectCast(m_Common, VSACommon), oWindow))
        End If
        ' Reached only when there is no window at all, not even in m_Common.
        Return MyBase.CustomValue(FunctionName, Params)
    End Function

#End Region

#Region "Custom Code"

    Private Function ValidateAllWindowsInWindowSetAreTheSameWidth(ByVal oWS As WindowSet) As Boolean
        ' Needs at least one window, since index 0 is read first. Each width is compared to the
        ' first one within 0.0001, so 36.00005 matches 36.0 but 36.001 does not.
        Dim w As Single = oWS.Windows(0).Width
        For Each Window As Window In oWS.Windows
            If Math.Abs(Window.Width - w) < 0.0001 Then     'dont want to use single equals.
                'ok, fall through.
            Else
                'this group is busted.
                Return False
            End If
        Next
        'if we get here, the window set is valid.
        Return True
    End Function
    Private Function ValidateAllWindowsInWindowListAreTheSameWidth(ByVal oWList As WindowList) As Boolean
        ' Same rule as for window sets: the list must not be empty, and each width must be within
        ' 0.0001 of the first.
        Dim w As Single = oWList(0).Width
        For Each Window As Window In oWList
            If Math.Abs(Window.Width - w) < 0.0001 Then     'dont want to use single equals.
                'ok, fall through.
            Else
                'this group is busted.
                Return False
            End If
        Next
        'if we get here, the window set is valid.
        Return True
    End Function


#End Region

#Region "Copy Price Mods To Common"
    Protected Overrides Sub CopyPriceModsToCommon()
        ' The base copy runs first, so custom logic here sees and can override its results.
        MyBase.CopyPriceModsToCommon()

        'START: CUSTOM LOGIC

        'END: CUSTOM LOGIC
    End Sub
#End Region

    Private Sub ValidateNoneNumberofLites()
        For Each oWin As Window In m_Common.Windows
            For Each oGlass As Glass In oWin.glass
                ' The name lookup is tried only when the glass has questions, and it is checked
                ' before its value is read.
                If oGlass.Questions.Count > 0 Then
                    If oGlass.Questions("Grille Division Type") IsNot Nothing Then
                        If oGlass.Questions("Grille Division Type").CurrentStringValue = "None" Then
                            For Each oQuestion As ParadigmPlus.Question In oGlass.Questions
                                ' Both substrings are matched case-sensitively anywhere in the
                                ' name, so any numeric "Number of ... Lites" question is zeroed.
                                If oQuestion.BackendName.Contains("Number of") And oQuestion.BackendName.Contains("Lites") Then
                                    If oQuestion.QuestionType = ParadigmPlus.QuestionTypes.Numeric Then
                                        oQuestion.CurrentFloatValue = 0
                                    End If
                                End If
                            Next
                        End If
                    End If
                End If

            Next
        Next
    End Sub
    Private Function WriteText(ByVal strFileDirName As String, ByVal text As String, Optional ByVal bAppend As Boolean = False) As Boolean
        Dim success As Boolean = True
        Try
            Dim objWriter As New System.IO.StreamWriter(strFileDirName, bAppend)
            Try
                objWriter.WriteLine(text)
            Finally
                objWriter.Close()
            End Try
            objWriter = Nothing
        Catch
            success = False
        End Try
        Return success
    End Function

    'AUTOGEN SUB
    Private Sub WritePerformanceText(ByVal oCommon As VSACommon)
        'AUTOGEN: Calls the base function if this part was not changed manually
        'START: CUSTOM LOGIC
        Dim ParadigmPerformanceSummary() As PerformanceSummary
        Dim i As Integer
        Dim pp As ParadigmPerformance
        Dim bNewDescription As Boolean

        If oCommon.paradigmPerformanceList IsNot Nothing Then
            If oCommon.paradigmPerformanceList.Count > 0 Then
                ' AppPath is joined without a separator, so it must already end with one.
                Dim Path As String = Me.DataAccess.AppPath & "Source\Output\"
                ' Quotes with no user number all append to the same "xxx" file.
                Dim quoteNumber As String = "xxx"
                If oCommon.WindowSets.Count > 0 Then
                    If oCommon.WindowSets(0).ParentWindowGroup IsNot Nothing Then
                        If oCommon.WindowSets(0).ParentWindowGroup.Quote IsNot Nothing Then
                            If Len(oCommon.WindowSets(0).ParentWindowGroup.Quote.UserQuoteNumber) > 0 Then
                                quoteNumber = oCommon.WindowSets(0).ParentWindowGroup.Quote.UserQuoteNumber
                            End If
                        End If
                    End If
                End If
                'VSA-11603 Change from text to CSV file and change location of file to Source\Output\
                Path = Path & "ParadigmPerformanceList " & quoteNumber & ".csv"

                ' An empty appended line checks that the file can be written before any work is
                ' done. It also leaves a blank line between runs appended to the same file.
                Dim success As Boolean = WriteText(Path, "", True)
                If success = False Then Exit Sub
                ' Commas become periods so the description stays in a single CSV column.
                WriteText(Path, Replace(oCommon.ShortDescription, ",", "."), True)
                ParadigmPerformanceSummary = Nothing
                For Each pp In oCommon.paradigmPerformanceList
                    'tracking unique Functions for summary calculations.
                    'create list for first item.
                    If ParadigmPerformanceSummary Is Nothing Then
                        ReDim ParadigmPerformanceSummary(0)
                        ParadigmPerformanceSummary(0).Description = pp.Description
                        ParadigmPerformanceSummary(0).Count = 1
                        ParadigmPerformanceSummary(0).Name = pp.Name
                        ParadigmPerformanceSummary(0).Value = pp.Time
                    Else
                        'search to see if we have this Description summary already.
                        bNewDescription = True
                        For i = 0 To UBound(ParadigmPerformanceSummary)
                            ' Rows are grouped on Description and Name together, so the same Name
                            ' under two descriptions gets two rows.
                            If ParadigmPerformanceSummary(i).Description = pp.Description And ParadigmPerformanceSummary(i).Name = pp.Name Then
                                'found a match, we dont need a new line.
                                bNewDescription = False
                                ' Leaving the loop here keeps i on the matching row, which the
                                ' Else branch below adds to. When no row matches, i ends one past
                                ' the end but is not used.
                                Exit For
                            End If
                        Next
                        If bNewDescription = True Then
                            ReDim Preserve ParadigmPerformanceSummary(UBound(ParadigmPerformanceSummary) + 1)
                            ParadigmPerformanceSummary(UBound(ParadigmPerformanceSummary)).Description = pp.Description
                            ParadigmPerformanceSummary(UBound(ParadigmPerformanceSummary)).Count = 1
                            ParadigmPerformanceSummary(UBound(ParadigmPerformanceSummary)).Name = pp.Name
                            ParadigmPerformanceSummary(UBound(ParadigmPerformanceSummary)).Value = pp.Time
                        Else
                            'add this time to total.
                            ParadigmPerformanceSummary(i).Value += pp.Time
                            ParadigmPerformanceSummary(i).Count += 1
                        End If
                    End If
                Next
                ' i is reused here as the raw row index.
                i = 0
                Dim sb As New StringBuilder
                'for this call the report is more
                'complex in order to report the function and summary time on the same line.
                'because of this fact we do some state machine programming.
                'this all works because there is a one for one corespondence of items 
                'between the collections.
                For Each pp In oCommon.paradigmPerformanceList
                    'the summary time needs to be reported in the same line.
                    Dim Summary As String = Nothing
                    If ParadigmPerformanceSummary IsNot Nothing Then
                        If i <= UBound(ParadigmPerformanceSummary) Then
                            ' The leading ",," leaves an empty column between the raw fields and
                            ' the summary fields.
                            Summary = ",," & ParadigmPerformanceSummary(i).Name & "," & ParadigmPerformanceSummary(i).Description & "," & CStr(ParadigmPerformanceSummary(i).Count) & "," & CStr(ParadigmPerformanceSummary(i).Value)
                        End If
                    End If
                    ' The raw time is rounded to 5 decimals. The summary total is written
                    ' unrounded.
                    sb.AppendLine(pp.Name & "," & pp.Description & "," & Math.Round(pp.Time, 5) & "," & CStr(pp.Created) & Summary)
                    i += 1
                Next
                WriteText(Path, sb.ToString, True)
            End If
        End If
        'END: CUSTOM LOGIC
    End Sub

End Class
