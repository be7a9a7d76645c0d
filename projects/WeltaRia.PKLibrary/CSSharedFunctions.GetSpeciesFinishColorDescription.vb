Partial Public Class CSSharedFunctions
    Inherits WeltaRia.VSAPKLibrary

    ''' <summary>
    ''' Works out species, finish, color, code and abbreviation for one assembly and surface.
    ''' strSurface is expected to be "Interior" or "Exterior"; any other value yields no finish or
    ''' color. An assembly name matching no branch returns empty fields.
    ''' </summary>
    Public Shared Function GetSpeciesFinishColorDescription( _
        ByVal oWindow As WeltaRia.Window, _
        ByVal strAssemblyName As String, _
        Optional ByVal strSurface As String = "", _
        Optional ByVal bRunFieldServiceAsOriginallyOrdered As Boolean = False) As CSSharedFunctions.MilenixSpeciesFinishColorInfo

        ' Filled only at the end of the same-designation block, so every early exit returns it
        ' unchanged.
        Dim PK_SF_ColorInfo As New CSSharedFunctions.MilenixSpeciesFinishColorInfo

        ' Answers are read from the parent unit. oWindow itself is still used for the shape check,
        ' the glass sub-units, the PVC bar checks and the screen vendor check.
        Dim MyUnit As WeltaRia.Window = GetParentWindow(oWindow, SubUnitTypes.None)
        ' Stand-alone component-parts screens replace this with their own component series.
        Dim strSeries As String = MyUnit.SeriesName
        ' PrintFinish and PrintFinishColor are the working finish and color for whichever branch
        ' runs. Most fallback chains below assign them only while they are still empty, so the
        ' first non-empty answer in a chain is kept and later steps cannot replace it. The
        ' coating, feature and film steps are the exception, because they assign whenever their
        ' own answer is set.
        Dim PrintFinish As String = ""
        Dim PrintFinishColor As String = ""
        Dim PrintColor As String = ""
        ' A non-empty PrintColorCode makes the tail skip the attribute lookup and use this code
        ' instead, upper-cased. If the color-code table then has a name for the code, that name
        ' replaces PrintColor. PrintColor holds only custom free text chosen by the custom-color
        ' Selects.
        Dim PrintColorCode As String = ""
        ' The feature, coating and film working values start empty, so inside a surface step their
        ' first fallback line always takes the answer. strPrintFeature keeps the value set in the
        ' exterior finish step, and the exterior material Selects read it again for the cladding
        ' test.
        Dim strPrintFeature As String = ""
        Dim strPrintFeatureColor As String = ""
        Dim strPrintCoating As String = ""
        Dim strPrintCoatingColor As String = ""
        Dim strPrintCoatingCustomColor As String = ""
        Dim strPrintFilmColor As String = ""
        Dim BOHPrintFinish As String = ""
        Dim PrintFinishColorNumber As String = ""
        ' PrintBaseColor is set only by the per-series Selects inside some branches. It is copied
        ' to BaseColor at the end unless that branch clears it first. Branches without such a
        ' Select, such as margin covers, combinations, removable grilles and wood parts, leave it
        ' empty.
        Dim PrintBaseColor As String = ""
        ' Three species are kept apart: the interior one, the exterior one and the combined one,
        ' such as "Mahogany/Pine". The final Select on strSurface reports the interior one for
        ' Interior, the exterior one for Exterior and the combined one for any other surface.
        ' Several material Selects also copy one of them into PrintMaterial.
        Dim strBalanceOfHousePrint_Species As String = ""
        Dim strExteriorPrint_Species As String = ""
        Dim PrintSpecies As String = ""
        ' These two are built only in the tail. They become DW_Finish and DW_Color, where a finish
        ' of "None" is renamed "Unfinished" and an empty color falls back to the finish name.
        Dim BOHPrintFinishColorName As String = ""
        Dim PrintFinishColorName As String = ""
        ' Each branch fills PrintMaterial in its own surface-specific material Select. A series or
        ' material not listed there leaves it empty. The pine-substitution rule at the end can
        ' still overwrite it after any branch.
        Dim PrintMaterial As String = ""

        ' Every branch compares strComponentPart against its own list of allowed parts. A part
        ' missing from a branch's list leaves every print field empty for that assembly, although
        ' the returned object is still filled with those empty values.
        Dim strComponentPart As String = ""
        Dim strPartType As String = ""
        ' Asked of the parent unit, like the other unit-level answers. It decides whether the part
        ' comes from the replacement questions or from the unit type.
        Dim blnIsIncludedInFieldService As Boolean = CC_IsFieldService(MyUnit)
        ' Starts True, so non-field-service units and field-service units run as originally
        ' ordered always reach the main block. Only the designation test below can set it to
        ' False.
        Dim blnIsOriginalUnitKeepingSameDesignation As Boolean = True

        ' Field-service units take the part from the replacement answers, unless the caller asks
        ' to run them as originally ordered. Every other unit uses the unit type and sub unit
        ' type.
        If blnIsIncludedInFieldService = True And bRunFieldServiceAsOriginallyOrdered = False Then
            ' For a field-service unit the replacement item stands in for the unit type. The same
            ' component-part lists in the branches then decide whether the replaced part prints.
            strComponentPart = GetQuestionCurrentBackEndValue(MyUnit, "Unit", "Replacement Item")
            strPartType = GetQuestionCurrentBackEndValue(MyUnit, "Unit", "For Which Sub Unit")

            ' The comparison below is a plain string test. This value therefore matches the target
            ' only when both are written in the same group-dot-unit form, for example "2.3".
            Dim strUnitDesignation As String = CustomString("ReturnUnitDesignation_Short", Nothing, MyUnit)
            ' A unit with no designation is treated as keeping it.
            If strUnitDesignation <> "" Then
                Dim strDesignationOfUnitChangesTo As String
                ' The target is the mull group answer, a dot, then the unit answer. With group "2"
                ' and no unit answer it is "2.", which the test below treats as the whole group.
                ' With group "2" and unit "3" it is "2.3". An empty group still yields a leading
                ' dot, such as ".3".
                strDesignationOfUnitChangesTo = GetQuestionCurrentBackEndValue(MyUnit, "Unit", "For Which Mull Group") & "." & GetQuestionCurrentBackEndValue(MyUnit, "Unit", "For Which Unit")

                ' And binds before Or. The unit keeps its designation when the target ends with
                ' "." and the current designation starts with it, or when the two are equal. A
                ' bare mull group target such as "2." matches "2.1" and "2.3", and "2.3" matches
                ' "2.3". Any other target, such as "3.1" for unit "2.3", means the service moves
                ' to another unit.
                If Not (strDesignationOfUnitChangesTo.EndsWith(".") And strUnitDesignation.StartsWith(strDesignationOfUnitChangesTo) Or strDesignationOfUnitChangesTo = strUnitDesignation) Then
                    ' Unit is Field Serviced in new Unit Designation other than original Unit
                    blnIsOriginalUnitKeepingSameDesignation = False
                End If
            End If
        Else
            ' Ordinary orders read the part straight from the unit type answer. Values such as
            ' "Complete Unit" or "Sash Only" are then compared by the branches below.
            strComponentPart = GetQuestionCurrentBackEndValue(MyUnit, "Unit", "Unit Type")
            strPartType = GetQuestionCurrentBackEndValue(MyUnit, "Unit", "Sub Unit Type")
        End If


        ' When a field-serviced unit moves to another designation, this whole block is skipped.
        ' The object comes back with none of its fields assigned here.
        If blnIsOriginalUnitKeepingSameDesignation Then

            ' The group object is passed only to
            ' GetSpeciesFinishColorDescription_GetCustomFreeText. Plain answers are read through
            ' GetQuestionCurrentBackEndValue by group name. Everything from here to the branch
            ' tests is read up front, whatever assembly is asked for.
            Dim grpSpeciesFinishColor As QuestionGroup = MyUnit.QuestionGroups.Item("Species-Finish-Color")
            Dim grpUnit As QuestionGroup = MyUnit.QuestionGroups.Item("Unit")
            ' strModel drives the energy-package species swap, the margin-cover eligibility test,
            ' the wood-model material tests and the divided-lite exterior species test. The
            ' stand-alone screen path replaces it with the component model answer.
            Dim strModel As String = GetQuestionCurrentBackEndValue(MyUnit, "Unit", "Model")
            ' The unit package and the model together decide whether the frame branch swaps the
            ' exterior species to Mixed Grain Fir.
            Dim strUnitPackage As String = GetQuestionCurrentBackEndValue(MyUnit, "Unit", "Unit Package")
            ' Grain and sticking are read only by the divided-lite bar branch. Grain picks Oak or
            ' Pine on fiberglass sashes, and sticking lets a wood sash keep its exterior wood
            ' species instead of Aluminum.
            Dim strGrain As String = GetQuestionCurrentBackEndValue(MyUnit, "Unit", "Panel Grain")
            Dim strSticking As String = GetQuestionCurrentBackEndValue(MyUnit, "Unit", "Panel Sticking")
            ' Compared with "Yes" only when the frame branch is asked for the screen receiver kit
            ' on a screen-only order.
            Dim strScreenReceiverKit As String = GetQuestionCurrentBackEndValue(MyUnit, "Hardware-Accessories", "Screen Receiver Kit")
            ' Radius heads turn a Polyester finish into 70% Fluoropolymer in the frame and sash
            ' exterior chains, before the color is resolved.
            Dim blnIsRadiusHead As Boolean = CC_IsRadiusHead(MyUnit)

            ' Compared with "Yes" after every branch. A "Yes" lets some hardwood species under
            ' painted-type finishes be reported, and used as material, as Pine.
            Dim strSubstitutePineVeneerOnPaintedSurfaces As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Substitute Pine Veneer on Painted Surfaces")
            ' The change-species answers choose how a plain species is split between interior and
            ' exterior. Frame-like parts, screens and casings try the frame answer first. Sashes
            ' read only the unit-wide answer, and the bar branch falls back to the frame answer
            ' only when no species is set.
            Dim strChangeSpecies As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Change Species")
            Dim strChangeFrameSpecies As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Change Frame Species")
            ' The general species answer is the last species fallback for frame-like parts,
            ' sashes, bars, screens, casings and jambs. It comes after the part-specific and frame
            ' or sash species.
            Dim strSpecies_Frame_Sash_Grille_Stops_Jambs As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Species")
            Dim strFrameSpecies As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Frame Species")
            ' The sash species comes before the general species in the sash, bar and removable
            ' grille branches. It is not read for frame-like parts.
            Dim strSashSpecies As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Sash Species")
            ' For a wood screen that is not a wrap screen, a non-empty screen species is printed
            ' as is and skips the species split.
            Dim strScreenSpecies As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Screen Species")
            ' Read only by the removable wood grille branch, where it is the first species tried.
            Dim strGrilleSpecies As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Grille Species")
            Dim strAstragalSpecies As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Astragal Species")
            Dim strStopSpecies As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Stop Species")
            ' Each of these four jamb-part species is used only when the assembly asked for has
            ' the matching name. It is then tried ahead of the frame species.
            Dim strBasic45Jamb As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Basic 4-9/16 Jamb Species")
            Dim strBlindstop As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Blindstop Species")
            Dim strInside12HeadJamb As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Inside 1/2 Head Jamb Species")
            Dim strOutJambFiller As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Outside Jamb Filler Species")
            ' The glazing bead species comes first only for the "Glazing Bead" assembly, which
            ' enters the sash branch only on the interior surface.
            Dim strGlazingBeadSpecies As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Glazing Bead Species")
            Dim strPocketFillerSpecies As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Pocket Filler Species")
            Dim strNosingCover As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Interior Frame Nosing Cover Species")
            ' This free text is appended after a space to any species equal to "Custom". It
            ' therefore shows only when a species answer chose Custom; with any other species it
            ' has no effect.
            Dim strSpeciesCustom As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Species")

            ' Sash material decides sash and bar materials before the series does. An empty answer
            ' lets the series lists take over. Contains("Steel") is used, so any material naming
            ' steel counts.
            Dim strSashMaterial As String = GetQuestionCurrentBackEndValue(MyUnit, "Unit", "Sash Material")
            Dim strSaddleMaterial As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Saddle Material")
            ' Bar materials are read only by the divided-lite bar branch. "No Bars" on one side
            ' skips that side, and an empty answer falls back to the sash material and the series.
            Dim strInteriorBarMaterial As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Interior Bar Material")
            Dim strExteriorBarMaterial As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Bar Material")
            ' Read from the grille application object through the two-argument overload rather
            ' than from a named group. Only the divided-lite bar branch uses it, to decide how an
            ' Unfinished finish is printed and normalized.
            Dim strWoodExtBar As String = GetQuestionCurrentBackEndValue(MyUnit.Grilleapp, "Wood Exterior Bar")

            ' A feature answer that is neither empty nor "None" becomes the exterior finish text
            ' itself. Its color comes from the frame or sash feature color, then the unit-wide
            ' feature color.
            Dim strSingleOrMatchedColors_ExteriorCoating_ExteriorFilms As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Feature")
            Dim strMatchAllExteriorFeatureColors As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Match All Exterior Feature Colors")
            ' Feature colors are chosen by assembly. Frame-like parts and casings try the frame
            ' feature color first, sashes try the sash one first, and bars try sash, then frame,
            ' then this unit-wide one.
            Dim strExteriorFeatureColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Feature Color")
            Dim strExteriorFeatureFrameColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Feature Frame Color")
            Dim strExteriorFeatureSashColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Feature Sash Color")

            Dim strBlnMatchAllExteriorCoatingColors As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Match All Exterior Coating Colors")
            ' Any non-empty coating answer other than "No" makes the exterior finish "Coating",
            ' unless a feature or film answer later in the same step overwrites it.
            Dim strExteriorCoating As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Coating")
            ' The unit-wide coating color is the last coating-color fallback, after the frame,
            ' sash or casing coating color.
            Dim strExteriorCoatingColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Coating Color")
            Dim strExteriorCoatingFrameColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Coating Frame Color")
            Dim strExteriorCoatingSashColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Coating Sash Color")
            Dim strExteriorCoatingDividedLiteBarColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Coating Divided Lite Bar Color")
            ' Stored as the custom coating text when a coating's color is "Custom" in the frame
            ' and sash exterior steps.
            Dim strColorCustom_ExtCoating As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Exterior Coating Color")
            ' Custom codes are upper-cased when read, so lookups and printed codes use one case.
            Dim strColorCodeCustom_ExtCoating As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Exterior Coating Color Code").ToUpper

            ' Film colors are read per side and per frame or sash. A non-empty film color makes
            ' the finish "Film", and a value of "None" makes it "None".
            Dim strExteriorFilmFrameColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Film Frame Color")
            Dim strExteriorFilmSashColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Film Sash Color")
            Dim strInteriorFilmFrameColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Interior Film Frame Color")
            Dim strInteriorFilmSashColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Interior Film Sash Color")

            ' Within each chain the finish answers are tried from the most specific to the most
            ' general. strFinish is the last step of every chain that reads it.
            Dim strFinish As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Finish")
            Dim strUnitFinish As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Unit Finish")
            Dim strFrameFinish As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Frame Finish")
            Dim strSashFinish As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Sash Finish")
            ' The exterior and interior finish-type answers sit between the part-specific finishes
            ' and the frame, unit and general finishes.
            Dim strExteriorFinishType As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Finish Type")
            Dim strExteriorFrameFinish As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Frame Finish")
            Dim strExteriorSashFinish As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Sash Finish")
            Dim strExterioDividedLiteBarFinish As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Divided Lite Bar Finish")
            Dim strExteriorHeadTrackFinish As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Head Track Finish")
            Dim strInteriorFinishType As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Interior Finish")
            Dim strInteriorFrameFinish As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Interior Frame Finish")
            Dim strInteriorSashFinish As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Interior Sash Finish")
            Dim strInteriorDividedLiteBarFinish As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Interior Divided Lite Bar Finish")
            Dim strSealer As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Unit Finish Sealer")
            ' Unit, frame and sash colors are the generic fallbacks after the side-specific colors
            ' in the interior chains.
            Dim strUnitColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Unit Color")
            ' The base color answer feeds PrintBaseColor for two series. It is also the last
            ' interior color fallback in several branches, where it turns the finish into "None".
            Dim strBaseColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Base Color")
            Dim strFrameColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Frame Color")
            Dim strSashColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Sash Color")
            Dim strColorCustom As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Unit Color")
            Dim strMatchAllExteriorColors As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Match All Exterior Colors")
            ' The exterior color is the last step of most exterior color chains. It also stands in
            ' as the base color for the series whose Select reads it.
            Dim strExteriorColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Color")
            Dim strExteriorFrameColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Frame Color")
            ' Read only for the "Mull Covers" and "Mull Casing" assemblies, where it comes ahead
            ' of the exterior frame color.
            Dim strExteriorMullCoversColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Mull Cover(s) Color")
            Dim strExteriorSashColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Sash Color")
            ' This text prints for a plain "Custom" exterior color. The branch decides which code
            ' goes with it: frame, sash or divided-lite bar.
            Dim strColorCustom_Ext_BasicColor_EndCap_SpanSashBarColor As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Exterior Color")

            ' Slot n holds the text and code used when a color answer is "nth Custom Color";
            ' interior slots mirror these further down.
            Dim strColorCustom_Ext_Component1 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "1st Custom Exterior Color")
            Dim strColorCustom_Ext_Component2 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "2nd Custom Exterior Color")
            Dim strColorCustom_Ext_Component3 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "3rd Custom Exterior Color")
            Dim strColorCustom_Ext_Component4 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "4th Custom Exterior Color")
            Dim strColorCustom_Ext_Component5 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "5th Custom Exterior Color")

            ' Of these codes, the frame code goes with frame-like parts, combinations, aluminum
            ' and wood screens and exterior casings, the sash code with sashes, and the PDL code
            ' with divided-lite bars.
            Dim strColorCodeCustom_Ext_PDLExtruded As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Exterior Color Code - PDL/Extruded parts").ToUpper
            Dim strColorCodeCustom_Ext_Wood As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Exterior Color Code - Wood parts").ToUpper
            Dim strColorCodeCustom_Frame As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Exterior Color Code - Frame").ToUpper
            Dim strColorCodeCustom_Sash As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Exterior Color Code - Sash").ToUpper

            ' Each numbered exterior code pairs with the numbered exterior custom text of the same
            ' slot, and both are used together by the slot mapping.
            Dim strColorCodeCustom_Ext_Component1 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "1st Custom Exterior Milenix Color Code").ToUpper
            Dim strColorCodeCustom_Ext_Component2 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "2nd Custom Exterior Milenix Color Code").ToUpper
            Dim strColorCodeCustom_Ext_Component3 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "3rd Custom Exterior Milenix Color Code").ToUpper
            Dim strColorCodeCustom_Ext_Component4 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "4th Custom Exterior Milenix Color Code").ToUpper
            Dim strColorCodeCustom_Ext_Component5 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "5th Custom Exterior Milenix Color Code").ToUpper

            ' The divided-lite bar colors come first in the bar branches, ahead even of the base
            ' color and the coating, feature and film colors.
            Dim strExteriorDividedLiteBarColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Divided Lite Bar Color")
            Dim strExteriorHeadTrackColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Head Track Color")
            Dim strMatchAllInteriorColors As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Match All Interior Colors")
            ' The interior color is the general interior fallback after the frame- or
            ' sash-specific interior color.
            Dim strInteriorColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Interior Color")
            Dim strInteriorFrameColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Interior Frame Color")
            Dim strInteriorSashColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Interior Sash Color")
            Dim strInteriorDividedLiteBarColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Interior Divided Lite Bar Color")
            ' A plain "Custom" interior color prints this text in most interior branches. Screens,
            ' casings and jambs use their own custom text instead when their own finish or color
            ' answer is set.
            Dim strColorCustom_Int_BasicColor_EndCap_SpanSashBarColor As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Interior Color")
            Dim strColorCustom_Int_Component As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "1st Custom Interior Color")
            Dim strColorCustom_Int_Component2 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "2nd Custom Interior Color")
            Dim strColorCustom_Int_Component3 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "3rd Custom Interior Color")
            Dim strColorCustom_Int_Component4 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "4th Custom Interior Color")
            Dim strColorCustom_Int_Component5 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "5th Custom Interior Color")
            ' Interior custom codes are chosen by part. The frame code goes with frame-like parts,
            ' screens, casings, jambs and some removable grilles, the sash code with sashes, and
            ' the divided-lite bar code with bars and grilles that have a grille finish.
            Dim strColorCodeCustom_Int_SolidFrame As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Interior Color Code - Frame").ToUpper
            Dim strColorCodeCustom_Int_SolidSash As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Interior Color Code - Sash").ToUpper
            Dim strColorCodeCustom_Int_DividedLiteBar As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Interior Color Code - Divided Lite Bar").ToUpper
            ' Each numbered interior code pairs with the numbered interior custom text of the same
            ' slot.
            Dim strColorCodeCustom_Int_Component1 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "1st Custom Interior Milenix Color Code").ToUpper
            Dim strColorCodeCustom_Int_Component2 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "2nd Custom Interior Milenix Color Code").ToUpper
            Dim strColorCodeCustom_Int_Component3 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "3rd Custom Interior Milenix Color Code").ToUpper
            Dim strColorCodeCustom_Int_Component4 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "4th Custom Interior Milenix Color Code").ToUpper
            Dim strColorCodeCustom_Int_Component5 As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "5th Custom Interior Milenix Color Code").ToUpper

            ' Set True only when at least one glass part has a visible, answered grille division
            ' type other than "None". The divided-lite bar and removable grille branches require
            ' it.
            Dim blnDisplayGrilleGroup As Boolean = False

            ' A missing grille application, or a GAI value of 0, skips the scan and leaves the
            ' grille group hidden.
            If Not MyUnit.Grilleapp Is Nothing Then
                If Not MyUnit.Grilleapp.GAI = 0 Then

                    ' The scan walks the glass sub-units of oWindow, not of the parent unit. It
                    ' does not stop at the first match, so one grille on any glass part is enough.
                    For Each GlassSubWindow As WeltaRia.Window In CommonConstants.FindSubUnits(oWindow, "Glass")
                        For Each GlassPart As WeltaRia.Glass In GlassSubWindow.glass
                            Dim strGrilleDivisionType As String = ""
                            ' The lookup by name may return Nothing. A missing, hidden or
                            ' unanswered question leaves the type empty, which counts as no
                            ' grille.
                            Dim qGrilleDivisionType As WeltaRia.Question = GlassPart.Questions("Grille Division Type")
                            If Not qGrilleDivisionType Is Nothing AndAlso qGrilleDivisionType.Visible AndAlso Not qGrilleDivisionType.CurrentAnswer Is Nothing Then
                                strGrilleDivisionType = qGrilleDivisionType.CurrentAnswer.BackendName
                            End If
                            ' If this is a grille but not set to "None", then show the grille group
                            If Not (strGrilleDivisionType = "None" Or strGrilleDivisionType = "") Then
                                blnDisplayGrilleGroup = True
                            End If
                        Next
                    Next

                End If
            End If

            ' This is the frame-like branch: the listed names, plus "Unit" for other-shape units.
            ' A plain "Unit" on an ordinary shape matches none of the later tests either, so it
            ' returns empty fields.
            If (strAssemblyName = "Frame" Or strAssemblyName = "Stops" Or strAssemblyName = "Mull Covers" Or strAssemblyName = "Mull Casing" Or strAssemblyName = "Screen Receiver Kit" Or _
                strAssemblyName = "Basic 4-9/16 Jamb" Or strAssemblyName = "Blindstop" Or strAssemblyName = "Inside 1/2 Head Jamb" Or strAssemblyName = "Outside Jamb Filler" Or _
                (strAssemblyName = "Unit" And CC_IsOtherShape(oWindow))) Then

                ' Component parts not listed leave every field empty for these assemblies. Stops
                ' also print for the Evo operator conversion kit. The screen receiver kit prints
                ' on screen-only orders only when the kit was ordered.
                If strComponentPart = "Complete Unit" Or strComponentPart = "Sill Only" Or strComponentPart = "Frame Only" Or _
                    strComponentPart = "Component Part Kit" Or strComponentPart = "Mull Kit" Or _
                    (strAssemblyName = "Stops" And strComponentPart = "Evo Operator Conversion Kit") Or _
                    (strAssemblyName = "Screen Receiver Kit" And strComponentPart = "Screen Only" And strScreenReceiverKit = "Yes") Then

                    ' These locals live only in this branch. The sash, screen, bar and casing
                    ' branches work out their species again from the same answers, each with its
                    ' own fallback order.
                    Dim strPartSpecies As String = ""
                    Dim strPartFinish As String = ""

                    ' strPartSpecies starts empty, so the first matching assembly-specific species
                    ' wins. The frame species comes next, then the general species answer.
                    If strPartSpecies = "" And strAssemblyName = "Stops" Then strPartSpecies = strStopSpecies
                    ' Each guard repeats strPartSpecies = "", so at most one part-specific answer
                    ' is taken. An empty one falls through to the frame species and then to the
                    ' general species.
                    If strPartSpecies = "" And strAssemblyName = "Basic 4-9/16 Jamb" Then strPartSpecies = strBasic45Jamb
                    If strPartSpecies = "" And strAssemblyName = "Blindstop" Then strPartSpecies = strBlindstop
                    If strPartSpecies = "" And strAssemblyName = "Inside 1/2 Head Jamb" Then strPartSpecies = strInside12HeadJamb
                    If strPartSpecies = "" And strAssemblyName = "Outside Jamb Filler" Then strPartSpecies = strOutJambFiller
                    If strPartSpecies = "" Then strPartSpecies = strFrameSpecies
                    If strPartSpecies = "" Then strPartSpecies = strSpecies_Frame_Sash_Grille_Stops_Jambs
                    ' Holds the change-species answer, frame first. It decides below how the
                    ' species is split between interior and exterior.
                    strPartFinish = strChangeFrameSpecies
                    ' With no frame change-species answer, the unit-wide one is used. When both
                    ' are empty, the "" case of the Select below applies.
                    If strPartFinish = "" Then strPartFinish = strChangeSpecies

                    ' Example: "All Pine" gives "Pine" for the interior, exterior and combined
                    ' species.
                    If strPartSpecies.StartsWith("All ") Then
                        ' Unit One Species
                        strPartSpecies = Trim(Replace(strPartSpecies, "All ", ""))
                        ' After "All " is stripped, all three species are the same, so the
                        ' combined species has no slash; for example, "All Oak" gives "Oak" three
                        ' times.
                        PrintSpecies = strPartSpecies
                        strBalanceOfHousePrint_Species = strPartSpecies
                        strExteriorPrint_Species = strPartSpecies
                    ElseIf strPartSpecies.Contains("Interior") And strPartSpecies.Contains(" - ") And strPartSpecies.Contains("Exterior") Then
                        ' 2 different species, e.g. "Interior Mahogany - Exterior Pine"
                        If Split(strPartSpecies, " - ").Length = 2 Then
                            ' Replace strips every "Interior" and "Exterior" in the part. A string
                            ' that splits into other than two parts leaves all three species
                            ' empty.
                            strBalanceOfHousePrint_Species = Trim(Replace(Split(strPartSpecies, " - ")(0), "Interior", ""))
                            ' Example: "Interior Mahogany - Exterior Pine" splits into "Interior
                            ' Mahogany" and "Exterior Pine". Replace and Trim then give interior
                            ' "Mahogany", exterior "Pine" and combined "Mahogany/Pine".
                            strExteriorPrint_Species = Trim(Replace(Split(strPartSpecies, " - ")(1), "Exterior", ""))
                            PrintSpecies = strBalanceOfHousePrint_Species & "/" & strExteriorPrint_Species
                        End If
                    Else
                        ' Any change-species answer not listed leaves all three species empty.
                        Select Case strPartFinish
                            ' The leave-all answers replace the answered species entirely, so an
                            ' "Oak" species with "Leave All Pine" prints "Pine" on both sides.
                            Case "Leave All Pine"
                                strBalanceOfHousePrint_Species = "Pine"
                                strExteriorPrint_Species = "Pine"
                                PrintSpecies = "Pine"
                            Case "Leave All Mahogany"
                                strBalanceOfHousePrint_Species = "Mahogany"
                                strExteriorPrint_Species = "Mahogany"
                                PrintSpecies = "Mahogany"
                            ' Only the visible interior keeps the answered species. The exterior
                            ' gets a default wood, so "Oak" gives "Oak/Pine".
                            Case "Visible Interior"
                                strBalanceOfHousePrint_Species = strPartSpecies
                                strExteriorPrint_Species = "Pine"
                                ' For Vivante the non-visible exterior wood is Mahogany; every
                                ' other series uses Pine.
                                If strSeries = "Vivante Windows and Doors" Then
                                    strExteriorPrint_Species = "Mahogany"
                                End If
                                PrintSpecies = strBalanceOfHousePrint_Species & "/" & strExteriorPrint_Species
                            ' Both sides get the answered species, but the combined text still has
                            ' a slash, so "Oak" gives "Oak/Oak".
                            Case "Visible Interior and Exterior"
                                strBalanceOfHousePrint_Species = strPartSpecies
                                strExteriorPrint_Species = strPartSpecies
                                PrintSpecies = strBalanceOfHousePrint_Species & "/" & strExteriorPrint_Species
                            ' These answers, and an empty change-species answer, print the species
                            ' as answered on both sides with no slash.
                            Case "Visible and Non Visible", "Specify", ""
                                strBalanceOfHousePrint_Species = strPartSpecies
                                strExteriorPrint_Species = strPartSpecies
                                PrintSpecies = strPartSpecies
                        End Select
                    End If

                    ' This applies only when an exterior species is already set. The combined
                    ' species is rebuilt as interior/exterior even when both were equal, so "Pine"
                    ' becomes "Pine/Mixed Grain Fir".
                    If strExteriorPrint_Species <> "" And (strUnitPackage = "Mountain Air Package" Or strUnitPackage = "Improved Energy Package" Or strModel.Contains("EP Crank Out") Or strModel.Contains("EP Push Out") Or strModel.Contains("XL Crank Out")) Then
                        ' The swap needs a non-empty exterior species. A species left empty by an
                        ' unlisted change-species answer stays empty even on these packages and
                        ' models.
                        strExteriorPrint_Species = "Mixed Grain Fir"
                        PrintSpecies = strBalanceOfHousePrint_Species & "/" & strExteriorPrint_Species
                    End If

                    ' "Custom" gets the free text appended, so "Custom" with text "Teak" gives
                    ' "Custom Teak". The interior and exterior species must equal "Custom"; the
                    ' combined species needs only to contain it.
                    If strSpeciesCustom <> "" Then
                        If strBalanceOfHousePrint_Species = "Custom" Then
                            strBalanceOfHousePrint_Species = strBalanceOfHousePrint_Species & " " & strSpeciesCustom
                        End If
                        If strExteriorPrint_Species = "Custom" Then
                            strExteriorPrint_Species = strExteriorPrint_Species & " " & strSpeciesCustom
                        End If
                        ' Contains is used here, so a combined "Custom/Pine" becomes "Custom/Pine
                        ' Teak". The free text goes at the end of the whole string, not next to
                        ' "Custom".
                        If PrintSpecies.Contains("Custom") Then
                            PrintSpecies = PrintSpecies & " " & strSpeciesCustom
                        End If
                    End If

                    ' The base color comes from the unit answers only for these series. Teutonic
                    ' prefers the base color answer over the exterior color, and Forgent uses only
                    ' the base color answer.
                    Select Case strSeries
                        ' For these two series the exterior color stands in as the base color,
                        ' because no base color answer is read for them.
                        Case "Latitude Series", "Windquest Series"
                            If PrintBaseColor = "" Then PrintBaseColor = strExteriorColor
                        Case "Teutonic Series"
                            If PrintBaseColor = "" Then PrintBaseColor = strBaseColor
                            If PrintBaseColor = "" Then PrintBaseColor = strExteriorColor
                        Case "Forgent Series"
                            If PrintBaseColor = "" Then PrintBaseColor = strBaseColor
                    End Select

                    ' A surface other than the two Cases skips finish and color. The material
                    ' Select below has the same two Cases, so such a surface gets only the
                    ' combined species.
                    Select Case strSurface

                        Case "Interior"
                            ' An interior film overrides every finish answer, and film "None"
                            ' prints finish "None".
                            If strPrintFilmColor = "" Then strPrintFilmColor = strInteriorFilmFrameColor
                            ' strPrintFilmColor was empty before the line above, so this test
                            ' holds exactly when the interior frame film answer is set.
                            If strPrintFilmColor <> "" Then
                                If strPrintFilmColor = "None" Then
                                    PrintFinish = "None"
                                Else
                                    PrintFinish = "Film"
                                End If
                            End If
                            ' The first non-empty answer wins, most specific first. Reordering
                            ' these lines changes which answer prints.
                            If PrintFinish = "" Then PrintFinish = strInteriorFrameFinish
                            ' Interior frame chain: interior frame finish, then interior finish
                            ' type, then the frame, unit and general finishes.
                            If PrintFinish = "" Then PrintFinish = strInteriorFinishType
                            If PrintFinish = "" Then PrintFinish = strFrameFinish
                            If PrintFinish = "" Then PrintFinish = strUnitFinish
                            If PrintFinish = "" Then PrintFinish = strFinish
                            ' Colors are resolved only when the helper accepts this finish.
                            ' Otherwise the color stays empty, and the code lookup at the end runs
                            ' only for EPOXY PRIMER.
                            If GetSpeciesFinishColorDescription_CheckIfFinishHasColor(PrintFinish, True) = True Then

                                ' A film finish takes the film color answer as its color. A "None"
                                ' film set the finish to "None", so this line does not apply to
                                ' it.
                                If PrintFinishColor = "" And PrintFinish = "Film" Then PrintFinishColor = strPrintFilmColor
                                ' Interior frame color first, then the general interior color,
                                ' then the frame and unit colors.
                                If PrintFinishColor = "" Then PrintFinishColor = strInteriorFrameColor
                                If PrintFinishColor = "" Then PrintFinishColor = strInteriorColor
                                If PrintFinishColor = "" Then PrintFinishColor = strFrameColor
                                If PrintFinishColor = "" Then PrintFinishColor = strUnitColor
                                ' The unit base color is used only when nothing else gave a color
                                ' and the interior has no finish. The finish is then reported as
                                ' "None".
                                If PrintFinishColor = "" And strBaseColor <> "" And (PrintFinish = "No Interior Laminate" Or PrintFinish = "" Or PrintFinish = "None") Then
                                    PrintFinishColor = strBaseColor
                                    PrintFinish = "None"
                                End If

                                ' Numbered custom slots become "Custom" with that slot's text and
                                ' code. Plain "Custom" uses the custom interior text and the solid
                                ' frame code.
                                Select Case PrintFinishColor
                                    ' Plain "Custom" keeps the color name "Custom" and adds the
                                    ' unit's custom interior text and solid frame code. With text
                                    ' "Sea Mist" the tail prints "Custom Sea Mist".
                                    Case "Custom"
                                        PrintColor = strColorCustom_Int_BasicColor_EndCap_SpanSashBarColor
                                        PrintColorCode = strColorCodeCustom_Int_SolidFrame
                                    Case "1st Custom Color"
                                        ' Each numbered slot collapses to the name "Custom". The
                                        ' tail's lookups and descriptions then treat it like a
                                        ' plain custom color, but with the slot's own text and
                                        ' code.
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component
                                        PrintColorCode = strColorCodeCustom_Int_Component1
                                    Case "2nd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component2
                                        PrintColorCode = strColorCodeCustom_Int_Component2
                                    Case "3rd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component3
                                        PrintColorCode = strColorCodeCustom_Int_Component3
                                    Case "4th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component4
                                        PrintColorCode = strColorCodeCustom_Int_Component4
                                    Case "5th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component5
                                        PrintColorCode = strColorCodeCustom_Int_Component5
                                End Select
                            End If


                        ' The exterior chain resolves coating, feature and film first. Only if
                        ' none of them set a finish does it fall back to the frame and general
                        ' finish answers.
                        Case "Exterior"

                            ' The coating, feature and film checks below run in this order. Each
                            ' one overwrites PrintFinish when its own answer is non-empty, so film
                            ' beats feature and feature beats coating. The finish questions
                            ' further down are tried only when all three are empty. A "No" or
                            ' "None" answer on any of them sets PrintFinish to "None", which also
                            ' stops that fallback chain.
                            If strPrintCoating = "" Then strPrintCoating = strExteriorCoating
                            ' The frame coating color comes first, then the unit-wide one. A
                            ' "None" from the chosen one makes the finish "None" even when a
                            ' coating is chosen.
                            If strPrintCoatingColor = "" Then strPrintCoatingColor = strExteriorCoatingFrameColor
                            If strPrintCoatingColor = "" Then strPrintCoatingColor = strExteriorCoatingColor
                            If strPrintCoating <> "" Then
                                ' Example: a coating answer other than "No" with coating color
                                ' "None" gives finish "None". The same answer with any real
                                ' coating color gives "Coating".
                                If strPrintCoating = "No" Or strPrintCoatingColor = "None" Then
                                    PrintFinish = "None"
                                Else
                                    PrintFinish = "Coating"
                                End If
                            End If
                            ' A feature answer of "None", or a feature color of "None", gives
                            ' finish "None". Any other non-empty feature answer becomes the finish
                            ' text itself.
                            If strPrintFeature = "" Then strPrintFeature = strSingleOrMatchedColors_ExteriorCoating_ExteriorFilms
                            If strPrintFeatureColor = "" Then strPrintFeatureColor = strExteriorFeatureFrameColor
                            If strPrintFeatureColor = "" Then strPrintFeatureColor = strExteriorFeatureColor
                            If strPrintFeature <> "" Then
                                If strPrintFeature = "None" Or strPrintFeatureColor = "None" Then
                                    PrintFinish = "None"
                                Else
                                    PrintFinish = strPrintFeature
                                End If
                            End If
                            ' Only the exterior frame film color is tried on this side. The
                            ' interior film answers are not read.
                            If strPrintFilmColor = "" Then strPrintFilmColor = strExteriorFilmFrameColor
                            If strPrintFilmColor <> "" Then
                                If strPrintFilmColor = "None" Then
                                    PrintFinish = "None"
                                Else
                                    PrintFinish = "Film"
                                End If
                            End If
                            ' Unlike the interior chain, there is no unit, frame or sash finish
                            ' step here: only the exterior frame finish, the exterior finish type
                            ' and the general finish.
                            If PrintFinish = "" Then PrintFinish = strExteriorFrameFinish
                            If PrintFinish = "" Then PrintFinish = strExteriorFinishType
                            If PrintFinish = "" Then PrintFinish = strFinish
                            ' Radius heads print Polyester as 70% Fluoropolymer.
                            If PrintFinish = "Polyester" And blnIsRadiusHead = True Then
                                PrintFinish = "70% Fluoropolymer"
                            End If
                            ' The helper decides whether this finish takes a color. When it
                            ' returns False, PrintFinishColor stays empty, and the tail looks up a
                            ' code only for EPOXY PRIMER. The margin cover branch is the only
                            ' caller that passes False as the second argument.
                            If GetSpeciesFinishColorDescription_CheckIfFinishHasColor(PrintFinish, True) = True Then

                                ' The base color applies when no exterior finish was resolved, or
                                ' when the finish is "None".
                                If PrintFinishColor = "" And (PrintFinish = "" Or PrintFinish = "None") Then PrintFinishColor = PrintBaseColor
                                ' A coating finish takes the coating color chosen at the top of
                                ' this Case, ahead of the frame and unit exterior colors.
                                If PrintFinishColor = "" And PrintFinish = "Coating" Then PrintFinishColor = strPrintCoatingColor
                                ' Contains is used, so any EXOFOL variant takes the feature color.
                                If PrintFinishColor = "" And PrintFinish.Contains("EXOFOL") Then PrintFinishColor = strPrintFeatureColor
                                ' A film finish takes the exterior frame film color picked above.
                                If PrintFinishColor = "" And PrintFinish = "Film" Then PrintFinishColor = strPrintFilmColor
                                ' The mull cover color is consulted only for mull cover and mull
                                ' casing assemblies, and ahead of the frame color.
                                If PrintFinishColor = "" And (strAssemblyName = "Mull Covers" Or strAssemblyName = "Mull Casing") Then
                                    PrintFinishColor = strExteriorMullCoversColor
                                End If
                                ' The exterior frame color, then the unit exterior color, close
                                ' the chain when no earlier step gave a color.
                                If PrintFinishColor = "" Then PrintFinishColor = strExteriorFrameColor
                                If PrintFinishColor = "" Then PrintFinishColor = strExteriorColor

                                Select Case PrintFinishColor
                                    ' For a coating, PrintColor and PrintColorCode stay empty, so
                                    ' the tail looks up the code by the name "Custom". Other
                                    ' finishes print the custom exterior text with the frame code.
                                    Case "Custom"
                                        If PrintFinish = "Coating" Then
                                            strPrintCoatingCustomColor = strColorCustom_ExtCoating
                                        Else
                                            PrintColor = strColorCustom_Ext_BasicColor_EndCap_SpanSashBarColor
                                            PrintColorCode = strColorCodeCustom_Frame
                                        End If
                                    Case "1st Custom Color"
                                        ' Each numbered slot prints its own text and code under
                                        ' the name "Custom". Later tests for "Custom", such as the
                                        ' Polyester swap below, therefore match it too.
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component1
                                        PrintColorCode = strColorCodeCustom_Ext_Component1
                                    Case "2nd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component2
                                        PrintColorCode = strColorCodeCustom_Ext_Component2
                                    Case "3rd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component3
                                        PrintColorCode = strColorCodeCustom_Ext_Component3
                                    Case "4th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component4
                                        PrintColorCode = strColorCodeCustom_Ext_Component4
                                    Case "5th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component5
                                        PrintColorCode = strColorCodeCustom_Ext_Component5
                                End Select

                                ' This sits after the slot mapping, so a numbered custom color, by
                                ' now "Custom", also turns Polyester into 70% Fluoropolymer.
                                If PrintFinishColor = "Custom" And PrintFinish = "Polyester" Then
                                    PrintFinish = "70% Fluoropolymer"
                                End If

                            End If


                    End Select

                    ' Material depends only on surface and series here. A surface other than
                    ' Interior or Exterior, or a series not listed, leaves it empty.
                    Select Case strSurface
                        Case "Interior"
                            Select Case strSeries
                                ' These series print the interior species as material, so a frame
                                ' with "Interior Mahogany - Exterior Pine" prints "Mahogany"
                                ' inside.
                                Case "Ultra Series", "VistaLuxe Collection", "Classic Series", "Heritage Series", "Vivante Windows and Doors"
                                    PrintMaterial = strBalanceOfHousePrint_Species
                                Case "VistaLuxe Collection AL"
                                    PrintMaterial = "Aluminum"
                                Case "Latitude Series", "Windquest Series", "Teutonic Series"
                                    PrintMaterial = "Vinyl"
                                Case "Forgent Series"
                                    ' Glastra/Wood models show the wood species inside; other
                                    ' Forgent models show Glastra.
                                    If strModel.Contains("Glastra/Wood") Then
                                        PrintMaterial = strBalanceOfHousePrint_Species
                                    Else
                                        PrintMaterial = "Glastra"
                                    End If
                            End Select
                        Case "Exterior"
                            Select Case strSeries
                                ' These series print Aluminum for the exterior surface, whatever
                                ' the species.
                                Case "Ultra Series", "VistaLuxe Collection", "Classic Series", "VistaLuxe Collection AL"
                                    PrintMaterial = "Aluminum"
                                Case "Teutonic Series"
                                    ' Teutonic exteriors are Aluminum only with the aluminum
                                    ' cladding feature. strPrintFeature was set in the exterior
                                    ' finish step above and is empty for the interior surface.
                                    If strPrintFeature = "Aluminum Cladding" Then
                                        PrintMaterial = "Aluminum"
                                    Else
                                        PrintMaterial = "Vinyl"
                                    End If
                                Case "Latitude Series", "Windquest Series"
                                    PrintMaterial = "Vinyl"
                                ' These series print the exterior species as material, which may
                                ' be the Mixed Grain Fir set by the package swap.
                                Case "Heritage Series", "Vivante Windows and Doors"
                                    PrintMaterial = strExteriorPrint_Species
                                Case "Forgent Series"
                                    PrintMaterial = "Glastra"
                            End Select

                    End Select

                End If


            ElseIf strAssemblyName.Contains("Sash") Or strAssemblyName.StartsWith("Panel") Or strAssemblyName.StartsWith("Slab") Or _
                (strAssemblyName = "Sash" And CC_IsOtherShape(oWindow)) Or _
                (strAssemblyName = "Glazing Bead" And strSurface = "Interior") Then

                ' Sash, panel and slab assemblies, and the interior glazing bead, share this
                ' branch. A "Glazing Bead" asked for the exterior surface enters no branch and
                ' returns empty fields.
                Dim blnIsAnySashSet As Boolean = CC_IsAnySashSet(MyUnit)
                ' A stand-alone panel insert passes the part test on its own. It also supplies the
                ' final interior and exterior material fallbacks when no material or series rule
                ' matched.
                Dim blnIsStandAlonePanelInsert As Boolean = CC_IsStandAloneComponentPartsPanelInsert(MyUnit)
                ' VB's And binds tighter than Or, so this reads: a stand-alone panel insert, or
                ' (any sash set and the component part is one of the five listed). A stand-alone
                ' panel insert passes whatever strComponentPart holds.
                If blnIsStandAlonePanelInsert = True Or (blnIsAnySashSet = True) And _
                    (strComponentPart = "Complete Unit" Or _
                     strComponentPart = "Sash Only" Or _
                     strComponentPart = "Astragal Only" Or _
                     strComponentPart = "Stationary Astragal Only" Or _
                     strComponentPart = "Component Part Kit") Then
                    ' Species is worked out only for panel inserts, or for sashes whose material
                    ' is set and is neither Fiberglass nor steel. Finish, color and material below
                    ' run either way, leaving the species empty for the others.
                    If blnIsStandAlonePanelInsert = True Or Not (strSashMaterial = "" Or strSashMaterial = "Fiberglass" Or strSashMaterial.Contains("Steel")) Then

                        Dim strPartSpecies As String = ""
                        ' Assigned from strChangeSpecies before its first use below.
                        Dim strPartFinish As String

                        ' The glazing bead uses its own species first, then falls back to the sash
                        ' and general species.
                        If strPartSpecies = "" And strAssemblyName = "Glazing Bead" Then strPartSpecies = strGlazingBeadSpecies
                        ' Sash species first, then the general species. The frame species and the
                        ' frame change-species answer are not consulted for sashes.
                        If strPartSpecies = "" Then strPartSpecies = strSashSpecies
                        If strPartSpecies = "" Then strPartSpecies = strSpecies_Frame_Sash_Grille_Stops_Jambs
                        ' Only the unit-wide change-species answer applies to sashes; the frame
                        ' change-species answer is not read here.
                        strPartFinish = strChangeSpecies
                        ' This is the same three-way split as the frame branch, driven only by the
                        ' unit-wide change answer. For example, "Visible Interior" with sash
                        ' species "Oak" gives "Oak/Pine".
                        If strPartSpecies.StartsWith("All ") Then
                            ' Unit One Species
                            strPartSpecies = Trim(Replace(strPartSpecies, "All ", ""))
                            PrintSpecies = strPartSpecies
                            strBalanceOfHousePrint_Species = strPartSpecies
                            strExteriorPrint_Species = strPartSpecies
                        ElseIf strPartSpecies.Contains("Interior") And strPartSpecies.Contains(" - ") And strPartSpecies.Contains("Exterior") Then
                            ' 2 different species, e.g. "Interior Mahogany - Exterior Pine"
                            If Split(strPartSpecies, " - ").Length = 2 Then
                                strBalanceOfHousePrint_Species = Trim(Replace(Split(strPartSpecies, " - ")(0), "Interior", ""))
                                strExteriorPrint_Species = Trim(Replace(Split(strPartSpecies, " - ")(1), "Exterior", ""))
                                PrintSpecies = strBalanceOfHousePrint_Species & "/" & strExteriorPrint_Species
                            End If
                        Else
                            Select Case strPartFinish
                                Case "Leave All Pine"
                                    strBalanceOfHousePrint_Species = "Pine"
                                    strExteriorPrint_Species = "Pine"
                                    PrintSpecies = "Pine"
                                Case "Leave All Mahogany"
                                    strBalanceOfHousePrint_Species = "Mahogany"
                                    strExteriorPrint_Species = "Mahogany"
                                    PrintSpecies = "Mahogany"
                                ' As in the frame branch, the series tested just below gets
                                ' Mahogany for the hidden exterior wood; every other series gets
                                ' Pine.
                                Case "Visible Interior"
                                    strBalanceOfHousePrint_Species = strPartSpecies
                                    strExteriorPrint_Species = "Pine"
                                    If strSeries = "Vivante Windows and Doors" Then
                                        strExteriorPrint_Species = "Mahogany"
                                    End If
                                    PrintSpecies = strBalanceOfHousePrint_Species & "/" & strExteriorPrint_Species
                                Case "Visible Interior and Exterior"
                                    strBalanceOfHousePrint_Species = strPartSpecies
                                    strExteriorPrint_Species = strPartSpecies
                                    PrintSpecies = strBalanceOfHousePrint_Species & "/" & strExteriorPrint_Species
                                Case "Visible and Non Visible", "Specify", ""
                                    strBalanceOfHousePrint_Species = strPartSpecies
                                    strExteriorPrint_Species = strPartSpecies
                                    PrintSpecies = strPartSpecies
                            End Select
                        End If

                        If strSpeciesCustom <> "" Then
                            If strBalanceOfHousePrint_Species = "Custom" Then
                                strBalanceOfHousePrint_Species = strBalanceOfHousePrint_Species & " " & strSpeciesCustom
                            End If
                            If strExteriorPrint_Species = "Custom" Then
                                strExteriorPrint_Species = strExteriorPrint_Species & " " & strSpeciesCustom
                            End If
                            If PrintSpecies.Contains("Custom") Then
                                PrintSpecies = PrintSpecies & " " & strSpeciesCustom
                            End If
                        End If
                    End If

                    ' This series base color step sits outside the species If, so it runs for
                    ' fiberglass and steel sashes too.
                    Select Case strSeries
                        Case "Latitude Series", "Windquest Series"
                            If PrintBaseColor = "" Then PrintBaseColor = strExteriorColor
                        Case "Teutonic Series"
                            If PrintBaseColor = "" Then PrintBaseColor = strBaseColor
                            If PrintBaseColor = "" Then PrintBaseColor = strExteriorColor
                        Case "Forgent Series"
                            If PrintBaseColor = "" Then PrintBaseColor = strBaseColor
                    End Select

                    ' A surface other than the two Cases skips finish and color for sashes. The
                    ' material Select further down has the same two Cases.
                    Select Case strSurface

                        Case "Interior"
                            ' Sash-specific film, finishes and colors replace the frame ones, and
                            ' this chain has no frame finish step.
                            If strPrintFilmColor = "" Then strPrintFilmColor = strInteriorFilmSashColor
                            ' strPrintFilmColor was empty before the line above, so this tests the
                            ' interior sash film answer alone.
                            If strPrintFilmColor <> "" Then
                                If strPrintFilmColor = "None" Then
                                    PrintFinish = "None"
                                Else
                                    PrintFinish = "Film"
                                End If
                            End If
                            ' Interior sash chain: interior sash finish, interior finish type,
                            ' unit finish, then general finish.
                            If PrintFinish = "" Then PrintFinish = strInteriorSashFinish
                            If PrintFinish = "" Then PrintFinish = strInteriorFinishType
                            If PrintFinish = "" Then PrintFinish = strUnitFinish
                            If PrintFinish = "" Then PrintFinish = strFinish
                            If GetSpeciesFinishColorDescription_CheckIfFinishHasColor(PrintFinish, True) = True Then

                                If PrintFinishColor = "" And PrintFinish = "Film" Then PrintFinishColor = strPrintFilmColor
                                ' Sash-specific interior color first, then the general interior,
                                ' sash and unit colors.
                                If PrintFinishColor = "" Then PrintFinishColor = strInteriorSashColor
                                If PrintFinishColor = "" Then PrintFinishColor = strInteriorColor
                                If PrintFinishColor = "" Then PrintFinishColor = strSashColor
                                If PrintFinishColor = "" Then PrintFinishColor = strUnitColor
                                ' The unit base color is used only when no other answer gave a
                                ' color and no interior finish is set, and it turns the finish
                                ' into "None", as in the frame branch.
                                If PrintFinishColor = "" And strBaseColor <> "" And (PrintFinish = "No Interior Laminate" Or PrintFinish = "" Or PrintFinish = "None") Then
                                    PrintFinishColor = strBaseColor
                                    PrintFinish = "None"
                                End If

                                Select Case PrintFinishColor
                                    Case "Custom"
                                        PrintColor = strColorCustom_Int_BasicColor_EndCap_SpanSashBarColor
                                        ' A custom interior sash color uses the solid sash code.
                                        PrintColorCode = strColorCodeCustom_Int_SolidSash
                                    Case "1st Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component
                                        PrintColorCode = strColorCodeCustom_Int_Component1
                                    Case "2nd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component2
                                        PrintColorCode = strColorCodeCustom_Int_Component2
                                    Case "3rd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component3
                                        PrintColorCode = strColorCodeCustom_Int_Component3
                                    Case "4th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component4
                                        PrintColorCode = strColorCodeCustom_Int_Component4
                                    Case "5th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component5
                                        PrintColorCode = strColorCodeCustom_Int_Component5
                                End Select
                            End If


                        Case "Exterior"

                            ' The exterior sash chain mirrors the frame chain, with sash answers
                            ' in place of frame answers at each step.
                            If strPrintCoating = "" Then strPrintCoating = strExteriorCoating
                            ' The sash coating color comes first, then the unit-wide coating
                            ' color. Film still beats feature and coating, as in the frame branch.
                            If strPrintCoatingColor = "" Then strPrintCoatingColor = strExteriorCoatingSashColor
                            If strPrintCoatingColor = "" Then strPrintCoatingColor = strExteriorCoatingColor
                            If strPrintCoating <> "" Then
                                If strPrintCoating = "No" Or strPrintCoatingColor = "None" Then
                                    PrintFinish = "None"
                                Else
                                    PrintFinish = "Coating"
                                End If
                            End If
                            ' For sashes, the feature color tries the sash feature color first,
                            ' then the unit-wide one.
                            If strPrintFeature = "" Then strPrintFeature = strSingleOrMatchedColors_ExteriorCoating_ExteriorFilms
                            If strPrintFeatureColor = "" Then strPrintFeatureColor = strExteriorFeatureSashColor
                            If strPrintFeatureColor = "" Then strPrintFeatureColor = strExteriorFeatureColor
                            If strPrintFeature <> "" Then
                                If strPrintFeature = "None" Or strPrintFeatureColor = "None" Then
                                    PrintFinish = "None"
                                Else
                                    PrintFinish = strPrintFeature
                                End If
                            End If
                            ' Only the exterior sash film answer is tried here; the frame film is
                            ' not a fallback for sashes.
                            If strPrintFilmColor = "" Then strPrintFilmColor = strExteriorFilmSashColor
                            If strPrintFilmColor <> "" Then
                                If strPrintFilmColor = "None" Then
                                    PrintFinish = "None"
                                Else
                                    PrintFinish = "Film"
                                End If
                            End If
                            ' Exterior sash finish first, then the exterior finish type, then the
                            ' general finish.
                            If PrintFinish = "" Then PrintFinish = strExteriorSashFinish
                            If PrintFinish = "" Then PrintFinish = strExteriorFinishType
                            If PrintFinish = "" Then PrintFinish = strFinish
                            If PrintFinish = "Polyester" And blnIsRadiusHead = True Then
                                PrintFinish = "70% Fluoropolymer"
                            End If
                            If GetSpeciesFinishColorDescription_CheckIfFinishHasColor(PrintFinish, True) = True Then

                                ' The base color applies only when there is no finish or the
                                ' finish is "None", as in the frame chain.
                                If PrintFinishColor = "" And (PrintFinish = "" Or PrintFinish = "None") Then PrintFinishColor = PrintBaseColor
                                If PrintFinishColor = "" And PrintFinish = "Coating" Then PrintFinishColor = strPrintCoatingColor
                                If PrintFinishColor = "" And PrintFinish.Contains("EXOFOL") Then PrintFinishColor = strPrintFeatureColor
                                If PrintFinishColor = "" And PrintFinish = "Film" Then PrintFinishColor = strPrintFilmColor
                                ' There is no mull cover step for sashes: the exterior sash color,
                                ' then the unit exterior color.
                                If PrintFinishColor = "" Then PrintFinishColor = strExteriorSashColor
                                If PrintFinishColor = "" Then PrintFinishColor = strExteriorColor

                                Select Case PrintFinishColor
                                    ' A plain "Custom" on a non-coating sash finish prints the
                                    ' custom exterior text with the sash code instead of the frame
                                    ' code.
                                    Case "Custom"
                                        If PrintFinish = "Coating" Then
                                            strPrintCoatingCustomColor = strColorCustom_ExtCoating
                                        Else
                                            PrintColor = strColorCustom_Ext_BasicColor_EndCap_SpanSashBarColor
                                            PrintColorCode = strColorCodeCustom_Sash
                                        End If
                                    Case "1st Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component1
                                        PrintColorCode = strColorCodeCustom_Ext_Component1
                                    Case "2nd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component2
                                        PrintColorCode = strColorCodeCustom_Ext_Component2
                                    Case "3rd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component3
                                        PrintColorCode = strColorCodeCustom_Ext_Component3
                                    Case "4th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component4
                                        PrintColorCode = strColorCodeCustom_Ext_Component4
                                    Case "5th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component5
                                        PrintColorCode = strColorCodeCustom_Ext_Component5
                                End Select

                                ' This is checked after the slot mapping, so any custom sash
                                ' color, numbered or plain, turns Polyester into 70%
                                ' Fluoropolymer.
                                If PrintFinishColor = "Custom" And PrintFinish = "Polyester" Then
                                    PrintFinish = "70% Fluoropolymer"
                                End If

                            End If

                    End Select

                    ' Sash material wins over series, and fiberglass and steel are tested first.
                    ' Only an unanswered material falls back to the series lists.
                    Select Case strSurface
                        Case "Interior"
                            ' Fiberglass and steel sashes print that material on both surfaces,
                            ' whatever the series. The species step above was skipped for them.
                            If strSashMaterial = "Fiberglass" Then
                                PrintMaterial = "Fiberglass"
                            ElseIf strSashMaterial.Contains("Steel") Then
                                PrintMaterial = "Steel"
                            ElseIf strSeries = "VistaLuxe Collection AL" Then
                                ' This series prints Aluminum inside ahead of the wood and vinyl
                                ' tests. Only the fiberglass and steel tests come before it.
                                PrintMaterial = "Aluminum"
                            ElseIf (strSashMaterial = "Wood" Or strSashMaterial = "Clad" Or strSashMaterial = "Extruded" Or _
                                    (strSashMaterial = "" And (strSeries = "Heritage Series" Or strSeries = "Ultra Series" Or strSeries = "Classic Series" Or strSeries = "VistaLuxe Collection" Or strSeries = "Vivante Windows and Doors"))) Then
                                ' Clad and extruded sashes show the interior wood species.
                                PrintMaterial = strBalanceOfHousePrint_Species
                            ElseIf (strSashMaterial = "Vinyl" Or _
                                    strSashMaterial = "" And (strSeries = "Latitude Series" Or strSeries = "Windquest Series" Or strSeries = "Teutonic Series")) Then
                                PrintMaterial = "Vinyl"
                            ElseIf strSeries = "Forgent Series" Then
                                If strModel.Contains("Glastra/Wood") Then
                                    ' Wood models of the series tested above print the interior
                                    ' species. The series' other models print the literal on the
                                    ' Else line.
                                    PrintMaterial = strBalanceOfHousePrint_Species
                                Else
                                    PrintMaterial = "Glastra"
                                End If
                            ElseIf blnIsStandAlonePanelInsert = True Then
                                ' Reached only when no material or series rule above matched.
                                PrintMaterial = strBalanceOfHousePrint_Species
                            End If
                        Case "Exterior"
                            ' Exterior order: fiberglass and steel, then wood, clad or extruded,
                            ' vinyl, and finally the series-specific and panel-insert cases.
                            If strSashMaterial = "Fiberglass" Then
                                PrintMaterial = "Fiberglass"
                            ElseIf strSashMaterial.Contains("Steel") Then
                                PrintMaterial = "Steel"
                            ElseIf strSashMaterial = "Wood" Or _
                                    (strSashMaterial = "" And (strSeries = "Heritage Series" Or strSeries = "Vivante Windows and Doors")) Then
                                ' Wood sashes, and Heritage and Vivante sashes with no material
                                ' answer, print the exterior wood species.
                                PrintMaterial = strExteriorPrint_Species
                            ElseIf (strSashMaterial = "Clad" Or strSashMaterial = "Extruded" Or _
                                    strSashMaterial = "" And (strSeries = "Ultra Series" Or strSeries = "Classic Series" Or strSeries = "VistaLuxe Collection" Or strSeries = "VistaLuxe Collection AL")) Then
                                ' Clad and extruded sashes print Aluminum outside, as do the four
                                ' listed series when no material is answered.
                                PrintMaterial = "Aluminum"
                            ElseIf (strSashMaterial = "Vinyl" Or _
                                    strSashMaterial = "" And (strSeries = "Latitude Series" Or strSeries = "Windquest Series")) Then
                                ' A blank material on the series tested next is not in this list,
                                ' so that series reaches its own cladding test below.
                                PrintMaterial = "Vinyl"
                            ElseIf strSeries = "Teutonic Series" Then
                                If strPrintFeature = "Aluminum Cladding" Then
                                    ' strPrintFeature was set by the exterior finish step above,
                                    ' so on this surface the cladding feature answer decides the
                                    ' material.
                                    PrintMaterial = "Aluminum"
                                Else
                                    PrintMaterial = "Vinyl"
                                End If
                            ElseIf strSeries = "Forgent Series" Then
                                ' The series tested above prints its own material literal outside,
                                ' for every model.
                                PrintMaterial = "Glastra"
                            ElseIf blnIsStandAlonePanelInsert = True Then
                                ' Only these two panel insert answers set an exterior material;
                                ' any other answer leaves it empty.
                                Dim strPanelInsertMaterial As String = GetQuestionCurrentBackEndValue(MyUnit, "Component Parts", "Panel Insert Material")
                                ' A wood panel insert prints the exterior species, and a
                                ' metal-outside one prints Aluminum.
                                If strPanelInsertMaterial = "Wood Exterior/Interior" Then
                                    PrintMaterial = strExteriorPrint_Species
                                ElseIf strPanelInsertMaterial = "Metal Exterior/Wood Interior" Then
                                    PrintMaterial = "Aluminum"
                                End If
                            End If
                    End Select

                End If

            ElseIf strAssemblyName = "Astragal Margin Cover" Then

                ' Margin covers read these answers only here. The cover prints when it was asked
                ' for, for some four-wide sliding doors, or for center-open multi-slide units.
                Dim strAstragalMargin As String = GetQuestionCurrentBackEndValue(MyUnit, "Hardware-Accessories", "Astragal Margin Cover")
                Dim blnHasBevelSashG3StylePanel As Boolean = False
                ' Only four-wide sliding doors of the two listed models can get the bevel style.
                ' Every other unit leaves the flag False.
                If (CC_IsSlidingDoor(MyUnit) And CC_IsFourWide(MyUnit)) And (strModel = "Garden-Aire" Or strModel = "Ultra") Then
                    ' Frame thickness decides first. Panel thickness counts only when frame
                    ' thickness is unanswered.
                    Dim strFrameThickness As String = GetQuestionCurrentBackEndValue(MyUnit, "Unit", "Frame Thickness")
                    Dim strPanelThickness As String = GetQuestionCurrentBackEndValue(MyUnit, "Unit", "Panel Thickness")
                    Dim strVintage As String = GetQuestionCurrentBackEndValue(MyUnit, "Unit", "Vintage")
                    ' The bevel style applies to a vintage on the list, a 2 1/4" frame, or a 2
                    ' 1/4" panel when no frame thickness is answered. VB's Or evaluates every
                    ' term.
                    If strVintage = "#217" Or strVintage = "#218 Lock Location" Or strVintage = "#418" Or strVintage = "#220" Or strVintage = "Pre-#220" Or _
                        (strFrameThickness = "2 1/4""" Or (strFrameThickness = "" And strPanelThickness = "2 1/4""")) Then
                        blnHasBevelSashG3StylePanel = True
                    End If
                End If
                ' A center-open multi-slide unit prints the cover even without the margin cover
                ' answer.
                Dim blnIsMultiRowMullBalanced As Boolean = False
                If CC_IsMultiSlide(MyUnit) AndAlso CC_IsCenterOpen(MyUnit) = True Then
                    blnIsMultiRowMullBalanced = True
                End If

                ' Any one of the three conditions prints the cover; otherwise every field stays
                ' empty.
                If strAstragalMargin = "Yes" Or blnHasBevelSashG3StylePanel = True Or blnIsMultiRowMullBalanced Then

                    ' The margin cover finish and color come first in their chains, then the sash
                    ' and unit-wide exterior answers.
                    Dim strExteriorAstragalMarginCoverFinish As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Margin Cover Finish")
                    Dim strExteriorAstragalMarginCoverColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Margin Cover Color")
                    Select Case strSurface
                        Case "Exterior"
                            ' Finish chain: cover finish, exterior sash finish, exterior finish
                            ' type, then general finish.
                            If PrintFinish = "" Then PrintFinish = strExteriorAstragalMarginCoverFinish
                            If PrintFinish = "" Then PrintFinish = strExteriorSashFinish
                            If PrintFinish = "" Then PrintFinish = strExteriorFinishType
                            If PrintFinish = "" Then PrintFinish = strFinish
                            ' The finish is normalized for the aluminum cover. Polyester and
                            ' K-Kron2 become 70% Fluoropolymer. Primed and wood-type finishes
                            ' become EPOXY PRIMER with the color cleared.
                            If PrintFinish = "Polyester" Or PrintFinish = "K-Kron2" Then
                                PrintFinish = "70% Fluoropolymer"
                            ElseIf PrintFinish.Contains("Primed") Or PrintFinish = "Unfinished" Or PrintFinish = "Double Coat Clear" Or PrintFinish = "Stain with Double Coat Sealer" Then
                                PrintFinish = "EPOXY PRIMER"
                                ' If the helper below rejects this finish, the color stays empty,
                                ' and the tail looks up the code under the finish name "EPOXY
                                ' PRIMER".
                                PrintFinishColor = ""
                            End If
                            ' This is the only call in this function that passes False as the
                            ' second argument.
                            If GetSpeciesFinishColorDescription_CheckIfFinishHasColor(PrintFinish, False) = True Then

                                ' Color chain: cover color, exterior sash color, then unit
                                ' exterior color.
                                If PrintFinishColor = "" Then PrintFinishColor = strExteriorAstragalMarginCoverColor
                                If PrintFinishColor = "" Then PrintFinishColor = strExteriorSashColor
                                If PrintFinishColor = "" Then PrintFinishColor = strExteriorColor

                                ' There is no plain "Custom" case here. A "Custom" answer prints
                                ' with no custom text or code and is looked up by that name.
                                Select Case PrintFinishColor
                                    Case "1st Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component1
                                        PrintColorCode = strColorCodeCustom_Ext_Component1
                                    Case "2nd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component2
                                        PrintColorCode = strColorCodeCustom_Ext_Component2
                                    Case "3rd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component3
                                        PrintColorCode = strColorCodeCustom_Ext_Component3
                                    Case "4th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component4
                                        PrintColorCode = strColorCodeCustom_Ext_Component4
                                    Case "5th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component5
                                        PrintColorCode = strColorCodeCustom_Ext_Component5
                                End Select

                            End If
                    End Select

                    ' Only the exterior surface gets a material. The interior surface of a margin
                    ' cover returns empty finish, color and material.
                    Select Case strSurface
                        Case "Exterior"
                            ' The margin cover is Aluminum on the exterior, whatever the finish.
                            PrintMaterial = "Aluminum"
                    End Select

                End If

            ElseIf strAssemblyName.Contains("Astragal") Then
                ' Already addressed above in "Sash" criteria

            ElseIf strAssemblyName.Contains("Combo") Or strAssemblyName.Contains("Combination") Then
                ' Always Aluminum

                Dim strIncludeCombo As String = GetQuestionCurrentBackEndValue(MyUnit, "Hardware-Accessories", "Storm Window Combination")
                ' Read as ((Complete Unit Or Frame Only) And storm combination "Yes") Or
                ' Combination Only, because And binds before Or. A combination-only order prints
                ' without the "Yes" answer.
                If (strComponentPart = "Complete Unit" Or strComponentPart = "Frame Only") And strIncludeCombo = "Yes" Or strComponentPart = "Combination Only" Then

                    ' The combination color comes from its own answer with no fallback. An empty
                    ' answer still prints Aluminum and 70% Fluoropolymer, with no color.
                    Dim strCombinationFinishColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Combination Color")
                    Dim strCustomCombinationColor As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Combination Color")
                    PrintMaterial = "Aluminum"
                    PrintFinishColor = strCombinationFinishColor
                    ' 70% Fluoropolymer is the default for combinations. Anodized and mica colors
                    ' from the attribute lookups, and the listed stock colors, replace it.
                    PrintFinish = "70% Fluoropolymer"
                    If PrintFinishColor <> "" Then
                        ' The lookup result is compared with the string "True". Any other result,
                        ' including an empty one, falls to the next test.
                        If CommonConstants.PK_LookupAttribute(MyUnit, "10", "Anodized", PrintFinishColor, "-") = "True" Then
                            PrintFinish = "Anodized"
                        ElseIf CommonConstants.PK_LookupAttribute(MyUnit, "10", "Mica 70% Fluoropolymer", PrintFinishColor, "-") = "True" Then
                            PrintFinish = "Mica 70% Fluoropolymer"
                        Else
                            ' Only when neither attribute lookup matched do these stock colors
                            ' turn the finish into Powder Coat. Any other color keeps 70%
                            ' Fluoropolymer.
                            Select Case PrintFinishColor
                                Case "Beige", "Chutney", "Hartford Green", "Primed", "Rustic", "Sand", "Ultra Pure White", "White"
                                    PrintFinish = "Powder Coat"
                            End Select
                        End If
                        ' The slot mapping runs after the finish is chosen, so the attribute
                        ' lookups above saw a numbered slot under its slot name, not under
                        ' "Custom".
                        Select Case PrintFinishColor
                            Case "Custom"
                                ' Custom combination text wins and carries no code. Without it,
                                ' the unit's custom exterior color and frame code are used.
                                If strCustomCombinationColor <> "" Then
                                    PrintColor = strCustomCombinationColor
                                Else
                                    PrintColor = strColorCustom_Ext_BasicColor_EndCap_SpanSashBarColor
                                    PrintColorCode = strColorCodeCustom_Frame
                                End If
                            Case "1st Custom Color"
                                PrintFinishColor = "Custom"
                                PrintColor = strColorCustom_Ext_Component1
                                PrintColorCode = strColorCodeCustom_Ext_Component1
                            Case "2nd Custom Color"
                                PrintFinishColor = "Custom"
                                PrintColor = strColorCustom_Ext_Component2
                                PrintColorCode = strColorCodeCustom_Ext_Component2
                            Case "3rd Custom Color"
                                PrintFinishColor = "Custom"
                                PrintColor = strColorCustom_Ext_Component3
                                PrintColorCode = strColorCodeCustom_Ext_Component3
                            Case "4th Custom Color"
                                PrintFinishColor = "Custom"
                                PrintColor = strColorCustom_Ext_Component4
                                PrintColorCode = strColorCodeCustom_Ext_Component4
                            Case "5th Custom Color"
                                PrintFinishColor = "Custom"
                                PrintColor = strColorCustom_Ext_Component5
                                PrintColorCode = strColorCodeCustom_Ext_Component5
                        End Select
                    End If
                End If


            ElseIf strAssemblyName.Contains("Screen") Then
                ' For ordinary units the screen answer decides inclusion. Stand-alone screens
                ' replace it just below.
                Dim strIncludeScreen As String = GetQuestionCurrentBackEndValue(MyUnit, "Hardware-Accessories", "Screen")
                ' For the rest of this branch, stand-alone screens change strComponentPart,
                ' strSeries and strModel, which feeds the base-color Select and the species rules.
                Dim blnIsStandAloneComponentPartsScreen As Boolean = CC_IsStandAloneComponentPartsScreen(MyUnit)
                Dim strWrapCompProduct As String

                ' Stand-alone component-parts screens take series, model and screen type from the
                ' Component Parts group. Forcing "Screen Only" lets them pass the component-part
                ' check below. The replaced strSeries also drives the base color select and the
                ' Vivante species rule further down.
                If blnIsStandAloneComponentPartsScreen Then
                    ' Forcing "Screen Only" lets the component-part test below pass.
                    strComponentPart = "Screen Only"
                    ' The product answer is read twice: once here for the Contains tests, and once
                    ' into strIncludeScreen as the default when no type matches.
                    strWrapCompProduct = GetQuestionCurrentBackEndValue(MyUnit, "Component Parts", "Component Product")
                    strSeries = GetQuestionCurrentBackEndValue(MyUnit, "Component Parts", "Component Series")
                    strModel = GetQuestionCurrentBackEndValue(MyUnit, "Component Parts", "Model")
                    ' This starts as the raw product answer and is narrowed to one of four screen
                    ' types when the product name contains it. Otherwise the raw product text is
                    ' kept and tested below.
                    strIncludeScreen = GetQuestionCurrentBackEndValue(MyUnit, "Component Parts", "Component Product")
                    ' The types are tested in this order, so a product naming more than one screen
                    ' type takes the first one matched.
                    If strWrapCompProduct.Contains("Full Screen") Then
                        strIncludeScreen = "Full Screen"
                    ElseIf strWrapCompProduct.Contains("Half Screen") Then
                        strIncludeScreen = "Half Screen"
                    ElseIf strWrapCompProduct.Contains("Wrap Screen") Then
                        strIncludeScreen = "Wrap Screen"
                    ElseIf strWrapCompProduct.Contains("Swinging Screen") Then
                        strIncludeScreen = "Swinging Screen"
                    End If
                End If

                ' Screens that are not ordered or only prepped produce no species, finish or
                ' material. Contains is used, so any answer holding "No Screen" or "Prep" counts.
                If Not (strIncludeScreen = "" Or strIncludeScreen.Contains("No Screen") Or strIncludeScreen.Contains("Prep")) Then
                    ' Even with a screen included, only these parts print it. Any other part
                    ' leaves the fields empty.
                    If strComponentPart = "Complete Unit" Or strComponentPart = "Frame Only" Or strComponentPart = "Screen Only" Or strComponentPart = "Component Part Kit" Then

                        ' Wood, laminate and other screens take three separate paths below, and
                        ' the wood test comes first.
                        Dim blnIsWoodScreen As Boolean = CC_IsWoodScreen(MyUnit)
                        Dim blnIsWoodWrapScreen As Boolean = CC_IsWoodWrapScreen(MyUnit)
                        Dim blnIsLaminateScreen As Boolean = CC_IsLaminateScreen(MyUnit)
                        Dim blnIsVinylScreen As Boolean = CC_IsVinyl(MyUnit)
                        ' The 4500 flag matters only as the last finish fallback for aluminum
                        ' screens.
                        Dim blnIs4500Screen As Boolean = CC_Is4500(MyUnit)
                        Dim blnIsUltraScreen As Boolean = CC_IsUltra(MyUnit)
                        Dim blnIsHeritageScreen As Boolean = CC_IsHeritage(MyUnit)
                        Dim blnIsClassicScreen As Boolean = CC_IsClassic(MyUnit)

                        If blnIsStandAloneComponentPartsScreen Then
                            If strSeries.Contains("Heritage") Then blnIsHeritageScreen = True
                            If strSeries.Contains("Classic") Then blnIsClassicScreen = True
                            If strSeries.Contains("Ultra") Then blnIsUltraScreen = True
                            If strSeries.Contains("Latitude") Or strSeries.Contains("Windquest") Or strSeries.Contains("Teutonic") Or strSeries.Contains("Forgent") Then blnIsVinylScreen = True
                        End If
                        ' The mounting side chooses between the exterior and interior fallbacks in
                        ' every screen path below.
                        Dim blnIsScreenOnExterior As Boolean = CC_IsScreenOnExterior(MyUnit)

                        ' This stock color is both the finish and the color for laminate screens,
                        ' and the first color step for aluminum screens.
                        Dim strScreenStockColor As String = CustomString("ReturnScreenColor", Nothing, MyUnit)
                        Dim strCustomScreenColor As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Screen Color")
                        ' The screen finish answer comes first in the wood screen finish chain.
                        ' When set, it also limits the first color step to the screen finish
                        ' color.
                        Dim strScreenFinishColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Screen Finish")
                        Dim strScreenFinishDetailedColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Screen Finish Color")
                        Dim strCustomScreenFinishColor As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Screen Finish Color")
                        ' It is not changed below, so the check at the end of this branch clears
                        ' the base color for every screen that reaches it.
                        Dim blnIsCustomColor As Boolean = True

                        ' Filled here as in the other branches, but cleared again at the end of
                        ' this branch.
                        Select Case strSeries
                            Case "Latitude Series", "Windquest Series"
                                If PrintBaseColor = "" Then PrintBaseColor = strExteriorColor
                            Case "Teutonic Series"
                                If PrintBaseColor = "" Then PrintBaseColor = strBaseColor
                                If PrintBaseColor = "" Then PrintBaseColor = strExteriorColor
                            Case "Forgent Series"
                                If PrintBaseColor = "" Then PrintBaseColor = strBaseColor
                        End Select

                        ' The Wood Screen Insert assembly takes the laminate or aluminum paths
                        ' below even on a wood screen.
                        If (blnIsWoodScreen = True And strAssemblyName <> "Wood Screen Insert") Then

                            ' A wrap screen takes its species from the screen answer: "Oak Wrap
                            ' Screen" gives "Oak" after both Replace calls.
                            If (blnIsWoodWrapScreen = True) Then
                                PrintSpecies = Trim(Replace(strIncludeScreen, "Wrap", ""))
                                PrintSpecies = Trim(Replace(PrintSpecies, "Screen", ""))
                            ElseIf strScreenSpecies <> "" Then
                                PrintSpecies = strScreenSpecies
                            Else
                                Dim strFromDefaultAllWoodSpeciesOrSurface As String = ""
                                Dim strExteriorWoodSpecies As String = ""
                                Dim strSpecies As String = ""
                                Dim strPartFinish As String

                                ' Frame species first, then the general species. Unlike the frame
                                ' branch, the jamb and stop species are not used.
                                strSpecies = strFrameSpecies
                                If strSpecies = "" Then strSpecies = strSpecies_Frame_Sash_Grille_Stops_Jambs
                                strPartFinish = strChangeFrameSpecies
                                If strPartFinish = "" Then strPartFinish = strChangeSpecies

                                ' This is the same three-way split as the frame branch, but the
                                ' results go into two locals, and only the one for the mounting
                                ' side is printed.
                                If strSpecies.StartsWith("All ") Then
                                    ' Unit One Species
                                    strSpecies = Trim(Replace(strSpecies, "All ", ""))
                                    strFromDefaultAllWoodSpeciesOrSurface = strSpecies
                                    strExteriorWoodSpecies = strSpecies
                                ElseIf strSpecies.Contains("Interior") And strSpecies.Contains(" - ") And strSpecies.Contains("Exterior") Then
                                    ' 2 different species, e.g. "Interior Mahogany - Exterior Pine"
                                    If Split(strSpecies, " - ").Length = 2 Then
                                        strFromDefaultAllWoodSpeciesOrSurface = Trim(Replace(Split(strSpecies, " - ")(0), "Interior", ""))
                                        strExteriorWoodSpecies = Trim(Replace(Split(strSpecies, " - ")(1), "Exterior", ""))
                                    End If
                                Else
                                    Select Case strPartFinish
                                        Case "Leave All Pine"
                                            strFromDefaultAllWoodSpeciesOrSurface = "Pine"
                                            strExteriorWoodSpecies = "Pine"
                                        Case "Leave All Mahogany"
                                            strFromDefaultAllWoodSpeciesOrSurface = "Mahogany"
                                            strExteriorWoodSpecies = "Mahogany"
                                        Case "Visible Interior"
                                            ' For "Visible Interior" the outside wood is Pine, or
                                            ' Mahogany on the series tested below. An
                                            ' exterior-mounted screen therefore prints that
                                            ' default wood.
                                            strFromDefaultAllWoodSpeciesOrSurface = strSpecies
                                            strExteriorWoodSpecies = "Pine"
                                            If strSeries = "Vivante Windows and Doors" Then
                                                strExteriorWoodSpecies = "Mahogany"
                                            End If
                                        Case "Visible Interior and Exterior"
                                            strFromDefaultAllWoodSpeciesOrSurface = strSpecies
                                            strExteriorWoodSpecies = strSpecies
                                        Case "Visible and Non Visible", "Specify", ""
                                            strFromDefaultAllWoodSpeciesOrSurface = strSpecies
                                            strExteriorWoodSpecies = strSpecies
                                    End Select
                                End If
                                ' A screen mounted on the exterior prints the exterior wood
                                ' species, otherwise the interior one.
                                If blnIsScreenOnExterior Then
                                    PrintSpecies = strExteriorWoodSpecies
                                Else
                                    PrintSpecies = strFromDefaultAllWoodSpeciesOrSurface
                                End If
                            End If

                            If strSpeciesCustom <> "" Then
                                ' This branch sets only PrintSpecies. The interior and exterior
                                ' species stay empty, so the Species field is filled only for a
                                ' surface other than Interior or Exterior, while the species still
                                ' prints as the material.
                                If PrintSpecies.Contains("Custom") Then PrintSpecies = PrintSpecies & " " & strSpeciesCustom
                            End If

                            PrintMaterial = PrintSpecies
                            ' The screen finish answer comes first; the surface finish fallbacks
                            ' apply only when it is empty.
                            PrintFinish = strScreenFinishColor

                            ' Finish and color follow the screen's mounting side, not strSurface,
                            ' so both surfaces of one screen get the same finish and color.
                            If blnIsScreenOnExterior Then
                                ' Exterior side: exterior frame finish, exterior finish type, then
                                ' general finish.
                                If PrintFinish = "" Then PrintFinish = strExteriorFrameFinish
                                If PrintFinish = "" Then PrintFinish = strExteriorFinishType
                                If PrintFinish = "" Then PrintFinish = strFinish
                                If GetSpeciesFinishColorDescription_CheckIfFinishHasColor(PrintFinish, True) = True Then

                                    ' Once a screen finish is chosen, only the screen finish color
                                    ' is used. Otherwise the exterior frame and unit colors apply.
                                    If strScreenFinishColor <> "" Then
                                        If PrintFinishColor = "" Then PrintFinishColor = strScreenFinishDetailedColor
                                    Else
                                        If PrintFinishColor = "" Then PrintFinishColor = strExteriorFrameColor
                                        If PrintFinishColor = "" Then PrintFinishColor = strExteriorColor
                                    End If
                                    ' The custom handling is the same as in other branches, except
                                    ' that a chosen screen finish color supplies its own text.
                                    Select Case PrintFinishColor
                                        Case "Custom"
                                            ' A chosen screen finish color prints the custom
                                            ' screen finish text with no code. Otherwise the
                                            ' unit's custom exterior color and frame code are
                                            ' used.
                                            If strScreenFinishDetailedColor <> "" Then
                                                PrintColor = strCustomScreenFinishColor
                                            Else
                                                PrintColor = strColorCustom_Ext_BasicColor_EndCap_SpanSashBarColor
                                                PrintColorCode = strColorCodeCustom_Frame
                                            End If
                                        Case "1st Custom Color"
                                            PrintFinishColor = "Custom"
                                            PrintColor = strColorCustom_Ext_Component1
                                            PrintColorCode = strColorCodeCustom_Ext_Component1
                                        Case "2nd Custom Color"
                                            PrintFinishColor = "Custom"
                                            PrintColor = strColorCustom_Ext_Component2
                                            PrintColorCode = strColorCodeCustom_Ext_Component2
                                        Case "3rd Custom Color"
                                            PrintFinishColor = "Custom"
                                            PrintColor = strColorCustom_Ext_Component3
                                            PrintColorCode = strColorCodeCustom_Ext_Component3
                                        Case "4th Custom Color"
                                            PrintFinishColor = "Custom"
                                            PrintColor = strColorCustom_Ext_Component4
                                            PrintColorCode = strColorCodeCustom_Ext_Component4
                                        Case "5th Custom Color"
                                            PrintFinishColor = "Custom"
                                            PrintColor = strColorCustom_Ext_Component5
                                            PrintColorCode = strColorCodeCustom_Ext_Component5
                                    End Select
                                End If
                            Else
                                ' Interior side: interior frame finish, interior finish type, then
                                ' the frame, unit and general finishes.
                                If PrintFinish = "" Then PrintFinish = strInteriorFrameFinish
                                If PrintFinish = "" Then PrintFinish = strInteriorFinishType
                                If PrintFinish = "" Then PrintFinish = strFrameFinish
                                If PrintFinish = "" Then PrintFinish = strUnitFinish
                                If PrintFinish = "" Then PrintFinish = strFinish
                                If GetSpeciesFinishColorDescription_CheckIfFinishHasColor(PrintFinish, True) = True Then

                                    ' Same rule as the exterior side: a chosen screen finish
                                    ' limits the first step to the screen finish color. The frame
                                    ' and unit colors below still apply when that color is empty.
                                    If strScreenFinishColor <> "" Then
                                        If PrintFinishColor = "" Then PrintFinishColor = strScreenFinishDetailedColor
                                    Else
                                        If PrintFinishColor = "" Then PrintFinishColor = strInteriorFrameColor
                                        If PrintFinishColor = "" Then PrintFinishColor = strInteriorColor
                                    End If
                                    If PrintFinishColor = "" Then PrintFinishColor = strFrameColor
                                    If PrintFinishColor = "" Then PrintFinishColor = strUnitColor
                                    ' Unlike the frame and sash branches, this tests the series
                                    ' base color set above. It therefore applies only to the
                                    ' series listed in that select.
                                    If PrintFinishColor = "" And PrintBaseColor <> "" And (PrintFinish = "No Interior Laminate" Or PrintFinish = "" Or PrintFinish = "None") Then
                                        PrintFinishColor = PrintBaseColor
                                        PrintFinish = "None"
                                    End If

                                    Select Case PrintFinishColor
                                        Case "Custom"
                                            If strScreenFinishDetailedColor <> "" Then
                                                PrintColor = strCustomScreenFinishColor
                                            Else
                                                ' Without a screen finish color, a plain "Custom"
                                                ' takes the unit's custom interior text and solid
                                                ' frame code.
                                                PrintColor = strColorCustom_Int_BasicColor_EndCap_SpanSashBarColor
                                                PrintColorCode = strColorCodeCustom_Int_SolidFrame
                                            End If
                                        Case "1st Custom Color"
                                            PrintFinishColor = "Custom"
                                            PrintColor = strColorCustom_Int_Component
                                            PrintColorCode = strColorCodeCustom_Int_Component1
                                        Case "2nd Custom Color"
                                            PrintFinishColor = "Custom"
                                            PrintColor = strColorCustom_Int_Component2
                                            PrintColorCode = strColorCodeCustom_Int_Component2
                                        Case "3rd Custom Color"
                                            PrintFinishColor = "Custom"
                                            PrintColor = strColorCustom_Int_Component3
                                            PrintColorCode = strColorCodeCustom_Int_Component3
                                        Case "4th Custom Color"
                                            PrintFinishColor = "Custom"
                                            PrintColor = strColorCustom_Int_Component4
                                            PrintColorCode = strColorCodeCustom_Int_Component4
                                        Case "5th Custom Color"
                                            PrintFinishColor = "Custom"
                                            PrintColor = strColorCustom_Int_Component5
                                            PrintColorCode = strColorCodeCustom_Int_Component5
                                    End Select
                                End If
                            End If


                        ElseIf blnIsLaminateScreen Then
                            ' Laminate screens print the stock screen color as both finish and
                            ' color.
                            PrintFinish = strScreenStockColor
                            ' Laminate screens skip the color chain and the custom mapping. The
                            ' stock color goes straight to the tail's lookups.
                            PrintFinishColor = strScreenStockColor
                            PrintMaterial = "Aluminum"
                        Else
                            ' Aluminum screens take the stock color first, then the side
                            ' fallbacks. The finish is worked out only after the color.
                            PrintMaterial = "Aluminum"
                            PrintFinishColor = strScreenStockColor
                            If blnIsScreenOnExterior Then
                                ' The exterior frame color, then the unit exterior color.
                                If PrintFinishColor = "" Then PrintFinishColor = strExteriorFrameColor
                                If PrintFinishColor = "" Then PrintFinishColor = strExteriorColor

                                Select Case PrintFinishColor
                                    Case "Custom"
                                        ' Custom text comes from the custom screen color only when
                                        ' a stock screen color exists. Otherwise the unit's custom
                                        ' exterior color and frame code are used.
                                        If strScreenStockColor <> "" Then
                                            PrintColor = strCustomScreenColor
                                        Else
                                            PrintColor = strColorCustom_Ext_BasicColor_EndCap_SpanSashBarColor
                                            PrintColorCode = strColorCodeCustom_Frame
                                        End If
                                    Case "1st Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component1
                                        PrintColorCode = strColorCodeCustom_Ext_Component1
                                    Case "2nd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component2
                                        PrintColorCode = strColorCodeCustom_Ext_Component2
                                    Case "3rd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component3
                                        PrintColorCode = strColorCodeCustom_Ext_Component3
                                    Case "4th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component4
                                        PrintColorCode = strColorCodeCustom_Ext_Component4
                                    Case "5th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component5
                                        PrintColorCode = strColorCodeCustom_Ext_Component5
                                End Select
                            Else
                                ' Interior side: interior frame color, general interior color,
                                ' then frame and unit colors.
                                If PrintFinishColor = "" Then PrintFinishColor = strInteriorFrameColor
                                If PrintFinishColor = "" Then PrintFinishColor = strInteriorColor
                                If PrintFinishColor = "" Then PrintFinishColor = strFrameColor
                                If PrintFinishColor = "" Then PrintFinishColor = strUnitColor
                                ' PrintFinish is still empty on this path, so the test reduces to
                                ' "no color and a series base color". Every path below then
                                ' replaces the "None" set here.
                                If PrintFinishColor = "" And PrintBaseColor <> "" And (PrintFinish = "No Interior Laminate" Or PrintFinish = "" Or PrintFinish = "None") Then
                                    PrintFinishColor = PrintBaseColor
                                    PrintFinish = "None"
                                End If

                                Select Case PrintFinishColor
                                    Case "Custom"
                                        ' Same rule as the exterior side, with the interior custom
                                        ' color and solid frame code as the fallback.
                                        If strScreenStockColor <> "" Then
                                            PrintColor = strCustomScreenColor
                                        Else
                                            PrintColor = strColorCustom_Int_BasicColor_EndCap_SpanSashBarColor
                                            PrintColorCode = strColorCodeCustom_Int_SolidFrame
                                        End If
                                    Case "1st Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component
                                        PrintColorCode = strColorCodeCustom_Int_Component1
                                    Case "2nd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component2
                                        PrintColorCode = strColorCodeCustom_Int_Component2
                                    Case "3rd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component3
                                        PrintColorCode = strColorCodeCustom_Int_Component3
                                    Case "4th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component4
                                        PrintColorCode = strColorCodeCustom_Int_Component4
                                    Case "5th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component5
                                        PrintColorCode = strColorCodeCustom_Int_Component5
                                End Select
                            End If
                            ' Contains also matches the "Custom" produced by the slot mapping.
                            ' Exterior screens map the frame finish to a fluoropolymer family, and
                            ' anything outside it becomes "" and prints as "Custom". Example:
                            ' "Powder Coat" gives "70% Fluoropolymer", "Stained" gives "Custom".
                            ' Interior screens always print 70% Fluoropolymer.
                            If PrintFinishColor.Contains("Custom") Then
                                Dim strScreenFininsh As String = ""
                                If blnIsScreenOnExterior Then
                                    ' Exterior-mounted screens read the exterior frame finish,
                                    ' then the finish type, then the general finish.
                                    If strScreenFininsh = "" Then strScreenFininsh = strExteriorFrameFinish
                                    If strScreenFininsh = "" Then strScreenFininsh = strExteriorFinishType
                                    If strScreenFininsh = "" Then strScreenFininsh = strFinish
                                    If strScreenFininsh = "K-Kron2" Or strScreenFininsh = "Polyester" Or strScreenFininsh = "Powder Coat" Then
                                        strScreenFininsh = "70% Fluoropolymer"
                                    ElseIf Not (strScreenFininsh = "70% Fluoropolymer" Or strScreenFininsh = "Mica 70% Fluoropolymer" Or strScreenFininsh = "Anodized") Then
                                        strScreenFininsh = ""
                                    End If
                                Else
                                    strScreenFininsh = "70% Fluoropolymer"
                                End If
                                PrintFinish = strScreenFininsh
                                If PrintFinish = "" Then PrintFinish = "Custom"
                            ElseIf strIncludeScreen = "Pleated Retractable Sliding Screen" Or strIncludeScreen = "Retractable Screen" Then
                                ' Retractable screen answers print Vendor Finish whatever the
                                ' color, and the tail then skips the attribute lookup for them.
                                PrintFinish = "Vendor Finish"
                            ElseIf CC_IsScreenCoatedInManawa(MyUnit) Then
                                ' Screens flagged by this coating helper print "Coated". The later
                                ' vendor and attribute tests are skipped.
                                PrintFinish = "Coated"
                            Else
                                Dim strProductCode As String = ""
                                Dim strScreenColor As String
                                ' for sheet screens spanning multiple units, use the 'Screen - Flanker Right' product code
                                If strAssemblyName = "Screen - Flanker Right" Or strAssemblyName = "Screen - w/Astragal" Then
                                    strProductCode = CustomString("ReturnScreenProductCode2", MyUnit.ParentCommon, MyUnit)
                                Else
                                    ' Other screen assemblies use the first product code helper.
                                    ' Both helpers receive the parent common object as well as the
                                    ' unit.
                                    strProductCode = CustomString("ReturnScreenProductCode", MyUnit.ParentCommon, MyUnit)
                                End If
                                ' Only the last two characters of the product code are passed on,
                                ' for example "XY42" gives "42". Right returns the whole string
                                ' when it is shorter.
                                strProductCode = Right(strProductCode, 2)
                                ' Reset before the helper call, so only that helper's result is
                                ' tested below.
                                strScreenColor = ""
                                ' Which stock-color helper runs depends on who supplies the
                                ' screen. A "Stock Color" result from either one means a vendor
                                ' finish.
                                If CC_ScreenPurchasedFromQuanex(oWindow) Then
                                    ' Each helper receives the two-character code and the color
                                    ' chosen above.
                                    strScreenColor = QuanexScreenStockColor(MyUnit, strProductCode, PrintFinishColor)
                                Else
                                    strScreenColor = RiteScreenStockColor(MyUnit, strProductCode, PrintFinishColor)
                                End If
                                ' Tried in order, and the first match wins. 4500 screens matching
                                ' none of the attributes print EXOFOL; any other screen prints
                                ' Vendor Finish.
                                If strScreenColor = "Stock Color" Then
                                    PrintFinish = "Vendor Finish"
                                ElseIf CommonConstants.PK_LookupAttribute(MyUnit, "10", "Anodized", PrintFinishColor, "-") = "True" Then
                                    ' The anodized, mica and plain fluoropolymer lookups are tried
                                    ' by color name in that order, after the stock-color test.
                                    PrintFinish = "Anodized"
                                ElseIf CommonConstants.PK_LookupAttribute(MyUnit, "10", "Mica 70% Fluoropolymer", PrintFinishColor, "-") = "True" Then
                                    PrintFinish = "Mica 70% Fluoropolymer"
                                ElseIf CommonConstants.PK_LookupAttribute(MyUnit, "10", "70% Fluoropolymer", PrintFinishColor, "-") = "True" Then
                                    PrintFinish = "70% Fluoropolymer"
                                ElseIf blnIs4500Screen Then
                                    PrintFinish = "EXOFOL"
                                Else
                                    PrintFinish = "Vendor Finish"
                                End If
                            End If
                        End If

                        If blnIsCustomColor = True Then
                            PrintBaseColor = ""
                        End If
                    End If

                End If

            ElseIf strAssemblyName = "PDL" Or strAssemblyName = "Performance Divided Lites" Then

                ' Divided-lite bars print only when the grille application exists, its GAI is 15
                ' and the grille group is shown.
                If Not MyUnit.Grilleapp Is Nothing Then
                    If MyUnit.Grilleapp.GAI = 15 Then

                        ' Evaluated as Not ((Interior And interior bars "No Bars") Or (Exterior
                        ' And exterior bars "No Bars")). A surface is skipped only when its own
                        ' side has no bars; the other side of the same unit still prints.
                        If blnDisplayGrilleGroup = True AndAlso Not (strSurface = "Interior" And strInteriorBarMaterial = "No Bars" Or strSurface = "Exterior" And strExteriorBarMaterial = "No Bars") Then

                            ' The same base-color step as the other branches. Non-vinyl bar
                            ' materials clear it again further down.
                            Select Case strSeries
                                Case "Latitude Series", "Windquest Series"
                                    If PrintBaseColor = "" Then PrintBaseColor = strExteriorColor
                                Case "Teutonic Series"
                                    If PrintBaseColor = "" Then PrintBaseColor = strBaseColor
                                    If PrintBaseColor = "" Then PrintBaseColor = strExteriorColor
                                Case "Forgent Series"
                                    If PrintBaseColor = "" Then PrintBaseColor = strBaseColor
                            End Select
                            Select Case strSurface

                                Case "Interior"

                                    ' Interior film: the sash film answer first, then the frame
                                    ' one.
                                    If strPrintFilmColor = "" Then strPrintFilmColor = strInteriorFilmSashColor
                                    If strPrintFilmColor = "" Then strPrintFilmColor = strInteriorFilmFrameColor
                                    If strPrintFilmColor <> "" Then
                                        If strPrintFilmColor = "None" Then
                                            PrintFinish = "None"
                                        Else
                                            PrintFinish = "Film"
                                        End If
                                    End If
                                    ' Interior bar chain: bar finish, then sash and frame
                                    ' finishes, then the finish type, unit finish and general
                                    ' finish.
                                    If PrintFinish = "" Then PrintFinish = strInteriorDividedLiteBarFinish
                                    If PrintFinish = "" Then PrintFinish = strInteriorSashFinish
                                    If PrintFinish = "" Then PrintFinish = strInteriorFrameFinish
                                    If PrintFinish = "" Then PrintFinish = strInteriorFinishType
                                    If PrintFinish = "" Then PrintFinish = strUnitFinish
                                    If PrintFinish = "" Then PrintFinish = strFinish
                                    If GetSpeciesFinishColorDescription_CheckIfFinishHasColor(PrintFinish, True) = True Then

                                        ' The interior bar color is tried before the film color
                                        ' and before any base color.
                                        If PrintFinishColor = "" Then PrintFinishColor = strInteriorDividedLiteBarColor
                                        If PrintFinishColor = "" And PrintFinish = "Film" Then PrintFinishColor = strPrintFilmColor
                                        ' After the bar and film colors, the sash colors come
                                        ' before the frame colors, then the unit-wide ones.
                                        If PrintFinishColor = "" Then PrintFinishColor = strInteriorSashColor
                                        If PrintFinishColor = "" Then PrintFinishColor = strInteriorFrameColor
                                        If PrintFinishColor = "" Then PrintFinishColor = strInteriorColor
                                        If PrintFinishColor = "" Then PrintFinishColor = strSashColor
                                        If PrintFinishColor = "" Then PrintFinishColor = strFrameColor
                                        If PrintFinishColor = "" Then PrintFinishColor = strUnitColor
                                        ' With only a base color and no interior finish, Forgent
                                        ' bars print 70% Fluoropolymer while every other series
                                        ' prints "None".
                                        If PrintFinishColor = "" And strBaseColor <> "" And (PrintFinish = "No Interior Laminate" Or PrintFinish = "" Or PrintFinish = "None") Then
                                            PrintFinishColor = strBaseColor
                                            If strSeries = "Forgent Series" Then
                                                PrintFinish = "70% Fluoropolymer"
                                            Else
                                                PrintFinish = "None"
                                            End If
                                        End If
                                        ' A plain "Custom" bar uses the custom interior text with
                                        ' the divided-lite bar code.
                                        Select Case PrintFinishColor
                                            Case "Custom"
                                                PrintColor = strColorCustom_Int_BasicColor_EndCap_SpanSashBarColor
                                                PrintColorCode = strColorCodeCustom_Int_DividedLiteBar
                                            Case "1st Custom Color"
                                                PrintFinishColor = "Custom"
                                                PrintColor = strColorCustom_Int_Component
                                                PrintColorCode = strColorCodeCustom_Int_Component1
                                            Case "2nd Custom Color"
                                                PrintFinishColor = "Custom"
                                                PrintColor = strColorCustom_Int_Component2
                                                PrintColorCode = strColorCodeCustom_Int_Component2
                                            Case "3rd Custom Color"
                                                PrintFinishColor = "Custom"
                                                PrintColor = strColorCustom_Int_Component3
                                                PrintColorCode = strColorCodeCustom_Int_Component3
                                            Case "4th Custom Color"
                                                PrintFinishColor = "Custom"
                                                PrintColor = strColorCustom_Int_Component4
                                                PrintColorCode = strColorCodeCustom_Int_Component4
                                            Case "5th Custom Color"
                                                PrintFinishColor = "Custom"
                                                PrintColor = strColorCustom_Int_Component5
                                                PrintColorCode = strColorCodeCustom_Int_Component5
                                        End Select
                                    End If

                                Case "Exterior"

                                    ' For bars, the coating color tries sash, then frame, then
                                    ' unit-wide. Feature and film colors below use the same order.
                                    If strPrintCoating = "" Then strPrintCoating = strExteriorCoating
                                    If strPrintCoatingColor = "" Then strPrintCoatingColor = strExteriorCoatingSashColor
                                    If strPrintCoatingColor = "" Then strPrintCoatingColor = strExteriorCoatingFrameColor
                                    If strPrintCoatingColor = "" Then strPrintCoatingColor = strExteriorCoatingColor
                                    If strPrintCoating <> "" Then
                                        If strPrintCoating = "No" Or strPrintCoatingColor = "None" Then
                                            PrintFinish = "None"
                                        Else
                                            PrintFinish = "Coating"
                                        End If
                                    End If
                                    ' The feature answer itself is shared with the other branches;
                                    ' only its color order is bar-specific.
                                    If strPrintFeature = "" Then strPrintFeature = strSingleOrMatchedColors_ExteriorCoating_ExteriorFilms
                                    If strPrintFeatureColor = "" Then strPrintFeatureColor = strExteriorFeatureSashColor
                                    If strPrintFeatureColor = "" Then strPrintFeatureColor = strExteriorFeatureFrameColor
                                    If strPrintFeatureColor = "" Then strPrintFeatureColor = strExteriorFeatureColor
                                    If strPrintFeature <> "" Then
                                        If strPrintFeature = "None" Or strPrintFeatureColor = "None" Then
                                            PrintFinish = "None"
                                        Else
                                            PrintFinish = strPrintFeature
                                        End If
                                    End If
                                    ' Bar film: the exterior sash film, then the exterior frame
                                    ' film.
                                    If strPrintFilmColor = "" Then strPrintFilmColor = strExteriorFilmSashColor
                                    If strPrintFilmColor = "" Then strPrintFilmColor = strExteriorFilmFrameColor
                                    If strPrintFilmColor <> "" Then
                                        If strPrintFilmColor = "None" Then
                                            PrintFinish = "None"
                                        Else
                                            PrintFinish = "Film"
                                        End If
                                    End If
                                    ' Bar chain: divided-lite bar finish, sash, frame, exterior
                                    ' finish type, then general finish.
                                    If PrintFinish = "" Then PrintFinish = strExterioDividedLiteBarFinish
                                    If PrintFinish = "" Then PrintFinish = strExteriorSashFinish
                                    If PrintFinish = "" Then PrintFinish = strExteriorFrameFinish
                                    If PrintFinish = "" Then PrintFinish = strExteriorFinishType
                                    If PrintFinish = "" Then PrintFinish = strFinish
                                    ' An Unfinished finish with the wood exterior bar answer "No"
                                    ' is printed as 70% Fluoropolymer. This runs before the
                                    ' material-based normalization below, which sees the converted
                                    ' finish.
                                    If PrintFinish = "Unfinished" And strWoodExtBar = "No" Then
                                        PrintFinish = "70% Fluoropolymer"
                                    End If
                                    ' Unlike the frame and sash branches, divided-lite bars print
                                    ' Polyester as 70% Fluoropolymer on every unit, not only on
                                    ' radius heads.
                                    If PrintFinish = "Polyester" Then
                                        PrintFinish = "70% Fluoropolymer"
                                    End If
                                    ' Color is resolved only when the helper accepts the finish
                                    ' chosen above, after the Unfinished and Polyester swaps.
                                    If GetSpeciesFinishColorDescription_CheckIfFinishHasColor(PrintFinish, True) = True Then

                                        ' The divided-lite bar color comes first, even ahead of
                                        ' the base color. Coating, feature and film colors apply
                                        ' only when no bar color was answered.
                                        If PrintFinishColor = "" Then PrintFinishColor = strExteriorDividedLiteBarColor
                                        ' The base color applies only when no bar color was
                                        ' answered and there is no finish or the finish is "None".
                                        If PrintFinishColor = "" And (PrintFinish = "" Or PrintFinish = "None") Then PrintFinishColor = PrintBaseColor
                                        If PrintFinishColor = "" And PrintFinish = "Coating" Then PrintFinishColor = strPrintCoatingColor
                                        If PrintFinishColor = "" And PrintFinish.Contains("EXOFOL") Then PrintFinishColor = strPrintFeatureColor
                                        If PrintFinishColor = "" And PrintFinish = "Film" Then PrintFinishColor = strPrintFilmColor
                                        If PrintFinishColor = "" Then PrintFinishColor = strExteriorSashColor
                                        If PrintFinishColor = "" Then PrintFinishColor = strExteriorFrameColor
                                        If PrintFinishColor = "" Then PrintFinishColor = strExteriorColor

                                        Select Case PrintFinishColor
                                            Case "Custom"
                                                ' A plain "Custom" bar uses the custom exterior text
                                                ' with the PDL/extruded code.
                                                PrintColor = strColorCustom_Ext_BasicColor_EndCap_SpanSashBarColor
                                                PrintColorCode = strColorCodeCustom_Ext_PDLExtruded
                                            Case "1st Custom Color"
                                                PrintFinishColor = "Custom"
                                                PrintColor = strColorCustom_Ext_Component1
                                                PrintColorCode = strColorCodeCustom_Ext_Component1
                                            Case "2nd Custom Color"
                                                PrintFinishColor = "Custom"
                                                PrintColor = strColorCustom_Ext_Component2
                                                PrintColorCode = strColorCodeCustom_Ext_Component2
                                            Case "3rd Custom Color"
                                                PrintFinishColor = "Custom"
                                                PrintColor = strColorCustom_Ext_Component3
                                                PrintColorCode = strColorCodeCustom_Ext_Component3
                                            Case "4th Custom Color"
                                                PrintFinishColor = "Custom"
                                                PrintColor = strColorCustom_Ext_Component4
                                                PrintColorCode = strColorCodeCustom_Ext_Component4
                                            Case "5th Custom Color"
                                                PrintFinishColor = "Custom"
                                                PrintColor = strColorCustom_Ext_Component5
                                                PrintColorCode = strColorCodeCustom_Ext_Component5
                                        End Select

                                        If PrintFinishColor = "Custom" And PrintFinish = "Polyester" Then
                                            PrintFinish = "70% Fluoropolymer"
                                        End If

                                    End If

                            End Select

                            ' These hold the interior and exterior species derived for the bars.
                            ' They reach the output only through the blank-material paths below.
                            Dim strPrimarilyDL_SpeciesAdder As String = ""
                            Dim strPrimarilyDBL_SpeciesAdder As String = ""
                            Dim strSpecies As String = ""
                            Dim strFromDefaultAllSpeciesOrSurface As String = ""

                            ' Sash species, then the general species, paired with the unit-wide
                            ' change-species answer.
                            strSpecies = strSashSpecies
                            If strSpecies = "" Then strSpecies = strSpecies_Frame_Sash_Grille_Stops_Jambs
                            strFromDefaultAllSpeciesOrSurface = strChangeSpecies
                            ' Reached only when both the sash species and the general species
                            ' answers are empty. The frame species and frame change-species
                            ' answers are then used.
                            If strSpecies = "" Then
                                If strSpecies = "" Then strSpecies = strFrameSpecies
                                If strFromDefaultAllSpeciesOrSurface = "" Then strFromDefaultAllSpeciesOrSurface = strChangeFrameSpecies
                            End If

                            ' The same split as the frame branch, with no combined species built.
                            If strSpecies.StartsWith("All ") Then
                                ' Unit One Species
                                strSpecies = Trim(Replace(strSpecies, "All ", ""))
                                ' The first adder holds the interior species and the second the
                                ' exterior one. Both are used further down only when the bar
                                ' material question is unanswered.
                                strPrimarilyDL_SpeciesAdder = strSpecies
                                ' "All Oak" gives "Oak" for both adders.
                                strPrimarilyDBL_SpeciesAdder = strSpecies
                            ElseIf strSpecies.Contains("Interior") And strSpecies.Contains(" - ") And strSpecies.Contains("Exterior") Then
                                ' 2 different species, e.g. "Interior Mahogany - Exterior Pine"
                                If Split(strSpecies, " - ").Length = 2 Then
                                    ' "Interior Mahogany - Exterior Pine" gives "Mahogany" and
                                    ' "Pine".
                                    strPrimarilyDL_SpeciesAdder = Trim(Replace(Split(strSpecies, " - ")(0), "Interior", ""))
                                    strPrimarilyDBL_SpeciesAdder = Trim(Replace(Split(strSpecies, " - ")(1), "Exterior", ""))
                                End If
                            Else
                                Select Case strFromDefaultAllSpeciesOrSurface
                                    Case "Leave All Pine"
                                        strPrimarilyDL_SpeciesAdder = "Pine"
                                        strPrimarilyDBL_SpeciesAdder = "Pine"
                                    Case "Leave All Mahogany"
                                        strPrimarilyDL_SpeciesAdder = "Mahogany"
                                        strPrimarilyDBL_SpeciesAdder = "Mahogany"
                                    ' "Visible Interior" gives Pine outside, or Mahogany for the
                                    ' series tested below.
                                    Case "Visible Interior"
                                        strPrimarilyDL_SpeciesAdder = strSpecies
                                        strPrimarilyDBL_SpeciesAdder = "Pine"
                                        If strSeries = "Vivante Windows and Doors" Then
                                            strPrimarilyDBL_SpeciesAdder = "Mahogany"
                                        End If
                                    Case "Visible Interior and Exterior"
                                        strPrimarilyDL_SpeciesAdder = strSpecies
                                        strPrimarilyDBL_SpeciesAdder = strSpecies
                                    Case "Visible and Non Visible", "Specify", ""
                                        strPrimarilyDL_SpeciesAdder = strSpecies
                                        strPrimarilyDBL_SpeciesAdder = strSpecies
                                End Select
                            End If

                            If strSpeciesCustom <> "" Then
                                If strPrimarilyDL_SpeciesAdder = "Custom" Then
                                    strPrimarilyDL_SpeciesAdder = strPrimarilyDL_SpeciesAdder & " " & strSpeciesCustom
                                End If
                                If strPrimarilyDBL_SpeciesAdder = "Custom" Then
                                    strPrimarilyDBL_SpeciesAdder = strPrimarilyDBL_SpeciesAdder & " " & strSpeciesCustom
                                End If
                            End If

                            ' Material is chosen by surface and bar material. Some series paths
                            ' below also force the finish, and the normalization after this Select
                            ' can change it again.
                            Select Case strSurface

                                Case "Interior"
                                    Select Case strInteriorBarMaterial
                                        ' These metal and PVC answers print as answered. Unlike
                                        ' the exterior side, no PVC bar check is made here.
                                        Case "Aluminum", "Metal", "Mixed - PVC & Aluminum", "PVC - Individual Bars", "PVC - Solid Grid"
                                            PrintMaterial = strInteriorBarMaterial
                                        ' The material starts as "Wood". On fiberglass sashes the
                                        ' panel grain picks the species: Oak grain with an
                                        ' Unfinished or Stained interior sash finish gives Oak,
                                        ' other finishes give Pine, and Smooth grain gives Pine.
                                        Case "Wood"
                                            PrintMaterial = strInteriorBarMaterial
                                            If strSashMaterial = "Fiberglass" Then
                                                If strGrain = "Oak" Then
                                                    If strInteriorSashFinish = "Unfinished" Or strInteriorSashFinish = "Stained" Then
                                                        strBalanceOfHousePrint_Species = "Oak"
                                                    Else
                                                        strBalanceOfHousePrint_Species = "Pine"
                                                    End If
                                                ElseIf strGrain = "Smooth" Then
                                                    strBalanceOfHousePrint_Species = "Pine"
                                                End If
                                            End If
                                            ' In this branch the interior species has not been set
                                            ' before this point. On non-fiberglass sashes, or with
                                            ' grains other than Oak and Smooth, the material
                                            ' therefore stays "Wood".
                                            If strBalanceOfHousePrint_Species <> "" Then
                                                PrintMaterial = strBalanceOfHousePrint_Species
                                            End If
                                        Case "" ' default material isn't even asked/set in some samples
                                            ' Non-vinyl units whose bars pass the PVC check print
                                            ' PVC. Vinyl units skip the check and go to the sash
                                            ' and series tests.
                                            If Not CC_IsVinyl(MyUnit) Then
                                                If CC_CheckIfPVCPDLBars(oWindow, "Interior") Then
                                                    PrintMaterial = "PVC"

                                                    ' Exit Select leaves only the bar-material Select,
                                                    ' skipping the sash and series fallbacks below. The
                                                    ' material-based finish normalization after it still
                                                    ' runs.
                                                    Exit Select
                                                End If
                                            End If
                                            ' Fiberglass sashes print Fiberglass; otherwise the
                                            ' series decides.
                                            If strSashMaterial = "Fiberglass" Then
                                                PrintMaterial = "Fiberglass"
                                            Else
                                                Select Case strSeries
                                                    ' These series copy the derived interior species
                                                    ' into both the interior species and the material.
                                                    Case "Ultra Series", "VistaLuxe Collection", "Classic Series", "Heritage Series", "Vivante Windows and Doors"
                                                        strBalanceOfHousePrint_Species = strPrimarilyDL_SpeciesAdder
                                                        PrintMaterial = strBalanceOfHousePrint_Species
                                                    Case "VistaLuxe Collection AL"
                                                        PrintMaterial = "Aluminum"
                                                    Case "Latitude Series", "Windquest Series", "Teutonic Series"
                                                        PrintMaterial = "Vinyl"
                                                    Case "Forgent Series"
                                                        If strModel.Contains("Glastra/Wood") Then
                                                            strBalanceOfHousePrint_Species = strPrimarilyDL_SpeciesAdder
                                                            PrintMaterial = strBalanceOfHousePrint_Species
                                                        Else
                                                            ' Non-wood models of this series print Aluminum and
                                                            ' force 70% Fluoropolymer, which replaces the finish
                                                            ' resolved above.
                                                            PrintMaterial = "Aluminum"
                                                            PrintFinish = "70% Fluoropolymer"
                                                        End If
                                                End Select
                                            End If
                                        Case Else
                                            ' Any other bar material answer is printed as both the
                                            ' interior species and the material.
                                            strBalanceOfHousePrint_Species = strInteriorBarMaterial
                                            PrintMaterial = strInteriorBarMaterial
                                    End Select
                                Case "Exterior"
                                    ' Exterior bars: metal and PVC answers get a PVC check, Wood
                                    ' uses the grain rule, and a blank answer falls back to the
                                    ' sash material and the series.
                                    Select Case strExteriorBarMaterial
                                        Case "Aluminum", "Metal", "Mixed - PVC & Aluminum", "PVC - Individual Bars", "PVC - Solid Grid"
                                            ' An answered metal or PVC material is still replaced
                                            ' with PVC when the PVC bar check passes.
                                            If CC_CheckIfPVCPDLBars(oWindow, "Exterior") Then
                                                PrintMaterial = "PVC"
                                            Else
                                                PrintMaterial = strExteriorBarMaterial
                                            End If
                                        Case "Wood"
                                            ' strExteriorPrint_Species is still empty when this
                                            ' Case starts. A wood bar not on a fiberglass sash
                                            ' with Oak or Smooth grain therefore prints an empty
                                            ' material.
                                            If strSashMaterial = "Fiberglass" Then
                                                If strGrain = "Oak" Then
                                                    If strExteriorSashFinish = "Unfinished" Or strExteriorSashFinish = "Stained" Then
                                                        strExteriorPrint_Species = "Oak"
                                                    Else
                                                        strExteriorPrint_Species = "Pine"
                                                    End If
                                                ElseIf strGrain = "Smooth" Then
                                                    strExteriorPrint_Species = "Pine"
                                                End If
                                            End If
                                            PrintMaterial = strExteriorPrint_Species
                                        Case "" ' default material isn't even asked/set in some samples
                                            If Not CC_IsVinyl(MyUnit) Then
                                                If CC_CheckIfPVCPDLBars(oWindow, "Exterior") Then
                                                    PrintMaterial = "PVC"

                                                    ' As on the interior side, Exit Select skips only
                                                    ' the remaining sash and series fallbacks. The PVC
                                                    ' finish normalization below still applies.
                                                    Exit Select
                                                End If
                                            End If
                                            ' Fiberglass sashes print Fiberglass before any wood
                                            ' or series test.
                                            If strSashMaterial = "Fiberglass" Then
                                                PrintMaterial = "Fiberglass"
                                            ElseIf (strSashMaterial = "Wood" Or _
                                                    strSashMaterial = "" And (strSeries = "Heritage Series" Or strSeries = "Vivante Windows and Doors")) Then
                                                ' And binds before Or, so Unfinished counts only
                                                ' when the wood exterior bar answer isn't "No". Any
                                                ' of the other listed finishes, the Craftsman model,
                                                ' the Vivante series, or a wood sash with ovolo or
                                                ' square sticking is enough on its own to print the
                                                ' exterior wood species instead of Aluminum.
                                                If PrintFinish = "Unfinished" And strWoodExtBar <> "No" Or PrintFinish = "Stained" Or PrintFinish = "Stain with Double Coat Sealer" Or PrintFinish = "Double Coat Clear" Or strModel = "Craftsman" Or _
                                                    strSeries = "Vivante Windows and Doors" Or (strSashMaterial = "Wood" And (strSticking = "Ovolo Sticking" Or strSticking = "Square Sticking")) Then
                                                    ' The derived exterior species becomes both the
                                                    ' exterior species and the material.
                                                    strExteriorPrint_Species = strPrimarilyDBL_SpeciesAdder
                                                    PrintMaterial = strExteriorPrint_Species
                                                Else
                                                    ' Otherwise this wood sash prints Aluminum for the
                                                    ' exterior bar.
                                                    PrintMaterial = "Aluminum"
                                                End If
                                            ElseIf (strSashMaterial = "Clad" Or strSashMaterial = "Extruded" Or _
                                                    strSashMaterial = "" And (strSeries = "Ultra Series" Or strSeries = "Classic Series" Or strSeries = "VistaLuxe Collection" Or strSeries = "VistaLuxe Collection AL")) Then
                                                ' Clad and extruded sashes, and the four listed
                                                ' series with no material answer, print Aluminum.
                                                PrintMaterial = "Aluminum"
                                            ElseIf (strSashMaterial = "Vinyl" Or _
                                                    strSashMaterial = "" And (strSeries = "Latitude Series" Or strSeries = "Windquest Series")) Then
                                                PrintMaterial = "Vinyl"
                                            ElseIf strSeries = "Teutonic Series" Then
                                                If strPrintFeature = "Aluminum Cladding" Then
                                                    PrintMaterial = "Aluminum"
                                                Else
                                                    PrintMaterial = "Vinyl"
                                                End If
                                            ElseIf strSeries = "Forgent Series" Then
                                                ' This series forces Aluminum and 70% Fluoropolymer,
                                                ' replacing the finish resolved above.
                                                PrintMaterial = "Aluminum"
                                                PrintFinish = "70% Fluoropolymer"
                                            End If
                                        Case Else
                                            ' Any other exterior bar material answer is printed as
                                            ' both the exterior species and the material, and the
                                            ' Pine test below may still turn it into Maple.
                                            strExteriorPrint_Species = strExteriorBarMaterial
                                            PrintMaterial = strExteriorBarMaterial
                                    End Select
                                    ' Any exterior species containing "Pine" is reported as Maple.
                                    ' This includes "Pine" set by the fiberglass grain rule and
                                    ' bar materials copied in by Case Else. Custom species such as
                                    ' "Custom Pine" keep their name.
                                    If strExteriorPrint_Species.Contains("Pine") And Not strExteriorPrint_Species.Contains("Custom") Then
                                        strExteriorPrint_Species = "Maple"
                                        PrintMaterial = "Maple"
                                    End If
                            End Select
                            ' The finish is normalized by the final bar material. PVC bars print
                            ' K-Kron2 in place of fluoropolymer, anodized or polyester finishes.
                            ' Aluminum and metal bars turn primer-type and wood-type finishes into
                            ' EPOXY PRIMER, and polyester or K-Kron2 into 70% Fluoropolymer.
                            Select Case PrintMaterial
                                ' PVC bars: fluoropolymer, mica, anodized and polyester finishes
                                ' are replaced with the finish literal on the next line.
                                Case "PVC"
                                    Select Case PrintFinish
                                        Case "70% Fluoropolymer", "Mica 70% Fluoropolymer", "Anodized", "Polyester"
                                            PrintFinish = "K-Kron2"
                                    End Select
                                ' This normalization sits outside the surface Select, so an
                                ' interior "Aluminum" or "Metal" material is normalized as well.
                                Case "Aluminum", "Metal"
                                    ' Grouped as any Primed finish, or (Unfinished with a wood
                                    ' exterior bar answer other than "No"), or the clear and
                                    ' stained-sealer finishes. This branch is tested first, so a
                                    ' primed finish becomes EPOXY PRIMER even when the wood
                                    ' exterior bar answer is "No".
                                    If PrintFinish.Contains("Primed") Or PrintFinish = "Unfinished" And strWoodExtBar <> "No" Or _
                                        PrintFinish = "Double Coat Clear" Or PrintFinish = "Stain with Double Coat Sealer" Then
                                        PrintFinish = "EPOXY PRIMER"
                                        ' The color is cleared so that the end of the function
                                        ' looks up code and abbreviation by the finish name "EPOXY
                                        ' PRIMER", unless a custom code was already set.
                                        PrintFinishColor = ""
                                    ElseIf PrintFinish = "Polyester" Or PrintFinish = "K-Kron2" Or strWoodExtBar = "No" Then
                                        ' Any other finish with the wood exterior bar answer "No"
                                        ' also becomes 70% Fluoropolymer, for example "Stained".
                                        ' Polyester-type finishes are converted whatever that
                                        ' answer is.
                                        PrintFinish = "70% Fluoropolymer"
                                    End If
                            End Select

                            ' Only vinyl bars keep the series base color; every other bar material
                            ' reports none.
                            If PrintMaterial <> "Vinyl" Then
                                ' For example, bars on a vinyl series with no bar material keep
                                ' the base color, while an answered "Aluminum" clears it.
                                PrintBaseColor = ""
                            End If

                        End If


                    End If
                End If

            ElseIf strAssemblyName = "Wood Removable" Then

                ' Removable wood grilles need a grille application with GAI 5 and a shown grille
                ' group, and they print only on the interior surface.
                If Not MyUnit.Grilleapp Is Nothing Then
                    If MyUnit.Grilleapp.GAI = 5 Then

                        If blnDisplayGrilleGroup = True Then

                            Select Case strSurface

                                Case "Interior"

                                    ' Read only here; it is the first finish step and also picks
                                    ' the custom code below.
                                    Dim strGrilleFinish As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Grille Finish")
                                    Dim strSpecies As String = ""
                                    Dim strFromDefaultAllSpeciesOrSurface As String = ""

                                    ' Grille species first. The sash and general species are tried
                                    ' only when it is empty.
                                    If strSpecies = "" Then strSpecies = strGrilleSpecies
                                    If strSpecies = "" Then
                                        If strSpecies = "" Then strSpecies = strSashSpecies
                                        If strSpecies = "" Then strSpecies = strSpecies_Frame_Sash_Grille_Stops_Jambs
                                        ' The change-species answer is read only when no species
                                        ' answer exists. With any species set, the split falls to
                                        ' the "" case and uses the species as answered.
                                        If strSpecies = "" Then strFromDefaultAllSpeciesOrSurface = strChangeSpecies
                                        If strSpecies = "" Then
                                            If strSpecies = "" Then strSpecies = strFrameSpecies
                                            If strFromDefaultAllSpeciesOrSurface = "" Then strFromDefaultAllSpeciesOrSurface = strChangeFrameSpecies
                                        End If
                                    End If

                                    ' Only the interior species is derived, because this branch
                                    ' handles only the Interior surface.
                                    If strSpecies.StartsWith("All ") Then
                                        ' Unit One Species
                                        strSpecies = Trim(Replace(strSpecies, "All ", ""))
                                        strBalanceOfHousePrint_Species = strSpecies
                                    ElseIf strSpecies.Contains("Interior") And strSpecies.Contains(" - ") And strSpecies.Contains("Exterior") Then
                                        ' 2 different species, e.g. "Interior Mahogany - Exterior Pine"
                                        If Split(strSpecies, " - ").Length = 2 Then
                                            strBalanceOfHousePrint_Species = Trim(Replace(Split(strSpecies, " - ")(0), "Interior", ""))
                                        End If
                                    Else
                                        Select Case strFromDefaultAllSpeciesOrSurface
                                            Case "Leave All Pine"
                                                strBalanceOfHousePrint_Species = "Pine"
                                            Case "Leave All Mahogany"
                                                strBalanceOfHousePrint_Species = "Mahogany"
                                            Case "Visible Interior"
                                                strBalanceOfHousePrint_Species = strSpecies
                                            Case "Visible Interior and Exterior"
                                                strBalanceOfHousePrint_Species = strSpecies
                                            Case "Visible and Non Visible", "Specify", ""
                                                strBalanceOfHousePrint_Species = strSpecies
                                        End Select
                                    End If
                                    If strSpeciesCustom <> "" Then
                                        If strBalanceOfHousePrint_Species = "Custom" Then
                                            strBalanceOfHousePrint_Species = strBalanceOfHousePrint_Species & " " & strSpeciesCustom
                                        End If
                                    End If

                                    ' The interior species, with any custom text, is the material.
                                    PrintMaterial = strBalanceOfHousePrint_Species
                                    ' Finish chain: grille finish, interior sash, interior frame,
                                    ' interior finish type, then sash, frame, unit and general
                                    ' finish.
                                    If PrintFinish = "" Then PrintFinish = strGrilleFinish
                                    If PrintFinish = "" Then PrintFinish = strInteriorSashFinish
                                    If PrintFinish = "" Then PrintFinish = strInteriorFrameFinish
                                    If PrintFinish = "" Then PrintFinish = strInteriorFinishType
                                    If PrintFinish = "" Then PrintFinish = strSashFinish
                                    If PrintFinish = "" Then PrintFinish = strFrameFinish
                                    If PrintFinish = "" Then PrintFinish = strUnitFinish
                                    If PrintFinish = "" Then PrintFinish = strFinish
                                    If GetSpeciesFinishColorDescription_CheckIfFinishHasColor(PrintFinish, True) = True Then

                                        ' Bar color first, then the interior sash, interior frame
                                        ' and general interior colors.
                                        If PrintFinishColor = "" Then PrintFinishColor = strInteriorDividedLiteBarColor
                                        If PrintFinishColor = "" Then PrintFinishColor = strInteriorSashColor
                                        If PrintFinishColor = "" Then PrintFinishColor = strInteriorFrameColor
                                        If PrintFinishColor = "" Then PrintFinishColor = strInteriorColor
                                        Select Case PrintFinishColor
                                            Case "Custom"
                                                ' Both paths print the same custom interior text;
                                                ' only the code differs. The divided-lite bar code
                                                ' is used when a grille finish was chosen, otherwise
                                                ' the solid frame code.
                                                If strGrilleFinish <> "" Then
                                                    PrintColor = strColorCustom_Int_BasicColor_EndCap_SpanSashBarColor
                                                    PrintColorCode = strColorCodeCustom_Int_DividedLiteBar
                                                Else
                                                    PrintColor = strColorCustom_Int_BasicColor_EndCap_SpanSashBarColor
                                                    PrintColorCode = strColorCodeCustom_Int_SolidFrame
                                                End If
                                            Case "1st Custom Color"
                                                PrintFinishColor = "Custom"
                                                PrintColor = strColorCustom_Int_Component
                                                PrintColorCode = strColorCodeCustom_Int_Component1
                                            Case "2nd Custom Color"
                                                PrintFinishColor = "Custom"
                                                PrintColor = strColorCustom_Int_Component2
                                                PrintColorCode = strColorCodeCustom_Int_Component2
                                            Case "3rd Custom Color"
                                                PrintFinishColor = "Custom"
                                                PrintColor = strColorCustom_Int_Component3
                                                PrintColorCode = strColorCodeCustom_Int_Component3
                                            Case "4th Custom Color"
                                                PrintFinishColor = "Custom"
                                                PrintColor = strColorCustom_Int_Component4
                                                PrintColorCode = strColorCodeCustom_Int_Component4
                                            Case "5th Custom Color"
                                                PrintFinishColor = "Custom"
                                                PrintColor = strColorCustom_Int_Component5
                                                PrintColorCode = strColorCodeCustom_Int_Component5
                                        End Select
                                        ' These fallbacks run after the custom-slot mapping above,
                                        ' so a sash, frame or unit color taken here is printed as
                                        ' answered.
                                        If PrintFinishColor = "" Then PrintFinishColor = strSashColor
                                        If PrintFinishColor = "" Then PrintFinishColor = strFrameColor
                                        If PrintFinishColor = "" Then PrintFinishColor = strUnitColor
                                        ' With No Interior Laminate and no interior color from any
                                        ' answer, the exterior color is printed instead.
                                        If PrintFinishColor = "" And PrintFinish = "No Interior Laminate" Then
                                            PrintFinishColor = strExteriorColor
                                        End If
                                    End If

                            End Select

                        End If


                    End If
                End If


            ElseIf strAssemblyName = "Glass" Then


                If Not MyUnit.Grilleapp Is Nothing Then
                    If MyUnit.Grilleapp.GAI = 10 Then

                        If blnDisplayGrilleGroup = True Then

                            Dim strStoneGlassBarColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Grids In Airspace Bar Color")
                            Dim strCustomGlassBarColor As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom GIA Bar Color")

                        End If
                    End If
                End If


            ElseIf strAssemblyName = "Exterior Casing/Accessories" Then

                ' The exterior casing prints for complete units, frame-only orders and component
                ' kits, and only on the exterior surface.
                If strComponentPart = "Complete Unit" Or strComponentPart = "Frame Only" Or strComponentPart = "Component Part Kit" Then

                    Select Case strSurface

                        Case "Exterior"

                            ' The casing-specific answers come first in each chain below.
                            Dim strExteriorCasingSpecies As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Casing/Accessories Species")
                            Dim strExteriorCasingCoatingColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Coating Casing/Accessories Color")
                            Dim strExteriorCasingFilmColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Film Casing/Accessories Color")
                            Dim strExteriorCasingFinish As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Casing Finish")
                            Dim strExteriorCasingFinishColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Exterior Casing/Accessories Color")


                            ' Species is derived only for Heritage and Vivante, whose exterior
                            ' casing material below is that species.
                            If strSeries = "Heritage Series" Or strSeries = "Vivante Windows and Doors" Then
                                Dim strFromDefaultAllSpeciesOrSurface As String
                                Dim strSpecies As String

                                ' Casing species, then frame species, then general species, with
                                ' the frame change-species answer tried first.
                                strSpecies = strExteriorCasingSpecies
                                If strSpecies = "" Then strSpecies = strFrameSpecies
                                If strSpecies = "" Then strSpecies = strSpecies_Frame_Sash_Grille_Stops_Jambs
                                strFromDefaultAllSpeciesOrSurface = strChangeFrameSpecies
                                If strFromDefaultAllSpeciesOrSurface = "" Then strFromDefaultAllSpeciesOrSurface = strChangeSpecies

                                If strSpecies.StartsWith("All ") Then
                                    ' Unit One Species
                                    strExteriorPrint_Species = Trim(Replace(strSpecies, "All ", ""))
                                ElseIf strSpecies.Contains("Interior") And strSpecies.Contains(" - ") And strSpecies.Contains("Exterior") Then
                                    ' 2 different species, e.g. "Interior Mahogany - Exterior Pine"
                                    If Split(strSpecies, " - ").Length = 2 Then
                                        strExteriorPrint_Species = Trim(Replace(Split(strSpecies, " - ")(1), "Exterior", ""))
                                    End If
                                Else
                                    ' Only the exterior species is produced. "Visible Interior"
                                    ' gives Pine here for both listed series.
                                    Select Case strFromDefaultAllSpeciesOrSurface
                                        Case "Leave All Pine"
                                            strExteriorPrint_Species = "Pine"
                                        Case "Leave All Mahogany"
                                            strExteriorPrint_Species = "Mahogany"
                                        Case "Visible Interior"
                                            strExteriorPrint_Species = "Pine"
                                        Case "Visible Interior and Exterior"
                                            strExteriorPrint_Species = strSpecies
                                        Case "Visible and Non Visible", "Specify", ""
                                            strExteriorPrint_Species = strSpecies
                                    End Select
                                End If
                                If strSpeciesCustom <> "" Then
                                    If strExteriorPrint_Species = "Custom" Then
                                        strExteriorPrint_Species = strExteriorPrint_Species & " " & strSpeciesCustom
                                    End If
                                End If
                            End If

                            Select Case strSeries
                                Case "Latitude Series", "Windquest Series"
                                    If PrintBaseColor = "" Then PrintBaseColor = strExteriorColor
                                Case "Teutonic Series"
                                    If PrintBaseColor = "" Then PrintBaseColor = strBaseColor
                                    If PrintBaseColor = "" Then PrintBaseColor = strExteriorColor
                                Case "Forgent Series"
                                    If PrintBaseColor = "" Then PrintBaseColor = strBaseColor
                            End Select

                            If strPrintCoating = "" Then strPrintCoating = strExteriorCoating
                            ' The casing-specific coating color comes first, then frame and
                            ' unit-wide colors; casing film is handled the same way below.
                            If strPrintCoatingColor = "" Then strPrintCoatingColor = strExteriorCasingCoatingColor
                            If strPrintCoatingColor = "" Then strPrintCoatingColor = strExteriorCoatingFrameColor
                            If strPrintCoatingColor = "" Then strPrintCoatingColor = strExteriorCoatingColor
                            If strPrintCoating <> "" Then
                                If strPrintCoating = "No" Or strPrintCoatingColor = "None" Then
                                    PrintFinish = "None"
                                Else
                                    PrintFinish = "Coating"
                                End If
                            End If
                            ' The casing feature color tries the frame feature color first, then
                            ' the unit-wide one.
                            If strPrintFeature = "" Then strPrintFeature = strSingleOrMatchedColors_ExteriorCoating_ExteriorFilms
                            If strPrintFeatureColor = "" Then strPrintFeatureColor = strExteriorFeatureFrameColor
                            If strPrintFeatureColor = "" Then strPrintFeatureColor = strExteriorFeatureColor
                            If strPrintFeature <> "" Then
                                If strPrintFeature = "None" Or strPrintFeatureColor = "None" Then
                                    PrintFinish = "None"
                                Else
                                    PrintFinish = strPrintFeature
                                End If
                            End If
                            ' Casing film color first, then the exterior frame film color.
                            If strPrintFilmColor = "" Then strPrintFilmColor = strExteriorCasingFilmColor
                            If strPrintFilmColor = "" Then strPrintFilmColor = strExteriorFilmFrameColor
                            If strPrintFilmColor <> "" Then
                                If strPrintFilmColor = "None" Then
                                    PrintFinish = "None"
                                Else
                                    PrintFinish = "Film"
                                End If
                            End If

                            ' Casing finish, exterior frame finish, exterior finish type, then
                            ' general finish.
                            If PrintFinish = "" Then PrintFinish = strExteriorCasingFinish
                            If PrintFinish = "" Then PrintFinish = strExteriorFrameFinish
                            If PrintFinish = "" Then PrintFinish = strExteriorFinishType
                            If PrintFinish = "" Then PrintFinish = strFinish
                            If GetSpeciesFinishColorDescription_CheckIfFinishHasColor(PrintFinish, True) = True Then

                                ' The casing color comes first, even ahead of the base color.
                                If PrintFinishColor = "" Then PrintFinishColor = strExteriorCasingFinishColor
                                ' The base color applies only when no casing color was answered
                                ' and there is no finish or the finish is "None".
                                If PrintFinishColor = "" And (PrintFinish = "" Or PrintFinish = "None") Then PrintFinishColor = PrintBaseColor
                                If PrintFinishColor = "" And PrintFinish = "Coating" Then PrintFinishColor = strPrintCoatingColor
                                If PrintFinishColor = "" And PrintFinish.Contains("EXOFOL") Then PrintFinishColor = strPrintFeatureColor
                                If PrintFinishColor = "" And PrintFinish = "Film" Then PrintFinishColor = strPrintFilmColor
                                ' No mull cover or sash step here: the exterior frame color, then
                                ' the unit exterior color.
                                If PrintFinishColor = "" Then PrintFinishColor = strExteriorFrameColor
                                If PrintFinishColor = "" Then PrintFinishColor = strExteriorColor

                                Select Case PrintFinishColor
                                    ' A plain "Custom" casing prints the custom exterior text with
                                    ' the frame code, for coatings too.
                                    Case "Custom"
                                        PrintColor = strColorCustom_Ext_BasicColor_EndCap_SpanSashBarColor
                                        PrintColorCode = strColorCodeCustom_Frame
                                    Case "1st Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component1
                                        PrintColorCode = strColorCodeCustom_Ext_Component1
                                    Case "2nd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component2
                                        PrintColorCode = strColorCodeCustom_Ext_Component2
                                    Case "3rd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component3
                                        PrintColorCode = strColorCodeCustom_Ext_Component3
                                    Case "4th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component4
                                        PrintColorCode = strColorCodeCustom_Ext_Component4
                                    Case "5th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component5
                                        PrintColorCode = strColorCodeCustom_Ext_Component5
                                End Select

                            End If

                            ' Teutonic casings print Vinyl regardless of any cladding feature.
                            Select Case strSeries
                                Case "Ultra Series", "VistaLuxe Collection", "Classic Series", "VistaLuxe Collection AL"
                                    PrintMaterial = "Aluminum"
                                Case "Teutonic Series"
                                    PrintMaterial = "Vinyl"
                                Case "Latitude Series", "Windquest Series"
                                    PrintMaterial = "Vinyl"
                                Case "Forgent Series"
                                    PrintMaterial = "Glastra"
                                Case "Heritage Series", "Vivante Windows and Doors"
                                    ' For these two series this is the exterior species derived
                                    ' above, so an empty species leaves the material empty.
                                    PrintMaterial = strExteriorPrint_Species
                            End Select

                    End Select

                End If


            ElseIf strAssemblyName = "Interior Casing/Accessories" Then

                ' This answer is read from the wrapping unit, not from MyUnit.
                Dim strInteriorCasing As String = GetQuestionCurrentBackEndValue(MyUnit.ParentWrapping, "Casing-Jambs-Trim", "Interior Casing/Accessories")
                ' The casing prints only when the wrapping unit's casing answer is set and not
                ' "None".
                If strInteriorCasing <> "" And strInteriorCasing <> "None" Then
                    ' Only complete units, frame-only orders and component kits print the interior
                    ' casing.
                    If strComponentPart = "Complete Unit" Or strComponentPart = "Frame Only" Or strComponentPart = "Component Part Kit" Then

                        Select Case strSurface

                            Case "Interior"

                                Dim strInteriorCasingSpecies As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Interior Casing/Accessories Species")
                                Dim strInteriorCasingFinish As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Interior Casing/Accessories Finish")
                                Dim strInteriorCasingFinishColor As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Interior Casing/Accessories Finish")
                                Dim strInteriorCasingColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Interior Casing Color")
                                Dim strFinishColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Interior Casing/Accessories Color")
                                Dim strFinishColorCustom As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Interior Casing/Accessories Color")

                                ' Only the casing species answer is used, with no fallback. An
                                ' unanswered species leaves the material empty.
                                strBalanceOfHousePrint_Species = strInteriorCasingSpecies
                                If strSpeciesCustom <> "" Then
                                    If strBalanceOfHousePrint_Species = "Custom" Then
                                        strBalanceOfHousePrint_Species = strBalanceOfHousePrint_Species & " " & strSpeciesCustom
                                    End If
                                End If
                                ' The casing species, with any custom text, is the material.
                                PrintMaterial = strBalanceOfHousePrint_Species

                                Select Case strSeries
                                    Case "Latitude Series", "Windquest Series"
                                        If PrintBaseColor = "" Then PrintBaseColor = strExteriorColor
                                    Case "Teutonic Series"
                                        If PrintBaseColor = "" Then PrintBaseColor = strBaseColor
                                        If PrintBaseColor = "" Then PrintBaseColor = strExteriorColor
                                    Case "Forgent Series"
                                        If PrintBaseColor = "" Then PrintBaseColor = strBaseColor
                                End Select

                                ' Chain: casing finish, interior frame finish, interior finish
                                ' type, then frame, unit and general finish.
                                If PrintFinish = "" Then PrintFinish = strInteriorCasingFinish
                                If PrintFinish = "" Then PrintFinish = strInteriorFrameFinish
                                If PrintFinish = "" Then PrintFinish = strInteriorFinishType
                                If PrintFinish = "" Then PrintFinish = strFrameFinish
                                If PrintFinish = "" Then PrintFinish = strUnitFinish
                                If PrintFinish = "" Then PrintFinish = strFinish
                                If GetSpeciesFinishColorDescription_CheckIfFinishHasColor(PrintFinish, True) = True Then

                                    ' A casing finish answer limits the first color step to the
                                    ' casing color. Otherwise the frame and unit interior colors
                                    ' come first.
                                    If strInteriorCasingFinish <> "" Then
                                        If PrintFinishColor = "" Then PrintFinishColor = strFinishColor
                                    Else
                                        If PrintFinishColor = "" Then PrintFinishColor = strInteriorFrameColor
                                        If PrintFinishColor = "" Then PrintFinishColor = strInteriorColor
                                    End If
                                    ' With no casing finish, the casing color comes after the
                                    ' frame and interior colors. With a casing finish, it comes
                                    ' after the casing finish color.
                                    If PrintFinishColor = "" Then PrintFinishColor = strInteriorCasingColor
                                    If PrintFinishColor = "" Then PrintFinishColor = strFrameColor
                                    If PrintFinishColor = "" Then PrintFinishColor = strUnitColor
                                    If PrintFinishColor = "" And strBaseColor <> "" And (PrintFinish = "No Interior Laminate" Or PrintFinish = "" Or PrintFinish = "None") Then
                                        PrintFinishColor = strBaseColor
                                        PrintFinish = "None"
                                    End If
                                    Select Case PrintFinishColor
                                        Case "Custom"
                                            ' The casing custom text is used when a casing finish
                                            ' was answered, with no code.
                                            If strInteriorCasingFinish <> "" Then
                                                PrintColor = strFinishColorCustom
                                            Else
                                                PrintColor = strColorCustom_Int_BasicColor_EndCap_SpanSashBarColor
                                                PrintColorCode = strColorCodeCustom_Int_SolidFrame
                                            End If
                                        Case "1st Custom Color"
                                            PrintFinishColor = "Custom"
                                            PrintColor = strColorCustom_Int_Component
                                            PrintColorCode = strColorCodeCustom_Int_Component1
                                        Case "2nd Custom Color"
                                            PrintFinishColor = "Custom"
                                            PrintColor = strColorCustom_Int_Component2
                                            PrintColorCode = strColorCodeCustom_Int_Component2
                                        Case "3rd Custom Color"
                                            PrintFinishColor = "Custom"
                                            PrintColor = strColorCustom_Int_Component3
                                            PrintColorCode = strColorCodeCustom_Int_Component3
                                        Case "4th Custom Color"
                                            PrintFinishColor = "Custom"
                                            PrintColor = strColorCustom_Int_Component4
                                            PrintColorCode = strColorCodeCustom_Int_Component4
                                        Case "5th Custom Color"
                                            PrintFinishColor = "Custom"
                                            PrintColor = strColorCustom_Int_Component5
                                            PrintColorCode = strColorCodeCustom_Int_Component5
                                    End Select
                                End If

                        End Select

                    End If
                End If

            ElseIf strAssemblyName.StartsWith("Extension Jambs") Or strAssemblyName = "Head & Seat Board" Then
                ' Extension jambs and head and seat boards print only on the interior surface, for
                ' complete units, frame-only orders and component kits.
                If strComponentPart = "Complete Unit" Or strComponentPart = "Frame Only" Or strComponentPart = "Component Part Kit" Then

                    Select Case strSurface

                        Case "Interior"

                            Dim strExtensionJambSpecies As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Extension Jamb Species")
                            Dim strExtensionJambHeadSeatBoardSpecies As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Species")
                            Dim strExtensionJambFinishColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Extension Jamb Finish")
                            Dim strCustomExtensionJambFinishColor As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Extension Jamb Finish")
                            Dim strExtensionJambHeadSeatBoardFinishColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Finish")
                            Dim strCustomExtensionJambHeadSeatBoardFinishColor As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Ext. Jamb & Head and/or Seat Board Finish")
                            Dim strExtensionJambFinishDetailedColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Extension Jamb Color")
                            Dim strCustomExtensionJambFinishDetailedColor As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Extension Jamb Color")
                            Dim strExtensionJambHeadSeatBoardFinishDetailedColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Species-Finish-Color", "Extension Jamb & Head and/or Seat Board Color")
                            Dim strCustomExtensionJambHeadSeatBoardFinishDetailedColor As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpSpeciesFinishColor, "Custom Ext. Jamb & Head and/or Seat Board Color")

                            Dim strProductSpecies As String = ""
                            Dim strBalanceOfHouseStain As String = ""
                            ' The jamb species comes first, then the jamb and board species. The
                            ' change-species answer is read only when neither is set.
                            If strProductSpecies = "" Then strProductSpecies = strExtensionJambSpecies
                            ' The jamb and board species is tried second. The frame and general
                            ' species are tried only when both jamb answers are empty.
                            If strProductSpecies = "" Then strProductSpecies = strExtensionJambHeadSeatBoardSpecies
                            If strProductSpecies = "" Then
                                If strProductSpecies = "" Then strProductSpecies = strFrameSpecies
                                If strProductSpecies = "" Then strProductSpecies = strFrameSpecies
                                If strProductSpecies = "" Then strProductSpecies = strSpecies_Frame_Sash_Grille_Stops_Jambs
                                ' The change-species answer is read only inside this block, so any
                                ' jamb species answer prints as answered.
                                If strBalanceOfHouseStain = "" Then strBalanceOfHouseStain = strChangeFrameSpecies
                                If strBalanceOfHouseStain = "" Then strBalanceOfHouseStain = strChangeSpecies
                            End If

                            ' The split yields only the interior species, which is also the
                            ' material.
                            If strProductSpecies.StartsWith("All ") Then
                                ' Unit One Species
                                strProductSpecies = Trim(Replace(strProductSpecies, "All ", ""))
                                strBalanceOfHousePrint_Species = strProductSpecies
                            ElseIf strProductSpecies.Contains("Interior") And strProductSpecies.Contains(" - ") And strProductSpecies.Contains("Exterior") Then
                                ' 2 different species, e.g. "Interior Mahogany - Exterior Pine"
                                If Split(strProductSpecies, " - ").Length = 2 Then
                                    strBalanceOfHousePrint_Species = Trim(Replace(Split(strProductSpecies, " - ")(0), "Interior", ""))
                                End If
                            Else
                                Select Case strBalanceOfHouseStain
                                    Case "Leave All Pine"
                                        strBalanceOfHousePrint_Species = "Pine"
                                    Case "Leave All Mahogany"
                                        strBalanceOfHousePrint_Species = "Mahogany"
                                    Case "Visible Interior"
                                        strBalanceOfHousePrint_Species = strProductSpecies
                                    Case "Visible Interior and Exterior"
                                        strBalanceOfHousePrint_Species = strProductSpecies
                                    Case "Visible and Non Visible", "Specify", ""
                                        strBalanceOfHousePrint_Species = strProductSpecies
                                End Select
                            End If
                            If strSpeciesCustom <> "" Then
                                If strBalanceOfHousePrint_Species = "Custom" Then
                                    strBalanceOfHousePrint_Species = strBalanceOfHousePrint_Species & " " & strSpeciesCustom
                                End If
                            End If

                            Select Case strSeries
                                Case "Latitude Series", "Windquest Series"
                                    If PrintBaseColor = "" Then PrintBaseColor = strExteriorColor
                                Case "Teutonic Series"
                                    If PrintBaseColor = "" Then PrintBaseColor = strBaseColor
                                    If PrintBaseColor = "" Then PrintBaseColor = strExteriorColor
                                Case "Forgent Series"
                                    If PrintBaseColor = "" Then PrintBaseColor = strBaseColor
                            End Select

                            ' Chain: jamb finish, jamb-and-board finish, then interior frame
                            ' finish, finish type, and frame, unit and general finish.
                            If PrintFinish = "" Then PrintFinish = strExtensionJambFinishColor
                            If PrintFinish = "" Then PrintFinish = strExtensionJambHeadSeatBoardFinishColor
                            If PrintFinish = "" Then PrintFinish = strInteriorFrameFinish
                            If PrintFinish = "" Then PrintFinish = strInteriorFinishType
                            If PrintFinish = "" Then PrintFinish = strFrameFinish
                            If PrintFinish = "" Then PrintFinish = strUnitFinish
                            If PrintFinish = "" Then PrintFinish = strFinish
                            If GetSpeciesFinishColorDescription_CheckIfFinishHasColor(PrintFinish, True) = True Then

                                ' The color question matched to whichever finish answer was set is
                                ' tried first.
                                If strExtensionJambFinishColor <> "" Then
                                    If PrintFinishColor = "" Then PrintFinishColor = strExtensionJambFinishDetailedColor
                                ElseIf strExtensionJambHeadSeatBoardFinishColor <> "" Then
                                    If PrintFinishColor = "" Then PrintFinishColor = strExtensionJambHeadSeatBoardFinishDetailedColor
                                Else
                                    If PrintFinishColor = "" Then PrintFinishColor = strInteriorFrameColor
                                    If PrintFinishColor = "" Then PrintFinishColor = strInteriorColor
                                End If
                                ' Frame and unit colors close the chain, whichever finish answer
                                ' was used.
                                If PrintFinishColor = "" Then PrintFinishColor = strFrameColor
                                If PrintFinishColor = "" Then PrintFinishColor = strUnitColor
                                If PrintFinishColor = "" And strBaseColor <> "" And (PrintFinish = "No Interior Laminate" Or PrintFinish = "" Or PrintFinish = "None") Then
                                    PrintFinishColor = strBaseColor
                                    PrintFinish = "None"
                                End If
                                Select Case PrintFinishColor
                                    Case "Custom"
                                        ' The custom text follows the same finish answer. Only the
                                        ' unit-level custom color carries a code.
                                        If strExtensionJambFinishColor <> "" Then
                                            PrintColor = strCustomExtensionJambFinishDetailedColor
                                        ElseIf strExtensionJambHeadSeatBoardFinishColor <> "" Then
                                            PrintColor = strCustomExtensionJambHeadSeatBoardFinishDetailedColor
                                        Else
                                            PrintColor = strColorCustom_Int_BasicColor_EndCap_SpanSashBarColor
                                            PrintColorCode = strColorCodeCustom_Int_SolidFrame
                                        End If
                                    Case "1st Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component
                                        PrintColorCode = strColorCodeCustom_Int_Component1
                                    Case "2nd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component2
                                        PrintColorCode = strColorCodeCustom_Int_Component2
                                    Case "3rd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component3
                                        PrintColorCode = strColorCodeCustom_Int_Component3
                                    Case "4th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component4
                                        PrintColorCode = strColorCodeCustom_Int_Component4
                                    Case "5th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component5
                                        PrintColorCode = strColorCodeCustom_Int_Component5
                                End Select
                            End If
                            ' The material is the interior species, set whether or not a color was
                            ' resolved.
                            PrintMaterial = strBalanceOfHousePrint_Species
                            ' Extension jambs never report a base color.
                            PrintBaseColor = ""

                    End Select

                End If
            ElseIf strAssemblyName = "Sill" Then
                ' Both sill answers come from the wrapping unit, like the interior casing answer.
                Dim strDoorSill As String = GetQuestionCurrentBackEndValue(MyUnit.ParentWrapping, "Casing-Jambs-Trim", "Door Sill")
                Dim strDoorSillColor As String = GetQuestionCurrentBackEndValue(MyUnit.ParentWrapping, "Casing-Jambs-Trim", "Door Sill Color")
                If strComponentPart = "Complete Unit" Or strComponentPart = "Frame Only" Then
                    ' An empty sill answer, no sill, or a frame on all four sides is skipped.
                    If Not (strDoorSill = "" Or strDoorSill = "No Sill" Or strDoorSill = "Frame all 4 Sides") Then
                        Dim strPartMaterial As String = ""
                        If strDoorSill.StartsWith("ADA-compiant") Or strDoorSill.EndsWith("(Fire Rated Unit)") Then
                            strPartMaterial = "Aluminum"
                        ElseIf strDoorSill.StartsWith("Oak") Or strDoorSill.StartsWith("Mahogany") Or strDoorSill = "Custom Species Wood Sill" Then
                            strPartMaterial = "Wood"
                        End If
                    End If
                End If
            ElseIf strAssemblyName = "Wood Part" Then
                ' Wood parts print only for stand-alone component-part wood parts; any other unit
                ' returns empty fields for this assembly.
                If CC_IsStandAloneComponentPartsWoodPart(MyUnit) Then
                    ' The Component Parts group supplies the wood part's own custom species text.
                    Dim grpComponentParts As QuestionGroup = MyUnit.QuestionGroups.Item("Component Parts")

                    Dim strWoodPartSpecies As String = GetQuestionCurrentBackEndValue(MyUnit, "Component Parts", "Species")
                    Dim strWoodPartCustomSpecies As String = GetSpeciesFinishColorDescription_GetCustomFreeText(grpComponentParts, "Custom WoodPart Species")
                    Dim strWoodPartFinishType As String = GetQuestionCurrentBackEndValue(MyUnit, "Component Parts", "Finish Type")
                    Dim strWoodPartColor As String = GetQuestionCurrentBackEndValue(MyUnit, "Component Parts", "Color")

                    ' The wood part species answer is the only source. No unit species or
                    ' change-species answer is used.
                    Dim strPartSpecies As String = strWoodPartSpecies
                    ' Wood parts have no "All " prefix handling; any other answer is used as is
                    ' for both sides.
                    If strPartSpecies.Contains("Interior") And strPartSpecies.Contains(" - ") And strPartSpecies.Contains("Exterior") Then
                        ' 2 different species, e.g. "Interior Mahogany - Exterior Pine"
                        If Split(strPartSpecies, " - ").Length = 2 Then
                            strBalanceOfHousePrint_Species = Trim(Replace(Split(strPartSpecies, " - ")(0), "Interior", ""))
                            strExteriorPrint_Species = Trim(Replace(Split(strPartSpecies, " - ")(1), "Exterior", ""))
                            PrintSpecies = strBalanceOfHousePrint_Species & "/" & strExteriorPrint_Species
                        End If
                    Else
                        ' Any other value, including "Custom", is used for both sides and for the
                        ' combined species.
                        strBalanceOfHousePrint_Species = strPartSpecies
                        strExteriorPrint_Species = strPartSpecies
                        PrintSpecies = strPartSpecies
                    End If
                    Dim strPartCustomSpecies As String = strWoodPartCustomSpecies
                    ' The wood part's own custom species wins, then the unit's.
                    If strPartCustomSpecies = "" Then strPartCustomSpecies = strSpeciesCustom
                    ' Example: species "Custom" with custom text "Teak" gives "Custom Teak" on
                    ' both sides.
                    If strPartCustomSpecies <> "" Then
                        If strBalanceOfHousePrint_Species = "Custom" Then
                            strBalanceOfHousePrint_Species = strBalanceOfHousePrint_Species & " " & strPartCustomSpecies
                        End If
                        If strExteriorPrint_Species = "Custom" Then
                            strExteriorPrint_Species = strExteriorPrint_Species & " " & strPartCustomSpecies
                        End If
                        If PrintSpecies.Contains("Custom") Then
                            PrintSpecies = PrintSpecies & " " & strPartCustomSpecies
                        End If
                    End If

                    Select Case strSurface
                        Case "Interior"
                            ' The wood part finish type is the finish on both surfaces, with no
                            ' fallback chain.
                            PrintFinish = strWoodPartFinishType
                            If GetSpeciesFinishColorDescription_CheckIfFinishHasColor(PrintFinish, True) = True Then
                                ' The wood part color is the color, with no fallback.
                                PrintFinishColor = strWoodPartColor
                                Select Case PrintFinishColor
                                    Case "Custom"
                                        ' Custom wood part colors carry no code, so the code is
                                        ' looked up by the name "Custom".
                                        PrintColor = strColorCustom_Int_BasicColor_EndCap_SpanSashBarColor
                                    Case "1st Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component
                                        PrintColorCode = strColorCodeCustom_Int_Component1
                                    Case "2nd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component2
                                        PrintColorCode = strColorCodeCustom_Int_Component2
                                    Case "3rd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component3
                                        PrintColorCode = strColorCodeCustom_Int_Component3
                                    Case "4th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component4
                                        PrintColorCode = strColorCodeCustom_Int_Component4
                                    Case "5th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Int_Component5
                                        PrintColorCode = strColorCodeCustom_Int_Component5
                                End Select
                            End If
                        Case "Exterior"
                            PrintFinish = strWoodPartFinishType
                            If GetSpeciesFinishColorDescription_CheckIfFinishHasColor(PrintFinish, True) = True Then
                                PrintFinishColor = strWoodPartColor
                                Select Case PrintFinishColor
                                    Case "Custom"
                                        ' Same as the interior side: the custom text with no code.
                                        PrintColor = strColorCustom_Ext_BasicColor_EndCap_SpanSashBarColor
                                    Case "1st Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component1
                                        PrintColorCode = strColorCodeCustom_Ext_Component1
                                    Case "2nd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component2
                                        PrintColorCode = strColorCodeCustom_Ext_Component2
                                    Case "3rd Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component3
                                        PrintColorCode = strColorCodeCustom_Ext_Component3
                                    Case "4th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component4
                                        PrintColorCode = strColorCodeCustom_Ext_Component4
                                    Case "5th Custom Color"
                                        PrintFinishColor = "Custom"
                                        PrintColor = strColorCustom_Ext_Component5
                                        PrintColorCode = strColorCodeCustom_Ext_Component5
                                End Select
                            End If
                    End Select

                    Select Case strSurface
                        Case "Interior"
                            ' The material is the species for the requested side.
                            PrintMaterial = strBalanceOfHousePrint_Species
                        Case "Exterior"
                            PrintMaterial = strExteriorPrint_Species
                    End Select

                End If
            End If

            ' This is built before the color-code table lookup, so Color_QA keeps the answered
            ' color name. The names built after the lookup can carry the table's name instead.
            ' Example: "Custom" with custom text "Sea Mist" gives "Custom Sea Mist".
            Dim PrintFinishColorFinish As String = PrintFinishColor
            ' The custom text is joined to the color name with a space. With no color name, the
            ' text stands alone.
            If PrintColor <> "" Then
                If PrintFinishColorFinish <> "" Then
                    PrintFinishColorFinish = PrintFinishColorFinish & " "
                End If
                PrintFinishColorFinish = PrintFinishColorFinish & PrintColor
            End If

            ' Code and abbreviation start empty. With no code, no color and a finish other than
            ' EPOXY PRIMER, both stay empty.
            Dim PrintFinishColorCode As String = ""
            Dim PrintFinishColorAbbrev As String = ""
            ' An explicit custom code wins over any lookup. The attribute lookup is skipped for
            ' interior paint and vendor finishes, so without a custom code those print with no
            ' code or abbreviation.
            If PrintColorCode <> "" Then
                PrintFinishColorCode = PrintColorCode.ToUpper
            ElseIf PrintFinishColor <> "" Then
                If Not (PrintFinish = "Interior Paint" Or PrintFinish = "Vendor Finish") Then
                    ' Both lookups use the color name, so a "Custom" color with no custom code is
                    ' looked up by the name "Custom".
                    PrintFinishColorCode = CommonConstants.PK_LookupAttribute(MyUnit, "276", "MilenixColorCode", PrintFinishColor, "-")
                    PrintFinishColorAbbrev = CommonConstants.PK_LookupAttribute(MyUnit, "276", "Char2&3", "Color", PrintFinishColor)
                End If
            ElseIf PrintFinish = "EPOXY PRIMER" Then
                ' Parts without a color take the code and abbreviation listed under the finish
                ' name. An example is an aluminum bar whose primed finish became EPOXY PRIMER.
                PrintFinishColorCode = CommonConstants.PK_LookupAttribute(MyUnit, "276", "MilenixColorCode", PrintFinish, "-")
                PrintFinishColorAbbrev = CommonConstants.PK_LookupAttribute(MyUnit, "276", "Char2&3", "Color", PrintFinish)
            End If

            ' The DW_ code and abbreviation are taken here, before the color-code table row can
            ' replace the abbreviation below. DW_ColorAbbreviation therefore keeps the
            ' attribute-lookup value, while ColorAbbreviation takes the table's.
            Dim BOHPrintFinishColorCode As String = PrintFinishColorCode
            Dim BOHPrintFinishColorAbbrev As String = PrintFinishColorAbbrev
            ' Only a custom code, or a code from a successful attribute lookup, reaches the table.
            If PrintFinishColorCode <> "" Then
                ' The row is found by the resolved code. The table is read only when a code
                ' exists.
                Dim PK_RetunrColorBM As DataTable = BOM_GetMilenixColorCodeInfo_ColorByCode(MyUnit.LibraryObject, PrintFinishColorCode)

                ' The helper may return Nothing or an empty table. Either case leaves the name and
                ' abbreviation as they were.
                If Not PK_RetunrColorBM Is Nothing Then
                    If PK_RetunrColorBM.Rows.Count > 0 Then
                        ' The Color column must exist and hold a non-null, non-empty value before
                        ' it is used.
                        If PK_RetunrColorBM.Columns.Contains("Color") AndAlso _
                            Not IsDBNull(PK_RetunrColorBM.Rows(0).Item("Color")) AndAlso _
                            PK_RetunrColorBM.Rows(0).Item("Color") <> "" Then
                            ' With an explicit custom code, the table's name replaces the
                            ' free-text custom color. Without one, it replaces the finish color
                            ' name, except for Vinyl and Glastra materials, which keep the
                            ' answered name. Only the first returned row is read.
                            If PrintColorCode <> "" Then
                                PrintColor = PK_RetunrColorBM.Rows(0).Item("Color")
                            ElseIf Not (PrintMaterial = "Vinyl" Or PrintMaterial = "Glastra") Then
                                PrintFinishColor = PK_RetunrColorBM.Rows(0).Item("Color")
                            End If
                        End If
                        ' The table's abbreviation replaces the attribute one only when it is
                        ' non-null and non-empty.
                        If PK_RetunrColorBM.Columns.Contains("Abbreviation") AndAlso _
                            Not IsDBNull(PK_RetunrColorBM.Rows(0).Item("Abbreviation")) AndAlso _
                            PK_RetunrColorBM.Rows(0).Item("Abbreviation") <> "" Then
                            PrintFinishColorAbbrev = PK_RetunrColorBM.Rows(0).Item("Abbreviation")
                        End If
                    End If
                    ' The table is disposed once its first row has been read.
                    PK_RetunrColorBM.Dispose()
                End If

            End If

            ' DW_Finish starts as the resolved finish text.
            BOHPrintFinishColorName = PrintFinish
            ' Only the DW_ finish renames "None" to "Unfinished"; Finish keeps "None".
            If BOHPrintFinishColorName = "None" Then BOHPrintFinishColorName = "Unfinished"

            ' DW_Color joins the color name, which may have been replaced by the table, with the
            ' custom text.
            PrintFinishColorName = PrintFinishColor
            If PrintColor <> "" Then
                If PrintFinishColorName <> "" Then
                    PrintFinishColorName = PrintFinishColorName & " "
                End If
                PrintFinishColorName = PrintFinishColorName & PrintColor
            End If
            ' When no color was resolved, the DW_ color falls back to the finish name, for example
            ' "Unfinished".
            If PrintFinishColorName = "" Then PrintFinishColorName = BOHPrintFinishColorName

            ' DW_ColorFinish starts from DW_Color.
            Dim BOHPrintColorFinish As String = PrintFinishColorName
            ' The finish is appended only when it differs from the color name, so a colorless part
            ' gives "Unfinished" rather than "Unfinished Unfinished". Color "White" with finish
            ' "70% Fluoropolymer" gives "White 70% Fluoropolymer".
            If Not BOHPrintFinishColorName = "" And Not BOHPrintFinishColorName = BOHPrintColorFinish Then
                If BOHPrintColorFinish <> "" Then BOHPrintColorFinish = BOHPrintColorFinish & " "
                BOHPrintColorFinish = BOHPrintColorFinish & BOHPrintFinishColorName
            End If

            ' Color is built like Color_QA, but after the table lookup. With a custom code it can
            ' read "Custom" plus the table's name, while Color_QA keeps the free text.
            Dim PrintFinishColorDescription As String = PrintFinishColor
            If PrintColor <> "" Then
                If PrintFinishColorDescription <> "" Then
                    PrintFinishColorDescription = PrintFinishColorDescription & " "
                End If
                PrintFinishColorDescription = PrintFinishColorDescription & PrintColor
            End If

            ' ColorFinish starts from Color.
            Dim PrintColorFinish As String = PrintFinishColorDescription
            ' Same rule for the non-DW field, but without the rename or the color fallback. Finish
            ' "None" with no color gives "None".
            If Not PrintFinish = "" And Not PrintFinish = PrintColorFinish Then
                If PrintColorFinish <> "" Then PrintColorFinish = PrintColorFinish & " "
                PrintColorFinish = PrintColorFinish & PrintFinish
            End If

            ' The species reported depends on the surface asked for.
            Dim BOHPrintSpecies As String = ""
            ' Any surface other than Interior or Exterior reports the combined species, for
            ' example "Mahogany/Pine".
            Select Case strSurface
                Case "Interior"
                    BOHPrintSpecies = strBalanceOfHousePrint_Species
                Case "Exterior"
                    BOHPrintSpecies = strExteriorPrint_Species
                Case Else
                    BOHPrintSpecies = PrintSpecies
            End Select

            ' This runs after every branch, so it overrides the material chosen above. For the
            ' listed hardwoods under K-Kron2, KP2 Primed or Colored Prefinish, both the reported
            ' species and the material become "Pine".
            If (strSubstitutePineVeneerOnPaintedSurfaces = "Yes") Then
                ' The species tested is the one for the requested surface, or the combined one for
                ' any other surface. A combined value such as "Oak/Pine" matches none of these.
                Select Case BOHPrintSpecies
                    Case "Oak", "White Oak", "Spanish Cedar", "Walnut", "Sapele", "Mahogany (African)", "Ash"
                        ' Only these three finishes trigger the swap. Any other finish keeps the
                        ' hardwood.
                        If PrintFinish = "K-Kron2" Or PrintFinish = "KP2 Primed" Or PrintFinish = "Colored Prefinish" Then
                            BOHPrintSpecies = "Pine"
                            PrintMaterial = "Pine"
                        End If
                End Select
            End If

            ' The DW_ fields use the renamed finish, the color with finish fallback, and the code
            ' and abbreviation from before the table lookup.
            PK_SF_ColorInfo.DW_Material = PrintMaterial
            PK_SF_ColorInfo.DW_Finish = BOHPrintFinishColorName
            PK_SF_ColorInfo.DW_Color = PrintFinishColorName
            PK_SF_ColorInfo.DW_ColorAbbreviation = BOHPrintFinishColorAbbrev
            PK_SF_ColorInfo.DW_ColorCode = BOHPrintFinishColorCode
            PK_SF_ColorInfo.DW_ColorFinish = BOHPrintColorFinish

            ' The remaining fields use the finish as resolved, the color after the table lookup
            ' and the table's abbreviation.
            PK_SF_ColorInfo.Species = BOHPrintSpecies
            PK_SF_ColorInfo.Finish = PrintFinish
            PK_SF_ColorInfo.Color = PrintFinishColorDescription
            PK_SF_ColorInfo.Color_QA = PrintFinishColorFinish
            PK_SF_ColorInfo.ColorAbbreviation = PrintFinishColorAbbrev
            PK_SF_ColorInfo.ColorCode = PrintFinishColorCode
            PK_SF_ColorInfo.ColorFinish = PrintColorFinish

            ' The base color is filled only by the series selects in the branches above. Screens,
            ' extension jambs and non-vinyl divided-lite bars clear it again before this point.
            PK_SF_ColorInfo.BaseColor = PrintBaseColor

        End If

        Return PK_SF_ColorInfo

    End Function

End Class
