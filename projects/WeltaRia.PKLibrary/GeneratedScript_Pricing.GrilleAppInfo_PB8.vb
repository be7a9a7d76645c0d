' Builds snapshot objects for the pricing script: one for a grille application and one each for a
' slab window and a glass window, holding looked-up questions, their current answers and a few
' derived numbers. Each shown constructor stores its source object first and then runs initializer
' methods in a fixed order. Every initializer returns at once when that object is Nothing, so the
' fields keep their defaults. The window initializers look up a question group on the window, fall
' back to the parent window's FindQuestion for questions still missing, and then copy each found
' question's CurrentAnswerBackendName into a string field. The slab snapshot also turns the call
' width and height into a custom-sizing code, and the glass snapshot records the series and grille
' pattern numbers.
Option Strict Off
Option Explicit On
Imports ZALDETIA.Basic.Data
Imports WeltaRia
Imports WeltaRia.ProjectRowExtensions
Imports System
Imports System.Data.OleDb
Imports System.Runtime.InteropServices.Marshal

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    Partial Private Class GrilleAppInfo_PB8

        ''' <summary>
        ''' Reads three questions straight from ga.Questions by their display names, with no group
        ''' lookup and no parent fallback, unlike the window snapshots below. It then copies each
        ''' found question's current backend answer name into its QV field. It reads the ga field,
        ''' so the constructor must assign that field before calling this method.
        ''' </summary>
        <JitInPKCachingAttribute()>
        Private Sub InitQuestions1()
            ' With no grille application there is nothing to look up, so every Q and QV field
            ' stays Nothing.
            If ga Is Nothing Then Return
            Me.Q261_ga_BarSize = ga.Questions("Bar Size")
            Me.Q262_ga_SecondBarSize = ga.Questions("Second Bar Size")
            Me.Q276_ga_BarProfileInterior = ga.Questions("Bar Profile - Interior")

            ' A question that was not found leaves its QV field at Nothing, so a Nothing answer
            ' can mean either a missing question or a Nothing answer name. The answer is read once
            ' here, so the field does not follow later changes to the question.
            If Me.Q261_ga_BarSize IsNot Nothing Then
                Me.QV261_ga_BarSizeAnswer = Me.Q261_ga_BarSize.CurrentAnswerBackendName
            End If
            If Me.Q262_ga_SecondBarSize IsNot Nothing Then
                Me.QV262_ga_SecondBarSizeAnswer = Me.Q262_ga_SecondBarSize.CurrentAnswerBackendName
            End If
            If Me.Q276_ga_BarProfileInterior IsNot Nothing Then
                Me.QV276_ga_BarProfileInteriorAnswer = Me.Q276_ga_BarProfileInterior.CurrentAnswerBackendName
            End If

        End Sub

        ''' <summary>
        ''' The argument is stored before the initializers run because each of them reads Me.ga and
        ''' returns early when it is Nothing. InitOtherFields runs before InitQuestions1.
        ''' </summary>
        <JitInPKCachingAttribute()>
        Public Sub New(ByVal ga As WeltaRia.AGrilleApp)
            Me.ga = ga
            InitOtherFields()
            InitQuestions1()
        End Sub

    End Class

    ''' <summary>
    ''' Snapshot of a slab window. It holds the series ID, a custom-sizing code worked out from the
    ''' call dimensions, and the questions from the Unit, Performance, Hardware-Accessories and
    ''' Species-Finish-Color groups together with their answers. Everything is filled once by the
    ''' constructor.
    ''' </summary>
    Private Class SlabInfo_PB8
        Public oWindow As WeltaRia.AWindow
        Public iSeriesID As Integer
        ''' <summary>
        ''' The codes are 1 when neither call size is custom, 2 when only the width is custom, 3
        ''' when only the height is custom and 4 when both are. It stays 0 when the window is
        ''' Nothing.
        ''' </summary>
        Public iCustomSizing As Integer
        ''' <summary>
        ''' Each CF_ flag here is declared right after a CFNotSet_ companion of the same suffix that
        ''' starts True, while the CF_ flag starts False as the Boolean default. A False CF_ value
        ''' therefore reads the same whether or not anything has set it, and only the companion
        ''' tells the two apart.
        ''' </summary>
        Public CFNotSet_IsSpecialRaisedPanelDoor As Boolean = True
        Public CF_IsSpecialRaisedPanelDoor As Boolean
        Public CFNotSet_IsCustomStileRailDoor As Boolean = True
        Public CF_IsCustomStileRailDoor As Boolean
        Public CFNotSet_IsFoldingDoor As Boolean = True
        Public CF_IsFoldingDoor As Boolean
        Public CFNotSet_IsSubUnitIncludedSash As Boolean = True
        Public CF_IsSubUnitIncludedSash As Boolean
        Public CFNotSet_IsMultiSlide As Boolean = True
        Public CF_IsMultiSlide As Boolean
        Public CFNotSet_IsFoldingWindow As Boolean = True
        Public CF_IsFoldingWindow As Boolean
        Public CFNotSet_IsFoldingWindowPricedAsDoor As Boolean = True
        Public CF_IsFoldingWindowPricedAsDoor As Boolean
        Public CFNotSet_Is4500 As Boolean = True
        Public CF_Is4500 As Boolean
        Public CFNotSet_IsExteriorDoor As Boolean = True
        Public CF_IsExteriorDoor As Boolean
        Public CFNotSet_IsLooseSash As Boolean = True
        Public CF_IsLooseSash As Boolean
        Public CFNotSet_IsVinyl As Boolean = True
        Public CF_IsVinyl As Boolean
        Public CFNotSet_IsVistaLuxe As Boolean = True
        Public CF_IsVistaLuxe As Boolean
        Public CFNotSet_IsCompleteUnit As Boolean = True
        Public CF_IsCompleteUnit As Boolean
        Public CFNotSet_IsCGIMyQ As Boolean = True
        Public CF_IsCGIMyQ As Boolean
        Public CFNotSet_IsSwingingDoorTransom As Boolean = True
        Public CF_IsSwingingDoorTransom As Boolean
        Public CFNotSet_TurnedOff As Boolean = True
        Public CF_TurnedOff As Boolean
        Public CFNotSet_IsCornerSection As Boolean = True
        Public CF_IsCornerSection As Boolean
        Public CFNotSet_IsLiftandSlide As Boolean = True
        Public CF_IsLiftandSlide As Boolean
        Public CFNotSet_NeedStdRadiusAdd As Boolean = True
        Public CF_NeedStdRadiusAdd As Boolean
        Public CFNotSet_IsRemodbyCustomSizeForPricingException As Boolean = True
        Public CF_IsRemodbyCustomSizeForPricingException As Boolean
        Public CFNotSet_RunNewXDPanel As Boolean = True
        Public CF_RunNewXDPanel As Boolean
        Public CFNotSet_IsCustomSizeUnit As Boolean = True
        Public CF_IsCustomSizeUnit As Boolean
        Public CFNotSet_IsRemodSize As Boolean = True
        Public CF_IsRemodSize As Boolean
        Public CFNotSet_IsComponentParts As Boolean = True
        Public CF_IsComponentParts As Boolean
        Public CFNotSet_IsPivotDoor As Boolean = True
        Public CF_IsPivotDoor As Boolean
        Public CFNotSet_IsVistaLuxeAL As Boolean = True
        Public CF_IsVistaLuxeAL As Boolean
        Public CFNotSet_IsRobbi As Boolean = True
        Public CF_IsRobbi As Boolean
        Public CFNotSet_RunCollectionPricing As Boolean = True
        Public CF_RunCollectionPricing As Boolean
        ''' <summary>
        ''' For each question there is a QuestionGroup field (GroupN_), a Question field (QN_) and
        ''' its answer-name string (QVN_). The number and the name in each field name come from the
        ''' group and question names the initializers look up.
        ''' </summary>
        Public Group4_Unit As WeltaRia.QuestionGroup
        Public Q5_Unit_Model As WeltaRia.Question
        Public QV5_Unit_ModelAnswer As String
        Public Q6_Unit_SashMaterial As WeltaRia.Question
        Public QV6_Unit_SashMaterialAnswer As String
        Public Q7_Unit_PanelStyle As WeltaRia.Question
        Public QV7_Unit_PanelStyleAnswer As String
        Public Q31_Unit_SideliteOperation As WeltaRia.Question
        Public QV31_Unit_SideliteOperationAnswer As String
        Public Q34_Unit_PricingLookup As WeltaRia.Question
        Public QV34_Unit_PricingLookupAnswer As String
        Public Q79_Unit_NominalSize As WeltaRia.Question
        Public QV79_Unit_NominalSizeAnswer As String
        Public Q89_Unit_Hinging As WeltaRia.Question
        Public QV89_Unit_HingingAnswer As String
        Public Q124_Unit_PanelGroove As WeltaRia.Question
        Public QV124_Unit_PanelGrooveAnswer As String
        Public Q127_Unit_RaisedMoulding As WeltaRia.Question
        Public QV127_Unit_RaisedMouldingAnswer As String
        Public Q187_Unit_PanelProfile As WeltaRia.Question
        Public QV187_Unit_PanelProfileAnswer As String
        Public Group94_Performance As WeltaRia.QuestionGroup
        Public Q95_Performance_Performance As WeltaRia.Question
        Public QV95_Performance_PerformanceAnswer As String
        Public Group158_HardwareAccessories As WeltaRia.QuestionGroup
        Public Q159_HardwareAccessories_BeveledPanelEdge As WeltaRia.Question
        Public QV159_HardwareAccessories_BeveledPanelEdgeAnswer As String
        Public Q164_HardwareAccessories_Mantel As WeltaRia.Question
        Public QV164_HardwareAccessories_MantelAnswer As String
        Public Group199_SpeciesFinishColor As WeltaRia.QuestionGroup
        Public Q200_SpeciesFinishColor_WireBrushedPanel As WeltaRia.Question
        Public QV200_SpeciesFinishColor_WireBrushedPanelAnswer As String

        ''' <summary>
        ''' Records the series ID and derives iCustomSizing. It finds the nearest window, starting
        ''' with this one, that has a "Call Width" dimension and asks
        ''' SharedLibrary.QnAHelpers.CustomCallSize about that window's width and height. A missing
        ''' dimension counts as custom.
        ''' </summary>
        <JitInPKCachingAttribute()>
        Private Sub InitOtherFields()
            If oWindow Is Nothing Then Return
            iSeriesID = oWindow.SeriesID
            Dim bCustomWidth As Boolean
            Dim bCustomHeight As Boolean
            Dim wWindow As WeltaRia.AWindow
            Dim oDimension As Dimension
            Dim dWidth As Dimension = Nothing
            oDimension = Nothing
            wWindow = Nothing
            Dim wTemp As WeltaRia.AWindow = oWindow
            ' Walks up ParentWindow until a call width is found or the chain ends. The height is
            ' always taken from the same window as the width and is never searched separately.
            ' Example: the slab has no call width but its parent has both, so the second pass sets
            ' wWindow to the parent with both dimensions, and the loop stops. If no ancestor has a
            ' width, wWindow ends as the topmost window and dWidth stays Nothing.
            While dWidth Is Nothing And wTemp IsNot Nothing
                wWindow = wTemp
                dWidth = wTemp.Dimensions("Call Width")
                oDimension = wTemp.Dimensions("Call Height")
                wTemp = wTemp.ParentWindow
            End While
            ' OrElse skips CustomCallSize when the dimension is missing and treats that case as
            ' custom. Both checks pass wWindow, the window where the search stopped, not
            ' necessarily the slab itself.
            bCustomWidth = (dWidth Is Nothing OrElse SharedLibrary.QnAHelpers.CustomCallSize(wWindow, dWidth))
            bCustomHeight = (oDimension Is Nothing OrElse SharedLibrary.QnAHelpers.CustomCallSize(wWindow, oDimension))
            ' Worked cases: both dimensions missing makes both flags True and gives 4. A standard
            ' width with a custom height gives 3. Both standard gives 1. The order of the branches
            ' matters because the first test must catch the case where both are custom before the
            ' single-flag tests.
            If bCustomWidth And bCustomHeight Then
                iCustomSizing = 4
            ElseIf bCustomWidth Then
                iCustomSizing = 2
            ElseIf bCustomHeight Then
                iCustomSizing = 3
            Else
                iCustomSizing = 1
            End If
        End Sub

        ''' <summary>
        ''' Fills the Unit-group questions. It looks in this window's own Unit group first, then
        ''' asks the parent window for each question still missing, and only after that reads the
        ''' answers.
        ''' </summary>
        <JitInPKCachingAttribute()>
        Private Sub InitQuestions1()
            If oWindow Is Nothing Then Return
            ' Only this window's own groups are searched here. If the window has no Unit group,
            ' every Unit question depends on the parent fallback below.
            Me.Group4_Unit = oWindow.QuestionGroups("Unit")

            If Me.Group4_Unit IsNot Nothing Then
                Me.Q5_Unit_Model = Me.Group4_Unit.Questions("Model")
                Me.Q6_Unit_SashMaterial = Me.Group4_Unit.Questions("Sash Material")
                Me.Q7_Unit_PanelStyle = Me.Group4_Unit.Questions("Panel Style")
                Me.Q31_Unit_SideliteOperation = Me.Group4_Unit.Questions("Sidelite Operation")
                Me.Q34_Unit_PricingLookup = Me.Group4_Unit.Questions("Pricing Lookup")
                Me.Q79_Unit_NominalSize = Me.Group4_Unit.Questions("Nominal Size")
                Me.Q89_Unit_Hinging = Me.Group4_Unit.Questions("Hinging")
                Me.Q124_Unit_PanelGroove = Me.Group4_Unit.Questions("Panel Groove")
                Me.Q127_Unit_RaisedMoulding = Me.Group4_Unit.Questions("Raised Moulding")
                Me.Q187_Unit_PanelProfile = Me.Group4_Unit.Questions("Panel Profile")

            End If

            ' The fallback runs only for questions still Nothing, so a question found on the
            ' window itself is never replaced by the parent's. It names both the group and the
            ' question, so a same-named question in another group is not matched.
            If oWindow.ParentWindow IsNot Nothing Then

                ' One scratch group variable is shared by every FindQuestion call in this block
                ' and reset to Nothing only once, before the first call. Its value after a call is
                ' never read here.
                Dim oTempQuestionGroup As WeltaRia.QuestionGroup = Nothing
                If Me.Q5_Unit_Model Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Unit", "Model", oTempQuestionGroup, Me.Q5_Unit_Model)
                End If

                If Me.Q6_Unit_SashMaterial Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Unit", "Sash Material", oTempQuestionGroup, Me.Q6_Unit_SashMaterial)
                End If

                If Me.Q7_Unit_PanelStyle Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Unit", "Panel Style", oTempQuestionGroup, Me.Q7_Unit_PanelStyle)
                End If

                If Me.Q31_Unit_SideliteOperation Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Unit", "Sidelite Operation", oTempQuestionGroup, Me.Q31_Unit_SideliteOperation)
                End If

                If Me.Q34_Unit_PricingLookup Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Unit", "Pricing Lookup", oTempQuestionGroup, Me.Q34_Unit_PricingLookup)
                End If

                If Me.Q79_Unit_NominalSize Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Unit", "Nominal Size", oTempQuestionGroup, Me.Q79_Unit_NominalSize)
                End If

                If Me.Q89_Unit_Hinging Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Unit", "Hinging", oTempQuestionGroup, Me.Q89_Unit_Hinging)
                End If

                If Me.Q124_Unit_PanelGroove Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Unit", "Panel Groove", oTempQuestionGroup, Me.Q124_Unit_PanelGroove)
                End If

                If Me.Q127_Unit_RaisedMoulding Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Unit", "Raised Moulding", oTempQuestionGroup, Me.Q127_Unit_RaisedMoulding)
                End If

                If Me.Q187_Unit_PanelProfile Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Unit", "Panel Profile", oTempQuestionGroup, Me.Q187_Unit_PanelProfile)
                End If

            End If

            ' Answers are read only after the parent fallback, so questions found on the parent
            ' also get their answers copied. Reordering these two steps would leave those QV
            ' fields Nothing.
            If Me.Q5_Unit_Model IsNot Nothing Then
                Me.QV5_Unit_ModelAnswer = Me.Q5_Unit_Model.CurrentAnswerBackendName
            End If
            If Me.Q6_Unit_SashMaterial IsNot Nothing Then
                Me.QV6_Unit_SashMaterialAnswer = Me.Q6_Unit_SashMaterial.CurrentAnswerBackendName
            End If
            If Me.Q7_Unit_PanelStyle IsNot Nothing Then
                Me.QV7_Unit_PanelStyleAnswer = Me.Q7_Unit_PanelStyle.CurrentAnswerBackendName
            End If
            If Me.Q31_Unit_SideliteOperation IsNot Nothing Then
                Me.QV31_Unit_SideliteOperationAnswer = Me.Q31_Unit_SideliteOperation.CurrentAnswerBackendName
            End If
            If Me.Q34_Unit_PricingLookup IsNot Nothing Then
                Me.QV34_Unit_PricingLookupAnswer = Me.Q34_Unit_PricingLookup.CurrentAnswerBackendName
            End If
            If Me.Q79_Unit_NominalSize IsNot Nothing Then
                Me.QV79_Unit_NominalSizeAnswer = Me.Q79_Unit_NominalSize.CurrentAnswerBackendName
            End If
            If Me.Q89_Unit_Hinging IsNot Nothing Then
                Me.QV89_Unit_HingingAnswer = Me.Q89_Unit_Hinging.CurrentAnswerBackendName
            End If
            If Me.Q124_Unit_PanelGroove IsNot Nothing Then
                Me.QV124_Unit_PanelGrooveAnswer = Me.Q124_Unit_PanelGroove.CurrentAnswerBackendName
            End If
            If Me.Q127_Unit_RaisedMoulding IsNot Nothing Then
                Me.QV127_Unit_RaisedMouldingAnswer = Me.Q127_Unit_RaisedMoulding.CurrentAnswerBackendName
            End If
            If Me.Q187_Unit_PanelProfile IsNot Nothing Then
                Me.QV187_Unit_PanelProfileAnswer = Me.Q187_Unit_PanelProfile.CurrentAnswerBackendName
            End If

        End Sub

        ''' <summary>
        ''' Same lookup, fallback and answer sequence as InitQuestions1, for the single question in
        ''' the Performance group. The group and the question share the name "Performance".
        ''' </summary>
        <JitInPKCachingAttribute()>
        Private Sub InitQuestions2()
            If oWindow Is Nothing Then Return
            Me.Group94_Performance = oWindow.QuestionGroups("Performance")

            If Me.Group94_Performance IsNot Nothing Then
                Me.Q95_Performance_Performance = Me.Group94_Performance.Questions("Performance")

            End If

            If oWindow.ParentWindow IsNot Nothing Then

                Dim oTempQuestionGroup As WeltaRia.QuestionGroup = Nothing
                If Me.Q95_Performance_Performance Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Performance", "Performance", oTempQuestionGroup, Me.Q95_Performance_Performance)
                End If

            End If

            If Me.Q95_Performance_Performance IsNot Nothing Then
                Me.QV95_Performance_PerformanceAnswer = Me.Q95_Performance_Performance.CurrentAnswerBackendName
            End If

        End Sub

        ''' <summary>
        ''' Same sequence for the two Hardware-Accessories questions. The hyphenated group name must
        ''' match exactly for both the direct lookup and the parent fallback.
        ''' </summary>
        <JitInPKCachingAttribute()>
        Private Sub InitQuestions3()
            If oWindow Is Nothing Then Return
            Me.Group158_HardwareAccessories = oWindow.QuestionGroups("Hardware-Accessories")

            If Me.Group158_HardwareAccessories IsNot Nothing Then
                Me.Q159_HardwareAccessories_BeveledPanelEdge = Me.Group158_HardwareAccessories.Questions("Beveled Panel Edge")
                Me.Q164_HardwareAccessories_Mantel = Me.Group158_HardwareAccessories.Questions("Mantel")

            End If

            If oWindow.ParentWindow IsNot Nothing Then

                Dim oTempQuestionGroup As WeltaRia.QuestionGroup = Nothing
                If Me.Q159_HardwareAccessories_BeveledPanelEdge Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Beveled Panel Edge", oTempQuestionGroup, Me.Q159_HardwareAccessories_BeveledPanelEdge)
                End If

                If Me.Q164_HardwareAccessories_Mantel Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Mantel", oTempQuestionGroup, Me.Q164_HardwareAccessories_Mantel)
                End If

            End If

            If Me.Q159_HardwareAccessories_BeveledPanelEdge IsNot Nothing Then
                Me.QV159_HardwareAccessories_BeveledPanelEdgeAnswer = Me.Q159_HardwareAccessories_BeveledPanelEdge.CurrentAnswerBackendName
            End If
            If Me.Q164_HardwareAccessories_Mantel IsNot Nothing Then
                Me.QV164_HardwareAccessories_MantelAnswer = Me.Q164_HardwareAccessories_Mantel.CurrentAnswerBackendName
            End If

        End Sub

        ''' <summary>
        ''' Same sequence for the one Species-Finish-Color question.
        ''' </summary>
        <JitInPKCachingAttribute()>
        Private Sub InitQuestions4()
            If oWindow Is Nothing Then Return
            Me.Group199_SpeciesFinishColor = oWindow.QuestionGroups("Species-Finish-Color")

            If Me.Group199_SpeciesFinishColor IsNot Nothing Then
                Me.Q200_SpeciesFinishColor_WireBrushedPanel = Me.Group199_SpeciesFinishColor.Questions("Wire Brushed Panel")

            End If

            If oWindow.ParentWindow IsNot Nothing Then

                Dim oTempQuestionGroup As WeltaRia.QuestionGroup = Nothing
                If Me.Q200_SpeciesFinishColor_WireBrushedPanel Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Species-Finish-Color", "Wire Brushed Panel", oTempQuestionGroup, Me.Q200_SpeciesFinishColor_WireBrushedPanel)
                End If

            End If

            If Me.Q200_SpeciesFinishColor_WireBrushedPanel IsNot Nothing Then
                Me.QV200_SpeciesFinishColor_WireBrushedPanelAnswer = Me.Q200_SpeciesFinishColor_WireBrushedPanel.CurrentAnswerBackendName
            End If

        End Sub

        ''' <summary>
        ''' Stores the window and then runs the initializers in order. InitOtherFields comes first
        ''' but does not depend on the questions, and the four question initializers each cover a
        ''' separate group. Passing Nothing yields an object with every field at its default, with
        ''' iCustomSizing at 0.
        ''' </summary>
        <JitInPKCachingAttribute()>
        Public Sub New(ByVal oWindow As WeltaRia.AWindow)
            Me.oWindow = oWindow
            InitOtherFields()
            InitQuestions1()
            InitQuestions2()
            InitQuestions3()
            InitQuestions4()
        End Sub
    End Class

    Partial Private Class GlassInfo_PB8
        ''' <summary>
        ''' Snapshot of a glass window. It holds the series ID, a grille pattern number and the
        ''' questions from the Unit and Internal Use groups with their answers.
        ''' </summary>
        Public oWindow As WeltaRia.AWindow
        Public iSeriesID As Integer
        ''' <summary>
        ''' Holds the GPI of the grille pattern found on this window or its parent. It stays 0 when
        ''' no pattern is found.
        ''' </summary>
        Public iGPI As Integer
        ''' <summary>
        ''' Unlike the slab snapshot, these CF_ flags have no CFNotSet_ companions, so each starts
        ''' False with no separate marker.
        ''' </summary>
        Public CF_IsSubUnitIncludedGrille As Boolean
        Public CF_IsComponentPartsPDLKit As Boolean
        Public CF_IsFieldService As Boolean
        Public CF_IsSubUnitIncludedComponentParts As Boolean
        Public CF_IsCornerSection As Boolean
        Public CF_IsExteriorDoor As Boolean
        Public CF_IsSubUnitIncludedSash As Boolean
        Public CF_IsComponentParts As Boolean
        Public CF_IsVinyl As Boolean
        Public CF_RunNewGlass As Boolean
        Public CF_IsComponentPartKit As Boolean
        Public CF_IsLooseGlass As Boolean
        Public CF_IsLooseGrille As Boolean
        Public CF_IsLooseScreen As Boolean
        Public CF_IsSpringScreenConversionKit As Boolean
        Public CF_IsSlidingDoorTransom As Boolean
        Public CF_IsSlidingDoor As Boolean
        Public CF_TurnedOff As Boolean
        Public CF_IsVistaLuxe As Boolean
        Public CF_IsSubUnitIncludedGlass As Boolean
        Public CF_IsCGIMyQ As Boolean
        Public CF_IsCompleteUnit As Boolean
        Public CF_IsLooseSash As Boolean
        Public CF_IsLooseCombination As Boolean
        Public CF_IsNewKDoorPanels As Boolean
        Public CF_IsStandAloneComponentPartsGlass As Boolean
        Public CF_UnitNotAvailableWithGlass As Boolean
        Public CF_InsulatedGlassUnit As Boolean
        Public CF_IsTripleGlazed As Boolean
        Public CF_IsLooseFrame As Boolean
        Public CF_IsVivante As Boolean
        Public CF_IsForgent As Boolean
        Public CF_Is4500 As Boolean
        Public CF_IsFSCSlidingDoor As Boolean
        Public CF_IsFSCSlidingDoorTransom As Boolean
        ''' <summary>
        ''' Group, question and answer-name fields follow the same numbered pattern as in the slab
        ''' snapshot.
        ''' </summary>
        Public Group40_Unit As WeltaRia.QuestionGroup
        Public Q41_Unit_ComponentPart As WeltaRia.Question
        Public QV41_Unit_ComponentPartAnswer As String
        Public Q44_Unit_ReplacementComponentPart As WeltaRia.Question
        Public QV44_Unit_ReplacementComponentPartAnswer As String
        Public Q80_Unit_Model As WeltaRia.Question
        Public QV80_Unit_ModelAnswer As String
        Public Q83_Unit_PricingLookup As WeltaRia.Question
        Public QV83_Unit_PricingLookupAnswer As String
        Public Q185_Unit_FrameType As WeltaRia.Question
        Public QV185_Unit_FrameTypeAnswer As String
        Public Q189_Unit_PanelStyle As WeltaRia.Question
        Public QV189_Unit_PanelStyleAnswer As String
        Public Group42_InternalUse As WeltaRia.QuestionGroup
        Public Q43_InternalUse_Chargeable As WeltaRia.Question
        Public QV43_InternalUse_ChargeableAnswer As String
        Public Group81_Glass As WeltaRia.QuestionGroup
        Public Q82_Glass_GlazingBead As WeltaRia.Question
        Public QV82_Glass_GlazingBeadAnswer As String
        Public Q194_Glass_HighAltitude As WeltaRia.Question
        Public QV194_Glass_HighAltitudeAnswer As String
        Public Q195_Glass_LaminateColorGlassTint As WeltaRia.Question
        Public QV195_Glass_LaminateColorGlassTintAnswer As String
        Public Q196_Glass_GlassSpacer As WeltaRia.Question
        Public QV196_Glass_GlassSpacerAnswer As String
        Public Q277_Glass_Glass As WeltaRia.Question
        Public QV277_Glass_GlassAnswer As String
        Public Group90_Performance As WeltaRia.QuestionGroup
        Public Q91_Performance_Performance As WeltaRia.Question
        Public QV91_Performance_PerformanceAnswer As String
        Public Group130_HardwareAccessories As WeltaRia.QuestionGroup
        Public Q131_HardwareAccessories_CrankCoverandHandle As WeltaRia.Question
        Public QV131_HardwareAccessories_CrankCoverandHandleAnswer As String
        Public Q132_HardwareAccessories_HardwareColor As WeltaRia.Question
        Public QV132_HardwareAccessories_HardwareColorAnswer As String
        ''' <summary>
        ''' A dimension field with its own answer string, kept alongside the question fields.
        ''' </summary>
        Public D190_ModifyStilesandRails As WeltaRia.Dimension
        Public DV190_ModifyStilesandRailsAnswer As String

        ''' <summary>
        ''' Copies the series ID and takes the GPI from the grille pattern that
        ''' GetGrillePatternFromThisOrParent returns, so the search of this window or its parent
        ''' happens inside that call rather than in a loop here.
        ''' </summary>
        <JitInPKCachingAttribute()>
        Private Sub InitOtherFields()
            If oWindow Is Nothing Then Return
            iSeriesID = oWindow.SeriesID
            Dim oGPI As WeltaRia.AGrillePattern = oWindow.GetGrillePatternFromThisOrParent()
            ' A Nothing pattern is skipped, which leaves iGPI at 0 instead of throwing.
            If oGPI IsNot Nothing Then
                iGPI = oGPI.GPI
            End If
        End Sub

        ''' <summary>
        ''' Fills the Unit-group questions with the same sequence used for slabs: own group first,
        ''' then the parent fallback for missing ones, then the answers.
        ''' </summary>
        <JitInPKCachingAttribute()>
        Private Sub InitQuestions1()
            If oWindow Is Nothing Then Return
            Me.Group40_Unit = oWindow.QuestionGroups("Unit")

            If Me.Group40_Unit IsNot Nothing Then
                Me.Q41_Unit_ComponentPart = Me.Group40_Unit.Questions("Component Part")
                Me.Q44_Unit_ReplacementComponentPart = Me.Group40_Unit.Questions("Replacement Component Part")
                Me.Q80_Unit_Model = Me.Group40_Unit.Questions("Model")
                Me.Q83_Unit_PricingLookup = Me.Group40_Unit.Questions("Pricing Lookup")
                Me.Q185_Unit_FrameType = Me.Group40_Unit.Questions("Frame Type")
                Me.Q189_Unit_PanelStyle = Me.Group40_Unit.Questions("Panel Style")

            End If

            ' This block is skipped when the window has no parent, so a top-level window keeps
            ' Nothing for any question its own Unit group lacks.
            If oWindow.ParentWindow IsNot Nothing Then

                Dim oTempQuestionGroup As WeltaRia.QuestionGroup = Nothing
                If Me.Q41_Unit_ComponentPart Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Unit", "Component Part", oTempQuestionGroup, Me.Q41_Unit_ComponentPart)
                End If

                If Me.Q44_Unit_ReplacementComponentPart Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Unit", "Replacement Component Part", oTempQuestionGroup, Me.Q44_Unit_ReplacementComponentPart)
                End If

                If Me.Q80_Unit_Model Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Unit", "Model", oTempQuestionGroup, Me.Q80_Unit_Model)
                End If

                If Me.Q83_Unit_PricingLookup Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Unit", "Pricing Lookup", oTempQuestionGroup, Me.Q83_Unit_PricingLookup)
                End If

                If Me.Q185_Unit_FrameType Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Unit", "Frame Type", oTempQuestionGroup, Me.Q185_Unit_FrameType)
                End If

                If Me.Q189_Unit_PanelStyle Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Unit", "Panel Style", oTempQuestionGroup, Me.Q189_Unit_PanelStyle)
                End If

            End If

            ' Placed after the fallback so parent-found questions also get their answer names. A
            ' question still missing leaves its QV field Nothing.
            If Me.Q41_Unit_ComponentPart IsNot Nothing Then
                Me.QV41_Unit_ComponentPartAnswer = Me.Q41_Unit_ComponentPart.CurrentAnswerBackendName
            End If
            If Me.Q44_Unit_ReplacementComponentPart IsNot Nothing Then
                Me.QV44_Unit_ReplacementComponentPartAnswer = Me.Q44_Unit_ReplacementComponentPart.CurrentAnswerBackendName
            End If
            If Me.Q80_Unit_Model IsNot Nothing Then
                Me.QV80_Unit_ModelAnswer = Me.Q80_Unit_Model.CurrentAnswerBackendName
            End If
            If Me.Q83_Unit_PricingLookup IsNot Nothing Then
                Me.QV83_Unit_PricingLookupAnswer = Me.Q83_Unit_PricingLookup.CurrentAnswerBackendName
            End If
            If Me.Q185_Unit_FrameType IsNot Nothing Then
                Me.QV185_Unit_FrameTypeAnswer = Me.Q185_Unit_FrameType.CurrentAnswerBackendName
            End If
            If Me.Q189_Unit_PanelStyle IsNot Nothing Then
                Me.QV189_Unit_PanelStyleAnswer = Me.Q189_Unit_PanelStyle.CurrentAnswerBackendName
            End If

        End Sub

        ''' <summary>
        ''' Same sequence for the Chargeable question in the Internal Use group. A question found
        ''' only on the parent still gets its answer copied because the answer step runs last.
        ''' </summary>
        <JitInPKCachingAttribute()>
        Private Sub InitQuestions2()
            If oWindow Is Nothing Then Return
            Me.Group42_InternalUse = oWindow.QuestionGroups("Internal Use")

            If Me.Group42_InternalUse IsNot Nothing Then
                Me.Q43_InternalUse_Chargeable = Me.Group42_InternalUse.Questions("Chargeable")

            End If

            If oWindow.ParentWindow IsNot Nothing Then

                Dim oTempQuestionGroup As WeltaRia.QuestionGroup = Nothing
                If Me.Q43_InternalUse_Chargeable Is Nothing Then
                    oWindow.ParentWindow.FindQuestion("Internal Use", "Chargeable", oTempQuestionGroup, Me.Q43_InternalUse_Chargeable)
                End If

            End If

            If Me.Q43_InternalUse_Chargeable IsNot Nothing Then
                Me.QV43_InternalUse_ChargeableAnswer = Me.Q43_InternalUse_Chargeable.CurrentAnswerBackendName
            End If

        End Sub

    End Class
End Class
