' Binds the Hardware-Accessories question fields of WindowInfo_PB7, then copies each question's
' current backend answer name into the matching answer field. InitQuestions5 works in three passes
' that must keep this order: a lookup in the window's own question group, a per-question fallback
' through the parent window for fields still Nothing, and a final copy of answers from whichever
' question objects the first two passes produced. The group, Q and QV variables are fields of
' WindowInfo_PB7, not locals, so their values outlive each call. No field is cleared at the start,
' so a question that cannot be found on a later call keeps the object and answer an earlier call
' left. Option Strict Off lets the assignments and member calls here compile with implicit
' conversions, so a type mismatch would only show up at run time.
Option Strict Off
Option Explicit On

Imports System
Imports WeltaRia.JitInPKCachingAttribute
Imports WeltaRia
Imports WeltaRia.PaneKingCSharp

Partial Public Class GeneratedScript_Pricing
    Inherits NonCS_Pricing

    Partial Private Class WindowInfo_PB7

        ''' <summary>
        ''' Needs oWindow to be set before the call; oWindow.ParentWindow is optional. The only
        ''' output is what it writes to fields: the group field, one question field and one answer
        ''' field per question, with matching numbers, so Q37 feeds QV37. Each question must appear
        ''' with the identical key string in the group lookup, the parent fallback and the answer
        ''' copy. A question left out of the answer copy would still get its object bound, but this
        ''' method would never write its QV field. Calling again rereads every answer, because each
        ''' QV value is what CurrentAnswerBackendName returned at the moment of the call.
        ''' </summary>
        <JitInPKCaching()> _
        Private Sub InitQuestions5()

            ' Check to see if the main window was set
            If oWindow Is Nothing Then Return 'no sense in running the code this function if the window var is not set


            ' Set these Question variables so they can be used later
            Group36_HardwareAccessories = oWindow.QuestionGroups("Hardware-Accessories")
            ' When the group exists, every field in this block is reassigned, so earlier values
            ' are replaced by what the Questions lookup returns now. When it does not, none of
            ' them is reassigned. The parent fallback then fills only fields that are Nothing, so
            ' a question bound by an earlier call is kept as it was.
            If Group36_HardwareAccessories IsNot Nothing Then
                ' The number after Q carries over unchanged into the answer field (Q37 to QV37).
                ' The same number and key string appear again in the fallback and answer passes,
                ' so renaming or adding a question means editing all three places in step.
                Q37_HardwareAccessories_Jambliner = Group36_HardwareAccessories.Questions("Jambliner")
                ' "With Astragal" here and "Astragal" for Q183 are separate keys with separate
                ' fields. Each lookup stands alone, so one can be found while the other stays
                ' Nothing.
                Q38_HardwareAccessories_WithAstragal = Group36_HardwareAccessories.Questions("With Astragal")
                Q55_HardwareAccessories_UltraScreen = Group36_HardwareAccessories.Questions("Ultra Screen")
                ' Keys keep the question's punctuation, but field names strip it, so the key
                ' cannot be rebuilt from the field name. Q56_HardwareAccessories_144Screen is
                ' looked up as "#144 Screen", with the leading "#" and the space.
                Q56_HardwareAccessories_144Screen = Group36_HardwareAccessories.Questions("#144 Screen")
                ' "Screen" is a key of its own. The keys for Q55, Q56, Q68, Q69, Q70 and Q71 also
                ' contain the word but are looked up independently, and none of them depends on
                ' this field being found.
                Q67_HardwareAccessories_Screen = Group36_HardwareAccessories.Questions("Screen")
                Q68_HardwareAccessories_ScreenTrack = Group36_HardwareAccessories.Questions("Screen Track")
                Q69_HardwareAccessories_MeshType = Group36_HardwareAccessories.Questions("Mesh Type")
                ' The parentheses in "Screen(s) Applied" are part of the key. The field name drops
                ' them and becomes ScreensApplied, so copy the key from the question definition
                ' and not from the field name.
                Q70_HardwareAccessories_ScreensApplied = Group36_HardwareAccessories.Questions("Screen(s) Applied")
                Q71_HardwareAccessories_RetractableScreenSideCover = Group36_HardwareAccessories.Questions("Retractable Screen Side Cover")
                ' "Storm Window Combination" is separate from the "Storm Window Mesh Type" (Q191)
                ' and "Storm Window Insert Glass Type" (Q193) keys further down. Nothing here ties
                ' their lookups or answers together.
                Q77_HardwareAccessories_StormWindowCombination = Group36_HardwareAccessories.Questions("Storm Window Combination")
                Q102_HardwareAccessories_ProtectiveSillCover = Group36_HardwareAccessories.Questions("Protective Sill Cover")
                ' "Hardware Color" is one of several color questions, along with Sash Lift Handle
                ' Color (Q118), Hinge Color (Q121), Flush Bolts Color (Q180) and Additional Door
                ' Handle Color (Q279). Each has its own field and answer, so one can hold a
                ' current answer while another stays Nothing or stale.
                Q107_HardwareAccessories_HardwareColor = Group36_HardwareAccessories.Questions("Hardware Color")
                Q108_HardwareAccessories_HandleStyle = Group36_HardwareAccessories.Questions("Handle Style")
                Q109_HardwareAccessories_LockType = Group36_HardwareAccessories.Questions("Lock Type")
                Q110_HardwareAccessories_WindowHardware = Group36_HardwareAccessories.Questions("Window Hardware")
                ' "Door Hardware" and "Door Handle Type" below differ from the "Additional Door
                ' Handle Type" key of Q280. Finding one says nothing about whether the others
                ' exist in this window.
                Q112_HardwareAccessories_DoorHardware = Group36_HardwareAccessories.Questions("Door Hardware")
                Q113_HardwareAccessories_DoorHandleType = Group36_HardwareAccessories.Questions("Door Handle Type")
                ' For single-word keys such as "Boring" and "Mortise", the field suffix equals the
                ' key. For multi-word keys the suffix is the key with its spaces removed, for
                ' example "Deadlock Bore" becomes DeadlockBore and "Edge Bore" becomes EdgeBore.
                Q114_HardwareAccessories_Boring = Group36_HardwareAccessories.Questions("Boring")
                Q115_HardwareAccessories_DeadlockBore = Group36_HardwareAccessories.Questions("Deadlock Bore")
                Q116_HardwareAccessories_EdgeBore = Group36_HardwareAccessories.Questions("Edge Bore")
                Q117_HardwareAccessories_Mortise = Group36_HardwareAccessories.Questions("Mortise")
                Q118_HardwareAccessories_SashLiftHandleColor = Group36_HardwareAccessories.Questions("Sash Lift Handle Color")
                Q119_HardwareAccessories_StrikeType = Group36_HardwareAccessories.Questions("Strike Type")
                Q120_HardwareAccessories_HingeType = Group36_HardwareAccessories.Questions("Hinge Type")
                Q121_HardwareAccessories_HingeColor = Group36_HardwareAccessories.Questions("Hinge Color")
                Q122_HardwareAccessories_LockHeight = Group36_HardwareAccessories.Questions("Lock Height")
                Q123_HardwareAccessories_Backset = Group36_HardwareAccessories.Questions("Backset")
                Q125_HardwareAccessories_IncludeConstructionDoorPanel = Group36_HardwareAccessories.Questions("Include Construction Door Panel")
                Q128_HardwareAccessories_TravelBag = Group36_HardwareAccessories.Questions("Travel Bag")
                Q129_HardwareAccessories_AwningMultiPointHardware = Group36_HardwareAccessories.Questions("Awning Multi-Point Hardware")
                ' This key combines a spaced dash with a hyphen: "Security Lock - Tilt-Turn or
                ' Inswing Only Unit". The field collapses it to
                ' SecurityLockTiltTurnorInswingOnlyUnit, keeping the lowercase "or". Only the
                ' exact key text is looked up.
                Q133_HardwareAccessories_SecurityLockTiltTurnorInswingOnlyUnit = Group36_HardwareAccessories.Questions("Security Lock - Tilt-Turn or Inswing Only Unit")
                Q134_HardwareAccessories_FrictionLimiter = Group36_HardwareAccessories.Questions("Friction Limiter")
                ' Both the " - " and the " / " separators are part of the key "Sash Limiter - Tilt
                ' Only / Hopper Unit". The field name keeps only the letters, as
                ' SashLimiterTiltOnlyHopperUnit.
                Q135_HardwareAccessories_SashLimiterTiltOnlyHopperUnit = Group36_HardwareAccessories.Questions("Sash Limiter - Tilt Only / Hopper Unit")
                Q136_HardwareAccessories_CoastalHardware = Group36_HardwareAccessories.Questions("Coastal Hardware")
                Q137_HardwareAccessories_EgressHardware = Group36_HardwareAccessories.Questions("Egress Hardware")
                Q138_HardwareAccessories_WithHardware = Group36_HardwareAccessories.Questions("With Hardware")
                ' The key ends in "Handle(s)" with parentheses, while the field ends in
                ' BottomSashLiftHandles. This key must also match the fallback call word for word,
                ' or the two passes would search for different questions.
                Q139_HardwareAccessories_BottomSashLiftHandles = Group36_HardwareAccessories.Questions("Bottom Sash Lift Handle(s)")
                ' Although the name speaks of a quantity, this method does no numeric parsing.
                ' QV140 receives the backend answer name the same way as every other answer field,
                ' as do the Lock Height (Q122) and Amount of Check Rail Locks (Q148) answers.
                Q140_HardwareAccessories_SashLiftHandleQuantity = Group36_HardwareAccessories.Questions("Sash Lift Handle Quantity")
                Q141_HardwareAccessories_SashLimitClips = Group36_HardwareAccessories.Questions("Sash Limit Clips")
                ' The lowercase "and" words of the key stay in the field name
                ' ChainandPulleyandComplimentaryScrews. Only the spaces are removed, so the
                ' spelling has to stay identical in all three passes.
                Q142_HardwareAccessories_ChainandPulleyandComplimentaryScrews = Group36_HardwareAccessories.Questions("Chain and Pulley and Complimentary Screws")
                Q143_HardwareAccessories_OgeeLugs = Group36_HardwareAccessories.Questions("Ogee Lugs")
                Q145_HardwareAccessories_FixedSash = Group36_HardwareAccessories.Questions("Fixed Sash")
                Q146_HardwareAccessories_CustodialLock = Group36_HardwareAccessories.Questions("Custodial Lock")
                Q147_HardwareAccessories_HoppeLock = Group36_HardwareAccessories.Questions("Hoppe Lock")
                ' The lowercase "of" survives in the field name AmountofCheckRailLocks, which is
                ' the key "Amount of Check Rail Locks" without spaces.
                Q148_HardwareAccessories_AmountofCheckRailLocks = Group36_HardwareAccessories.Questions("Amount of Check Rail Locks")
                Q149_HardwareAccessories_Class5Balance = Group36_HardwareAccessories.Questions("Class 5 Balance")
                Q150_HardwareAccessories_Closer = Group36_HardwareAccessories.Questions("Closer")
                Q151_HardwareAccessories_KeyedAlike = Group36_HardwareAccessories.Questions("Keyed Alike")
                Q153_HardwareAccessories_HalfCylinderonInactivePanel = Group36_HardwareAccessories.Questions("Half Cylinder on Inactive Panel")
                ' "Top Flush Bolts" and "Bottom Flush Bolts" are bound separately from "Flush
                ' Bolts Color" (Q180). A window can supply any subset of the three, and each field
                ' is filled or left on its own.
                Q156_HardwareAccessories_TopFlushBolts = Group36_HardwareAccessories.Questions("Top Flush Bolts")
                Q157_HardwareAccessories_BottomFlushBolts = Group36_HardwareAccessories.Questions("Bottom Flush Bolts")
                Q160_HardwareAccessories_RadiusEdgePrep = Group36_HardwareAccessories.Questions("Radius Edge Prep")
                Q161_HardwareAccessories_PeepSite = Group36_HardwareAccessories.Questions("Peep Site")
                Q162_HardwareAccessories_MailslotPrep = Group36_HardwareAccessories.Questions("Mailslot Prep")
                Q163_HardwareAccessories_JambReinforcementPlate = Group36_HardwareAccessories.Questions("Jamb Reinforcement Plate")
                Q165_HardwareAccessories_ApplyNewStrikes = Group36_HardwareAccessories.Questions("Apply New Strikes")
                Q166_HardwareAccessories_AuxiliarySecurityLock = Group36_HardwareAccessories.Questions("Auxiliary Security Lock")
                Q167_HardwareAccessories_OperatingHardware = Group36_HardwareAccessories.Questions("Operating Hardware")
                Q168_HardwareAccessories_BypassHandle = Group36_HardwareAccessories.Questions("Bypass Handle")
                Q170_HardwareAccessories_ApplyHardwareChannel = Group36_HardwareAccessories.Questions("Apply Hardware Channel")
                Q171_HardwareAccessories_ApplyWheels = Group36_HardwareAccessories.Questions("Apply Wheels")
                Q172_HardwareAccessories_ApplyEdgePull = Group36_HardwareAccessories.Questions("Apply Edge Pull")
                ' The key "Handle / Escutcheon Prep" contains a spaced slash that the field name
                ' HandleEscutcheonPrep drops.
                Q173_HardwareAccessories_HandleEscutcheonPrep = Group36_HardwareAccessories.Questions("Handle / Escutcheon Prep")
                ' Three keys start with "Finger Pull": the primary-panel one here, the
                ' secondary-panel one and plain "Finger Pull". Each is a separate lookup, and
                ' finding "Finger Pull" does not bind either panel-specific field.
                Q174_HardwareAccessories_FingerPullPrimaryPanel = Group36_HardwareAccessories.Questions("Finger Pull - Primary Panel")
                Q175_HardwareAccessories_FingerPullSecondaryPanel = Group36_HardwareAccessories.Questions("Finger Pull - Secondary Panel")
                Q176_HardwareAccessories_FingerPull = Group36_HardwareAccessories.Questions("Finger Pull")
                Q177_HardwareAccessories_ExteriorFingerPullPrep = Group36_HardwareAccessories.Questions("Exterior Finger Pull Prep")
                Q178_HardwareAccessories_PrimaryPanelHardware = Group36_HardwareAccessories.Questions("Primary Panel Hardware")
                Q179_HardwareAccessories_SecondaryPanelHardware = Group36_HardwareAccessories.Questions("Secondary Panel Hardware")
                Q180_HardwareAccessories_FlushBoltsColor = Group36_HardwareAccessories.Questions("Flush Bolts Color")
                Q181_HardwareAccessories_RollerCatch = Group36_HardwareAccessories.Questions("Roller Catch")
                Q182_HardwareAccessories_HardwareKit = Group36_HardwareAccessories.Questions("Hardware Kit")
                Q183_HardwareAccessories_Astragal = Group36_HardwareAccessories.Questions("Astragal")
                ' "Storm Window Mesh Type" is different from the plain "Mesh Type" key bound to
                ' Q69, so the two answers are read from different question objects.
                Q191_HardwareAccessories_StormWindowMeshType = Group36_HardwareAccessories.Questions("Storm Window Mesh Type")
                Q193_HardwareAccessories_StormWindowInsertGlassType = Group36_HardwareAccessories.Questions("Storm Window Insert Glass Type")
                ' The numbers in the field names are not contiguous (Q193 is followed by Q275), so
                ' they cannot serve as positions or counts within this group.
                Q275_HardwareAccessories_PanelAutomation = Group36_HardwareAccessories.Questions("Panel Automation")
                ' Slash and parentheses both belong to the key "Additional Handle Set(s) to Split
                ' Int/Ext Look". The field name strips them to
                ' AdditionalHandleSetstoSplitIntExtLook.
                Q278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLook = Group36_HardwareAccessories.Questions("Additional Handle Set(s) to Split Int/Ext Look")
                Q279_HardwareAccessories_AdditionalDoorHandleColor = Group36_HardwareAccessories.Questions("Additional Door Handle Color")
                ' This is the last direct lookup. All of these assignments sit inside the If, so
                ' none of them runs when the window has no Hardware-Accessories group.
                Q280_HardwareAccessories_AdditionalDoorHandleType = Group36_HardwareAccessories.Questions("Additional Door Handle Type")
            End If

            ' Also try setting the question variables referencing the parent window
            ' if the variable is still unset and the parent window has been located
            If oWindow.ParentWindow IsNot Nothing Then
                ' gDummy fills the group argument of FindQuestion. One variable is reused for
                ' every call, and its content is never read anywhere in this method.
                Dim gDummy As QuestionGroup = Nothing
                ' FindQuestion receives the group name, the question name, the group variable and
                ' the question field itself, so the call can set the field. If the field is still
                ' Nothing afterwards, the answer pass skips it.
                If Q37_HardwareAccessories_Jambliner Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Jambliner", gDummy, Q37_HardwareAccessories_Jambliner)
                ' When the direct lookup already bound Q38, this line makes no call to the parent,
                ' and any "With Astragal" question the parent has is ignored.
                If Q38_HardwareAccessories_WithAstragal Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "With Astragal", gDummy, Q38_HardwareAccessories_WithAstragal)
                If Q55_HardwareAccessories_UltraScreen Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Ultra Screen", gDummy, Q55_HardwareAccessories_UltraScreen)
                ' The key must be the same "#144 Screen" string used in the direct lookup. A
                ' differing string here would make the two passes search for different questions
                ' under one field.
                If Q56_HardwareAccessories_144Screen Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "#144 Screen", gDummy, Q56_HardwareAccessories_144Screen)
                ' This is the first half of the screen example: if the window's group supplied
                ' "Screen", Q67 is already set and the parent is skipped for it.
                If Q67_HardwareAccessories_Screen Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Screen", gDummy, Q67_HardwareAccessories_Screen)
                ' In the same example Q68 is still Nothing after the direct lookup, so only this
                ' line binds it, and the bound object belongs to the parent window.
                If Q68_HardwareAccessories_ScreenTrack Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Screen Track", gDummy, Q68_HardwareAccessories_ScreenTrack)
                If Q69_HardwareAccessories_MeshType Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Mesh Type", gDummy, Q69_HardwareAccessories_MeshType)
                If Q70_HardwareAccessories_ScreensApplied Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Screen(s) Applied", gDummy, Q70_HardwareAccessories_ScreensApplied)
                If Q71_HardwareAccessories_RetractableScreenSideCover Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Retractable Screen Side Cover", gDummy, Q71_HardwareAccessories_RetractableScreenSideCover)
                If Q77_HardwareAccessories_StormWindowCombination Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Storm Window Combination", gDummy, Q77_HardwareAccessories_StormWindowCombination)
                If Q102_HardwareAccessories_ProtectiveSillCover Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Protective Sill Cover", gDummy, Q102_HardwareAccessories_ProtectiveSillCover)
                ' This shows stale carry-over. Suppose an earlier call bound Q107 and this time
                ' the window has no Hardware-Accessories group. The direct block does not run,
                ' Q107 is not Nothing, so the parent is not asked and the earlier object is used
                ' again.
                If Q107_HardwareAccessories_HardwareColor Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Hardware Color", gDummy, Q107_HardwareAccessories_HardwareColor)
                If Q108_HardwareAccessories_HandleStyle Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Handle Style", gDummy, Q108_HardwareAccessories_HandleStyle)
                If Q109_HardwareAccessories_LockType Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Lock Type", gDummy, Q109_HardwareAccessories_LockType)
                If Q110_HardwareAccessories_WindowHardware Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Window Hardware", gDummy, Q110_HardwareAccessories_WindowHardware)
                ' With a parent present but lacking "Door Hardware", Q112 stays Nothing and QV112
                ' is not written in the answer pass.
                If Q112_HardwareAccessories_DoorHardware Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Door Hardware", gDummy, Q112_HardwareAccessories_DoorHardware)
                If Q113_HardwareAccessories_DoorHandleType Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Door Handle Type", gDummy, Q113_HardwareAccessories_DoorHandleType)
                If Q114_HardwareAccessories_Boring Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Boring", gDummy, Q114_HardwareAccessories_Boring)
                If Q115_HardwareAccessories_DeadlockBore Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Deadlock Bore", gDummy, Q115_HardwareAccessories_DeadlockBore)
                If Q116_HardwareAccessories_EdgeBore Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Edge Bore", gDummy, Q116_HardwareAccessories_EdgeBore)
                If Q117_HardwareAccessories_Mortise Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Mortise", gDummy, Q117_HardwareAccessories_Mortise)
                If Q118_HardwareAccessories_SashLiftHandleColor Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Sash Lift Handle Color", gDummy, Q118_HardwareAccessories_SashLiftHandleColor)
                If Q119_HardwareAccessories_StrikeType Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Strike Type", gDummy, Q119_HardwareAccessories_StrikeType)
                If Q120_HardwareAccessories_HingeType Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Hinge Type", gDummy, Q120_HardwareAccessories_HingeType)
                If Q121_HardwareAccessories_HingeColor Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Hinge Color", gDummy, Q121_HardwareAccessories_HingeColor)
                If Q122_HardwareAccessories_LockHeight Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Lock Height", gDummy, Q122_HardwareAccessories_LockHeight)
                If Q123_HardwareAccessories_Backset Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Backset", gDummy, Q123_HardwareAccessories_Backset)
                If Q125_HardwareAccessories_IncludeConstructionDoorPanel Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Include Construction Door Panel", gDummy, Q125_HardwareAccessories_IncludeConstructionDoorPanel)
                If Q128_HardwareAccessories_TravelBag Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Travel Bag", gDummy, Q128_HardwareAccessories_TravelBag)
                If Q129_HardwareAccessories_AwningMultiPointHardware Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Awning Multi-Point Hardware", gDummy, Q129_HardwareAccessories_AwningMultiPointHardware)
                ' The " - " separators in "Security Lock - Tilt-Turn or Inswing Only Unit" must
                ' appear here exactly as in the direct lookup.
                If Q133_HardwareAccessories_SecurityLockTiltTurnorInswingOnlyUnit Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Security Lock - Tilt-Turn or Inswing Only Unit", gDummy, Q133_HardwareAccessories_SecurityLockTiltTurnorInswingOnlyUnit)
                If Q134_HardwareAccessories_FrictionLimiter Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Friction Limiter", gDummy, Q134_HardwareAccessories_FrictionLimiter)
                ' The slash and dash key repeats the direct lookup's string character for
                ' character, as every fallback key must.
                If Q135_HardwareAccessories_SashLimiterTiltOnlyHopperUnit Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Sash Limiter - Tilt Only / Hopper Unit", gDummy, Q135_HardwareAccessories_SashLimiterTiltOnlyHopperUnit)
                If Q136_HardwareAccessories_CoastalHardware Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Coastal Hardware", gDummy, Q136_HardwareAccessories_CoastalHardware)
                If Q137_HardwareAccessories_EgressHardware Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Egress Hardware", gDummy, Q137_HardwareAccessories_EgressHardware)
                If Q138_HardwareAccessories_WithHardware Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "With Hardware", gDummy, Q138_HardwareAccessories_WithHardware)
                If Q139_HardwareAccessories_BottomSashLiftHandles Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Bottom Sash Lift Handle(s)", gDummy, Q139_HardwareAccessories_BottomSashLiftHandles)
                If Q140_HardwareAccessories_SashLiftHandleQuantity Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Sash Lift Handle Quantity", gDummy, Q140_HardwareAccessories_SashLiftHandleQuantity)
                If Q141_HardwareAccessories_SashLimitClips Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Sash Limit Clips", gDummy, Q141_HardwareAccessories_SashLimitClips)
                If Q142_HardwareAccessories_ChainandPulleyandComplimentaryScrews Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Chain and Pulley and Complimentary Screws", gDummy, Q142_HardwareAccessories_ChainandPulleyandComplimentaryScrews)
                If Q143_HardwareAccessories_OgeeLugs Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Ogee Lugs", gDummy, Q143_HardwareAccessories_OgeeLugs)
                If Q145_HardwareAccessories_FixedSash Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Fixed Sash", gDummy, Q145_HardwareAccessories_FixedSash)
                If Q146_HardwareAccessories_CustodialLock Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Custodial Lock", gDummy, Q146_HardwareAccessories_CustodialLock)
                If Q147_HardwareAccessories_HoppeLock Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Hoppe Lock", gDummy, Q147_HardwareAccessories_HoppeLock)
                ' No line in this block reads a field set by another line, so no ordering
                ' dependency among the fallback calls is visible in this method.
                If Q148_HardwareAccessories_AmountofCheckRailLocks Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Amount of Check Rail Locks", gDummy, Q148_HardwareAccessories_AmountofCheckRailLocks)
                If Q149_HardwareAccessories_Class5Balance Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Class 5 Balance", gDummy, Q149_HardwareAccessories_Class5Balance)
                If Q150_HardwareAccessories_Closer Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Closer", gDummy, Q150_HardwareAccessories_Closer)
                If Q151_HardwareAccessories_KeyedAlike Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Keyed Alike", gDummy, Q151_HardwareAccessories_KeyedAlike)
                ' "Half Cylinder on Inactive Panel" keeps its lowercase "on" in the field name
                ' HalfCylinderonInactivePanel, which matters only for finding the field, not for
                ' the lookup.
                If Q153_HardwareAccessories_HalfCylinderonInactivePanel Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Half Cylinder on Inactive Panel", gDummy, Q153_HardwareAccessories_HalfCylinderonInactivePanel)
                If Q156_HardwareAccessories_TopFlushBolts Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Top Flush Bolts", gDummy, Q156_HardwareAccessories_TopFlushBolts)
                If Q157_HardwareAccessories_BottomFlushBolts Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Bottom Flush Bolts", gDummy, Q157_HardwareAccessories_BottomFlushBolts)
                If Q160_HardwareAccessories_RadiusEdgePrep Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Radius Edge Prep", gDummy, Q160_HardwareAccessories_RadiusEdgePrep)
                If Q161_HardwareAccessories_PeepSite Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Peep Site", gDummy, Q161_HardwareAccessories_PeepSite)
                If Q162_HardwareAccessories_MailslotPrep Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Mailslot Prep", gDummy, Q162_HardwareAccessories_MailslotPrep)
                If Q163_HardwareAccessories_JambReinforcementPlate Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Jamb Reinforcement Plate", gDummy, Q163_HardwareAccessories_JambReinforcementPlate)
                If Q165_HardwareAccessories_ApplyNewStrikes Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Apply New Strikes", gDummy, Q165_HardwareAccessories_ApplyNewStrikes)
                If Q166_HardwareAccessories_AuxiliarySecurityLock Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Auxiliary Security Lock", gDummy, Q166_HardwareAccessories_AuxiliarySecurityLock)
                If Q167_HardwareAccessories_OperatingHardware Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Operating Hardware", gDummy, Q167_HardwareAccessories_OperatingHardware)
                If Q168_HardwareAccessories_BypassHandle Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Bypass Handle", gDummy, Q168_HardwareAccessories_BypassHandle)
                If Q170_HardwareAccessories_ApplyHardwareChannel Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Apply Hardware Channel", gDummy, Q170_HardwareAccessories_ApplyHardwareChannel)
                If Q171_HardwareAccessories_ApplyWheels Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Apply Wheels", gDummy, Q171_HardwareAccessories_ApplyWheels)
                If Q172_HardwareAccessories_ApplyEdgePull Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Apply Edge Pull", gDummy, Q172_HardwareAccessories_ApplyEdgePull)
                If Q173_HardwareAccessories_HandleEscutcheonPrep Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Handle / Escutcheon Prep", gDummy, Q173_HardwareAccessories_HandleEscutcheonPrep)
                ' The two panel-specific finger-pull questions are resolved before plain "Finger
                ' Pull", but no test depends on that order.
                If Q174_HardwareAccessories_FingerPullPrimaryPanel Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Finger Pull - Primary Panel", gDummy, Q174_HardwareAccessories_FingerPullPrimaryPanel)
                If Q175_HardwareAccessories_FingerPullSecondaryPanel Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Finger Pull - Secondary Panel", gDummy, Q175_HardwareAccessories_FingerPullSecondaryPanel)
                ' Plain "Finger Pull" gets its own parent lookup. If the window supplied only the
                ' panel-specific questions, this field can still come from the parent.
                If Q176_HardwareAccessories_FingerPull Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Finger Pull", gDummy, Q176_HardwareAccessories_FingerPull)
                If Q177_HardwareAccessories_ExteriorFingerPullPrep Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Exterior Finger Pull Prep", gDummy, Q177_HardwareAccessories_ExteriorFingerPullPrep)
                If Q178_HardwareAccessories_PrimaryPanelHardware Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Primary Panel Hardware", gDummy, Q178_HardwareAccessories_PrimaryPanelHardware)
                If Q179_HardwareAccessories_SecondaryPanelHardware Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Secondary Panel Hardware", gDummy, Q179_HardwareAccessories_SecondaryPanelHardware)
                If Q180_HardwareAccessories_FlushBoltsColor Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Flush Bolts Color", gDummy, Q180_HardwareAccessories_FlushBoltsColor)
                If Q181_HardwareAccessories_RollerCatch Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Roller Catch", gDummy, Q181_HardwareAccessories_RollerCatch)
                If Q182_HardwareAccessories_HardwareKit Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Hardware Kit", gDummy, Q182_HardwareAccessories_HardwareKit)
                If Q183_HardwareAccessories_Astragal Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Astragal", gDummy, Q183_HardwareAccessories_Astragal)
                ' The storm-window mesh and glass keys are looked up in the parent under
                ' "Hardware-Accessories", the same group name used for every other fallback call
                ' in this block.
                If Q191_HardwareAccessories_StormWindowMeshType Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Storm Window Mesh Type", gDummy, Q191_HardwareAccessories_StormWindowMeshType)
                If Q193_HardwareAccessories_StormWindowInsertGlassType Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Storm Window Insert Glass Type", gDummy, Q193_HardwareAccessories_StormWindowInsertGlassType)
                If Q275_HardwareAccessories_PanelAutomation Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Panel Automation", gDummy, Q275_HardwareAccessories_PanelAutomation)
                ' The parenthesised and slashed key must match the direct lookup's string exactly,
                ' or the fallback would look for a question the window lookup never searched for.
                If Q278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLook Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Additional Handle Set(s) to Split Int/Ext Look", gDummy, Q278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLook)
                If Q279_HardwareAccessories_AdditionalDoorHandleColor Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Additional Door Handle Color", gDummy, Q279_HardwareAccessories_AdditionalDoorHandleColor)
                ' This is the last fallback. With no parent window none of these lines runs, and
                ' questions the window lacks stay Nothing, or stale as described above.
                If Q280_HardwareAccessories_AdditionalDoorHandleType Is Nothing Then _
                    oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Additional Door Handle Type", gDummy, Q280_HardwareAccessories_AdditionalDoorHandleType)
            End If

            ' Set the answer variables so later on they can be used
            ' The IsNot Nothing checks are in place so the conversion code can run for windows that do not have 
            ' a certain question
            If Q37_HardwareAccessories_Jambliner IsNot Nothing Then _
                QV37_HardwareAccessories_JamblinerAnswer = Q37_HardwareAccessories_Jambliner.CurrentAnswerBackendName
            ' Unlike the direct lookup, a missing question here leaves the answer field untouched
            ' rather than clearing it. If an earlier call set QV38 and now neither the window nor
            ' the parent has "With Astragal", QV38 still holds the earlier answer.
            If Q38_HardwareAccessories_WithAstragal IsNot Nothing Then _
                QV38_HardwareAccessories_WithAstragalAnswer = Q38_HardwareAccessories_WithAstragal.CurrentAnswerBackendName
            ' The answer comes from whichever object the earlier passes bound, so a question found
            ' only in the parent contributes the parent's current answer.
            If Q55_HardwareAccessories_UltraScreen IsNot Nothing Then _
                QV55_HardwareAccessories_UltraScreenAnswer = Q55_HardwareAccessories_UltraScreen.CurrentAnswerBackendName
            If Q56_HardwareAccessories_144Screen IsNot Nothing Then _
                QV56_HardwareAccessories_144ScreenAnswer = Q56_HardwareAccessories_144Screen.CurrentAnswerBackendName
            ' Continuing the screen example, QV67 is read from the window's "Screen" question.
            If Q67_HardwareAccessories_Screen IsNot Nothing Then _
                QV67_HardwareAccessories_ScreenAnswer = Q67_HardwareAccessories_Screen.CurrentAnswerBackendName
            ' In the same example QV68 is read from the parent's "Screen Track" question, though
            ' the line looks no different from its neighbours.
            If Q68_HardwareAccessories_ScreenTrack IsNot Nothing Then _
                QV68_HardwareAccessories_ScreenTrackAnswer = Q68_HardwareAccessories_ScreenTrack.CurrentAnswerBackendName
            If Q69_HardwareAccessories_MeshType IsNot Nothing Then _
                QV69_HardwareAccessories_MeshTypeAnswer = Q69_HardwareAccessories_MeshType.CurrentAnswerBackendName
            If Q70_HardwareAccessories_ScreensApplied IsNot Nothing Then _
                QV70_HardwareAccessories_ScreensAppliedAnswer = Q70_HardwareAccessories_ScreensApplied.CurrentAnswerBackendName
            If Q71_HardwareAccessories_RetractableScreenSideCover IsNot Nothing Then _
                QV71_HardwareAccessories_RetractableScreenSideCoverAnswer = Q71_HardwareAccessories_RetractableScreenSideCover.CurrentAnswerBackendName
            ' Option Strict Off lets this assignment compile whatever the declared type of the QV
            ' field. A value that cannot be converted would fail here at run time, not at compile
            ' time.
            If Q77_HardwareAccessories_StormWindowCombination IsNot Nothing Then _
                QV77_HardwareAccessories_StormWindowCombinationAnswer = Q77_HardwareAccessories_StormWindowCombination.CurrentAnswerBackendName
            If Q102_HardwareAccessories_ProtectiveSillCover IsNot Nothing Then _
                QV102_HardwareAccessories_ProtectiveSillCoverAnswer = Q102_HardwareAccessories_ProtectiveSillCover.CurrentAnswerBackendName
            If Q107_HardwareAccessories_HardwareColor IsNot Nothing Then _
                QV107_HardwareAccessories_HardwareColorAnswer = Q107_HardwareAccessories_HardwareColor.CurrentAnswerBackendName
            If Q108_HardwareAccessories_HandleStyle IsNot Nothing Then _
                QV108_HardwareAccessories_HandleStyleAnswer = Q108_HardwareAccessories_HandleStyle.CurrentAnswerBackendName
            If Q109_HardwareAccessories_LockType IsNot Nothing Then _
                QV109_HardwareAccessories_LockTypeAnswer = Q109_HardwareAccessories_LockType.CurrentAnswerBackendName
            If Q110_HardwareAccessories_WindowHardware IsNot Nothing Then _
                QV110_HardwareAccessories_WindowHardwareAnswer = Q110_HardwareAccessories_WindowHardware.CurrentAnswerBackendName
            ' QV112 and QV113 are filled independently. One can reflect a current answer while the
            ' other keeps an older value or its default.
            If Q112_HardwareAccessories_DoorHardware IsNot Nothing Then _
                QV112_HardwareAccessories_DoorHardwareAnswer = Q112_HardwareAccessories_DoorHardware.CurrentAnswerBackendName
            If Q113_HardwareAccessories_DoorHandleType IsNot Nothing Then _
                QV113_HardwareAccessories_DoorHandleTypeAnswer = Q113_HardwareAccessories_DoorHandleType.CurrentAnswerBackendName
            If Q114_HardwareAccessories_Boring IsNot Nothing Then _
                QV114_HardwareAccessories_BoringAnswer = Q114_HardwareAccessories_Boring.CurrentAnswerBackendName
            If Q115_HardwareAccessories_DeadlockBore IsNot Nothing Then _
                QV115_HardwareAccessories_DeadlockBoreAnswer = Q115_HardwareAccessories_DeadlockBore.CurrentAnswerBackendName
            If Q116_HardwareAccessories_EdgeBore IsNot Nothing Then _
                QV116_HardwareAccessories_EdgeBoreAnswer = Q116_HardwareAccessories_EdgeBore.CurrentAnswerBackendName
            If Q117_HardwareAccessories_Mortise IsNot Nothing Then _
                QV117_HardwareAccessories_MortiseAnswer = Q117_HardwareAccessories_Mortise.CurrentAnswerBackendName
            If Q118_HardwareAccessories_SashLiftHandleColor IsNot Nothing Then _
                QV118_HardwareAccessories_SashLiftHandleColorAnswer = Q118_HardwareAccessories_SashLiftHandleColor.CurrentAnswerBackendName
            If Q119_HardwareAccessories_StrikeType IsNot Nothing Then _
                QV119_HardwareAccessories_StrikeTypeAnswer = Q119_HardwareAccessories_StrikeType.CurrentAnswerBackendName
            If Q120_HardwareAccessories_HingeType IsNot Nothing Then _
                QV120_HardwareAccessories_HingeTypeAnswer = Q120_HardwareAccessories_HingeType.CurrentAnswerBackendName
            If Q121_HardwareAccessories_HingeColor IsNot Nothing Then _
                QV121_HardwareAccessories_HingeColorAnswer = Q121_HardwareAccessories_HingeColor.CurrentAnswerBackendName
            If Q122_HardwareAccessories_LockHeight IsNot Nothing Then _
                QV122_HardwareAccessories_LockHeightAnswer = Q122_HardwareAccessories_LockHeight.CurrentAnswerBackendName
            If Q123_HardwareAccessories_Backset IsNot Nothing Then _
                QV123_HardwareAccessories_BacksetAnswer = Q123_HardwareAccessories_Backset.CurrentAnswerBackendName
            ' As with every line in this pass, the value stored is what CurrentAnswerBackendName
            ' returned at this moment. A later change of answer needs another call to reach QV125.
            If Q125_HardwareAccessories_IncludeConstructionDoorPanel IsNot Nothing Then _
                QV125_HardwareAccessories_IncludeConstructionDoorPanelAnswer = Q125_HardwareAccessories_IncludeConstructionDoorPanel.CurrentAnswerBackendName
            If Q128_HardwareAccessories_TravelBag IsNot Nothing Then _
                QV128_HardwareAccessories_TravelBagAnswer = Q128_HardwareAccessories_TravelBag.CurrentAnswerBackendName
            If Q129_HardwareAccessories_AwningMultiPointHardware IsNot Nothing Then _
                QV129_HardwareAccessories_AwningMultiPointHardwareAnswer = Q129_HardwareAccessories_AwningMultiPointHardware.CurrentAnswerBackendName
            If Q133_HardwareAccessories_SecurityLockTiltTurnorInswingOnlyUnit IsNot Nothing Then _
                QV133_HardwareAccessories_SecurityLockTiltTurnorInswingOnlyUnitAnswer = Q133_HardwareAccessories_SecurityLockTiltTurnorInswingOnlyUnit.CurrentAnswerBackendName
            If Q134_HardwareAccessories_FrictionLimiter IsNot Nothing Then _
                QV134_HardwareAccessories_FrictionLimiterAnswer = Q134_HardwareAccessories_FrictionLimiter.CurrentAnswerBackendName
            If Q135_HardwareAccessories_SashLimiterTiltOnlyHopperUnit IsNot Nothing Then _
                QV135_HardwareAccessories_SashLimiterTiltOnlyHopperUnitAnswer = Q135_HardwareAccessories_SashLimiterTiltOnlyHopperUnit.CurrentAnswerBackendName
            If Q136_HardwareAccessories_CoastalHardware IsNot Nothing Then _
                QV136_HardwareAccessories_CoastalHardwareAnswer = Q136_HardwareAccessories_CoastalHardware.CurrentAnswerBackendName
            If Q137_HardwareAccessories_EgressHardware IsNot Nothing Then _
                QV137_HardwareAccessories_EgressHardwareAnswer = Q137_HardwareAccessories_EgressHardware.CurrentAnswerBackendName
            If Q138_HardwareAccessories_WithHardware IsNot Nothing Then _
                QV138_HardwareAccessories_WithHardwareAnswer = Q138_HardwareAccessories_WithHardware.CurrentAnswerBackendName
            If Q139_HardwareAccessories_BottomSashLiftHandles IsNot Nothing Then _
                QV139_HardwareAccessories_BottomSashLiftHandlesAnswer = Q139_HardwareAccessories_BottomSashLiftHandles.CurrentAnswerBackendName
            ' QV140 is stored just as returned, with no range check or parsing in this method,
            ' even though its question name suggests a count.
            If Q140_HardwareAccessories_SashLiftHandleQuantity IsNot Nothing Then _
                QV140_HardwareAccessories_SashLiftHandleQuantityAnswer = Q140_HardwareAccessories_SashLiftHandleQuantity.CurrentAnswerBackendName
            If Q141_HardwareAccessories_SashLimitClips IsNot Nothing Then _
                QV141_HardwareAccessories_SashLimitClipsAnswer = Q141_HardwareAccessories_SashLimitClips.CurrentAnswerBackendName
            If Q142_HardwareAccessories_ChainandPulleyandComplimentaryScrews IsNot Nothing Then _
                QV142_HardwareAccessories_ChainandPulleyandComplimentaryScrewsAnswer = Q142_HardwareAccessories_ChainandPulleyandComplimentaryScrews.CurrentAnswerBackendName
            If Q143_HardwareAccessories_OgeeLugs IsNot Nothing Then _
                QV143_HardwareAccessories_OgeeLugsAnswer = Q143_HardwareAccessories_OgeeLugs.CurrentAnswerBackendName
            If Q145_HardwareAccessories_FixedSash IsNot Nothing Then _
                QV145_HardwareAccessories_FixedSashAnswer = Q145_HardwareAccessories_FixedSash.CurrentAnswerBackendName
            If Q146_HardwareAccessories_CustodialLock IsNot Nothing Then _
                QV146_HardwareAccessories_CustodialLockAnswer = Q146_HardwareAccessories_CustodialLock.CurrentAnswerBackendName
            If Q147_HardwareAccessories_HoppeLock IsNot Nothing Then _
                QV147_HardwareAccessories_HoppeLockAnswer = Q147_HardwareAccessories_HoppeLock.CurrentAnswerBackendName
            ' QV148 is copied the same way, so an empty or non-numeric answer passes through
            ' unchanged.
            If Q148_HardwareAccessories_AmountofCheckRailLocks IsNot Nothing Then _
                QV148_HardwareAccessories_AmountofCheckRailLocksAnswer = Q148_HardwareAccessories_AmountofCheckRailLocks.CurrentAnswerBackendName
            If Q149_HardwareAccessories_Class5Balance IsNot Nothing Then _
                QV149_HardwareAccessories_Class5BalanceAnswer = Q149_HardwareAccessories_Class5Balance.CurrentAnswerBackendName
            If Q150_HardwareAccessories_Closer IsNot Nothing Then _
                QV150_HardwareAccessories_CloserAnswer = Q150_HardwareAccessories_Closer.CurrentAnswerBackendName
            If Q151_HardwareAccessories_KeyedAlike IsNot Nothing Then _
                QV151_HardwareAccessories_KeyedAlikeAnswer = Q151_HardwareAccessories_KeyedAlike.CurrentAnswerBackendName
            If Q153_HardwareAccessories_HalfCylinderonInactivePanel IsNot Nothing Then _
                QV153_HardwareAccessories_HalfCylinderonInactivePanelAnswer = Q153_HardwareAccessories_HalfCylinderonInactivePanel.CurrentAnswerBackendName
            If Q156_HardwareAccessories_TopFlushBolts IsNot Nothing Then _
                QV156_HardwareAccessories_TopFlushBoltsAnswer = Q156_HardwareAccessories_TopFlushBolts.CurrentAnswerBackendName
            If Q157_HardwareAccessories_BottomFlushBolts IsNot Nothing Then _
                QV157_HardwareAccessories_BottomFlushBoltsAnswer = Q157_HardwareAccessories_BottomFlushBolts.CurrentAnswerBackendName
            If Q160_HardwareAccessories_RadiusEdgePrep IsNot Nothing Then _
                QV160_HardwareAccessories_RadiusEdgePrepAnswer = Q160_HardwareAccessories_RadiusEdgePrep.CurrentAnswerBackendName
            If Q161_HardwareAccessories_PeepSite IsNot Nothing Then _
                QV161_HardwareAccessories_PeepSiteAnswer = Q161_HardwareAccessories_PeepSite.CurrentAnswerBackendName
            If Q162_HardwareAccessories_MailslotPrep IsNot Nothing Then _
                QV162_HardwareAccessories_MailslotPrepAnswer = Q162_HardwareAccessories_MailslotPrep.CurrentAnswerBackendName
            If Q163_HardwareAccessories_JambReinforcementPlate IsNot Nothing Then _
                QV163_HardwareAccessories_JambReinforcementPlateAnswer = Q163_HardwareAccessories_JambReinforcementPlate.CurrentAnswerBackendName
            If Q165_HardwareAccessories_ApplyNewStrikes IsNot Nothing Then _
                QV165_HardwareAccessories_ApplyNewStrikesAnswer = Q165_HardwareAccessories_ApplyNewStrikes.CurrentAnswerBackendName
            If Q166_HardwareAccessories_AuxiliarySecurityLock IsNot Nothing Then _
                QV166_HardwareAccessories_AuxiliarySecurityLockAnswer = Q166_HardwareAccessories_AuxiliarySecurityLock.CurrentAnswerBackendName
            If Q167_HardwareAccessories_OperatingHardware IsNot Nothing Then _
                QV167_HardwareAccessories_OperatingHardwareAnswer = Q167_HardwareAccessories_OperatingHardware.CurrentAnswerBackendName
            If Q168_HardwareAccessories_BypassHandle IsNot Nothing Then _
                QV168_HardwareAccessories_BypassHandleAnswer = Q168_HardwareAccessories_BypassHandle.CurrentAnswerBackendName
            If Q170_HardwareAccessories_ApplyHardwareChannel IsNot Nothing Then _
                QV170_HardwareAccessories_ApplyHardwareChannelAnswer = Q170_HardwareAccessories_ApplyHardwareChannel.CurrentAnswerBackendName
            If Q171_HardwareAccessories_ApplyWheels IsNot Nothing Then _
                QV171_HardwareAccessories_ApplyWheelsAnswer = Q171_HardwareAccessories_ApplyWheels.CurrentAnswerBackendName
            If Q172_HardwareAccessories_ApplyEdgePull IsNot Nothing Then _
                QV172_HardwareAccessories_ApplyEdgePullAnswer = Q172_HardwareAccessories_ApplyEdgePull.CurrentAnswerBackendName
            If Q173_HardwareAccessories_HandleEscutcheonPrep IsNot Nothing Then _
                QV173_HardwareAccessories_HandleEscutcheonPrepAnswer = Q173_HardwareAccessories_HandleEscutcheonPrep.CurrentAnswerBackendName
            ' The three finger-pull answers below are copied separately, each only when its own
            ' question object was bound.
            If Q174_HardwareAccessories_FingerPullPrimaryPanel IsNot Nothing Then _
                QV174_HardwareAccessories_FingerPullPrimaryPanelAnswer = Q174_HardwareAccessories_FingerPullPrimaryPanel.CurrentAnswerBackendName
            If Q175_HardwareAccessories_FingerPullSecondaryPanel IsNot Nothing Then _
                QV175_HardwareAccessories_FingerPullSecondaryPanelAnswer = Q175_HardwareAccessories_FingerPullSecondaryPanel.CurrentAnswerBackendName
            If Q176_HardwareAccessories_FingerPull IsNot Nothing Then _
                QV176_HardwareAccessories_FingerPullAnswer = Q176_HardwareAccessories_FingerPull.CurrentAnswerBackendName
            If Q177_HardwareAccessories_ExteriorFingerPullPrep IsNot Nothing Then _
                QV177_HardwareAccessories_ExteriorFingerPullPrepAnswer = Q177_HardwareAccessories_ExteriorFingerPullPrep.CurrentAnswerBackendName
            If Q178_HardwareAccessories_PrimaryPanelHardware IsNot Nothing Then _
                QV178_HardwareAccessories_PrimaryPanelHardwareAnswer = Q178_HardwareAccessories_PrimaryPanelHardware.CurrentAnswerBackendName
            If Q179_HardwareAccessories_SecondaryPanelHardware IsNot Nothing Then _
                QV179_HardwareAccessories_SecondaryPanelHardwareAnswer = Q179_HardwareAccessories_SecondaryPanelHardware.CurrentAnswerBackendName
            If Q180_HardwareAccessories_FlushBoltsColor IsNot Nothing Then _
                QV180_HardwareAccessories_FlushBoltsColorAnswer = Q180_HardwareAccessories_FlushBoltsColor.CurrentAnswerBackendName
            If Q181_HardwareAccessories_RollerCatch IsNot Nothing Then _
                QV181_HardwareAccessories_RollerCatchAnswer = Q181_HardwareAccessories_RollerCatch.CurrentAnswerBackendName
            If Q182_HardwareAccessories_HardwareKit IsNot Nothing Then _
                QV182_HardwareAccessories_HardwareKitAnswer = Q182_HardwareAccessories_HardwareKit.CurrentAnswerBackendName
            If Q183_HardwareAccessories_Astragal IsNot Nothing Then _
                QV183_HardwareAccessories_AstragalAnswer = Q183_HardwareAccessories_Astragal.CurrentAnswerBackendName
            ' The two storm-window answers come from their own questions and are unrelated to QV69
            ' from "Mesh Type".
            If Q191_HardwareAccessories_StormWindowMeshType IsNot Nothing Then _
                QV191_HardwareAccessories_StormWindowMeshTypeAnswer = Q191_HardwareAccessories_StormWindowMeshType.CurrentAnswerBackendName
            If Q193_HardwareAccessories_StormWindowInsertGlassType IsNot Nothing Then _
                QV193_HardwareAccessories_StormWindowInsertGlassTypeAnswer = Q193_HardwareAccessories_StormWindowInsertGlassType.CurrentAnswerBackendName
            If Q275_HardwareAccessories_PanelAutomation IsNot Nothing Then _
                QV275_HardwareAccessories_PanelAutomationAnswer = Q275_HardwareAccessories_PanelAutomation.CurrentAnswerBackendName
            If Q278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLook IsNot Nothing Then _
                QV278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLookAnswer = Q278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLook.CurrentAnswerBackendName
            If Q279_HardwareAccessories_AdditionalDoorHandleColor IsNot Nothing Then _
                QV279_HardwareAccessories_AdditionalDoorHandleColorAnswer = Q279_HardwareAccessories_AdditionalDoorHandleColor.CurrentAnswerBackendName
            ' This is the final copy. The Sub then returns with no value, and all of its work is
            ' in the group, question and answer fields set above.
            If Q280_HardwareAccessories_AdditionalDoorHandleType IsNot Nothing Then _
                QV280_HardwareAccessories_AdditionalDoorHandleTypeAnswer = Q280_HardwareAccessories_AdditionalDoorHandleType.CurrentAnswerBackendName
        End Sub

    End Class

End Class
