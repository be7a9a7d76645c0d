' Adds window-drawing parameters on top of the base class. After the inherited GetParameters fills
' DrawingInfo, this override works out frame, sash, grille and mull texture image paths and frame
' and sash depths, and writes them into DrawingInfo.Parameters. The work runs only when the CC_
' product-line, operation-type and server checks all agree; otherwise the base parameters are left
' as they are. Textures are found by reading finish, species and color answers through
' GetSpeciesFinishColorDescription, then matching them against answers in the Species-Finish-Color
' question group, whose HelpImage gives the path. DetailDrawingID selects the exterior or interior
' view, which changes the questions and fixed images used and the depth written as Sash Depth
' Offset.
Imports TormeVex
Imports ZALDETIA.DataAccessInterface
Imports WeltaRia.PKLibrary.CSSharedFunctions

Partial Public Class WindowDrawing
    Inherits Global.WeltaRia.PKLibrary.GeneratedScript_Drawing


    ''' <summary>
    ''' Runs the base GetParameters first, then adds or overwrites keys with AddOrSetValue, so any
    ''' key set both here and in the base ends with this method's value. Only DrawingInfo.Parameters
    ''' is changed here, even though DrawingInfo is passed ByRef. Nothing is written unless the gate
    ''' below passes. An early Return before the writes leaves the base results untouched.
    ''' </summary>
    Public Overrides Sub GetParameters(ByVal SourceWindow As Global.WeltaRia.AWindow, ByRef DrawingInfo As Global.WeltaRia.PKLibrary.DrawingInformation, ByVal DetailDrawingID As Integer)
        ' Must run before any of this method's writes, so that the values computed here replace
        ' the base's values for the same key names rather than being replaced by them.
        MyBase.GetParameters(SourceWindow, DrawingInfo, DetailDrawingID)

        ' Stays False unless the three-part test below holds. When it is False, the whole body is
        ' skipped and only the base parameters remain.
        Dim bWriteCheek As Boolean = False
        ' Each product, operation and server flag is read up front by its own CC_ call, so every
        ' one of these calls runs even when an earlier flag already decides the gate.
        Dim bIsHeritage As Boolean = CC_IsHeritage(SourceWindow)
        Dim bIsClassic As Boolean = CC_IsClassic(SourceWindow)
        Dim bIsUltra As Boolean = CC_IsUltra(SourceWindow)
        Dim bIsVistaLuxe As Boolean = CC_IsVistaLuxe(SourceWindow)
        Dim bIsForgent As Boolean = CC_IsForgent(SourceWindow)
        Dim bIsCasement As Boolean = CC_IsCasement(SourceWindow)
        Dim bIsAwning As Boolean = CC_IsAwning(SourceWindow)
        Dim bIsPicture As Boolean = CC_IsCasementAwningPicture(SourceWindow)
        Dim bIsATF As Boolean = CC_IsCasementAwningTransom(SourceWindow)
        Dim bIsDoubleHung As Boolean = CC_IsDoubleHung(SourceWindow)
        Dim bIsSingleHung As Boolean = CC_IsSingleHung(SourceWindow)
        Dim bIsDoubleSingleStudio As Boolean = CC_IsDoubleSingleHungStudio(SourceWindow)
        Dim bIsDoubleSingleTransom As Boolean = CC_IsDoubleSingleHungTransom(SourceWindow)
        ' The two server flags only gate the feature; they take no other part in the texture or
        ' depth computation.
        Dim bUserOnDev As Boolean = CC_IsUserOnDevServer(SourceWindow)
        Dim bUserOnTest As Boolean = CC_IsUserOnTestServer(SourceWindow)

        ' Passes only with at least one of the five product-line flags, at least one of the eight
        ' operation flags, and either server flag. Because one of the eight operation flags must
        ' be True, one branch of the depth chain further down always runs.
        If ((bIsHeritage Or bIsClassic Or bIsUltra Or bIsVistaLuxe Or bIsForgent) And (bIsCasement Or bIsAwning Or bIsPicture Or bIsATF Or bIsDoubleHung Or bIsSingleHung Or bIsDoubleSingleStudio Or bIsDoubleSingleTransom) And (bUserOnDev Or bUserOnTest)) Then
            bWriteCheek = True
        End If

        If bWriteCheek Then


            ' Any DetailDrawingID other than 11 is drawn as the exterior. sView is later compared
            ' against the literal "Exterior" in two places, so these strings must stay in step.
            Dim sView As String = "Exterior"
            If DetailDrawingID = 11 Then  ' interior detail drawing
                sView = "Interior"
            End If


            Dim sGlassType As String = ""
            Dim sOperation As String = ""
            Dim sGrilleType As String = ""

            ' set variables for exterior & interior sash, frame, grids depths and texture colors  
            Dim dFrameDepth As Single = 0
            Dim dSashDepth As Single = 0
            Dim dSashDepthOffset As Single = 0

            ' sGlassType is consulted only in the interior branch. There, a value of exactly
            ' "Glastra" on a Forgent window switches the frame, sash and grille color lookups to
            ' the film and base color questions.
            sGlassType = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Model", True, "")
            sOperation = CSSharedFunctions.GetQuestionCurrentBackEndValue(SourceWindow, "Unit", "Operation", True, "")
            ' The grille type string selects the grille branch. "None" or an empty value means no
            ' grille texture is computed, and sGrilleExt stays empty.
            sGrilleType = GetGrilleAppBackEndValue(SourceWindow.Grilleapp)
            Dim colQG As QuestionGroup
            ' Despite the Ext prefix, sExtFrameExt and sExtSashExt hold the frame and sash texture
            ' paths for whichever view is being drawn, interior included.
            Dim sExtFrameExt As String = "" ' to store the image texture of a specific color and species for frames interior or exterior
            ' Reused later to hold the grille's finish, not a frame type.
            Dim sExtFrameType As String = ""
            Dim sExtSashExt As String = ""
            Dim sGrilleExt As String = ""
            ' Shared scratch value, used first for the frame color and then for the sash color.
            ' Each color branch assigns it before use, so the frame value never carries into the
            ' sash lookup.
            Dim sExt As String = "" ' variable used to set color
            ' Every species and color lookup below indexes questions of this single group by name,
            ' so each question name used later must exist in it.
            colQG = SourceWindow.QuestionGroups("Species-Finish-Color")
            Dim strFrameFinishChoice As String = ""
            Dim strSashFinishChoice As String = ""

            ' The exterior follows one pattern for frame, sash and grille: read the finish first,
            ' then pick a fixed image, a species image or a color image depending on that finish.
            ' Fixed images come from the ALL_EXTCOLOR folder here and from ALL_INTFINISH in the
            ' interior branch.
            If sView = "Exterior" Then
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ''''''''''''''''''''''''''''''''''''''''' Exterior ''''''''''''''''''''''''''''''''''''''''''''''''
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                ' return the answer to a specific question based on the unit and questiongroup of a window

                strFrameFinishChoice = GetSpeciesFinishColorDescription(SourceWindow, "Frame", "Exterior", True).Finish

                'if question species - color - finish for frame or sash is Primed Latex or Unfinished the variable reassigns the color - species textures
                ' since there is only a color and species texture for those answer choices for all MISC Textures
                If strFrameFinishChoice = "Primed Latex" Or strFrameFinishChoice = "Poly Primed" Or strFrameFinishChoice = "Custom Latex" Then
                    ' The three primed finishes share one fixed image and need no lookup. An empty
                    ' finish matches none of the tests and leaves the frame texture empty.
                    sExtFrameExt = "QA\Milenix\Images\ALL_EXTCOLOR\Primed.gif"
                ElseIf strFrameFinishChoice = "Unfinished" Or strFrameFinishChoice = "Double Coat Clear" Or strFrameFinishChoice = "High Performance Clear" Then
                    Dim sFrameSpeciesDescription As String = ""
                    ' GetSpeciesFinishColorDescription is called again to get the species part.
                    ' The Frame/Exterior arguments must match those of the finish call so that
                    ' both describe the same part.
                    sFrameSpeciesDescription = GetSpeciesFinishColorDescription(SourceWindow, "Frame", "Exterior", True).Species

                    ' The species match is case-insensitive on DisplayName, so "pine" matches an
                    ' answer shown as "Pine". If no answer matches, the texture stays empty.
                    Dim qSpecies As Question = colQG.Questions("Species")
                    For Each aSpecies As Answer In qSpecies.Answers

                        'checks to see if answer is the visible choice
                        If sFrameSpeciesDescription.ToUpper() = aSpecies.DisplayName.ToUpper() Then
                            'assigns the texture to a variable
                            sExtFrameExt = aSpecies.HelpImage.ToString()
                            ' The first matching answer wins; later answers with the same display
                            ' name are ignored.
                            Exit For
                        End If

                    Next

                ElseIf strFrameFinishChoice = "Solid Copper" Then
                    ' Only the exterior view has a copper case. In the interior branch, a Solid
                    ' Copper finish falls through to the color lookup instead.
                    sExtFrameExt = "QA\Milenix\Images\ALL_EXTCOLOR\copper.gif"
                ElseIf Not strFrameFinishChoice = "" Then
                    'if sash of or frame have color choices, get the color and set it to  = to sExtFrameExt
                    sExt = GetSpeciesFinishColorDescription(SourceWindow, "Frame", "Exterior", True).Color

                    ' Stays Nothing only until the If below runs. Every path through that If
                    ' assigns a question before the loop reads it.
                    Dim qFrameColor As Question = Nothing
                    ' Only one rule applies because of the ElseIf chain. "Bronze Anodized" becomes
                    ' "Bronze", "Green Mica" becomes "Green", and only the exact value "Custom"
                    ' becomes "1st Custom Color", which is then compared against the answer
                    ' display names.
                    If sExt.Contains(" Anodized") Then
                        sExt = Replace(sExt, " Anodized", "")
                    ElseIf sExt.Contains(" Mica") Then
                        sExt = Replace(sExt, " Mica", "")
                    ElseIf sExt = "Custom" Then
                        sExt = "1st Custom Color"
                    End If
                    ' Non-Forgent windows read frame colors from Exterior Color. Forgent windows
                    ' use Base Color for Cloud or Sahara and Exterior Film Frame Color for any
                    ' other color. The test uses the normalized sExt, so "Cloud Mica" also counts
                    ' as Cloud.
                    If Not bIsForgent Then
                        qFrameColor = colQG.Questions("Exterior Color")
                    Else
                        If sExt = "Cloud" Or sExt = "Sahara" Then
                            qFrameColor = colQG.Questions("Base Color")
                        Else
                            qFrameColor = colQG.Questions("Exterior Film Frame Color")
                        End If
                    End If


                    ' If no answer in the chosen question has a display name equal to the
                    ' normalized color, sExtFrameExt keeps its empty initial value.
                    For Each aFrameColor As Answer In qFrameColor.Answers
                        'checks to see if answer is the visible choice
                        If sExt.ToUpper() = aFrameColor.DisplayName.ToUpper Then
                            'assigns the texture to a variable
                            sExtFrameExt = aFrameColor.HelpImage.ToString()
                            Exit For
                        End If
                    Next
                End If

                ' Replace removes every occurrence of "S-" anywhere in the path; for example
                ' "S-Pine.gif" becomes "Pine.gif". The same strip runs after the frame, sash and
                ' grille lookups in both views.
                If sExtFrameExt.Contains("S-") Then
                    sExtFrameExt = Replace(sExtFrameExt, "S-", "")
                End If

                'gets the sash finish
                strSashFinishChoice = GetSpeciesFinishColorDescription(SourceWindow, "Sash", "Exterior", True).Finish

                'if sash finish is Primed Latex etc. sets the finsih to the primed texture 
                If strSashFinishChoice = "Primed Latex" Or strSashFinishChoice = "Poly Primed" Or strSashFinishChoice = "Custom Latex" Then
                    ' The sash is decided from its own finish, not the frame's. Frame and sash can
                    ' therefore end up with different textures even though they share the same
                    ' fixed images.
                    sExtSashExt = "QA\Milenix\Images\ALL_EXTCOLOR\Primed.gif"
                ElseIf strSashFinishChoice = "Unfinished" Or strSashFinishChoice = "Double Coat Clear" Or strSashFinishChoice = "High Performance Clear" Then
                    'if sash finish is unfinished etc gets the species text
                    Dim strSashSpecies As String = GetSpeciesFinishColorDescription(SourceWindow, "Sash", "Exterior", True).Species

                    ' creates variables to store thie object and the question 
                    Dim qSpeciesSash As Question = colQG.Questions("Species")

                    ' In the exterior view, the sash species uses the same Species question as the
                    ' frame for every product line, Forgent included.
                    For Each aSpeciesSash As Answer In qSpeciesSash.Answers
                        'if the answer choice and the visible string of the unit match 
                        If strSashSpecies.ToUpper() = aSpeciesSash.DisplayName.ToUpper() Then
                            'assign the variable to the texture
                            sExtSashExt = aSpeciesSash.HelpImage.ToString()
                            Exit For
                        End If
                    Next

                ElseIf strSashFinishChoice = "Solid Copper" Then
                    'set the texture to the copper texture if finish is copper
                    sExtSashExt = "QA\Milenix\Images\ALL_EXTCOLOR\copper.gif"
                ElseIf Not strSashFinishChoice = "" Then
                    ' if the sash is not primed or unfinished or copper then it gets the color
                    sExt = GetSpeciesFinishColorDescription(SourceWindow, "Sash", "Exterior", True).Color

                    ' Uses the same suffix normalization and question choice as the frame color,
                    ' except that Forgent colors other than Cloud and Sahara come from Exterior
                    ' Film Sash Color.
                    Dim qSashColor As Question = Nothing
                    If sExt.Contains(" Anodized") Then
                        sExt = Replace(sExt, " Anodized", "")
                    ElseIf sExt.Contains(" Mica") Then
                        sExt = Replace(sExt, " Mica", "")
                    ElseIf sExt = "Custom" Then
                        sExt = "1st Custom Color"
                    End If
                    If Not bIsForgent Then
                        qSashColor = colQG.Questions("Exterior Color")
                    Else
                        ' Cloud and Sahara are compared after the suffix is removed; for example
                        ' "Sahara Anodized" becomes "Sahara" and goes to Base Color.
                        If sExt = "Cloud" Or sExt = "Sahara" Then
                            qSashColor = colQG.Questions("Base Color")
                        Else
                            qSashColor = colQG.Questions("Exterior Film Sash Color")
                        End If
                    End If


                    For Each aSashColor As Answer In qSashColor.Answers

                        'checks to see if answer is the visible choice
                        If sExt.ToUpper() = aSashColor.DisplayName.ToUpper Then
                            'assigns the texture to a variable
                            sExtSashExt = aSashColor.HelpImage.ToString()
                            Exit For
                        End If
                    Next
                End If


                ' Runs whether or not a sash texture was found; on an empty string it changes
                ' nothing.
                If sExtSashExt.Contains("S-") Then
                    sExtSashExt = Replace(sExtSashExt, "S-", "")
                End If

                ' Grille textures are computed only for a non-empty grille type other than "None".
                ' An unrecognized type leaves sExtFrameType empty, so every branch below is
                ' skipped and sGrilleExt stays empty.
                If sGrilleType <> "None" And Not sGrilleType = "" Then
                    ' Holds the grille finish from here on.
                    sExtFrameType = ""
                    ' checks to see what the finish choice is only for grille types
                    If sGrilleType = "Wood Removable" Then
                        ' Wood Removable grilles read the Interior finish even in the exterior
                        ' view, so the exterior grille texture follows the interior grille finish.
                        sExtFrameType = GetSpeciesFinishColorDescription(SourceWindow, "Wood Removable", "Interior", True).Finish
                    ElseIf sGrilleType = "Grids In Airspace" Then
                        ' "Vendor Finish" is not in the primed, clear or copper lists, so Grids In
                        ' Airspace always goes to the color branch below.
                        sExtFrameType = "Vendor Finish"
                    ElseIf sGrilleType = "Performance Divided Lites" Then
                        ' The PDL finish is read for the exterior part. True Divided Lites reuse
                        ' the sash finish, so their grille texture follows the sash.
                        sExtFrameType = GetSpeciesFinishColorDescription(SourceWindow, "PDL", "Exterior", True).Finish
                    ElseIf sGrilleType = "True Divided Lites" Then
                        sExtFrameType = GetSpeciesFinishColorDescription(SourceWindow, "Sash", "Exterior", True).Finish
                    End If

                    ' if the finsih choices are primed, unfinished etc. then the image is changed to either the primed or species type image
                    If sExtFrameType = "Primed Latex" Or sExtFrameType = "Poly Primed" Or sExtFrameType = "Custom Latex" Then
                        ' The grille primed case reuses the same fixed image as the frame and sash
                        ' for this view.
                        sGrilleExt = "QA\Milenix\Images\ALL_EXTCOLOR\Primed.gif"
                    ElseIf sExtFrameType = "Unfinished" Or sExtFrameType = "Double Coat Clear" Or sExtFrameType = "High Performance Clear" Then
                        ' "START" stays in place only if no branch below assigns a species. Grids
                        ' In Airspace never reaches this branch because its finish is "Vendor
                        ' Finish".
                        Dim sGrilleSpecies As String = "START"

                        If sGrilleType = "Wood Removable" Then
                            sGrilleSpecies = GetSpeciesFinishColorDescription(SourceWindow, "Wood Removable", "Interior", True).Species
                        ElseIf sGrilleType = "Performance Divided Lites" Then
                            sGrilleSpecies = GetSpeciesFinishColorDescription(SourceWindow, "PDL", "Exterior", True).Species
                        ElseIf sGrilleType = "True Divided Lites" Then
                            sGrilleSpecies = GetSpeciesFinishColorDescription(SourceWindow, "Sash", "Exterior", True).Species
                        End If

                        ' gets the individual species image
                        Dim qSpeciesGrille As Question = colQG.Questions("Species")
                        ' In the exterior view, every grille type matches its species against the
                        ' Species question, including on Forgent windows.
                        For Each aSpeciesGrille As Answer In qSpeciesGrille.Answers

                            If sGrilleSpecies.ToUpper() = aSpeciesGrille.DisplayName.ToUpper Then
                                'assigns the texture to the variable
                                sGrilleExt = aSpeciesGrille.HelpImage.ToString()
                                Exit For
                            End If

                        Next

                    ElseIf sExtFrameType = "Solid Copper" Then
                        ' if the finish is copper then add the copper image
                        sGrilleExt = "QA\Milenix\Images\ALL_EXTCOLOR\copper.gif"

                    ElseIf Not sExtFrameType = "" Then
                        ' if the finish is not primed or unfinshed then retrieve the color 
                        Dim sGrilleColor As String = "START"
                        Dim qFrameTypeColor As Question = Nothing

                        ' Each grille type takes its color from its own source. The Grids In
                        ' Airspace value comes from CommonConstants.GetQuestionCurrentBackEndValue
                        ' on the bar color question rather than from
                        ' GetSpeciesFinishColorDescription.
                        If sGrilleType = "Wood Removable" Then
                            sGrilleColor = GetSpeciesFinishColorDescription(SourceWindow, "Wood Removable", "Interior", True).Color
                        ElseIf sGrilleType = "Grids In Airspace" Then
                            sGrilleColor = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Grids In Airspace Bar Color", True, "")
                            ' Combined bar colors containing "w/" are reduced to the single
                            ' exterior color named in them; for example, a value containing "Black
                            ' Exterior" becomes "Black". The tests run in order and the first
                            ' contained name wins. A "w/" value naming none of these six is kept
                            ' whole and must then equal an answer's display name to match.
                            If sGrilleColor.Contains("w/") Then
                                If sGrilleColor.Contains("Beige Exterior") Then
                                    sGrilleColor = "Beige"
                                ElseIf sGrilleColor.Contains("Black Exterior") Then
                                    sGrilleColor = "Black"
                                ElseIf sGrilleColor.Contains("Hartford Green Exterior") Then
                                    sGrilleColor = "Hartford Green"
                                ElseIf sGrilleColor.Contains("Rustic Exterior") Then
                                    sGrilleColor = "Rustic"
                                ElseIf sGrilleColor.Contains("Sand Exterior") Then
                                    sGrilleColor = "Sand"
                                ElseIf sGrilleColor.Contains("White Exterior") Then
                                    sGrilleColor = "White"
                                End If
                            End If
                        ElseIf sGrilleType = "Performance Divided Lites" Then
                            sGrilleColor = GetSpeciesFinishColorDescription(SourceWindow, "PDL", "Exterior", True).Color
                        ElseIf sGrilleType = "True Divided Lites" Then
                            sGrilleColor = GetSpeciesFinishColorDescription(SourceWindow, "Sash", "Exterior", True).Color
                        End If

                        ' Same suffix rules as for the frame and sash, except that "Custom" is
                        ' left unchanged for Grids In Airspace and compared against the bar color
                        ' answers as it is.
                        If sGrilleColor.Contains(" Anodized") Then

                            sGrilleColor = Replace(sGrilleColor, " Anodized", "")
                        ElseIf sGrilleColor.Contains(" Mica") Then
                            sGrilleColor = Replace(sGrilleColor, " Mica", "")
                        ElseIf sGrilleColor = "Custom" And Not sGrilleType = "Grids In Airspace" Then
                            sGrilleColor = "1st Custom Color"
                        End If

                        ' the grille type, product line and color determine which question holds the answers
                        If sGrilleType = "Grids In Airspace" Then
                            ' Question choice: Grids In Airspace always uses its bar color
                            ' question. Other grilles on non-Forgent windows use Interior Color
                            ' for Wood Removable and Exterior Color otherwise. Forgent windows use
                            ' Base Color for Cloud or Sahara and Exterior Film Sash Color
                            ' otherwise.
                            qFrameTypeColor = colQG.Questions("Grids In Airspace Bar Color")
                        ElseIf Not bIsForgent Then
                            If sGrilleType = "Wood Removable" Then
                                qFrameTypeColor = colQG.Questions("Interior Color")
                            Else
                                qFrameTypeColor = colQG.Questions("Exterior Color")
                            End If
                        Else
                            ' sGrilleColor is already normalized at this point, so "Cloud Mica"
                            ' also goes to Base Color.
                            If sGrilleColor = "Cloud" Or sGrilleColor = "Sahara" Then
                                qFrameTypeColor = colQG.Questions("Base Color")
                            Else
                                qFrameTypeColor = colQG.Questions("Exterior Film Sash Color")
                            End If
                        End If


                        ' If no display name matches, sGrilleExt stays empty, and that empty value
                        ' is still written later as the Grille Texture.
                        For Each aFrameTypeColor As Answer In qFrameTypeColor.Answers


                            'checks to see if answer is the visible choice
                            If sGrilleColor.ToUpper() = aFrameTypeColor.DisplayName.ToUpper Then
                                'assigns the texture to a variable
                                sGrilleExt = aFrameTypeColor.HelpImage.ToString()

                                Exit For
                            End If
                        Next


                    End If
                    If sGrilleExt.Contains("S-") Then ' strips S- from the front of the file name 
                        sGrilleExt = Replace(sGrilleExt, "S-", "")
                    End If

                End If
            Else ' for the Interior
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''
                ''''''''''''''''''''''''''''''''''''''''' Interior ''''''''''''''''''''''''''''''''''''''''''''''''
                ''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''''

                ' return the answer to a specific question based on the unit and questiongroup of a window

                strFrameFinishChoice = GetSpeciesFinishColorDescription(SourceWindow, "Frame", "Interior", True).Finish

                'if question species - color - finish for frame or sash is Primed Latex or Unfinished the variable reassigns the color - species textures
                ' since there is only a color and species texture for those answer choices for all MISC Textures
                If strFrameFinishChoice = "Primed Latex" Or strFrameFinishChoice = "Poly Primed" Or strFrameFinishChoice = "Custom Latex" Then
                    ' The interior frame mirrors the exterior, with three differences: it uses
                    ' ALL_INTFINISH images, has no copper case, and for Forgent windows reads
                    ' species from Extension Jamb Species.
                    sExtFrameExt = "QA\Milenix\Images\ALL_INTFINISH\Primed.gif"
                ElseIf strFrameFinishChoice = "Unfinished" Or strFrameFinishChoice = "Double Coat Clear" Or strFrameFinishChoice = "High Performance Clear" Then
                    Dim sFrameSpeciesDescription As String = ""
                    sFrameSpeciesDescription = GetSpeciesFinishColorDescription(SourceWindow, "Frame", "Interior", True).Species

                    ' gets the individual species image
                    Dim qSpecies As Question = Nothing
                    ' Forgent windows use the Extension Jamb Species question for interior
                    ' species; all others use Species.
                    If Not bIsForgent Then
                        qSpecies = colQG.Questions("Species")
                    Else
                        qSpecies = colQG.Questions("Extension Jamb Species")
                    End If
                    ' As on the exterior, the first case-insensitive DisplayName match wins, and
                    ' no match leaves the texture empty.
                    For Each aSpecies As Answer In qSpecies.Answers

                        'checks to see if answer is the visible choice
                        If sFrameSpeciesDescription.ToUpper() = aSpecies.DisplayName.ToUpper Then
                            'assigns the texture to a variable
                            sExtFrameExt = aSpecies.HelpImage.ToString()
                            Exit For
                        End If

                    Next

                ElseIf Not strFrameFinishChoice = "" Then
                    'if sash of or frame have color choices, get the color and set it to  = to sExtFrameExt
                    sExt = GetSpeciesFinishColorDescription(SourceWindow, "Frame", "Interior", True).Color

                    Dim qFrameColor As Question = Nothing
                    If sExt.Contains(" Anodized") Then
                        sExt = Replace(sExt, " Anodized", "")
                    ElseIf sExt.Contains(" Mica") Then
                        sExt = Replace(sExt, " Mica", "")
                    ElseIf sExt = "Custom" Then
                        sExt = "1st Custom Color"
                    End If
                    ' Non-Forgent windows use Interior Color. Forgent windows also use Interior
                    ' Color unless sGlassType is exactly "Glastra"; in that case Cloud or Sahara
                    ' go to Base Color and any other color goes to Interior Film Frame Color.
                    If Not bIsForgent Then
                        qFrameColor = colQG.Questions("Interior Color")
                    Else

                        If sGlassType = "Glastra" Then
                            If sExt = "Cloud" Or sExt = "Sahara" Then
                                qFrameColor = colQG.Questions("Base Color")
                            Else
                                qFrameColor = colQG.Questions("Interior Film Frame Color")
                            End If
                        Else
                            qFrameColor = colQG.Questions("Interior Color")
                        End If
                    End If


                    For Each aFrameColor As Answer In qFrameColor.Answers
                        'checks to see if answer is the visible choice
                        If sExt.ToUpper() = aFrameColor.DisplayName.ToUpper Then
                            'assigns the texture to a variable
                            sExtFrameExt = aFrameColor.HelpImage.ToString()
                            Exit For
                        End If
                    Next
                End If

                If sExtFrameExt.Contains("S-") Then
                    sExtFrameExt = Replace(sExtFrameExt, "S-", "")
                End If

                'gets the sash finish
                strSashFinishChoice = GetSpeciesFinishColorDescription(SourceWindow, "Sash", "Interior", True).Finish

                'if sash finish is Primed Latex etc. sets the finsih to the primed texture 
                If strSashFinishChoice = "Primed Latex" Or strSashFinishChoice = "Poly Primed" Or strSashFinishChoice = "Custom Latex" Then
                    sExtSashExt = "QA\Milenix\Images\ALL_INTFINISH\Primed.gif"
                ElseIf strSashFinishChoice = "Unfinished" Or strSashFinishChoice = "Double Coat Clear" Or strSashFinishChoice = "High Performance Clear" Then
                    ' "START" is overwritten in both branches below, so the placeholder is never
                    ' compared.
                    Dim strSashSpecies As String = "START"
                    'if sash finish is unfinished etc gets the species text

                    ' Cast the question object and instantiate values based on the kind of selected specie.
                    Dim qSpeciesSash As Question = Nothing

                    ' For Forgent windows, the sash species is read from the Frame part, not the
                    ' Sash part, and matched against Extension Jamb Species. The interior sash
                    ' species image therefore follows the frame species.
                    If Not bIsForgent Then
                        ' creates variables to store thie object and the question 
                        qSpeciesSash = colQG.Questions("Species")
                        strSashSpecies = GetSpeciesFinishColorDescription(SourceWindow, "Sash", "Interior", True).Species
                    Else
                        qSpeciesSash = colQG.Questions("Extension Jamb Species")
                        strSashSpecies = GetSpeciesFinishColorDescription(SourceWindow, "Frame", "Interior", True).Species
                    End If

                    For Each aSpeciesSash As Answer In qSpeciesSash.Answers
                        'if the answer choice and the visible string of the unit match 
                        If strSashSpecies.ToUpper() = aSpeciesSash.DisplayName.ToUpper() Then
                            'assign the variable to the texture
                            sExtSashExt = aSpeciesSash.HelpImage.ToString()
                            Exit For
                        End If
                    Next

                ElseIf Not strSashFinishChoice = "" Then
                    ' if the sash is not primed or unfinished then it gets the color
                    sExt = GetSpeciesFinishColorDescription(SourceWindow, "Sash", "Interior", True).Color

                    Dim qSashColor As Question = Nothing
                    If sExt.Contains(" Anodized") Then
                        sExt = Replace(sExt, " Anodized", "")
                    ElseIf sExt.Contains(" Mica") Then
                        sExt = Replace(sExt, " Mica", "")
                    ElseIf sExt = "Custom" Then
                        sExt = "1st Custom Color"
                    End If
                    ' Same rules as the interior frame color, with Interior Film Sash Color as the
                    ' Forgent Glastra film question.
                    If Not bIsForgent Then
                        qSashColor = colQG.Questions("Interior Color")
                    Else
                        If sGlassType = "Glastra" Then
                            If sExt = "Cloud" Or sExt = "Sahara" Then
                                qSashColor = colQG.Questions("Base Color")
                            Else
                                qSashColor = colQG.Questions("Interior Film Sash Color")
                            End If
                        Else
                            qSashColor = colQG.Questions("Interior Color")
                        End If
                    End If


                    For Each aSashColor As Answer In qSashColor.Answers

                        'checks to see if answer is the visible choice
                        If sExt.ToUpper() = aSashColor.DisplayName.ToUpper Then
                            'assigns the texture to a variable
                            sExtSashExt = aSashColor.HelpImage.ToString()
                            Exit For
                        End If
                    Next

                End If


                If sExtSashExt.Contains("S-") Then
                    sExtSashExt = Replace(sExtSashExt, "S-", "")
                End If

                ' Same gate as the exterior grille block, written with Not: only a non-empty
                ' grille type other than "None" gets a texture.
                If Not sGrilleType = "None" And Not sGrilleType = "" Then
                    ' checks to see what the finish choice is only for grille types

                    sExtFrameType = ""
                    ' Wood Removable reads the Interior finish in both views. PDL and True Divided
                    ' Lites read the Interior part of the PDL and the Sash respectively.
                    If sGrilleType = "Wood Removable" Then
                        sExtFrameType = GetSpeciesFinishColorDescription(SourceWindow, "Wood Removable", "Interior", True).Finish
                    ElseIf sGrilleType = "Grids In Airspace" Then
                        ' As on the exterior, Grids In Airspace skips the finish lookup and always
                        ' takes the color branch.
                        sExtFrameType = "Vendor Finish"
                    ElseIf sGrilleType = "Performance Divided Lites" Then
                        sExtFrameType = GetSpeciesFinishColorDescription(SourceWindow, "PDL", "Interior", True).Finish
                    ElseIf sGrilleType = "True Divided Lites" Then
                        sExtFrameType = GetSpeciesFinishColorDescription(SourceWindow, "Sash", "Interior", True).Finish
                    End If

                    ' if the finsih choices are primed, unfinished etc. then the image is changed to either the primed or species type image
                    If sExtFrameType = "Primed Latex" Or sExtFrameType = "Poly Primed" Or sExtFrameType = "Custom Latex" Then
                        ' Interior grilles have no copper case either, so a Solid Copper grille
                        ' finish goes through the color lookup.
                        sGrilleExt = "QA\Milenix\Images\ALL_INTFINISH\Primed.gif"
                    ElseIf sExtFrameType = "Unfinished" Or sExtFrameType = "Double Coat Clear" Or sExtFrameType = "High Performance Clear" Then
                        Dim sGrilleSpecies As String = "START"

                        Dim qSpeciesGrille As Question = Nothing
                        ' For Forgent windows, the species value still comes from the grille's own
                        ' source, but it is matched against Extension Jamb Species below.
                        If sGrilleType = "Wood Removable" Then
                            sGrilleSpecies = GetSpeciesFinishColorDescription(SourceWindow, "Wood Removable", "Interior", True).Species
                        ElseIf sGrilleType = "Performance Divided Lites" Then
                            sGrilleSpecies = GetSpeciesFinishColorDescription(SourceWindow, "PDL", "Interior", True).Species
                        ElseIf sGrilleType = "True Divided Lites" Then
                            sGrilleSpecies = GetSpeciesFinishColorDescription(SourceWindow, "Sash", "Interior", True).Species
                        End If

                        ' gets the individual species image
                        If Not bIsForgent Then
                            qSpeciesGrille = colQG.Questions("Species")
                        Else
                            qSpeciesGrille = colQG.Questions("Extension Jamb Species")
                        End If
                        For Each aSpeciesGrille As Answer In qSpeciesGrille.Answers

                            If sGrilleSpecies.ToUpper() = aSpeciesGrille.DisplayName.ToUpper Then
                                'assigns the texture to the variable
                                sGrilleExt = aSpeciesGrille.HelpImage.ToString()
                                Exit For
                            End If

                        Next

                    ElseIf Not sExtFrameType = "" Then
                        ' if the finish is not primed or unfinshed then retrieve the color 
                        Dim sGrilleColor As String = "START"
                        Dim qFrameTypeColor As Question = Nothing

                        If sGrilleType = "Wood Removable" Then
                            sGrilleColor = GetSpeciesFinishColorDescription(SourceWindow, "Wood Removable", "Interior", True).Color
                        ElseIf sGrilleType = "Grids In Airspace" Then
                            ' The raw back-end value of the bar color question is read, as in the
                            ' exterior branch.
                            sGrilleColor = CommonConstants.GetQuestionCurrentBackEndValue(SourceWindow, "Species-Finish-Color", "Grids In Airspace Bar Color", True, "")
                            ' Interior "w/" values are reduced to the interior color or wood grain
                            ' named in them; for example, a value containing "Dark Oak Interior"
                            ' becomes "Dark Wood Grain". The checks run in order and the first
                            ' contained name wins.
                            If sGrilleColor.Contains("w/") Then
                                If sGrilleColor.Contains("Cherry Interior") Then
                                    sGrilleColor = "Cherry Wood Grain"
                                ElseIf sGrilleColor.Contains("Dark Oak Interior") Then
                                    sGrilleColor = "Dark Wood Grain"
                                ElseIf sGrilleColor.Contains("Light Oak Interior") Then
                                    sGrilleColor = "Light Wood Grain"
                                ElseIf sGrilleColor.Contains("White Interior") Then
                                    sGrilleColor = "White"
                                ElseIf sGrilleColor.Contains("Sand Interior") Then
                                    sGrilleColor = "Sand"
                                ElseIf sGrilleColor.Contains("Rustic Interior") Then
                                    sGrilleColor = "Rustic"
                                ElseIf sGrilleColor.Contains("Beige Interior") Then
                                    sGrilleColor = "Beige"
                                ElseIf sGrilleColor.Contains("Black Interior") Then
                                    sGrilleColor = "Black"
                                ElseIf sGrilleColor.Contains("Hartford Green Interior") Then
                                    sGrilleColor = "Hartford Green"
                                End If
                            End If

                        ElseIf sGrilleType = "Performance Divided Lites" Then
                            sGrilleColor = GetSpeciesFinishColorDescription(SourceWindow, "PDL", "Interior", True).Color


                        ElseIf sGrilleType = "True Divided Lites" Then
                            sGrilleColor = GetSpeciesFinishColorDescription(SourceWindow, "Sash", "Interior", True).Color

                        End If

                        If sGrilleColor.Contains(" Anodized") Then

                            sGrilleColor = Replace(sGrilleColor, " Anodized", "")
                        ElseIf sGrilleColor.Contains(" Mica") Then
                            sGrilleColor = Replace(sGrilleColor, " Mica", "")
                        ElseIf sGrilleColor = "Custom" And Not sGrilleType = "Grids In Airspace" Then
                            sGrilleColor = "1st Custom Color"
                        End If

                        ' the grille type, product line, glass and color determine which question holds the answers
                        If sGrilleType = "Grids In Airspace" Then
                            ' Grids In Airspace uses its bar color question, and non-Forgent
                            ' grilles use Interior Color. Forgent grilles use Interior Color
                            ' unless the glass is "Glastra", which sends Cloud or Sahara to Base
                            ' Color and other colors to Interior Film Sash Color.
                            qFrameTypeColor = colQG.Questions("Grids In Airspace Bar Color")
                        ElseIf Not bIsForgent Then
                            qFrameTypeColor = colQG.Questions("Interior Color")
                        Else

                            If sGlassType = "Glastra" Then
                                If sGrilleColor = "Cloud" Or sGrilleColor = "Sahara" Then
                                    qFrameTypeColor = colQG.Questions("Base Color")
                                Else
                                    qFrameTypeColor = colQG.Questions("Interior Film Sash Color")
                                End If
                            Else
                                qFrameTypeColor = colQG.Questions("Interior Color")
                            End If
                        End If
                        For Each aFrameTypeColor As Answer In qFrameTypeColor.Answers


                            'checks to see if answer is the visible choice
                            If sGrilleColor.ToUpper() = aFrameTypeColor.DisplayName.ToUpper Then
                                'assigns the texture to a variable
                                sGrilleExt = aFrameTypeColor.HelpImage.ToString()

                                Exit For
                            End If
                        Next


                    End If
                    If sGrilleExt.Contains("S-") Then ' strips S- from the front of the file name 
                        sGrilleExt = Replace(sGrilleExt, "S-", "")
                    End If

                End If

            End If

            ' code that sets the depths of the sash, frame and reveal of the drawing

            dFrameDepth = 0
            ' The depths are reset to zero, then set by the first matching product-type branch
            ' below. Because the gate required one of these eight flags, one branch always runs.
            dSashDepth = 0
            dSashDepthOffset = 0

            ' Written only in the interior view, where it goes under the Sash Depth Offset key.
            Dim dRevealDepth As Single = 0 'sets an initial value of zero to be used as a default return

            ' The branches are tested in order, so a window flagged as both a casement type and a
            ' hung type gets the casement depths. The fractions use floating division, for example
            ' 5 + 13/16 = 5.8125, 1 + 11/16 = 1.6875, 39/64 = 0.609375 and 4 + 3/32 = 4.09375, and
            ' each result is stored as a Single.
            If (bIsCasement Or bIsAwning Or bIsPicture Or bIsATF) Then
                dFrameDepth = 5 + 13 / 16
                dSashDepth = 1 + 11 / 16
                dSashDepthOffset = 0 + 39 / 64
                dRevealDepth = 4 + 3 / 32
            ElseIf (bIsDoubleHung Or bIsSingleHung) Then
                ' The hung, studio and transom branches share frame 5.875 and sash 1.75; only the
                ' offset and reveal differ. Here the offset is 2.609375 and the reveal is 1.1875.
                dFrameDepth = 5 + 7 / 8
                dSashDepth = 1 + 6 / 8
                dSashDepthOffset = 2 + 39 / 64
                dRevealDepth = 1 + 3 / 16
            ElseIf bIsDoubleSingleStudio Then
                ' Studio values: offset 2 + 31/32 = 2.96875 and reveal 1 + 5/32 = 1.15625.
                dFrameDepth = 5 + 7 / 8
                dSashDepth = 1 + 6 / 8
                dSashDepthOffset = 2 + 31 / 32
                dRevealDepth = 1 + 5 / 32
            ElseIf bIsDoubleSingleTransom Then
                ' Transom values: offset 2 + 55/64 = 2.859375 and reveal 1 + 17/64 = 1.265625.
                dFrameDepth = 5 + 7 / 8
                dSashDepth = 1 + 6 / 8
                dSashDepthOffset = 2 + 55 / 64
                dRevealDepth = 1 + 17 / 64

            End If

            ' Before writing anything, each view returns early if any texture path contains
            ' "Custom" or "Undecided", using case-sensitive Contains. The drawing then keeps
            ' whatever the base call set, and none of the keys below are written.
            If sView = "Exterior" Then
                If sExtFrameExt.Contains("Custom") Or sExtFrameExt.Contains("Undecided") Then
                    Return
                End If
                If sExtSashExt.Contains("Custom") Or sExtSashExt.Contains("Undecided") Then
                    Return
                End If
                If sGrilleExt.Contains("Custom") Or sGrilleExt.Contains("Undecided") Then
                    Return
                End If

                ' The exterior writes the sash offset chosen by product type. Frame Depth and Sash
                ' Depth take the same values in both views.
                DrawingInfo.Parameters.AddOrSetValue("Frame Depth", dFrameDepth)
                DrawingInfo.Parameters.AddOrSetValue("Sash Depth", dSashDepth)
                DrawingInfo.Parameters.AddOrSetValue("Sash Depth Offset", dSashDepthOffset)


                ' Empty texture strings, from a failed answer match or from having no grille, are
                ' still written.
                DrawingInfo.Parameters.AddOrSetValue("Frame Texture", sExtFrameExt)
                DrawingInfo.Parameters.AddOrSetValue("Sash Texture", sExtSashExt)
                DrawingInfo.Parameters.AddOrSetValue("Grille Texture", sGrilleExt)
                ' In both views, Mull Texture repeats the frame texture.
                DrawingInfo.Parameters.AddOrSetValue("Mull Texture", sExtFrameExt) 'set to frame texture

                ' The view flag is written as the string "False" or "True", not as a Boolean.
                DrawingInfo.Parameters.AddOrSetValue("Interior View", "False")
            Else
                ' Same early-return rule as the exterior view, applied to the interior texture
                ' paths.
                If sExtFrameExt.Contains("Custom") Or sExtFrameExt.Contains("Undecided") Then
                    Return
                End If
                If sExtSashExt.Contains("Custom") Or sExtSashExt.Contains("Undecided") Then
                    Return
                End If
                If sGrilleExt.Contains("Custom") Or sGrilleExt.Contains("Undecided") Then
                    Return
                End If

                DrawingInfo.Parameters.AddOrSetValue("Frame Depth", dFrameDepth)
                DrawingInfo.Parameters.AddOrSetValue("Sash Depth", dSashDepth)
                ' In the interior view, the Sash Depth Offset key carries the reveal depth; for
                ' casement types that is 4.09375 instead of 0.609375.
                DrawingInfo.Parameters.AddOrSetValue("Sash Depth Offset", dRevealDepth)

                DrawingInfo.Parameters.AddOrSetValue("Frame Texture", sExtFrameExt)
                DrawingInfo.Parameters.AddOrSetValue("Sash Texture", sExtSashExt)
                DrawingInfo.Parameters.AddOrSetValue("Grille Texture", sGrilleExt)
                DrawingInfo.Parameters.AddOrSetValue("Mull Texture", sExtFrameExt) 'set to frame texture

                DrawingInfo.Parameters.AddOrSetValue("Interior View", "True")
            End If
            ' The texture scale values of 1.0 are written for both views, but only when neither
            ' view returned early.
            DrawingInfo.Parameters.AddOrSetValue("Frame Texture Width", 1.0F)
            DrawingInfo.Parameters.AddOrSetValue("Frame Texture Height", 1.0F)

            DrawingInfo.Parameters.AddOrSetValue("Sash Texture Width", 1.0F)
            DrawingInfo.Parameters.AddOrSetValue("Sash Texture Height", 1.0F)

            DrawingInfo.Parameters.AddOrSetValue("Grille Texture Width", 1.0F)
            DrawingInfo.Parameters.AddOrSetValue("Grille Texture Height", 1.0F)

            DrawingInfo.Parameters.AddOrSetValue("Mull Texture Width", 1.0F)
            DrawingInfo.Parameters.AddOrSetValue("Mull Texture Height", 1.0F)

            ' The background shading is passed as a color name string, set after the view-specific
            ' keys.
            DrawingInfo.Parameters.AddOrSetValue("Background Color Shading", "AliceBlue")
        End If
    End Sub


End Class
