' Builds the bill-of-materials parts for a transom astragal, and separately maps a transom's
' series, product tree name and model answer to a studio profile callout.
' CreateBOMParts_TransomsAstragal reads species, color and thickness values from the astragal
' assembly and from the window's question answers. It then adds five parts in a fixed order: wood
' extension, aluminum base, aluminum sweep, vinyl filler and filler cover. Each part's cut length
' is an offset from the window height. Every part call receives the same instruction list, which
' grows as the method runs; GetTransomStudioProfileMilenixCallout is not called from the other
' method in this file and returns an empty string when no branch matches.
Imports TormeVex
Imports WeltaRia
Imports ZALDETIA.PK200Library

Partial Public Class BillOfMaterials_Frame_Sash
    Inherits VSAPKLibrary

#Region "Transoms"

#Region "St"
    ''' <summary>
    ''' Adds the astragal's parts under oAstragalAssembly. For an 80 inch window the cut lengths
    ''' come out as 78.625, 76.978, 77.117 (77.375 for UID134 or UID214 transoms), 78.5 and 77.
    ''' </summary>
    Private Sub CreateBOMParts_TransomsAstragal(ByVal oWindow As WeltaRia.AWindow, _
                 ByVal oAstragalAssembly As MultilevelBom, _
                 ByVal oFrameSegments As CompSegment(), _
                 ByVal strProductTreeName As String)

        Const PROCEDURE_NAME As String = "CreateBOMParts_TransomsAstragal"
        ' This runs before the following lines, which read Interior Species, Exterior Color and
        ' Finish Type from the instructions of the same assembly.
        AddSpeciesFinishAssemblyInstructions_DoorAstragal(oWindow, oAstragalAssembly)
        Dim strProfileMilenixCallout As String = ""
        Dim strAstragalBaseMilenixCallout As String = ""
        Dim strSweepMilenixCallout As String
        Dim strVinylFillerMilenixCallout As String
        Dim strVinylFillerCoverMilenixCallout As String
        Dim EF_FinishColor As String
        Dim FinishType As String
        Dim sFrameWeatherstripColor As String
        Dim strAstragalSpecies As String
        Dim strTenonType As String
        Dim strNotchType As String
        Dim blnSidelightPreNotched As Boolean
        Dim blnRectangleHead As Boolean
        Dim strFrameThickness As String = ""
        Dim strAstragalTypeValue As String = ""
        Dim strFrameWeatherstripPartNumber As String = ""
        Dim sAstragalComponentType As String = ""
        Dim CutLength As Single = 0
        Dim SweepCutLength As Single = 0
        ' This height is the base for every cut length computed below.
        Dim dWindowHeight As Single = oWindow.Height
        Dim dSashOSMHeight As Single = CustomValue("CalculateSashOSMHeight", oWindow.ParentCommon, oWindow)
        Dim dStationaryPanelFillerHeight As Single = 0
        Dim strPanelThickness As String = ""
        Dim strGrade As String
        Dim sPerformance As String
        Dim sSashWeatherstripColor As String

        Dim oEFColor As CSSharedFunctions.MilenixSpeciesFinishColorInfo

        Dim oIFColor As CSSharedFunctions.MilenixSpeciesFinishColorInfo

        strAstragalSpecies = GetInstructionValues(oAstragalAssembly.Instructions("Interior Species"))
        EF_FinishColor = GetInstructionValues(oAstragalAssembly.Instructions("Exterior Color"))
        FinishType = GetInstructionValues(oAstragalAssembly.Instructions("Finish Type"))

        sSashWeatherstripColor = GetQuestionCurrentBackEndValue(oWindow, "Species-Finish-Color", "Weatherstrip Color", True, "")

        ' The sequence code returned here is passed as the component-type argument of every part
        ' created below.
        sAstragalComponentType = CustomString("ReturnProductSequenceCodeSash", oWindow.ParentCommon, oWindow)

        ' A single list is shared by all five CreatePartByLookup calls, and this method never
        ' clears it between calls. Each call is therefore handed every instruction added before
        ' it, including the earlier Cut Length entries.
        Dim oAstragalInstructions As New MultilevelBomInstructionList

        strPanelThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Panel Thickness", True, "")
        strFrameThickness = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Thickness", True, "")

        ' An answered panel thickness wins, and an empty answer falls back to frame thickness.
        ' Only the exact text 2 1/4 followed by an inch mark (written as a doubled quote) selects
        ' the alternate extension and filler parts.
        strGrade = strPanelThickness
        If strGrade = "" Then strGrade = strFrameThickness

        strAstragalTypeValue = GetQuestionCurrentBackEndValue(oWindow, "Hardware-Accessories", "Astragal Type", True, "")
        sPerformance = GetQuestionCurrentBackEndValue(oWindow, "Performance", "Performance", True, "")

        '*TRANSOMS - No variprofile or optional curves yet
        ''========================================================
        '*TRANSOM SPECIES STUDIO
        '****************************************************************************
        '****************************************************************************
        '******************************************************

        'SPECIES STUDIO PROFILES
        '**********************************
        '****************************
        '********************************************************************************
        'ASTRAGAL BY SERIES
        '**********************************
        AddNewAssembyInstruction(oAstragalAssembly, "Astragal Location", "Frame")

        ' Both lookups use the Frame position. The exterior result supplies the aluminum parts'
        ' color code, abbreviation and QA value, and the interior result supplies the wood
        ' extension's color.
        oEFColor = GetSpeciesFinishColorDescription(oWindow, "Frame", "Exterior", True)
        oIFColor = GetSpeciesFinishColorDescription(oWindow, "Frame", "Interior", True)

        Dim EF_MilenixColorCode As String = ""
        Dim EF_ColorAbbreviation As String = ""
        Dim EF_Color_QA As String = ""
        Dim IF_FinishColor As String = ""

        EF_MilenixColorCode = oEFColor.ColorCode
        EF_ColorAbbreviation = oEFColor.ColorAbbreviation
        EF_Color_QA = oEFColor.Color_QA
        IF_FinishColor = oIFColor.ColorFinish

        '####################
        'ASTRAGAL EXTENSION - ALUMINUM EXTENSION
        '##############################
        '#ASTRAGAL EXT -ALUMINUM EXT
        '##########################
        If strGrade = "2 1/4""" Then
            strProfileMilenixCallout = "2642"
        Else
            ' Only the 2783 profile gets a Tenon Type instruction, taken from
            ' GetTenonTypeForProfile; the 2642 branch adds none.
            strProfileMilenixCallout = "2783"
            oAstragalInstructions.Add( _
            New MultilevelBomInstruction("Tenon Type", CStr(GetTenonTypeForProfile(oWindow, oAstragalAssembly, strProfileMilenixCallout))))
        End If

        ' The extension is 1.375 shorter than the window, so a height of 80 gives 78.625.
        CutLength = dWindowHeight - 1.375

        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Cut Length", CStr(CutLength)))
        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Astragal Species", strAstragalSpecies))
        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Interior Species", strAstragalSpecies))
        ' The exterior species is always a fixed dash; interior and astragal species both take the
        ' assembly's Interior Species value.
        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Exterior Species", "-"))
        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Color", IF_FinishColor))

        ' Wood extension, quantity 1, colored with the interior finish; the callout is passed as
        ' both lookup arguments.
        CreatePartByLookup(oAstragalAssembly, _
                           "Wood Part", _
                           strProfileMilenixCallout, _
                           strProfileMilenixCallout, _
                           "Astragal Extension", _
                           1, _
                           IF_FinishColor, _
                           "Astragal Extension", _
                           sAstragalComponentType, _
                           oAstragalInstructions, _
                           Nothing)
        '########################
        '#ASTRAGAL SPECIES BY SERIES
        'Aluminum Base
        '##############################
        'create an insrtruction that will be added to the create part call
        strProfileMilenixCallout = "B1001"
        '########################
        '#ASTRAGAL ALUMINUM EXTRUSION BY SERIES
        '##############################
        CutLength = dWindowHeight - 3.022
        ' The base runs 3.022 short of the window, so 80 gives 76.978. The extension's 78.625
        ' entry is not removed from the list before this one is added.
        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Cut Length", CStr(CutLength)))
        ' The bevel and edge-angle entries come from a helper called with 5 and 0, and the sweep
        ' below makes the same call again.
        oAstragalInstructions.AddRange(AddBevelAndEdgeAngleInstructions(5, 0))
        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Finish Type", FinishType))
        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Milenix Color Code", EF_MilenixColorCode))
        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Color Abbreviation", EF_ColorAbbreviation))
        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Color_QA", EF_Color_QA))

        ' Aluminum base B1001, quantity 1, colored with the Exterior Color read from the assembly
        ' at the start.
        CreatePartByLookup(oAstragalAssembly, _
                           "Aluminum Extrusion", _
                           strProfileMilenixCallout, _
                           strProfileMilenixCallout, _
                           "Astragal Base", _
                           1, _
                           EF_FinishColor, _
                           "Astragal Base", _
                           sAstragalComponentType, _
                           oAstragalInstructions, _
                           Nothing)


        '########################
        '#ASTRAGAL SWEEP FOR STUDIO - ALUMINUM OPERATOR
        '##############################

        strSweepMilenixCallout = "B1005"
        ' The species variable is reused as the sweep's description and part name. From here on it
        ' no longer holds the species read from the assembly.
        strAstragalSpecies = "Astragal Sweep"

        ' The sweep defaults to 2.883 short, so 80 gives 77.117. UID134 and UID214 transoms use
        ' 2.625 instead, so 80 gives 77.375. Or evaluates both checks.
        CutLength = dWindowHeight - 2.883
        If CC_IsUID134Transom(oWindow) Or CC_IsUID214Transom(oWindow) Then
            CutLength = dWindowHeight - 2.625
        End If

        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Cut Length", CStr(CutLength)))
        oAstragalInstructions.AddRange(AddBevelAndEdgeAngleInstructions(5, 0))
        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Finish Type", FinishType))
        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Milenix Color Code", EF_MilenixColorCode))
        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Color Abbreviation", EF_ColorAbbreviation))
        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Color_QA", EF_Color_QA))

        ' Aluminum sweep B1005, with the same exterior color and color instructions as the base.
        CreatePartByLookup(oAstragalAssembly, _
                           "Aluminum Extrusion", _
                           strSweepMilenixCallout, _
                           strSweepMilenixCallout, _
                           strAstragalSpecies, _
                           1, _
                           EF_FinishColor, _
                           strAstragalSpecies, _
                           sAstragalComponentType, _
                           oAstragalInstructions, _
                           Nothing)
        '########################
        '#ASTRAGAL VINYL FILLER ACTUAL

        If strGrade = "2 1/4""" Then
            ' The filler follows the same grade test as the extension: B5621 for 2 1/4 inch, B5620
            ' otherwise.
            strVinylFillerMilenixCallout = "B5621"
        Else
            strVinylFillerMilenixCallout = "B5620"
        End If

        CutLength = 0

        '########################
        '#1/2" VINYL FILLER COVER
        '###########################################################################
        strFrameWeatherstripPartNumber = "B5013"


        ' The filler is 1.5 short and the cover 3 short, so an 80 inch window gives 78.5 and 77.
        CutLength = dWindowHeight - 1.5
        dStationaryPanelFillerHeight = dWindowHeight - 3
        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Cut Length", CStr(CutLength)))
        ' Two fillers with an empty color argument, looked up as a Vinyl Component.
        CreatePartByLookup(oAstragalAssembly, _
                           "Vinyl Component", _
                           strVinylFillerMilenixCallout, _
                           strVinylFillerMilenixCallout, _
                           "Stationary Panel Filler", _
                           2, _
                           "", _
                           "Stationary Panel Filler", _
                           sAstragalComponentType, _
                           oAstragalInstructions, _
                           Nothing)
        oAstragalInstructions.Add( _
        New MultilevelBomInstruction("Cut Length", CStr(dStationaryPanelFillerHeight)))
        ' Cover B5013 is looked up as a Weatherstrip part, two per assembly. It is colored with
        ' the sash Weatherstrip Color answer read at the start, not with the frame colors.
        CreatePartByLookup(oAstragalAssembly, _
                           "Weatherstrip", _
                           strFrameWeatherstripPartNumber, _
                           strFrameWeatherstripPartNumber, _
                           "Stationary Panel Filler Cover", _
                           2, _
                           sSashWeatherstripColor, _
                           "Stationary Panel Filler Cover", _
                           sAstragalComponentType, _
                           oAstragalInstructions, _
                           Nothing)

    End Sub

    ''' <summary>
    ''' Chooses a studio profile callout from the series, the product tree name and the Unit Model
    ''' answer. The result stays empty for any series outside the listed ones, for cases with no
    ''' body, and for model answers that match no branch.
    ''' </summary>
    Private Function GetTransomStudioProfileMilenixCallout(ByVal oWindow As WeltaRia.AWindow, ByVal strProductTreeName As String) As String
        Const PROCEDURE_NAME As String = "GetTransomStudioProfileMilenixCallout"

        Dim strStudioMilenixProfileMilenixCallout As String = ""
        Dim blnSS_CS As Boolean
        Dim blnDirectSet As Boolean
        Dim strProductLine As String
        Dim strFrameType As String
        Dim blnRectangleHead As Boolean
        Dim blnCladProfile As Boolean

        blnCladProfile = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Clad Profile", True, "") = "Yes"
        ' Direct Set is a substring test on the Frame Type answer, and blnSS_CS is simply its
        ' negation. In the sliding and casement branches the ElseIf blnDirectSet is therefore
        ' always true when reached, so one of the two callouts is always chosen.
        blnDirectSet = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Frame Type", True, "").Contains("Direct Set")
        blnSS_CS = Not blnDirectSet
        ' This holds the Model answer, which the Match ... Profile comparisons and the Push Out
        ' test check against.
        strFrameType = GetQuestionCurrentBackEndValue(oWindow, "Unit", "Model", True, "")

        ' Holds the CC_IsRadiusHead result, which only changes the sliding door transom callouts.
        blnRectangleHead = CC_IsRadiusHead(oWindow)

        Select Case oWindow.SeriesName

            Case "Heritage Series", "Classic Series"
                '#######
                'PRODUCT LINE
                '#################
                Select Case strProductTreeName
                    '#######
                    'Sliding Transom - Checked and Confirmed
                    'All sliding transoms use the actual sliding pocket to connect to the frame
                    '#################
                    Case "Sliding Door Transom"

                        If blnSS_CS Then
                            '##################
                            'jamb kit-has horizontal pockets with plugged vert pockets-jamb has notch and pocket for interlock at bottom
                            'astragal kit-plugged vert pockets with no milenix pocket, notched at bottom for jamb interlock and pocket for interlock at bottom
                            '##################
                            strStudioMilenixProfileMilenixCallout = "SPSS"
                            ' The override depends on the series: Heritage gives DH134SS and
                            ' Classic gives DH134SS-107. Without the flag, SPSS stays.
                            If blnRectangleHead And oWindow.SeriesName = "Heritage Series" Then strStudioMilenixProfileMilenixCallout = "DH134SS"
                            If blnRectangleHead And oWindow.SeriesName = "Classic Series" Then strStudioMilenixProfileMilenixCallout = "DH134SS-107"
                        ElseIf blnDirectSet Then
                            '##################
                            'jamb kit-has horizontal pockets with plugged vert pockets-jamb has no notch and no pocket for interlock at base
                            'Astragal Kit-plugged vert pockets with no notch and no pocket
                            '##################
                            strStudioMilenixProfileMilenixCallout = "DHDS"
                        End If
                    Case "Casement/Awning Picture", "Casement/Awning Transom"

                        If blnSS_CS Then
                            'jamb kit-has horizontal pockets with plugged vert pockets-jamb has notch 
                            '##################
                            'jamb kit-has horizontal pockets with plugged vert pockets-jamb has notch and no pocket for interlock at base
                            'Astragal Kit-plugged vert pockets with no notch and no pocket
                            strStudioMilenixProfileMilenixCallout = "CSS"
                            ' Push Out is a substring test on the model, so any model containing
                            ' it switches CSS to CSSPO.
                            If strFrameType.Contains("Push Out") Then strStudioMilenixProfileMilenixCallout = "CSSPO"
                        ElseIf blnDirectSet Then
                            'jamb kit-has horizontal pockets with plugged vert pockets-jamb has no notch and no pocket
                            'Astragal Kit-plugged vert pockets with no notch and no pocket
                            strStudioMilenixProfileMilenixCallout = "CDS"
                        End If
                    Case "Double/Single Hung Transom"

                        ' Traditional and Sterling share DH134B. XL Sterling has no branch here,
                        ' unlike in the Ultra series, so it returns empty.
                        If strFrameType = "Match Traditional Profile" Or strFrameType = "Match Sterling Profile" Then
                            strStudioMilenixProfileMilenixCallout = "DH134B"
                        ElseIf strFrameType = "Match Magnum Profile" Then
                            strStudioMilenixProfileMilenixCallout = "MGSSB"
                        ElseIf strFrameType = "Match Majesta Profile" Then
                            strStudioMilenixProfileMilenixCallout = "MJSSB"
                        End If

                    ' These studio names are identical to the Ultra series studio branch below.
                    Case "Double/Single Hung Studio", "Double Hung Studio", "Single Hung Studio"

                        If strFrameType = "Match Traditional Profile" Then
                            strStudioMilenixProfileMilenixCallout = "Traditional Studio"
                        ElseIf strFrameType = "Match Sterling Profile" Then
                            strStudioMilenixProfileMilenixCallout = "Sterling Studio"
                        ElseIf strFrameType = "Match XL Sterling Profile" Then
                            strStudioMilenixProfileMilenixCallout = "XL Sterling Studio"
                        ElseIf strFrameType = "Match Majesta Profile" Then
                            strStudioMilenixProfileMilenixCallout = "Majesta Studio"
                        End If

                    ' Swinging door transoms are matched but set nothing, so the empty string is
                    ' returned.
                    Case "Swinging Door Transom"

                End Select
            Case "Ultra Series"
                '#######
                'PRODUCT LINE
                '#################
                Select Case strProductTreeName
                    '#######
                    'SLIDING TRANSOM - Checked and confirmed
                    'All sliding transoms use the actual sliding pocket to connect to the frame
                    '#################
                    Case "Sliding Door Transom"

                        If blnSS_CS Then
                            '##################
                            'Jamb kit-has vertical jamb and head with no notch or milenix pocket at base
                            'Astragal kit-has a hollow vertical astragal 'With notch on the bottom to access the milenix pocket for the jamb RS interlock
                            '##################

                            strStudioMilenixProfileMilenixCallout = "USPSS"

                            ' In the Ultra series the flag switches USPSS to URSPSS without any
                            ' series check.
                            If blnRectangleHead Then strStudioMilenixProfileMilenixCallout = "URSPSS"

                        ElseIf blnDirectSet Then
                            '##################
                            'jamb kit - Solid jamb with FG and head
                            'astragal kit - Solid astragal
                            '##################
                            strStudioMilenixProfileMilenixCallout = "UCDS706"
                        End If

                    ' Both casement cases have empty bodies in the Ultra series and return an
                    ' empty string, whereas Heritage and Classic produce CSS, CSSPO or CDS.
                    Case "Casement/Awning Picture"

                    Case "Casement/Awning Transom"

                    Case "Double/Single Hung Transom"

                        ' Ultra callouts carry a U prefix, except Sterling and XL Sterling, which
                        ' return plain names.
                        If strFrameType = "Match Traditional Profile" Then
                            strStudioMilenixProfileMilenixCallout = "UDH134B"
                        ElseIf strFrameType = "Match Sterling Profile" Then
                            strStudioMilenixProfileMilenixCallout = "Sterling"
                        ElseIf strFrameType = "Match XL Sterling Profile" Then
                            strStudioMilenixProfileMilenixCallout = "XL Sterling"
                        ElseIf strFrameType = "Match Magnum Profile" Then
                            strStudioMilenixProfileMilenixCallout = "UMGSSB"
                        ElseIf strFrameType = "Match Majesta Profile" Then
                            strStudioMilenixProfileMilenixCallout = "UMJSSB"
                        End If

                    Case "Double/Single Hung Studio", "Double Hung Studio", "Single Hung Studio"

                        If strFrameType = "Match Traditional Profile" Then
                            strStudioMilenixProfileMilenixCallout = "Traditional Studio"
                        ElseIf strFrameType = "Match Sterling Profile" Then
                            strStudioMilenixProfileMilenixCallout = "Sterling Studio"
                        ElseIf strFrameType = "Match XL Sterling Profile" Then
                            strStudioMilenixProfileMilenixCallout = "XL Sterling Studio"
                        ElseIf strFrameType = "Match Majesta Profile" Then
                            strStudioMilenixProfileMilenixCallout = "Majesta Studio"
                        End If

                    Case "Swinging Door Transom"

                End Select
            ' Any other series returns the empty initial value.
            Case Else

        End Select

        Return strStudioMilenixProfileMilenixCallout
    End Function
#End Region

#End Region

End Class
