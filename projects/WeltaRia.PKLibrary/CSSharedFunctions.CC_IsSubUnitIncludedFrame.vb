' Answers yes/no questions about a window order by reading stored back-end answers from its
' top-level window. Every function first follows ParentWindow links up to the root and reads the
' Unit answers there. The sub-unit checks read Replacement Item when CC_IsFieldService reports
' field service, and Unit Type otherwise. When that answer is in a per-part list of accepted
' values, they pass the original window to the WindowDrawing library function
' DrawSubUnitDesignation_IsSubUnitIncluded for the final answer. The component-part checks decide
' from the answers alone, and some call each other, such as CC_IsComponentPartsExtCasing calling
' CC_IsComponentParts. Option Strict Off lets late-bound calls and implicit narrowing conversions
' compile.
Option Strict Off
Option Explicit On

Imports System.Math

Partial Public Class CSSharedFunctions
	Inherits VSAPKLibrary


    ''' <summary>
    ''' Frame sub-unit. A non-field-service Unit Type of Complete Unit returns True at once, without
    ''' the library call. A field-service Replacement Item of Complete Unit or Frame Only, or a Unit
    ''' Type of Frame Only, goes on to the library call. Any other answer, including an empty one,
    ''' returns False.
    ''' </summary>
    Public Shared Function CC_IsSubUnitIncludedFrame(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose: 	Determine if subunit is included
        '
        ' Inputs:   oWindow - the window 
        '**************************************************************

        Dim bFieldService As Boolean
        Dim sValue As String
        Dim oParentWindow As WeltaRia.Window

        ' The parameter is already typed as Window, so this test fails only when oWindow is
        ' Nothing. A Nothing window then returns False without ParentWindow ever being read.
        If TypeOf oWindow Is WeltaRia.Window Then
            oParentWindow = oWindow
            ' Answers live on the top-level window, so the loop follows ParentWindow until it is
            ' Nothing. A window with no parent is its own root and the loop body never runs.
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            sValue = ""
            ' Field service orders name the replaced part in Replacement Item, so that answer is
            ' read instead of Unit Type.
            If CC_IsFieldService(oParentWindow) Then
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True)
            Else
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True)
                ' This early return sits only on the non-field-service path. A field-service
                ' Replacement Item of Complete Unit still goes through the library check below.
                If sValue = "Complete Unit" Then Return True
            End If
            If sValue = "Complete Unit" Or sValue = "Frame Only" Then
                ' The library receives the original window rather than the root, so the final
                ' check is made for the window the caller asked about.
                Return oWindow.LibraryObject.RunPKLibraryClassFunction(220, "WindowDrawing", "DrawSubUnitDesignation_IsSubUnitIncluded", New Object() {oWindow})
            End If
        End If
        ' Reached for a Nothing window and for any answer outside the accepted list.
        Return False
    End Function

    ''' <summary>
    ''' Sash sub-unit: the accepted values are Complete Unit and Sash Only, with the same early
    ''' return for a non-field-service Complete Unit.
    ''' </summary>
    Public Shared Function CC_IsSubUnitIncludedSash(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose: 	Determine if subunit is included
        '
        ' Inputs:   oWindow - the window 
        '**************************************************************

        Dim bFieldService As Boolean
        Dim sValue As String
        Dim oParentWindow As WeltaRia.Window

        If TypeOf oWindow Is WeltaRia.Window Then
            oParentWindow = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            '   Process only once for the parent window.
            sValue = ""
            If CC_IsFieldService(oParentWindow) Then
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True)
            Else
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True)
                If sValue = "Complete Unit" Then Return True
            End If

            ' Example: a non-field-service Unit Type of Sash Only passes the early return and
            ' reaches the library call. Frame Only returns False here, although the frame check
            ' accepts it.
            If sValue = "Complete Unit" Or sValue = "Sash Only" Then
                Return oWindow.LibraryObject.RunPKLibraryClassFunction(220, "WindowDrawing", "DrawSubUnitDesignation_IsSubUnitIncluded", New Object() {oWindow})
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Glass sub-unit: Sash Only and Glass Only both reach the library call, so a sash-only order
    ''' counts glass as included when the library agrees.
    ''' </summary>
    Public Shared Function CC_IsSubUnitIncludedGlass(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose: 	Determine if subunit is included
        '
        ' Inputs:   oWindow - the window 
        '**************************************************************

        Dim bFieldService As Boolean
        Dim sValue As String
        Dim oParentWindow As WeltaRia.Window

        If TypeOf oWindow Is WeltaRia.Window Then
            oParentWindow = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            '   Process only once for the parent window.
            sValue = ""
            If CC_IsFieldService(oParentWindow) Then
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True)
            Else
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True)
                If sValue = "Complete Unit" Then Return True
            End If

            ' The library result is returned directly, so a False from it skips the stand-alone
            ' glass check below.
            If sValue = "Complete Unit" Or sValue = "Sash Only" Or sValue = "Glass Only" Then
                Return oWindow.LibraryObject.RunPKLibraryClassFunction(220, "WindowDrawing", "DrawSubUnitDesignation_IsSubUnitIncluded", New Object() {oWindow})
            End If

            ' Reached only when the answer matched none of the listed values. This check uses the
            ' original window rather than the root, and a stand-alone glass part returns True
            ' without the library call.
            If CC_IsStandAloneComponentPartsGlass(oWindow) = True Then Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Combination sub-unit: Frame Only and Combination Only are accepted next to Complete Unit,
    ''' mirroring the frame check with one extra value.
    ''' </summary>
    Public Shared Function CC_IsSubUnitIncludedCombo(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose: 	Determine if subunit is included
        '
        ' Inputs:   oWindow - the window 
        '**************************************************************

        Dim bFieldService As Boolean
        Dim sValue As String
        Dim oParentWindow As WeltaRia.Window

        If TypeOf oWindow Is WeltaRia.Window Then
            oParentWindow = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            '   Process only once for the parent window.
            sValue = ""
            If CC_IsFieldService(oParentWindow) Then
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True)
            Else
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True)
                If sValue = "Complete Unit" Then Return True
            End If

            If sValue = "Complete Unit" Or sValue = "Frame Only" Or sValue = "Combination Only" Then
                Return oWindow.LibraryObject.RunPKLibraryClassFunction(220, "WindowDrawing", "DrawSubUnitDesignation_IsSubUnitIncluded", New Object() {oWindow})
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Grille sub-unit. Besides the usual answers, a PDL kit makes the grille count, and one
    ''' field-service combination is excluded before the accepted-value test.
    ''' </summary>
    Public Shared Function CC_IsSubUnitIncludedGrille(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose: 	Determine if subunit is included
        '
        ' Inputs:   oWindow - the window 
        '**************************************************************

        Dim bFieldService As Boolean
        Dim bPDL As Boolean
        Dim sValue As String
        Dim sValueGrille As String
        Dim sGrilleApp As String
        Dim oParentWindow As WeltaRia.Window

        If TypeOf oWindow Is WeltaRia.Window Then
            oParentWindow = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            sValue = "" : sValueGrille = ""
            ' Component Part Type is read before the field-service branch, so a PDL Kit part type
            ' reaches the library check on either path.
            sValueGrille = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Component Part Type", True)

            '   Check PDL Kit
            bPDL = CC_IsComponentPartsPDLKit(oParentWindow)

            If CC_IsFieldService(oParentWindow) Then
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True)
                sGrilleApp = GetGrilleAppBackEndValue(oParentWindow.Grilleapp)
                ' Example: a field-service Replacement Item of Sash Only with a Wood Removable
                ' grille app returns False here. Without this check, Sash Only would pass the
                ' accepted-value test below.
                If sValue = "Sash Only" AndAlso sGrilleApp = "Wood Removable" Then Return False
            Else
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True)
                If sValue = "Complete Unit" Then Return True
            End If

            ' The PDL conditions do not depend on sValue, so a PDL kit reaches the library call
            ' even when Unit Type or Replacement Item matches no listed value.
            If sValue = "Complete Unit" Or sValue = "Sash Only" Or sValue = "Grille Only" Or bPDL = True Or sValueGrille = "PDL Kit" Then
                Return oWindow.LibraryObject.RunPKLibraryClassFunction(220, "WindowDrawing", "DrawSubUnitDesignation_IsSubUnitIncluded", New Object() {oWindow})
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Jambliner sub-unit: Frame Only and Jambliner Only are accepted, and Sash Only counts only
    ''' outside field service when a jambliner is chosen.
    ''' </summary>
    Public Shared Function CC_IsSubUnitIncludedJambliner(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose: 	Determine if subunit is included
        '
        ' Inputs:   oWindow - the window 
        '**************************************************************

        Dim bFieldService As Boolean
        Dim sValue As String
        Dim sJamblinerValue As String
        Dim oParentWindow As WeltaRia.Window

        If TypeOf oWindow Is WeltaRia.Window Then
            oParentWindow = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            '   Process only once for the parent window.
            sValue = ""
            If CC_IsFieldService(oParentWindow) Then
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True)
            Else
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True)
                If sValue = "Complete Unit" Then Return True
            End If
            ' The Jambliner answer comes from the Hardware-Accessories group and matters only in
            ' the Sash Only clause below.
            sJamblinerValue = GetQuestionCurrentBackEndValue(oParentWindow, "Hardware-Accessories", "Jambliner", True)

            ' The last clause accepts a non-field-service Sash Only unit whose Jambliner answer is
            ' neither empty nor No Jambliner. A field-service Replacement Item of Sash Only never
            ' passes, since the clause requires CC_IsFieldService to be False.
            If sValue = "Complete Unit" Or sValue = "Frame Only" Or sValue = "Jambliner Only" _
            Or (sJamblinerValue <> "No Jambliner" And sJamblinerValue <> "" And sValue = "Sash Only" And (CC_IsFieldService(oParentWindow) = False)) Then
                Return oWindow.LibraryObject.RunPKLibraryClassFunction(220, "WindowDrawing", "DrawSubUnitDesignation_IsSubUnitIncluded", New Object() {oWindow})
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Head and sill track sub-unit: Frame Only and Head / Sill Track Only are accepted next to
    ''' Complete Unit.
    ''' </summary>
    Public Shared Function CC_IsSubUnitIncludedHeadSillTrack(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose: 	Determine if subunit is included
        '
        ' Inputs:   oWindow - the window 
        '**************************************************************

        Dim bFieldService As Boolean
        Dim sValue As String
        Dim oParentWindow As WeltaRia.Window

        If TypeOf oWindow Is WeltaRia.Window Then
            oParentWindow = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            '   Process only once for the parent window.
            sValue = ""
            If CC_IsFieldService(oParentWindow) Then
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True)
            Else
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True)
                If sValue = "Complete Unit" Then Return True
            End If

            If sValue = "Complete Unit" Or sValue = "Frame Only" Or sValue = "Head / Sill Track Only" Then
                Return oWindow.LibraryObject.RunPKLibraryClassFunction(220, "WindowDrawing", "DrawSubUnitDesignation_IsSubUnitIncluded", New Object() {oWindow})
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Astragal sub-unit: only Complete Unit and Astragal Only are accepted, so a Frame Only order
    ''' returns False.
    ''' </summary>
    Public Shared Function CC_IsSubUnitIncludedAstragal(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose: 	Determine if subunit is included
        '
        ' Inputs:   oWindow - the window 
        '**************************************************************

        Dim bFieldService As Boolean
        Dim sValue As String
        Dim oParentWindow As WeltaRia.Window

        If TypeOf oWindow Is WeltaRia.Window Then
            oParentWindow = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            '   Process only once for the parent window.
            sValue = ""
            If CC_IsFieldService(oParentWindow) Then
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True)
            Else
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True)
                If sValue = "Complete Unit" Then Return True
            End If

            If sValue = "Complete Unit" Or sValue = "Astragal Only" Then
                Return oWindow.LibraryObject.RunPKLibraryClassFunction(220, "WindowDrawing", "DrawSubUnitDesignation_IsSubUnitIncluded", New Object() {oWindow})
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Mull kit sub-unit. Unlike the other sub-unit checks, the non-field-service path returns True
    ''' without the library call for Frame Only and Mull Kit as well as Complete Unit. Any other
    ''' Unit Type then fails the test below too, so only the field-service path reaches the library
    ''' check.
    ''' </summary>
    Public Shared Function CC_IsSubUnitIncludedMullKit(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose: 	Determine if subunit is included
        '
        ' Inputs:   oWindow - the window 
        '**************************************************************

        Dim bFieldService As Boolean
        Dim sValue As String
        Dim oParentWindow As WeltaRia.Window

        If TypeOf oWindow Is WeltaRia.Window Then
            oParentWindow = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            '   Process only once for the parent window.
            sValue = ""
            If CC_IsFieldService(oParentWindow) Then
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True)
            Else
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True)
                If sValue = "Complete Unit" Or sValue = "Frame Only" Or sValue = "Mull Kit" Then Return True
            End If

            If sValue = "Complete Unit" Or sValue = "Frame Only" Or sValue = "Mull Kit" Then
                Return oWindow.LibraryObject.RunPKLibraryClassFunction(220, "WindowDrawing", "DrawSubUnitDesignation_IsSubUnitIncluded", New Object() {oWindow})
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Component-part sub-unit. No answer returns early here, so even a non-field-service kit goes
    ''' through the library call. Complete Unit and the single-part answers return False.
    ''' </summary>
    Public Shared Function CC_IsSubUnitIncludedComponentParts(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose:  Determine if subunit is included
        '
        ' Inputs:   oWindow - the window 
        '**************************************************************

        Dim bFieldService As Boolean
        Dim sValue As String
        Dim oParentWindow As WeltaRia.Window

        If TypeOf oWindow Is WeltaRia.Window Then
            oParentWindow = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            '   Process only once for the parent window.
            sValue = ""
            If CC_IsFieldService(oParentWindow) Then
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item", True)
            Else
                sValue = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type", True)
            End If

            ' Spring Screen Conversion Kit is accepted on both paths here, unlike
            ' CC_IsComponentParts, which accepts it only outside field service.
            If sValue = "Component Part Kit" Or sValue = "Spring Screen Conversion Kit" Then
                Return oWindow.LibraryObject.RunPKLibraryClassFunction(220, "WindowDrawing", "DrawSubUnitDesignation_IsSubUnitIncluded", New Object() {oWindow})
            End If
        End If
        Return False
    End Function

    ''' <summary>
    ''' Reads Unit Type and Replacement Item without the trailing True argument that the sub-unit
    ''' checks pass, and sets the function's return variable. When neither Sill Only rule matches,
    ''' the function ends with the default False.
    ''' </summary>
    Public Shared Function CC_IsComponentPartsSillOnly(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose:  To determine if the component part is a sill only
        '
        ' Inputs:   oWindow - the current window 
        '**************************************************************

        Dim bFieldService As Boolean
        Dim sComponentPart, sReplacementItem As String
        Dim oParentWindow As Window

        '   Check Unit and Replacement Item
        If TypeOf oWindow Is WeltaRia.Window Then
            oParentWindow = oWindow
            '   Get Parent Window
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            sComponentPart = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type")
            sReplacementItem = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item")
            bFieldService = CC_IsFieldService(oParentWindow)

            '   Check non Service component parts Sill Only
            If sComponentPart = "Sill Only" And bFieldService = False Then
                ' Unit Type counts only outside field service. Example: a Unit Type of Sill Only
                ' on a field-service order falls through to the Replacement Item rule instead.
                CC_IsComponentPartsSillOnly = True
                Exit Function
            End If

            '   Check Service component parts Sill Only
            If bFieldService = True And sReplacementItem = "Sill Only" Then
                CC_IsComponentPartsSillOnly = True
                Exit Function
            End If
        End If
    End Function

    ''' <summary>
    ''' Only windows of type AWindow are examined. Any other window, and Nothing, leaves the default
    ''' False.
    ''' </summary>
    Public Shared Function CC_IsComponentPartsService(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose: 	Determines if the window is a Component part service
        ' Inputs:   oWindow - the window 
        '**************************************************************

        Dim bFieldService As Boolean
        Dim sReplacementItem As String
        Dim oParentWindow As WeltaRia.Window

        If TypeOf oWindow Is WeltaRia.AWindow Then
            oParentWindow = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            ' Outside field service the result stays False without Replacement Item being read. In
            ' field service, Component Part Kit or Parts makes it True.
            bFieldService = CC_IsFieldService(oParentWindow)
            If bFieldService = True Then
                sReplacementItem = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item")
                If sReplacementItem = "Component Part Kit" Or sReplacementItem = "Parts" Then
                    CC_IsComponentPartsService = True
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' Outside field service, Unit Type must be Component Part Kit, Spring Screen Conversion Kit or
    ''' Parts. In field service, Replacement Item must be Component Part Kit or Parts, so a
    ''' conversion kit counts only outside field service.
    ''' </summary>
    Public Shared Function CC_IsComponentParts(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose: 	Determines if the window is a Component part
        ' Inputs:   oWindow - the window 
        '**************************************************************

        Dim bFieldService As Boolean
        Dim sComponentPart, sReplacementItem As String
        Dim oParentWindow As WeltaRia.Window

        If TypeOf oWindow Is WeltaRia.AWindow Then
            oParentWindow = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            sComponentPart = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type")
            sReplacementItem = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item")
            bFieldService = CC_IsFieldService(oParentWindow)

            If (sComponentPart = "Component Part Kit" Or sComponentPart = "Spring Screen Conversion Kit" Or sComponentPart = "Parts") And bFieldService = False Then
                CC_IsComponentParts = True
            ElseIf bFieldService = True And (sReplacementItem = "Component Part Kit" Or sReplacementItem = "Parts") Then
                CC_IsComponentParts = True
            End If
        End If
    End Function

    ''' <summary>
    ''' No field-service test applies here: a Hardware answer in either Component Part Type or
    ''' Replacement Component Part Type is enough.
    ''' </summary>
    Public Shared Function CC_IsComponentPartsHardware(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose: 	Determines if the window is a Component part Hardware
        ' Inputs:   oWindow - the window 
        '**************************************************************

        Dim sComponentPartType, sComponentPart, sReplacementComponentPartType As String
        Dim bComponentParts As Boolean
        Dim oParentWindow As WeltaRia.Window

        If TypeOf oWindow Is WeltaRia.AWindow Then
            oParentWindow = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            ' All answers are read from the root, so a child window is judged by the top-level
            ' order's part type.
            sComponentPartType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Component Part Type")
            sComponentPart = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Unit Type")
            sReplacementComponentPartType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Component Part Type")
            bComponentParts = CC_IsComponentParts(oParentWindow)

            If sComponentPartType = "Hardware" Then
                CC_IsComponentPartsHardware = True
            ElseIf sReplacementComponentPartType = "Hardware" Then
                CC_IsComponentPartsHardware = True
            End If
        End If
    End Function

    ''' <summary>
    ''' The result turns on Replacement Component Part Type being Hardware. An order with Hardware
    ''' only in Component Part Type returns False here, though CC_IsComponentPartsHardware returns
    ''' True for it.
    ''' </summary>
    Public Shared Function CC_IsComponentPartsHardwareService(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose: 	Determine if the window is Component part Hardware Service
        ' Inputs:   oWindow - the window 
        '**************************************************************

        Dim sComponentPart, sReplacementItem As String
        Dim bComponentParts As Boolean
        Dim oParentWindow As WeltaRia.Window

        If TypeOf oWindow Is WeltaRia.AWindow Then
            oParentWindow = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            '   Process once for the parent window
            sComponentPart = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Component Part Type")
            sReplacementItem = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Item")
            bComponentParts = CC_IsComponentPartsService(oWindow)
            If sComponentPart = "Hardware" Then
                CC_IsComponentPartsHardwareService = True
            End If
        End If
    End Function

    ''' <summary>
    ''' Applies the same Hardware test as CC_IsComponentPartsHardware, then requires the Component
    ''' Part answer to be none of the four balance parts listed below. A balance part, or no
    ''' Hardware answer, falls through to the default False.
    ''' </summary>
    Public Shared Function CC_IsComponentPartsHardwareNoGlass(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose:  Determines if the window is hardware but not Glass
        ' Inputs:   oWindow - the active window
        '**************************************************************

        Dim sComponentPart, sComponentPartType, sReplacementComponentPartType As String
        Dim bComponentParts As Boolean
        Dim oParentWindow As WeltaRia.Window

        If TypeOf oWindow Is WeltaRia.AWindow Then
            oParentWindow = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            sComponentPart = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Component Part")
            sComponentPartType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Component Part Type")
            sReplacementComponentPartType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Component Part Type")
            bComponentParts = CC_IsComponentParts(oParentWindow)

            '   Type is hardware except glass
            If (sComponentPartType = "Hardware" Or sReplacementComponentPartType = "Hardware") Then
                ' Each nested test rejects one balance part name. Example: Hardware with Balance
                ' Top Sash RH stops at the second test and returns False, while an empty Component
                ' Part passes all four and returns True.
                If Not sComponentPart = "Balance Top Sash LH" Then
                    If Not sComponentPart = "Balance Top Sash RH" Then
                        If Not sComponentPart = "Balance Bottom Sash LH" Then
                            If Not sComponentPart = "Balance Bottom Sash RH" Then
                                Return True
                            End If
                        End If
                    End If
                End If
            End If
        End If
    End Function

    ''' <summary>
    ''' True when either part-type answer is Exterior Casing/Accessories, or when
    ''' CC_IsLinealExteriorCasing reports a lineal exterior casing on the root.
    ''' </summary>
    Public Shared Function CC_IsComponentPartsExtCasing(ByVal oWindow As WeltaRia.Window) As Boolean
        '**************************************************************
        ' Purpose: 	Determines if the window is a Exterior Casing Component part
        ' Inputs:   oWindow - the window 
        '**************************************************************

        Dim sComponentPartType, sReplacementComponentPartType, sComponentPart As String
        Dim bExCasing, bComponentParts As Boolean
        Dim oParentWindow As WeltaRia.Window

        If TypeOf oWindow Is WeltaRia.AWindow Then
            oParentWindow = oWindow
            Do Until oParentWindow.ParentWindow Is Nothing
                oParentWindow = oParentWindow.ParentWindow
            Loop

            sComponentPartType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Component Part Type")
            bExCasing = CC_IsLinealExteriorCasing(oParentWindow)
            sReplacementComponentPartType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Replacement Component Part Type")
            bComponentParts = CC_IsComponentParts(oParentWindow)

            ' When the first read of Component Part Type is empty and CC_IsComponentParts is True,
            ' the answer is read again with the final argument False before the comparison.
            If sComponentPartType = "" And bComponentParts = True Then
                sComponentPartType = GetQuestionCurrentBackEndValue(oParentWindow, "Unit", "Component Part Type", False)
            End If

            If sComponentPartType = "Exterior Casing/Accessories" Or sReplacementComponentPartType = "Exterior Casing/Accessories" Then
                Return True
            End If

            ' CC_IsLinealExteriorCasing was evaluated above on the root and gives a separate route
            ' to True, used only after the part-type answers fail.
            If bExCasing = True Then
                Return True
            End If

            ' Explicit False for AWindow windows. Other windows, including Nothing, reach End
            ' Function, which also returns the default False.
            Return False
        End If

    End Function

End Class
