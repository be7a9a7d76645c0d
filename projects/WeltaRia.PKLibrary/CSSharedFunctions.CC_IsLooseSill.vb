' Answers yes/no questions about what a dialog window is configuring, each taking a Window and
' returning False when that window is Nothing. Most checks first look for fixed text in the name
' of the window's ParentWindowset. They then climb the ParentWindow chain to the topmost window
' and read its "Unit" answers through GetQuestionCurrentBackEndValue. CC_IsFieldService or
' CC_IsComponentPartsService on that top window decides which answer is compared, and several
' checks also accept "Parts" in "Unit Type" with a matching part type. No state is kept between
' calls, so they can be called in any order.
Partial Public Class CSSharedFunctions
    Inherits VSAPKLibrary

#Region " VSA Dialog Vignette Functions "
#Region "UnitVariable Questions"
    'Specification : Unit Variable Functions 

#Region "Loose Sill"

    ''' <summary>
    ''' True only when the top window describes a sill-only unit: under field service the
    ''' "Replacement Item" answer must be "Sill Only", otherwise the "Unit Type" answer must be.
    ''' </summary>
    Public Shared Function CC_IsLooseSill(ByVal oWindow As Window) As Boolean
        ' A Nothing window skips every lookup and falls through to the final Return False.
        If Not oWindow Is Nothing Then
            Dim oModule As Window = oWindow
            ' Questions are read from the topmost window, so the loop follows ParentWindow until
            ' it is Nothing; a window with no parent is its own top.
            Do While Not oModule.ParentWindow Is Nothing
                oModule = oModule.ParentWindow
            Loop
            ' Read before the branch, but only the non-field-service branch compares it.
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Unit Type", True, "")
            ' The service kind decides which question holds the item: field service records it in
            ' "Replacement Item", other services in "Unit Type".
            If CC_IsFieldService(oModule) Then
                Dim sReplaceItem As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Item", True, "")
                ' A whole-value comparison, not a substring test: "Sill Only" returns True, while
                ' "Head / Sill Track Only" reaches the final False.
                If sReplaceItem = "Sill Only" Then
                    Return True
                End If
            Else
                If sUnitType = "Sill Only" Then
                    Return True
                End If
            End If
        End If
        ' Reached for a Nothing window, for a value that does not match, and for a field-service
        ' unit whose "Replacement Item" differs even when its "Unit Type" would match.
        Return False
    End Function

#End Region

