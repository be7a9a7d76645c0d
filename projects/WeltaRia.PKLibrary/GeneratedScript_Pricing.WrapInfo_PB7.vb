' Captures the questionnaire answers of one wrapping item, and holds per-item and per-mull flag
' slots, inside the pricing class. WrapInfo_PB7's constructor first stores the wrapping. It then
' finds the Casing-Jambs-Trim and Miscellaneous question groups by name, keeps each question it
' finds, and reads each answer into a matching QV field. Every lookup is guarded, so a missing
' wrapping, group or question leaves its fields at their defaults instead of throwing.
' MullInfo_PB7 keeps only a mull reference and its own set of CFNotSet_/CF_ flag pairs.
Option Strict Off
Option Explicit On

Imports ZALDETIA.DataAccessInterface
Imports WeltaRia.PKLibrary.Tables
Imports ZALDETIA.DatabaseAccessLayer
Imports WeltaRia

Imports ZALDETIA.Interface

Partial Public Class GeneratedScript_Pricing
	Inherits WeltaRia.PKLibrary.NonCS_Pricing


       ''' <summary>
       ''' Per-wrapping record of questions and their answers, filled entirely by the constructor.
       ''' It is Private and nested, so only GeneratedScript_Pricing can create or read it, and its
       ''' public fields are read directly with no accessors.
       ''' </summary>
       Private Class WrapInfo_PB7
           ''' <summary>
           ''' Every question lookup starts here. When this is Nothing, both InitQuestions methods
           ''' return at once and all Q and QV fields keep their declared defaults.
           ''' </summary>
           Public oWrap As WeltaRia.AVSAWrapping

           ''' <summary>
           ''' Each pair below follows one pattern: the CFNotSet_ flag starts True and the CF_ value
           ''' starts at the Boolean default False. The value alone cannot tell a computed False
           ''' from one never assigned, so read the flag first. This class never assigns either
           ''' field after construction.
           ''' </summary>
           Public CFNotSet_IsVinyl As Boolean = True
           Public CF_IsVinyl As Boolean

           Public CFNotSet_IsCasementBay As Boolean = True
           Public CF_IsCasementBay As Boolean

           Public CFNotSet_IsStandardSizeBay As Boolean = True
           Public CF_IsStandardSizeBay As Boolean

           Public CFNotSet_IsComponentParts As Boolean = True
           Public CF_IsComponentParts As Boolean

           Public CFNotSet_IsCasementBow As Boolean = True
           Public CF_IsCasementBow As Boolean

           Public CFNotSet_IsStandardSizeBow As Boolean = True
           Public CF_IsStandardSizeBow As Boolean

           Public CFNotSet_IsDoubleHungBay As Boolean = True
           Public CF_IsDoubleHungBay As Boolean

           Public CFNotSet_IsSingleHungBay As Boolean = True
           Public CF_IsSingleHungBay As Boolean

           Public CFNotSet_UseFormulaBasedPricing As Boolean = True
           Public CF_UseFormulaBasedPricing As Boolean

           Public CFNotSet_IsStandAloneComponentPartsWoodPart As Boolean = True
           Public CF_IsStandAloneComponentPartsWoodPart As Boolean

           Public CFNotSet_IsSubUnitIncludedComponentParts As Boolean = True
           Public CF_IsSubUnitIncludedComponentParts As Boolean

           Public CFNotSet_IsComponentPartsExtCasing As Boolean = True
           Public CF_IsComponentPartsExtCasing As Boolean

           Public CFNotSet_IsCompleteUnit As Boolean = True
           Public CF_IsCompleteUnit As Boolean

           Public CFNotSet_IsLooseFrame As Boolean = True
           Public CF_IsLooseFrame As Boolean

           Public CFNotSet_IsBowBay As Boolean = True
           Public CF_IsBowBay As Boolean

           Public CFNotSet_IsBay As Boolean = True
           Public CF_IsBay As Boolean

           Public CFNotSet_IsVivante As Boolean = True
           Public CF_IsVivante As Boolean

           Public CFNotSet_Is4500 As Boolean = True
           Public CF_Is4500 As Boolean

           Public CFNotSet_IsFSCSlidingDoor As Boolean = True
           Public CF_IsFSCSlidingDoor As Boolean

           Public CFNotSet_IsFSCSlidingDoorTransom As Boolean = True
           Public CF_IsFSCSlidingDoorTransom As Boolean

           Public CFNotSet_IsSashKit As Boolean = True
           Public CF_IsSashKit As Boolean

           Public CFNotSet_IsCGIMyQ As Boolean = True
           Public CF_IsCGIMyQ As Boolean

           Public CFNotSet_IsSubUnitIncludedFrame As Boolean = True
           Public CF_IsSubUnitIncludedFrame As Boolean

           Public CFNotSet_IsComponentPartsIntCasing As Boolean = True
           Public CF_IsComponentPartsIntCasing As Boolean

           Public CFNotSet_IsLatitude As Boolean = True
           Public CF_IsLatitude As Boolean

           Public CFNotSet_ExtJambPriceRequired As Boolean = True
           Public CF_ExtJambPriceRequired As Boolean

           Public CFNotSet_IsMultiWideTiltTurn As Boolean = True
           Public CF_IsMultiWideTiltTurn As Boolean

           Public CFNotSet_IsComponentPartsExtensionJambs As Boolean = True
           Public CF_IsComponentPartsExtensionJambs As Boolean

           Public CFNotSet_IsForgent As Boolean = True
           Public CF_IsForgent As Boolean

           Public CFNotSet_TurnedOff As Boolean = True
           Public CF_TurnedOff As Boolean

           Public CFNotSet_IsWindquest As Boolean = True
           Public CF_IsWindquest As Boolean

           Public CFNotSet_IsLooseGlass As Boolean = True
           Public CF_IsLooseGlass As Boolean

           Public CFNotSet_IsMultiSlide As Boolean = True
           Public CF_IsMultiSlide As Boolean

           Public CFNotSet_RunCollectionPricing As Boolean = True
           Public CF_RunCollectionPricing As Boolean

           Public CFNotSet_IsVistaLuxeAL As Boolean = True
           Public CF_IsVistaLuxeAL As Boolean

           ''' <summary>
           ''' Each Qn field holds the Question found by name, and each QVn field holds its answer
           ''' as read below. A QV string stays Nothing when its wrapping, group or question was not
           ''' found.
           ''' </summary>
           Public Group8_CasingJambsTrim As WeltaRia.QuestionGroup
           Public Q9_CasingJambsTrim_HeadandSeatBoard As WeltaRia.Question
           Public QV9_CasingJambsTrim_HeadandSeatBoardAnswer As String
           Public Q13_CasingJambsTrim_InsulatedPlatform As WeltaRia.Question
           Public QV13_CasingJambsTrim_InsulatedPlatformAnswer As String
           Public Q14_CasingJambsTrim_SupportBrackets As WeltaRia.Question
           Public QV14_CasingJambsTrim_SupportBracketsAnswer As String
           Public Q15_CasingJambsTrim_CableSupport As WeltaRia.Question
           Public QV15_CasingJambsTrim_CableSupportAnswer As String
           Public Q52_CasingJambsTrim_BackBevel As WeltaRia.Question
           Public QV52_CasingJambsTrim_BackBevelAnswer As String
           Public Q97_CasingJambsTrim_DoorSillColor As WeltaRia.Question
           Public QV97_CasingJambsTrim_DoorSillColorAnswer As String
           Public Q98_CasingJambsTrim_FloorSillColor As WeltaRia.Question
           Public QV98_CasingJambsTrim_FloorSillColorAnswer As String
           Public Q99_CasingJambsTrim_DoorSill As WeltaRia.Question
           Public QV99_CasingJambsTrim_DoorSillAnswer As String
           ''' <summary>
           ''' This question is read through CurrentFloatValue rather than CurrentAnswerBackendName,
           ''' so its value goes into the Single below, not into a string.
           ''' </summary>
           Public Q100_CasingJambsTrim_JambDepthFreeNumeric As WeltaRia.Question
           ''' <summary>
           ''' -1 means the depth was never read (no wrapping, group or question), which keeps it
           ''' apart from a real reading of 0. Code comparing depths should test for -1 first.
           ''' </summary>
           Public QV100_CasingJambsTrim_JambDepthFloatValue As Single = -1
           Public Q101_CasingJambsTrim_ReinforcedSill As WeltaRia.Question
           Public QV101_CasingJambsTrim_ReinforcedSillAnswer As String
           Public Q202_CasingJambsTrim_BackPrimingofFrame As WeltaRia.Question
           Public QV202_CasingJambsTrim_BackPrimingofFrameAnswer As String
           Public Q203_CasingJambsTrim_BackPrimingofCasing As WeltaRia.Question
           Public QV203_CasingJambsTrim_BackPrimingofCasingAnswer As String
           Public Q244_CasingJambsTrim_ExteriorCasingAccessories As WeltaRia.Question
           Public QV244_CasingJambsTrim_ExteriorCasingAccessoriesAnswer As String
           Public Q248_CasingJambsTrim_KerfJambs As WeltaRia.Question
           Public QV248_CasingJambsTrim_KerfJambsAnswer As String
           Public Q249_CasingJambsTrim_WideBlindStop As WeltaRia.Question
           Public QV249_CasingJambsTrim_WideBlindStopAnswer As String
           Public Q250_CasingJambsTrim_BackBand As WeltaRia.Question
           Public QV250_CasingJambsTrim_BackBandAnswer As String
           Public Q251_CasingJambsTrim_SillNosing As WeltaRia.Question
           Public QV251_CasingJambsTrim_SillNosingAnswer As String
           Public Q252_CasingJambsTrim_InteriorCasingAccessories As WeltaRia.Question
           Public QV252_CasingJambsTrim_InteriorCasingAccessoriesAnswer As String
           Public Q253_CasingJambsTrim_InstallationMethod As WeltaRia.Question
           Public QV253_CasingJambsTrim_InstallationMethodAnswer As String
           Public Q254_CasingJambsTrim_FrameExtension As WeltaRia.Question
           Public QV254_CasingJambsTrim_FrameExtensionAnswer As String
           Public Q255_CasingJambsTrim_PrepBrickmouldforJchannel As WeltaRia.Question
           Public QV255_CasingJambsTrim_PrepBrickmouldforJchannelAnswer As String
           Public Q256_CasingJambsTrim_ShipFactoryMulledMullCoversLoose As WeltaRia.Question
           Public QV256_CasingJambsTrim_ShipFactoryMulledMullCoversLooseAnswer As String
           Public Q257_CasingJambsTrim_JambsApplied As WeltaRia.Question
           Public QV257_CasingJambsTrim_JambsAppliedAnswer As String
           Public Q259_CasingJambsTrim_JambsExact As WeltaRia.Question
           Public QV259_CasingJambsTrim_JambsExactAnswer As String
           Public Q260_CasingJambsTrim_OffsetJambs As WeltaRia.Question
           Public QV260_CasingJambsTrim_OffsetJambsAnswer As String
           Public Q263_CasingJambsTrim_DripCap As WeltaRia.Question
           Public QV263_CasingJambsTrim_DripCapAnswer As String
           Public Q281_CasingJambsTrim_Standoff As WeltaRia.Question
           Public QV281_CasingJambsTrim_StandoffAnswer As String
           Public Q282_CasingJambsTrim_DisplayUnit As WeltaRia.Question
           Public QV282_CasingJambsTrim_DisplayUnitAnswer As String

           ''' <summary>
           ''' The second group is filled by InitQuestions2 on its own, so one group being absent
           ''' does not affect the other.
           ''' </summary>
           Public Group265_Miscellaneous As WeltaRia.QuestionGroup
           Public Q266_Miscellaneous_Scooter As WeltaRia.Question
           Public QV266_Miscellaneous_ScooterAnswer As String
           Public Q269_Miscellaneous_AdditionalMullGroupNotes As WeltaRia.Question
           Public QV269_Miscellaneous_AdditionalMullGroupNotesAnswer As String
           Public Q284_Miscellaneous_RequestRushforthisItem As WeltaRia.Question
           Public QV284_Miscellaneous_RequestRushforthisItemAnswer As String

           ''' <summary>
           ''' Fills the Casing-Jambs-Trim fields in two passes: first find every question in the
           ''' group, then read each answer. The passes must stay in this order, because the answer
           ''' reads test the Q fields that the first pass sets.
           ''' </summary>
           <JitInPKCaching()>
           Private Sub InitQuestions1()
               ' An early exit leaves every field of this group at its declared default: Nothing
               ' for references and strings, and -1 for the jamb depth.
               If oWrap Is Nothing Then
                   Return
               End If

               ' Groups are found by name, so this string must match the key the wrapping's group
               ' collection uses. If the name no longer matches, every field in this group keeps
               ' its default.
               Group8_CasingJambsTrim = oWrap.QuestionGroups("Casing-Jambs-Trim")
               ' Without this guard, a missing group would throw on the first Questions call. With
               ' it, all 28 question fields stay Nothing and the second pass skips each of them.
               If Not Group8_CasingJambsTrim Is Nothing Then
                   ' These assignments only store question references from the same group
                   ' instance; no answer is read until the second pass.
                   Q9_CasingJambsTrim_HeadandSeatBoard = Group8_CasingJambsTrim.Questions("Head and Seat Board")
                   Q13_CasingJambsTrim_InsulatedPlatform = Group8_CasingJambsTrim.Questions("Insulated Platform")
                   Q14_CasingJambsTrim_SupportBrackets = Group8_CasingJambsTrim.Questions("Support Brackets")
                   Q15_CasingJambsTrim_CableSupport = Group8_CasingJambsTrim.Questions("Cable Support")
                   Q52_CasingJambsTrim_BackBevel = Group8_CasingJambsTrim.Questions("Back Bevel")
                   Q97_CasingJambsTrim_DoorSillColor = Group8_CasingJambsTrim.Questions("Door Sill Color")
                   Q98_CasingJambsTrim_FloorSillColor = Group8_CasingJambsTrim.Questions("Floor Sill Color")
                   Q99_CasingJambsTrim_DoorSill = Group8_CasingJambsTrim.Questions("Door Sill")
                   Q100_CasingJambsTrim_JambDepthFreeNumeric = Group8_CasingJambsTrim.Questions("Jamb Depth")
                   Q101_CasingJambsTrim_ReinforcedSill = Group8_CasingJambsTrim.Questions("Reinforced Sill")
                   Q202_CasingJambsTrim_BackPrimingofFrame = Group8_CasingJambsTrim.Questions("Back Priming of Frame")
                   Q203_CasingJambsTrim_BackPrimingofCasing = Group8_CasingJambsTrim.Questions("Back Priming of Casing")
                   Q244_CasingJambsTrim_ExteriorCasingAccessories = Group8_CasingJambsTrim.Questions("Exterior Casing/Accessories")
                   Q248_CasingJambsTrim_KerfJambs = Group8_CasingJambsTrim.Questions("Kerf Jambs")
                   Q249_CasingJambsTrim_WideBlindStop = Group8_CasingJambsTrim.Questions("Wide Blind Stop")
                   Q250_CasingJambsTrim_BackBand = Group8_CasingJambsTrim.Questions("Back Band")
                   Q251_CasingJambsTrim_SillNosing = Group8_CasingJambsTrim.Questions("Sill Nosing")
                   Q252_CasingJambsTrim_InteriorCasingAccessories = Group8_CasingJambsTrim.Questions("Interior Casing/Accessories")
                   Q253_CasingJambsTrim_InstallationMethod = Group8_CasingJambsTrim.Questions("Installation Method")
                   Q254_CasingJambsTrim_FrameExtension = Group8_CasingJambsTrim.Questions("Frame Extension")
                   Q255_CasingJambsTrim_PrepBrickmouldforJchannel = Group8_CasingJambsTrim.Questions("Prep Brickmould for J-channel")
                   ' Lookup keys contain punctuation, such as the hyphen above and the comma here,
                   ' so they must be kept exactly as written when edited.
                   Q256_CasingJambsTrim_ShipFactoryMulledMullCoversLoose = Group8_CasingJambsTrim.Questions("Ship Factory Mulled, Mull Covers Loose")
                   Q257_CasingJambsTrim_JambsApplied = Group8_CasingJambsTrim.Questions("Jambs Applied")
                   Q259_CasingJambsTrim_JambsExact = Group8_CasingJambsTrim.Questions("Jambs Exact")
                   Q260_CasingJambsTrim_OffsetJambs = Group8_CasingJambsTrim.Questions("Offset Jambs")
                   Q263_CasingJambsTrim_DripCap = Group8_CasingJambsTrim.Questions("Drip Cap")
                   Q281_CasingJambsTrim_Standoff = Group8_CasingJambsTrim.Questions("Standoff")
                   ' Last lookup of the first pass. Adding a question to this group needs a Q and
                   ' QV field pair, a lookup in this block, and a guarded read in the second pass.
                   Q282_CasingJambsTrim_DisplayUnit = Group8_CasingJambsTrim.Questions("Display Unit")
               End If

               ' Each answer is read only when its own question was found, so one missing question
               ' leaves only its own QV field at Nothing. Answers are read once, here, and this
               ' class does not refresh them afterwards.
               If Not Q9_CasingJambsTrim_HeadandSeatBoard Is Nothing Then
                   QV9_CasingJambsTrim_HeadandSeatBoardAnswer = Q9_CasingJambsTrim_HeadandSeatBoard.CurrentAnswerBackendName
               End If

               If Not Q13_CasingJambsTrim_InsulatedPlatform Is Nothing Then
                   QV13_CasingJambsTrim_InsulatedPlatformAnswer = Q13_CasingJambsTrim_InsulatedPlatform.CurrentAnswerBackendName
               End If

               If Not Q14_CasingJambsTrim_SupportBrackets Is Nothing Then
                   QV14_CasingJambsTrim_SupportBracketsAnswer = Q14_CasingJambsTrim_SupportBrackets.CurrentAnswerBackendName
               End If

               If Not Q15_CasingJambsTrim_CableSupport Is Nothing Then
                   QV15_CasingJambsTrim_CableSupportAnswer = Q15_CasingJambsTrim_CableSupport.CurrentAnswerBackendName
               End If

               If Not Q52_CasingJambsTrim_BackBevel Is Nothing Then
                   QV52_CasingJambsTrim_BackBevelAnswer = Q52_CasingJambsTrim_BackBevel.CurrentAnswerBackendName
               End If

               If Not Q97_CasingJambsTrim_DoorSillColor Is Nothing Then
                   QV97_CasingJambsTrim_DoorSillColorAnswer = Q97_CasingJambsTrim_DoorSillColor.CurrentAnswerBackendName
               End If

               If Not Q98_CasingJambsTrim_FloorSillColor Is Nothing Then
                   QV98_CasingJambsTrim_FloorSillColorAnswer = Q98_CasingJambsTrim_FloorSillColor.CurrentAnswerBackendName
               End If

               If Not Q99_CasingJambsTrim_DoorSill Is Nothing Then
                   QV99_CasingJambsTrim_DoorSillAnswer = Q99_CasingJambsTrim_DoorSill.CurrentAnswerBackendName
               End If

               ' Example: if the group exists but has no Jamb Depth question, this branch is
               ' skipped and the field keeps -1. If the question exists, whatever
               ' CurrentFloatValue returns, including 0, replaces the -1.
               If Not Q100_CasingJambsTrim_JambDepthFreeNumeric Is Nothing Then
                   QV100_CasingJambsTrim_JambDepthFloatValue = Q100_CasingJambsTrim_JambDepthFreeNumeric.CurrentFloatValue
               End If

               If Not Q101_CasingJambsTrim_ReinforcedSill Is Nothing Then
                   QV101_CasingJambsTrim_ReinforcedSillAnswer = Q101_CasingJambsTrim_ReinforcedSill.CurrentAnswerBackendName
               End If

               If Not Q202_CasingJambsTrim_BackPrimingofFrame Is Nothing Then
                   QV202_CasingJambsTrim_BackPrimingofFrameAnswer = Q202_CasingJambsTrim_BackPrimingofFrame.CurrentAnswerBackendName
               End If

               If Not Q203_CasingJambsTrim_BackPrimingofCasing Is Nothing Then
                   QV203_CasingJambsTrim_BackPrimingofCasingAnswer = Q203_CasingJambsTrim_BackPrimingofCasing.CurrentAnswerBackendName
               End If

               If Not Q244_CasingJambsTrim_ExteriorCasingAccessories Is Nothing Then
                   QV244_CasingJambsTrim_ExteriorCasingAccessoriesAnswer = Q244_CasingJambsTrim_ExteriorCasingAccessories.CurrentAnswerBackendName
               End If

               If Not Q248_CasingJambsTrim_KerfJambs Is Nothing Then
                   QV248_CasingJambsTrim_KerfJambsAnswer = Q248_CasingJambsTrim_KerfJambs.CurrentAnswerBackendName
               End If

               If Not Q249_CasingJambsTrim_WideBlindStop Is Nothing Then
                   QV249_CasingJambsTrim_WideBlindStopAnswer = Q249_CasingJambsTrim_WideBlindStop.CurrentAnswerBackendName
               End If

               If Not Q250_CasingJambsTrim_BackBand Is Nothing Then
                   QV250_CasingJambsTrim_BackBandAnswer = Q250_CasingJambsTrim_BackBand.CurrentAnswerBackendName
               End If

               If Not Q251_CasingJambsTrim_SillNosing Is Nothing Then
                   QV251_CasingJambsTrim_SillNosingAnswer = Q251_CasingJambsTrim_SillNosing.CurrentAnswerBackendName
               End If

               If Not Q252_CasingJambsTrim_InteriorCasingAccessories Is Nothing Then
                   QV252_CasingJambsTrim_InteriorCasingAccessoriesAnswer = Q252_CasingJambsTrim_InteriorCasingAccessories.CurrentAnswerBackendName
               End If

               If Not Q253_CasingJambsTrim_InstallationMethod Is Nothing Then
                   QV253_CasingJambsTrim_InstallationMethodAnswer = Q253_CasingJambsTrim_InstallationMethod.CurrentAnswerBackendName
               End If

               If Not Q254_CasingJambsTrim_FrameExtension Is Nothing Then
                   QV254_CasingJambsTrim_FrameExtensionAnswer = Q254_CasingJambsTrim_FrameExtension.CurrentAnswerBackendName
               End If

               If Not Q255_CasingJambsTrim_PrepBrickmouldforJchannel Is Nothing Then
                   QV255_CasingJambsTrim_PrepBrickmouldforJchannelAnswer = Q255_CasingJambsTrim_PrepBrickmouldforJchannel.CurrentAnswerBackendName
               End If

               If Not Q256_CasingJambsTrim_ShipFactoryMulledMullCoversLoose Is Nothing Then
                   QV256_CasingJambsTrim_ShipFactoryMulledMullCoversLooseAnswer = Q256_CasingJambsTrim_ShipFactoryMulledMullCoversLoose.CurrentAnswerBackendName
               End If

               If Not Q257_CasingJambsTrim_JambsApplied Is Nothing Then
                   QV257_CasingJambsTrim_JambsAppliedAnswer = Q257_CasingJambsTrim_JambsApplied.CurrentAnswerBackendName
               End If

               If Not Q259_CasingJambsTrim_JambsExact Is Nothing Then
                   QV259_CasingJambsTrim_JambsExactAnswer = Q259_CasingJambsTrim_JambsExact.CurrentAnswerBackendName
               End If

               If Not Q260_CasingJambsTrim_OffsetJambs Is Nothing Then
                   QV260_CasingJambsTrim_OffsetJambsAnswer = Q260_CasingJambsTrim_OffsetJambs.CurrentAnswerBackendName
               End If

               If Not Q263_CasingJambsTrim_DripCap Is Nothing Then
                   QV263_CasingJambsTrim_DripCapAnswer = Q263_CasingJambsTrim_DripCap.CurrentAnswerBackendName
               End If

               If Not Q281_CasingJambsTrim_Standoff Is Nothing Then
                   QV281_CasingJambsTrim_StandoffAnswer = Q281_CasingJambsTrim_Standoff.CurrentAnswerBackendName
               End If

               If Not Q282_CasingJambsTrim_DisplayUnit Is Nothing Then
                   QV282_CasingJambsTrim_DisplayUnitAnswer = Q282_CasingJambsTrim_DisplayUnit.CurrentAnswerBackendName
               End If
           End Sub

           ''' <summary>
           ''' Uses the same two-pass pattern as InitQuestions1 for the three Miscellaneous
           ''' questions. It checks oWrap itself, so it does not rely on the first method having
           ''' run.
           ''' </summary>
           <JitInPKCaching()>
           Private Sub InitQuestions2()
               ' Same early exit as InitQuestions1; all Miscellaneous fields then stay Nothing.
               If oWrap Is Nothing Then
                   Return
               End If

               ' A separate lookup, so a missing Casing-Jambs-Trim group does not stop these
               ' fields from being filled.
               Group265_Miscellaneous = oWrap.QuestionGroups("Miscellaneous")
               If Not Group265_Miscellaneous Is Nothing Then
                   Q266_Miscellaneous_Scooter = Group265_Miscellaneous.Questions("Scooter")
                   Q269_Miscellaneous_AdditionalMullGroupNotes = Group265_Miscellaneous.Questions("Additional Mull Group Notes")
                   Q284_Miscellaneous_RequestRushforthisItem = Group265_Miscellaneous.Questions("Request Rush for this Item")
               End If

               ' Guarded per question as in the first group: a missing Scooter question leaves
               ' only its own answer at Nothing.
               If Not Q266_Miscellaneous_Scooter Is Nothing Then
                   QV266_Miscellaneous_ScooterAnswer = Q266_Miscellaneous_Scooter.CurrentAnswerBackendName
               End If

               If Not Q269_Miscellaneous_AdditionalMullGroupNotes Is Nothing Then
                   QV269_Miscellaneous_AdditionalMullGroupNotesAnswer = Q269_Miscellaneous_AdditionalMullGroupNotes.CurrentAnswerBackendName
               End If

               If Not Q284_Miscellaneous_RequestRushforthisItem Is Nothing Then
                   QV284_Miscellaneous_RequestRushforthisItemAnswer = Q284_Miscellaneous_RequestRushforthisItem.CurrentAnswerBackendName
               End If
           End Sub

           ''' <summary>
           ''' Builds the record. All question lookups and answer reads happen during construction,
           ''' so the instance holds the answers the wrapping had when it was created.
           ''' </summary>
           <JitInPKCaching()>
           Public Sub New(ByVal oWrap As WeltaRia.AVSAWrapping)
               ' This must come before the Init calls, because both read this field. Me is needed
               ' because the parameter of the same name hides the field. Without this line, both
               ' methods would return at once and every field would keep its default.
               Me.oWrap = oWrap

               ' The two calls write separate sets of fields and each checks oWrap itself, so
               ' their order relative to each other does not change the result.
               InitQuestions1()
               InitQuestions2()

           End Sub

       End Class

       ''' <summary>
       ''' Per-mull counterpart of WrapInfo_PB7 that holds only flag pairs and reads no questions.
       ''' Its flag set differs from the wrapping's: CustomHeight, IsComponentPartKit and
       ''' IsSubUnitIncludedMullKit appear only here.
       ''' </summary>
       Private Class MullInfo_PB7
           ''' <summary>
           ''' Stored as passed in; the constructor does not check it for Nothing.
           ''' </summary>
           Public mull As WeltaRia.Mull

           ''' <summary>
           ''' Same convention as the wrapping flags: the flag is True and the value False until
           ''' something assigns them.
           ''' </summary>
           Public CFNotSet_CustomHeight As Boolean = True
           Public CF_CustomHeight As Boolean

           Public CFNotSet_IsVinyl As Boolean = True
           Public CF_IsVinyl As Boolean

           Public CFNotSet_IsCasementBow As Boolean = True
           Public CF_IsCasementBow As Boolean

           Public CFNotSet_IsStandardSizeBow As Boolean = True
           Public CF_IsStandardSizeBow As Boolean

           Public CFNotSet_IsComponentParts As Boolean = True
           Public CF_IsComponentParts As Boolean

           Public CFNotSet_IsCasementBay As Boolean = True
           Public CF_IsCasementBay As Boolean

           Public CFNotSet_IsComponentPartKit As Boolean = True
           Public CF_IsComponentPartKit As Boolean

           Public CFNotSet_IsDoubleHungBay As Boolean = True
           Public CF_IsDoubleHungBay As Boolean

           Public CFNotSet_IsSingleHungBay As Boolean = True
           Public CF_IsSingleHungBay As Boolean

           Public CFNotSet_IsSubUnitIncludedFrame As Boolean = True
           Public CF_IsSubUnitIncludedFrame As Boolean

           Public CFNotSet_IsSubUnitIncludedMullKit As Boolean = True
           Public CF_IsSubUnitIncludedMullKit As Boolean

           Public CFNotSet_IsMultiSlide As Boolean = True
           Public CF_IsMultiSlide As Boolean

           Public CFNotSet_RunCollectionPricing As Boolean = True
           Public CF_RunCollectionPricing As Boolean

           ''' <summary>
           ''' Only stores the mull and does no lookup, unlike WrapInfo_PB7, so no field depends on
           ''' the mull's contents at construction.
           ''' </summary>
           <JitInPKCaching()>
           Public Sub New(ByVal mull As WeltaRia.Mull)
               ' Me selects the field over the parameter of the same name. Without it, the
               ' assignment would set the parameter to itself and the field would stay Nothing.
               Me.mull = mull
           End Sub

       End Class

   End Class
