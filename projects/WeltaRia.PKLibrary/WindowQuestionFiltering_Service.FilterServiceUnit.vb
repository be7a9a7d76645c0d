' Narrows the service "For Which Unit" question to the windows of one mull sub-group that can take
' the chosen replacement item or component part. FilterServiceUnit reads the source window's
' service answers and walks the parent window group's mull groups to find the sub-group whose
' position matches the "For Which Mull Group" answer. It then hides every answer and re-shows only
' those whose designation matches a qualifying window in that sub-group.
' FilterReplacementItemAnswers decides whether one window qualifies by matching the replacement
' item against that window's "Unit Type" answer and its own features. The question object passed
' in is changed in place and ends up either locked or hidden.
Imports System.Data.SqlClient

Imports CustomFunctionExtensions
Imports WeltaRia
Imports TormeVex
Imports SharedFunctions
Imports ZALDETIA.CustomFunctions.Custom_Type_Library
Imports ZALDETIA.ContainerLibrary

Partial Public Class WindowQuestionFiltering_Service
    Inherits VSAPKLibrary

#Region "Service"

    ''' <summary>
    ''' Nothing is returned; the result is left in the Visible flags of ForWhichUnit and its
    ''' answers.
    ''' </summary>
    Public Sub FilterServiceUnit(ByVal SourceWindow As AWindow, ByRef ForWhichUnit As Question)
        Dim bIsCpt As Boolean
        Dim sServiceType As String
        Dim sServiceSubType As String
        Dim sComponentPartType As String
        ' Holds the size of the chosen sub-group and is compared against each answer's FloatValue,
        ' so it stays 0 unless a sub-group with windows is found.
        Dim dblWindowCount As Single
        Dim sFor_Which_Mull_Group As String

        ' Without a question to filter there is nothing to change, so every later step is skipped.
        If ForWhichUnit Is Nothing = True Then Exit Sub

        ' All four answers are read from the "Unit" category with a blank default, so a missing
        ' answer compares as an empty string in the tests below.
        sServiceType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Item", True, "")
        sComponentPartType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Replacement Component Part Type", True, "")
        sFor_Which_Mull_Group = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "For Which Mull Group", True, "")
        sServiceSubType = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Component Part Type", True, "")
        ' Kept separately because a component-part window is also tested against its sub-type as a
        ' replacement item further down.
        bIsCpt = CC_IsComponentParts(SourceWindow)

        ' Set the default winow count to 0 for all other selections.

        dblWindowCount = 0

        ' Filtering runs only when a mull group number has been chosen and the item is not one of
        ' those that apply to the whole opening. Complete Unit, Frame Only, Mull Kit and the
        ' casing or extension jamb part types all leave the question untouched.
        If (sFor_Which_Mull_Group <> "") And (Not (sServiceType = "Complete Unit" Or sServiceType = "Frame Only" Or sServiceType = "Mull Kit" Or _
                sComponentPartType = "Exterior Casing/Accessories" Or sComponentPartType = "Interior Casing/Accessories" Or sComponentPartType = "Extension Jambs" Or _
                sServiceSubType = "Exterior Casing/Accessories" Or sServiceSubType = "Interior Casing/Accessories" Or sServiceSubType = "Extension Jambs")) Then

            ' Set the default window count to 1 when a For Which Mull Group has been selected, but one of the list above 
            ' has not been selected.

            Dim smgReplacement As New MullHelpers.SubMullGroup
            ' Collects every window already covered by a counted sub-group, so a later mull group
            ' that starts inside one is not counted again.
            Dim replacementWIDs As New WindowList
            ' Declared as Object, so the counter is compared with the converted answer by late
            ' binding.
            Dim intWIDs As Object = 0

            ' Counts distinct sub-groups in list order. Take groups A (root sub-group holding
            ' windows 1 and 2), B (first window is 2) and C (first window is 3). A counts as 1 and
            ' B is skipped, so C counts as 2. An answer of "2" therefore selects C's sub-group.
            For Each mwg As MullWindowGroups In SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups

                ' The sub-group is found from each mull group's first window only, so that window
                ' stands for the whole mull group.
                Dim smgRoot As MullHelpers.SubMullGroup = MullHelpers.GetSMGFromWindow(mwg.Windows.Item(0))
                Dim bHasPrevious As Boolean = False
                ' Reference comparison with Is: only the same window object counts as already
                ' seen.
                For Each WID2 As AWindow In replacementWIDs

                    If WID2 Is mwg.Windows.Item(0) Then
                        bHasPrevious = True
                    End If
                Next

                ' Adds the whole sub-group's windows, not just this mull group's, so every later
                ' group rooted inside it is skipped.
                If Not bHasPrevious Then
                    intWIDs += 1
                    replacementWIDs.AddRange(smgRoot.WIDs)
                End If

                ' The chosen answer must convert to an integer. If no group reaches that count,
                ' smgReplacement stays the new empty instance it was created as.
                If intWIDs = CInt(sFor_Which_Mull_Group) Then
                    smgReplacement = smgRoot
                    Exit For
                End If
            Next

            ' An empty selected sub-group leaves the question exactly as it was.
            If smgReplacement.WIDs.Count <> 0 Then
                dblWindowCount = smgReplacement.WIDs.Count

                ' Show the entire list by default
                ForWhichUnit.Visible = True
                ' The question is made visible and all answers are hidden first. The loop below
                ' then only switches answers back on, so any answer it never matches stays hidden.
                ForWhichUnit.HideAllAnswers()

                ' Hide all of the Answers with a number value higher then the number of windows available.

                For Each Answer_ As Answer In ForWhichUnit.Answers
                    ' Answers numbered above the sub-group size can never match a window, so they
                    ' keep the hidden state set above.
                    If Answer_.FloatValue <= dblWindowCount Then

                        ' Builds "group.position"; for group "2" and an answer with FloatValue 3
                        ' the name becomes "2.3". It must equal a window's short unit designation
                        ' to be matched below.
                        Answer_.DisplayName = sFor_Which_Mull_Group & "." & Answer_.FloatValue  ' gets the mulled Windows by the answer of the question.

                        ' Show only the service types by component part type or replacement item
                        ' Based on the screening of each window.

                        For Each wID3 As Window In smgReplacement.wIDs
                            ' The short designation is produced per window by the custom string
                            ' routine and compared with the rebuilt display name.
                            Dim strMullUnitDesignation As Object = CustomString("ReturnUnitDesignation_Short", Nothing, wID3)
                            If Answer_.DisplayName = strMullUnitDesignation Then

                                ' With no component part type chosen, the window is judged on the
                                ' replacement item. Otherwise the part type decides, using the
                                ' whole sub-group as context.
                                If sComponentPartType = "" Then
                                    If FilterReplacementItemAnswers(wID3, sServiceType) = True Then
                                        Answer_.Visible = True

                                    End If
                                Else
                                    If FilterComponentPartTypeAnswers(wID3, smgReplacement, sComponentPartType) = True Then
                                        Answer_.Visible = True
                                    End If
                                End If

                                ' For component-part windows the sub-type gets a second chance to
                                ' show the answer. This only adds visibility and never hides an
                                ' answer shown by the previous test.
                                If bIsCpt Then
                                    If FilterReplacementItemAnswers(wID3, sServiceSubType) = True Then
                                        Answer_.Visible = True
                                    End If
                                End If

                                ' These two part types show the matched answer whatever the checks
                                ' above returned.
                                If sComponentPartType = "Stops/Operator Cover" Or sComponentPartType = "Glazing Bead" Then
                                    Answer_.Visible = True
                                    Exit For
                                End If
                                ' Each answer names at most one window, so the search stops at the
                                ' first designation match, whether or not it was shown.
                                Exit For
                            End If
                        Next
                    End If
                Next

                ' The question is locked only if at least one answer survived. Otherwise the whole
                ' question is hidden rather than left showing an empty list.
                If ForWhichUnit.VisibleAnswerCount > 0 Then
                    LockServiceQuestions(SourceWindow, "Unit", ForWhichUnit.BackendName)
                Else
                    ForWhichUnit.Visible = False
                End If
            End If
        End If
    End Sub

    ''' <summary>
    ''' Returns True when the window can take the given replacement item. Any case whose test fails,
    ''' and any item not listed, falls through to the end and yields the Boolean default False.
    ''' </summary>
    Private Function FilterReplacementItemAnswers(ByRef SourceWindow As AWindow, ByVal strReplacementItem As String) As Boolean
        Dim sQuestionAnswer As String
        Dim sGlassValue As String         ' the current backend value for the window glass type
        Dim sScreenAnswer As String
        Dim sCombination As String
        Dim bIsKitOpening As Boolean
        Dim sHinging As String
        Dim bIsFieldService As Boolean
        Dim bIsUserOnDevServer As Boolean
        Dim bIsUserOnTestServer As Boolean     ' Added to see if testers can test new work for different amounts of time.
        Dim sSashMatl As String
        Dim bIsInteriorCasedOpening As Boolean
        Dim bIsOtherMilenixItem As Boolean
        Dim bIsOtherMilenixPart As Boolean
        Dim bIsTestItem As Boolean


        ' Most cases compare the item against this "Unit Type" answer. "Complete Unit" accepts
        ' nearly every item, while the narrower answers accept only themselves or their sub-items.
        sQuestionAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Unit Type", True, "")
        bIsFieldService = False

        ' Check if the user is on the Development Server
        bIsUserOnDevServer = CC_IsUserOnDevServer(SourceWindow)
        ' Check if the user is on the Test Server
        bIsUserOnTestServer = CC_IsUserOnTestServer(SourceWindow)

        ' Restrict this product from showing until it is tested on the development server
        ' This piece of code is used to let the developer and testers be able to see and test new work
        If Not UserObject Is Nothing Then
            ' A missing user name skips the account check, leaving bIsFieldService False.
            If UserObject.UserName Is Nothing Then
            ElseIf (UserObject.UserName = "devuserService2" _
                    Or UserObject.UserName = "developer1@windowmaker.example" _
                    Or UserObject.UserName = "tester1@windowmaker.example") _
                    And bIsUserOnDevServer = True Then
                ' User is a developer or tester and is on the development server. 
                ' Place product code to show here for testing
                bIsFieldService = True
            End If
        End If
 
        ' The item text must match a Case label exactly, including spacing as in "Head / Sill
        ' Track Only".
        Select Case strReplacementItem
            Case "Complete Unit"
                If sQuestionAnswer = "Complete Unit" Then
                    Return True
                End If

            Case "Frame Only"
                ' A frame can be replaced only when the window is not an interior cased opening, a
                ' sash kit or a direct set.
                If (sQuestionAnswer = "Complete Unit" Or sQuestionAnswer = "Frame Only") And Not CC_IsInteriorCasedOpening(SourceWindow) And Not CC_IsSashKit(SourceWindow) And Not CC_IsVistaLuxeDirectSet(SourceWindow) Then
                    Return True
                End If

            Case "Sash Only"
                ' Sash replacement needs a sash set on the window. The only exception is one shape
                ' and series of double hung studio unit answered as "Sash Only".
                bIsKitOpening = CC_IsAnySashSet(SourceWindow)
                If sQuestionAnswer = "Complete Unit" Or sQuestionAnswer = "Sash Only" Then
                    If bIsKitOpening = True Then
                        Return True
                    Else
                        If sQuestionAnswer = "Sash Only" Then
                            If CC_IsDoubleHungStudio(SourceWindow) And SourceWindow.SeriesName = "Latitude Series" And SourceWindow.Shape = WindowTypes.ArchedTop Then
                                ' If the unit question answer is Sash Only 
                                ' But the unit is a double hung studio window for series Latitude
                                ' and the unit shape is arched top
                                ' The sash should be not hidden
                                Return True
                            End If
                        End If
                    End If
                End If

            Case "Glass Only"
                sGlassValue = GetQuestionCurrentBackEndValue(SourceWindow, "Glass", "Glass", True, "")
                sSashMatl = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Sash Material", True, "")
                If sQuestionAnswer = "Complete Unit" Or sQuestionAnswer = "Sash Only" Or sQuestionAnswer = "Glass Only" Then
                    ' Glass qualifies when a real glass value is set. A blank or "No Glass" answer
                    ' still qualifies for a fiberglass sash when the unit type is "Glass Only".
                    If Not sGlassValue.Contains("No Glass") And sGlassValue <> "" Then
                        Return True
                    Else
                        If (sQuestionAnswer = "Glass Only") And (sSashMatl = "Fiberglass") Then
                            Return True
                        End If
                    End If

                End If

                ' Checked after the unit-type test, so stand-alone glass parts qualify whatever
                ' the unit type answer is.
                If CC_IsStandAloneComponentPartsGlass(SourceWindow) = True Then
                    Return True
                End If

            Case "Grille Only"
                If sQuestionAnswer = "Complete Unit" Or sQuestionAnswer = "Sash Only" Or sQuestionAnswer = "Grille Only" Then
                    If Not SourceWindow.Grilleapp Is Nothing Then
                        If SourceWindow.Grilleapp.DisplayName = "Wood Removable" Then
                            Return True
                        End If
                    End If
                End If

            Case "Screen Only"
                sScreenAnswer = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Screen", True, "")

                ' Screen answers containing "No" or "Prep", or left blank, mean no screen is
                ' present, so only a real screen qualifies. Stand-alone screen parts are accepted
                ' separately below.
                If (sQuestionAnswer = "Complete Unit" Or sQuestionAnswer = "Frame Only" Or sQuestionAnswer = "Screen Only") _
                        AndAlso ((Not sScreenAnswer.Contains("No")) And (Not sScreenAnswer.Contains("Prep")) And sScreenAnswer <> "") _
                        Then
                    Return True
                End If

                If CC_IsStandAloneComponentPartsScreen(SourceWindow) = True Then
                    Return True
                End If

            Case "Combination Only"
                sCombination = GetQuestionCurrentBackEndValue(SourceWindow, "Hardware-Accessories", "Storm Window Combination", True, "")
                If sQuestionAnswer = "Complete Unit" Or sQuestionAnswer = "Frame Only" Or sQuestionAnswer = "Combination Only" Then
                    ' A "Combination Only" unit type qualifies on its own, while Complete Unit or
                    ' Frame Only also need the storm combination answer to be "Yes".
                    If sQuestionAnswer = "Combination Only" Or sCombination = "Yes" Then
                        Return True
                    End If
                End If

            Case "Jambliner Only"
                bIsKitOpening = CC_IsAnyJambliners(SourceWindow)
                If sQuestionAnswer = "Complete Unit" Or sQuestionAnswer = "Frame Only" Or sQuestionAnswer = "Jambliner Only" Then
                    If bIsKitOpening Then
                        Return True
                    End If
                End If

            Case "Head / Sill Track Only"
                bIsKitOpening = CC_IsAnyHeadSillTrack(SourceWindow)
                If sQuestionAnswer = "Complete Unit" Or sQuestionAnswer = "Frame Only" Or sQuestionAnswer = "Head / Sill Track Only" Then
                    If bIsKitOpening Then
                        Return True
                    End If
                End If
            Case "Astragal Only"
                bIsKitOpening = CC_IsAnyAstragal(SourceWindow)
                If sQuestionAnswer = "Complete Unit" Or sQuestionAnswer = "Astragal Only" Then
                    If bIsKitOpening Then
                        Return True
                    End If
                End If

            Case "Stationary Astragal Only"
                bIsKitOpening = CC_IsAnyAstragal(SourceWindow)
                If sQuestionAnswer = "Complete Unit" Or sQuestionAnswer = "Stationary Astragal Only" Then
                    If bIsKitOpening Then
                        Return True
                    End If
                End If

            Case "Sill Only"
                bIsKitOpening = CC_IsAnySill(SourceWindow)
                If sQuestionAnswer = "Complete Unit" Or sQuestionAnswer = "Frame Only" Or sQuestionAnswer = "Sill Only" Then
                    If bIsKitOpening Then
                        Return True
                    End If
                End If

            Case "Component Part Kit"
                bIsInteriorCasedOpening = CC_IsInteriorCasedOpening(SourceWindow)
                bIsOtherMilenixItem = CC_IsOtherMilenixItem(SourceWindow)
                bIsOtherMilenixPart = CC_IsOtherMilenixPart(SourceWindow)
                bIsTestItem = CC_IsTestItem(SourceWindow)
                ' Kits are excluded for interior cased openings and the other item, part and test
                ' categories, even when the unit type allows them.
                If sQuestionAnswer = "Complete Unit" Or sQuestionAnswer = "Frame Only" Or sQuestionAnswer = "Sash Only" Or sQuestionAnswer = "Component Part Kit" Then
                    If Not bIsInteriorCasedOpening And Not bIsOtherMilenixItem And Not bIsOtherMilenixPart And Not bIsTestItem Then
                        Return True
                    End If
                End If

            Case "Parts Only"
                ' Both parts-only and field-service-only depend only on the account flag. They are
                ' True for every user except the listed accounts on the development server.
                If Not bIsFieldService Then
                    Return True
                Else
                    Return False
                End If

            Case "No Parts, Field Service Only"
                If Not bIsFieldService Then
                    Return True
                Else
                    Return False
                End If

            Case "Hardware"
                sHinging = GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Hinging", True, "")
                ' Any hinging answer other than "S", including a blank one, allows hardware.
                If sHinging <> "S" Then
                    Return True
                End If

            ' These part items are always available and do not depend on the unit type.
            Case "Stops/Operator Cover"
                Return True

            Case "Weatherstrip"
                Return True

            Case "Glazing Bead"
                Return True

            Case "Frame Components"
                Return True

            Case "Sash Components"
                Return True

            Case "PDL Kit"
                Return True

            Case "Interior Casing/Accessories"
                Return True

            Case "Parts"
                ' "Astragal Only" is matched with Contains, so "Stationary Astragal Only" is
                ' accepted as well.
                If sQuestionAnswer = "Parts" Or sQuestionAnswer = "Complete Unit" Or sQuestionAnswer = "Frame Only" Or sQuestionAnswer = "Sash Only" Or sQuestionAnswer = "Screen Only" Or sQuestionAnswer = "Combination Only" Or _
                            sQuestionAnswer = "Jambliner Only" Or sQuestionAnswer.Contains("Astragal Only") Then
                    Return True
                End If

            Case "Mull Kit"

                Dim bIsOtherMilenixVinyl As Boolean
                bIsOtherMilenixVinyl = CC_IsVinyl(SourceWindow)
                ' Vinyl windows never get a mull kit from this check.
                If Not bIsOtherMilenixVinyl Then
                    Dim iList As Integer = 0
                    Dim iWindowCount As Integer = 0

                    ' Each link up to the mull group list is checked for Nothing first. A missing
                    ' link leaves the window count at 0, so a mull kit is refused.
                    If Not SourceWindow.ParentWindowset Is Nothing AndAlso
                       Not SourceWindow.ParentWindowset.ParentWindowGroup Is Nothing AndAlso
                       Not SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups Is Nothing Then

                        For Each mgList As MullWindowGroups In SourceWindow.ParentWindowset.ParentWindowGroup.mullWindowGroups
                            iList += 1
                            For Each wID As Window In mgList.Windows
                                iWindowCount += 1
                            Next
                        Next
                    End If
                    ' A mull kit needs more than one window across all mull groups of the window
                    ' group, counted with repeats. For example, two groups of one window each
                    ' count as 2 and qualify.
                    If iWindowCount > 1 And (sQuestionAnswer = "Complete Unit" Or sQuestionAnswer = "Mull Kit") Then
                        Return True
                    End If
                End If

        End Select
    End Function

#End Region
End Class