#Region " Loose Head/Sill Track "
    ''' <summary>
    ''' Same shape as CC_IsLooseSill, with "Head / Sill Track Only" as the value that must equal the
    ''' "Replacement Item" answer (field service) or the "Unit Type" answer (otherwise).
    ''' </summary>
    Public Shared Function CC_IsLooseHeadSillTrack(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then

            Dim oModule As Window = oWindow
            Do While Not oModule.ParentWindow Is Nothing
                oModule = oModule.ParentWindow
            Loop

            Dim sReplaceItem As String
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Unit Type", True, "")

            If CC_IsFieldService(oModule) Then
                sReplaceItem = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Item", True, "")
                If sReplaceItem = "Head / Sill Track Only" Then
                    Return True
                End If
            Else
                If sUnitType = "Head / Sill Track Only" Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function

#End Region

#Region " Loose Jambliner Part No "

    ''' <summary>
    ''' Unlike the sill checks, this one looks for "Jambliner Only" anywhere in the answer, so a
    ''' longer value containing that text also returns True.
    ''' </summary>
    Public Shared Function CC_IsLooseJambliner(ByVal oWindow As Window) As Boolean

        If (oWindow IsNot Nothing) Then
            Dim oModule As Window = oWindow
            Do While (oModule.ParentWindow IsNot Nothing)
                oModule = oModule.ParentWindow
            Loop

            Dim sReplaceItem As String
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Unit Type", True, "")

            If CC_IsFieldService(oModule) Then
                sReplaceItem = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Item", True, "")
                ' String.Contains is a substring test, so an answer such as "Left Jambliner Only"
                ' matches as well as "Jambliner Only".
                If sReplaceItem.Contains("Jambliner Only") Then
                    Return True
                End If
            Else
                If sUnitType.Contains("Jambliner Only") Then
                    Return True
                End If
            End If
        End If
        Return False

    End Function

#End Region

#Region " Is Spring Screen Conversion Kit "
    ''' <summary>
    ''' Same pattern again, returning True when the item answer for the service kind equals "Spring
    ''' Screen Conversion Kit".
    ''' </summary>
    Public Shared Function CC_IsSpringScreenConversionKit(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then
            Dim oModule As Window = oWindow
            Do While Not oModule.ParentWindow Is Nothing
                oModule = oModule.ParentWindow
            Loop
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Unit Type", True, "")
            If CC_IsFieldService(oModule) Then
                Dim sReplaceItem As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Item", True, "")
                If sReplaceItem = "Spring Screen Conversion Kit" Then
                    Return True
                End If
            Else
                If sUnitType = "Spring Screen Conversion Kit" Then
                    Return True
                End If
            End If
        End If
        Return False
    End Function
#End Region

#Region "Stand Alone Component Parts Coil Stock"
    ''' <summary>
    ''' Decided only by the name of the window's ParentWindowset, with no question lookups: True
    ''' when that name contains "Coil Stock". AndAlso stops at the first Nothing, so Name is never
    ''' read from a missing windowset.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsCoilStock(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Coil Stock") Then
            Return True
        End If
        Return False
    End Function
#End Region

#Region "Stand Alone Component Parts Clips"

    ''' <summary>
    ''' Name-only check like the coil stock one, matching "Clips" anywhere in the windowset name.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsClips(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Clips") Then
            Return True
        End If
        Return False
    End Function
#End Region

#Region "StandAlone Component Parts for Screws "

    ''' <summary>
    ''' Name-only check matching "Screws" anywhere in the windowset name.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsScrews(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Screws") Then
            Return True
        End If
        Return False

    End Function
#End Region

#Region "StandAlone Component Part Silicone"

    ''' <summary>
    ''' Name-only check like its neighbours, with no fallback to the top window's Unit answers.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsSilicone(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("SiliconeXX") Then
            Return True
        End If
        Return False
    End Function

#End Region

#Region "StandAlone Component Part for Sealants"

    ''' <summary>
    ''' Name-only check matching "Sealants" anywhere in the windowset name.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsSealants(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Sealants") Then
            Return True
        End If
        Return False

    End Function
#End Region

#Region "Stand Alone Component Parts for Wood Parts"

    ''' <summary>
    ''' Accepted in two ways: by a windowset named for a single wood part, or by field-service
    ''' answers of "Parts" in "Replacement Item" and "Wood Part" in "Replacement Component Part
    ''' Type" on the top window.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsWoodPart(ByVal oWindow As Window) As Boolean

        If (oWindow IsNot Nothing) Then
            ' "Wood Parts" itself contains "Wood Part", so the second test is what rejects it: a
            ' set named "Wood Part" passes, one named "Wood Parts" does not.
            If (oWindow.ParentWindowset IsNot Nothing) AndAlso (oWindow.ParentWindowset.Name.Contains("Wood Part") And (Not oWindow.ParentWindowset.Name.Contains("Wood Parts"))) Then
                Return True
            End If

            Dim oModule As Window = oWindow
            Do While (oModule.ParentWindow IsNot Nothing)
                oModule = oModule.ParentWindow
            Loop
            ' sComponentPartTypeUnit holds the "Replacement Item" answer and sServiceUnit the
            ' "Replacement Component Part Type" answer; the test below relies on that pairing.
            Dim sComponentPartTypeUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Item", True, "")
            Dim sServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Component Part Type", True, "")
            ' Only field service is checked here; under any other service the name test above is
            ' the sole way to return True.
            If CC_IsFieldService(oModule) Then
                If (sComponentPartTypeUnit = "Parts") And (sServiceUnit = "Wood Part") Then
                    Return True
                End If
            End If

        End If
        Return False
    End Function

#End Region

#Region "Stand Alone Component Parts for Stain"

    ''' <summary>
    ''' Name-only check matching "Stain", so a set whose name also contains "Paint" passes here, in
    ''' CC_IsStandAloneComponentPartsPaint and in CC_IsStandAloneComponentPartsPaintStain alike.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsStain(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Stain") Then
            Return True
        End If
        Return False
    End Function
#End Region

#Region "Stand Alone Component Parts for Paint"
    ''' <summary>
    ''' Name-only check matching "Paint" anywhere in the windowset name.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsPaint(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Paint") Then
            Return True
        End If
        Return False
    End Function
#End Region

#Region "Stand Alone Component Parts for Paint and Stain"

    ''' <summary>
    ''' Needs both words in the set name, or a "Paint/Stain" part type among the top window's Unit
    ''' answers.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsPaintStain(ByVal oWindow As Window) As Boolean

        If Not oWindow Is Nothing Then

            ' Both substrings must be present, in either order: "Paint and Stain" and "Stain /
            ' Paint" pass, while "Paint" alone does not.
            If Not oWindow.ParentWindowset Is Nothing AndAlso (oWindow.ParentWindowset.Name.Contains("Paint") And oWindow.ParentWindowset.Name.Contains("Stain")) Then
                Return True
            End If

            Dim oModule As Window = oWindow
            Do While Not oModule.ParentWindow Is Nothing
                oModule = oModule.ParentWindow
            Loop
            Dim sPartUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Item", True, "")
            Dim sServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Component Part Type", True, "")
            Dim sSecondServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Component Part Type", True, "")
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Unit Type", True, "")
            ' Field-service route: "Replacement Item" must be "Parts" and "Replacement Component
            ' Part Type" must be "Paint/Stain".
            If CC_IsFieldService(oModule) Then
                If (sPartUnit = "Parts") Then
                    If (sServiceUnit = "Paint/Stain") Then
                        Return True
                    End If
                End If
            End If
            ' Not an Else of the field-service test, so it runs for every service kind: a top
            ' window with "Unit Type" = "Parts" and "Component Part Type" = "Paint/Stain" returns
            ' True even when CC_IsFieldService is False.
            If (sUnitType = "Parts") Then
                If (sServiceUnit = "Paint/Stain") Or (sSecondServiceUnit = "Paint/Stain") Then
                    Return True
                End If
            End If

        End If
        Return False
    End Function
#End Region

#Region "Stand Alone Component Parts for Primed latex"
    ''' <summary>
    ''' Narrower than the paint-and-stain name test: the set name must contain both "Paint" and
    ''' "Stain", and this window's own "Finish Type" answer under "Component Parts" must contain
    ''' "Primed Latex". The finish type is read from oWindow itself, and the ParentWindow chain is
    ''' not climbed.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsPrimedLatex(ByVal oWindow As Window) As Boolean
        Dim sFinishType As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Finish Type", True, "")
        If Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing AndAlso (oWindow.ParentWindowset.Name.Contains("Paint") And oWindow.ParentWindowset.Name.Contains("Stain") And sFinishType.Contains("Primed Latex")) Then
            Return True
        End If
        Return False
    End Function
#End Region

#Region "Stand Alone Component Parts for K-Kron"
    ''' <summary>
    ''' Same rule as CC_IsStandAloneComponentPartsPrimedLatex with "K-Kron" as the finish text; both
    ''' return True together only when the finish type contains both texts.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsKKron(ByVal oWindow As Window) As Boolean
        Dim sFinishType As String = GetQuestionCurrentBackEndValue(oWindow, "Component Parts", "Finish Type", True, "")
        If Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing AndAlso (oWindow.ParentWindowset.Name.Contains("Paint") And oWindow.ParentWindowset.Name.Contains("Stain") And sFinishType.Contains("K-Kron")) Then
            Return True
        End If
        Return False
    End Function
#End Region

#Region "Stand Alone Component Parts for Hinges"

    Public Shared Function CC_IsStandAloneComponentPartsHinges(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            ' "Door Hinges" contains "Hinges", so a door hinges set passes here as well as in
            ' CC_IsStandAloneComponentPartsDoorHinges.
            If Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Hinges") Then
                Return True
            End If

            Dim oModule As Window = oWindow
            Do While Not oModule.ParentWindow Is Nothing
                oModule = oModule.ParentWindow
            Loop

            ' The gate here is CC_IsComponentPartsService rather than CC_IsFieldService, and
            ' unlike the door and window hardware checks there is no separate "Unit Type" =
            ' "Parts" route.
            If CC_IsComponentPartsService(oModule) Then
                Dim sPartUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Item", True, "")
                Dim sServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Component Part Type", True, "")
                Dim sSecondServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Component Part Type", True, "")

                ' Both answers must match: "Replacement Item" = "Parts" and "Replacement Component
                ' Part Type" = "Hinges".
                If (sPartUnit = "Parts") Then
                    If (sServiceUnit = "Hinges") Then
                        Return True
                    End If
                End If
            End If
        End If

        Return False
    End Function

#End Region

#Region "Stand Alone Component Parts for Door Handle Sets"

    ''' <summary>
    ''' Three routes, tried in order: the set name contains "Door Handle Sets"; a component-parts
    ''' service has "Replacement Item" = "Parts" and "Replacement Component Part Type" = "Door
    ''' Handle Sets"; or "Unit Type" = "Parts" with either part-type answer equal to "Door Handle
    ''' Sets".
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsDoorHandleSets(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            If Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Door Handle Sets") Then
                Return True
            End If

            Dim oModule As Window = oWindow
            Do While Not oModule.ParentWindow Is Nothing
                oModule = oModule.ParentWindow
            Loop
            Dim sServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Component Part Type", True, "")
            Dim sSecondServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Component Part Type", True, "")
            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Unit Type", True, "")
            If CC_IsComponentPartsService(oModule) Then
                ' Read only inside the component-parts branch, since no other route uses it.
                Dim sComponentPartTypeUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Item", True, "")
                If (sComponentPartTypeUnit = "Parts") And (sServiceUnit = "Door Handle Sets") Then
                    Return True
                End If
            End If

            ' AndAlso skips the part-type comparisons when "Unit Type" is not "Parts"; the inner
            ' Or accepts a match in either the replacement question or the plain "Component Part
            ' Type" question.
            If (sUnitType = "Parts") AndAlso ((sServiceUnit = "Door Handle Sets") Or (sSecondServiceUnit = "Door Handle Sets")) Then
                Return True
            End If

        End If

        Return False
    End Function
#End Region
#Region "StandAlone Component For Window Operating Hardware"
    ''' <summary>
    ''' Same three routes as CC_IsStandAloneComponentPartsDoorHandleSets, but the name must contain
    ''' "Window Operating/Locking Hardware" while the answers must equal "Window Operating
    ''' Hardware", so the two texts differ.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsWindowOpHrdw(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            If Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Window Operating/Locking Hardware") Then
                Return True
            End If

            Dim oModule As Window = oWindow
            Do While Not oModule.ParentWindow Is Nothing
                oModule = oModule.ParentWindow
            Loop

            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Unit Type", True, "")
            Dim sComponentPartTypeUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Item", True, "")
            Dim sServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Component Part Type", True, "")
            Dim sSecondServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Component Part Type", True, "")
            If CC_IsComponentPartsService(oModule) Then
                If (sComponentPartTypeUnit = "Parts") And (sServiceUnit = "Window Operating Hardware") Then
                    Return True
                End If
            End If

            ' Runs whatever the service kind, because it follows the component-parts test rather
            ' than sitting in its Else.
            If (sUnitType = "Parts") AndAlso ((sServiceUnit = "Window Operating Hardware") Or (sSecondServiceUnit = "Window Operating Hardware")) Then
                Return True
            End If


        End If
        Return False

    End Function

#End Region

#Region "StandAlone Component Part Weatherstrip"

    ''' <summary>
    ''' Name-only and broad: any set whose name contains "Weatherstrip", including "Door
    ''' Weatherstrip" and "Window Weatherstrip", returns True.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsWstp(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing AndAlso Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Weatherstrip") Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Same three routes as the door handle check, with "Door Weatherstrip" as the text; a "Window
    ''' Weatherstrip" set fails the name test and needs the answers to match.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsDoorWeatherstrip(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            If Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Door Weatherstrip") Then
                Return True
            End If

            Dim oModule As Window = oWindow
            Do While Not oModule.ParentWindow Is Nothing
                oModule = oModule.ParentWindow
            Loop

            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Unit Type", True, "")
            Dim sComponentPartTypeUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Item", True, "")
            Dim sServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Component Part Type", True, "")
            Dim sSecondServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Component Part Type", True, "")

            If CC_IsComponentPartsService(oModule) Then
                If (sComponentPartTypeUnit = "Parts") And (sServiceUnit = "Door Weatherstrip") Then
                    Return True
                End If
            End If

            If (sUnitType = "Parts") AndAlso ((sServiceUnit = "Door Weatherstrip") Or (sSecondServiceUnit = "Door Weatherstrip")) Then
                Return True
            End If
        End If
        Return False
    End Function

#End Region

#Region "StandAlone Component Part Weatherstrip"

    ''' <summary>
    ''' Mirror of the door weatherstrip check, using "Window Weatherstrip" for both the set name and
    ''' the part-type answers.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsWindowWeatherstrip(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            If Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Window Weatherstrip") Then
                Return True
            End If

            Dim oModule As Window = oWindow
            Do While Not oModule.ParentWindow Is Nothing
                oModule = oModule.ParentWindow
            Loop

            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Unit Type", True, "")
            Dim sComponentPartTypeUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Item", True, "")
            Dim sServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Component Part Type", True, "")
            Dim sSecondServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Component Part Type", True, "")

            If CC_IsComponentPartsService(oModule) Then
                If (sComponentPartTypeUnit = "Parts") And (sServiceUnit = "Window Weatherstrip") Then
                    Return True
                End If
            End If

            If (sUnitType = "Parts") AndAlso ((sServiceUnit = "Window Weatherstrip") Or (sSecondServiceUnit = "Window Weatherstrip")) Then
                Return True
            End If

        End If
        Return False
    End Function

#End Region

#Region "Stand-Alone Component Part Misc. Door Hardware"
    ''' <summary>
    ''' Same three-route rule with "Misc. Door Hardware"; the period is part of the text and must be
    ''' present for a match.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsMiscDoorHardware(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            If Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Misc. Door Hardware") Then
                Return True
            End If

            Dim oModule As Window = oWindow
            Do While Not oModule.ParentWindow Is Nothing
                oModule = oModule.ParentWindow
            Loop

            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Unit Type", True, "")
            Dim sComponentPartTypeUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Item", True, "")
            Dim sServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Component Part Type", True, "")
            Dim sSecondServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Component Part Type", True, "")

            If CC_IsComponentPartsService(oModule) Then
                If (sComponentPartTypeUnit = "Parts") And (sServiceUnit = "Misc. Door Hardware") Then
                    Return True
                End If
            End If

            If (sUnitType = "Parts") AndAlso ((sServiceUnit = "Misc. Door Hardware") Or (sSecondServiceUnit = "Misc. Door Hardware")) Then
                Return True
            End If

        End If
        Return False
    End Function
#End Region

#Region "Stand-Alone Component Part Misc. Window Hardware"
    ''' <summary>
    ''' Same three-route rule with "Misc. Window Hardware" for the set name, the component-parts
    ''' answer and either part-type answer under "Parts".
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsMiscWindowHardware(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            If Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Misc. Window Hardware") Then
                Return True
            End If

            Dim oModule As Window = oWindow
            Do While Not oModule.ParentWindow Is Nothing
                oModule = oModule.ParentWindow
            Loop

            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Unit Type", True, "")
            Dim sComponentPartTypeUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Item", True, "")
            Dim sServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Component Part Type", True, "")
            Dim sSecondServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Component Part Type", True, "")

            If CC_IsComponentPartsService(oModule) Then
                If (sComponentPartTypeUnit = "Parts") And (sServiceUnit = "Misc. Window Hardware") Then
                    Return True
                End If
            End If

            If (sUnitType = "Parts") AndAlso ((sServiceUnit = "Misc. Window Hardware") Or (sSecondServiceUnit = "Misc. Window Hardware")) Then
                Return True
            End If

        End If
        Return False
    End Function
#End Region

#Region "Stand Alone Component Part Door Hinges"

    ''' <summary>
    ''' Same three-route rule with "Door Hinges"; a set that passes the name test here also passes
    ''' CC_IsStandAloneComponentPartsHinges.
    ''' </summary>
    Public Shared Function CC_IsStandAloneComponentPartsDoorHinges(ByVal oWindow As Window) As Boolean
        If Not oWindow Is Nothing Then

            If Not oWindow.ParentWindowset Is Nothing AndAlso oWindow.ParentWindowset.Name.Contains("Door Hinges") Then
                Return True
            End If

            Dim oModule As Window = oWindow
            Do While Not oModule.ParentWindow Is Nothing
                oModule = oModule.ParentWindow
            Loop

            Dim sUnitType As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Unit Type", True, "")
            Dim sComponentPartTypeUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Item", True, "")
            Dim sServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Replacement Component Part Type", True, "")
            Dim sSecondServiceUnit As String = GetQuestionCurrentBackEndValue(oModule, "Unit", "Component Part Type", True, "")

            If CC_IsComponentPartsService(oModule) Then
                If (sComponentPartTypeUnit = "Parts") And (sServiceUnit = "Door Hinges") Then
                    Return True
                End If
            End If

            ' For example, "Unit Type" = "Parts", an empty "Replacement Component Part Type" and
            ' "Component Part Type" = "Door Hinges" return True, whatever the service kind.
            If (sUnitType = "Parts") AndAlso ((sServiceUnit = "Door Hinges") Or (sSecondServiceUnit = "Door Hinges")) Then
                Return True
            End If

        End If
        Return False
    End Function

#End Region

#End Region '#Region "Unit Variable"

#End Region

End Class
