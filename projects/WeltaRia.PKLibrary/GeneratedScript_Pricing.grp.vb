' Resolves the Hardware-Accessories questions for the nested window class and stores each one's
' current answer backend name for later use. Its one method runs three passes in a fixed order. It
' reads each question from the window's own group, then asks the parent window for any field still
' Nothing, and only after that copies answers into the matching QV fields. The Q and QV fields are
' shared state on the nested class. A question object may come from this window or from its
' parent, and the copied answer reflects whichever window supplied it. Option Strict Off permits
' late binding and implicit narrowing conversions throughout the file.
Option Strict Off
Option Explicit On

Imports System
Imports VB = Microsoft.VisualBasic
Imports System.Windows.Forms
Imports WeltaRia.DataAccessInterface
Imports WeltaRia.Interface
Imports ZALDETIA.Utilities

Partial Public Class GeneratedScript_Pricing : Inherits WeltaRia.PKLibrary.NonCS_Pricing


    Private Partial Class WindowInfo_PB8

        ''' <summary>
        ''' Fills the Hardware-Accessories question fields in three passes. First it reads them from
        ''' this window's own group. Then it fills the gaps from the parent window. Finally it
        ''' copies each resolved question's current answer backend name into its QV field. Nothing
        ''' loops over the names, so adding or removing a question means editing one line in each of
        ''' the three passes. The name string and the Q and QV fields must match across all three.
        ''' </summary>
        <JitInPKCaching()> Private Sub InitQuestions5()
            ' Without a window there is nothing to read. The parent fallback cannot be reached
            ' either, because it goes through oWindow. In that case the group, question and answer
            ' fields are all left exactly as they were before the call.
            If oWindow Is Nothing Then Exit Sub
            ' Whatever this lookup yields, including Nothing, replaces the previous Group36 value.
            ' This method never assigns Group36 from the parent window.
            Group36_HardwareAccessories = oWindow.QuestionGroups("Hardware-Accessories")
            ' When the group is missing, this whole block is skipped and the Q fields are not
            ' reset. Any reference left in a field from an earlier call stays in place. The parent
            ' fallback below will not replace it either, because that fallback only fills fields
            ' that are Nothing.
            If Group36_HardwareAccessories IsNot Nothing Then
                ' Each name string must be identical to the string in the matching FindQuestion
                ' call below. Otherwise the own-window lookup and the parent lookup would aim at
                ' different questions for the same field.
                Q37_HardwareAccessories_Jambliner = Group36_HardwareAccessories.Questions("Jambliner")
                ' "With Astragal" is held in Q38 and must reach QV38 in the copy pass. The number
                ' after Q and after QV ties a question field to its answer field, so both must
                ' change together if a field is renumbered.
                Q38_HardwareAccessories_WithAstragal = Group36_HardwareAccessories.Questions("With Astragal")
                ' Field numbers skip values, jumping from Q38 to Q55 and Q56, so a field's number
                ' cannot be inferred from its place in the list. The Q and QV fields on any new
                ' line must carry the same number.
                Q55_HardwareAccessories_UltraScreen = Group36_HardwareAccessories.Questions("Ultra Screen")
                ' The "#" is part of the lookup string but has no counterpart in the field name.
                ' Field names drop punctuation, so they cannot be used to rebuild the lookup
                ' strings.
                Q56_HardwareAccessories_144Screen = Group36_HardwareAccessories.Questions("#144 Screen")
                ' "Screen", "Screen Track", "Ultra Screen", "#144 Screen" and "Storm Window Mesh
                ' Type" are separate questions with separate fields. Swapping a name between these
                ' lines would store one question's answer in another question's field.
                Q67_HardwareAccessories_Screen = Group36_HardwareAccessories.Questions("Screen")
                ' The whole name "Screen Track" is passed here. Sharing the word "Screen" with Q67
                ' does not let one lookup fill both fields, because each field is assigned only by
                ' its own line.
                Q68_HardwareAccessories_ScreenTrack = Group36_HardwareAccessories.Questions("Screen Track")
                ' "Mesh Type" feeds Q69, while "Storm Window Mesh Type" feeds Q191. A text replace
                ' on "Mesh Type" would hit both strings in every pass, so it has to be checked
                ' line by line.
                Q69_HardwareAccessories_MeshType = Group36_HardwareAccessories.Questions("Mesh Type")
                ' The parentheses stay in the lookup string even though the field name omits them.
                ' The fallback call uses the same exact text.
                Q70_HardwareAccessories_ScreensApplied = Group36_HardwareAccessories.Questions("Screen(s) Applied")
                ' These assignments do not depend on one another, so reordering lines inside this
                ' block changes nothing. Only the pairing of each string with its field matters.
                Q71_HardwareAccessories_RetractableScreenSideCover = Group36_HardwareAccessories.Questions("Retractable Screen Side Cover")
                ' "Storm Window Combination", "Storm Window Mesh Type" and "Storm Window Insert
                ' Glass Type" share a prefix but are three separate lookups into Q77, Q191 and
                ' Q193.
                Q77_HardwareAccessories_StormWindowCombination = Group36_HardwareAccessories.Questions("Storm Window Combination")
                ' When the group exists, every line here overwrites its field with whatever the
                ' lookup yields, so a reference left by an earlier call is replaced on this path.
                ' Within this method, only the parent fallback can refill a field this lookup left
                ' Nothing.
                Q102_HardwareAccessories_ProtectiveSillCover = Group36_HardwareAccessories.Questions("Protective Sill Cover")
                ' "Hardware Color" is one of several colour questions. The others, such as "Hinge
                ' Color" and "Flush Bolts Color", have their own fields Q121 and Q180 and are
                ' never read through Q107.
                Q107_HardwareAccessories_HardwareColor = Group36_HardwareAccessories.Questions("Hardware Color")
                ' "Handle Style" in Q108 is a separate lookup from "Door Handle Type" in Q113 and
                ' "Additional Door Handle Type" in Q280.
                Q108_HardwareAccessories_HandleStyle = Group36_HardwareAccessories.Questions("Handle Style")
                ' "Lock Type" is a separate question from "Lock Height" in Q122 and from the named
                ' locks such as "Hoppe Lock" in Q147.
                Q109_HardwareAccessories_LockType = Group36_HardwareAccessories.Questions("Lock Type")
                ' No Q111 line appears in any of the three passes, so the gap after Q110 is
                ' consistent. A question given that number would need a line in each pass.
                Q110_HardwareAccessories_WindowHardware = Group36_HardwareAccessories.Questions("Window Hardware")
                ' "Door Hardware" in Q112 and "Window Hardware" in Q110 are each looked up by full
                ' name, so the two fields never share a question.
                Q112_HardwareAccessories_DoorHardware = Group36_HardwareAccessories.Questions("Door Hardware")
                Q113_HardwareAccessories_DoorHandleType = Group36_HardwareAccessories.Questions("Door Handle Type")
                ' The consecutive fields Q114 to Q117 hold "Boring", "Deadlock Bore", "Edge Bore"
                ' and "Mortise". These are four separate lookups, and their numbers follow the
                ' same order in the fallback and copy passes.
                Q114_HardwareAccessories_Boring = Group36_HardwareAccessories.Questions("Boring")
                Q115_HardwareAccessories_DeadlockBore = Group36_HardwareAccessories.Questions("Deadlock Bore")
                Q116_HardwareAccessories_EdgeBore = Group36_HardwareAccessories.Questions("Edge Bore")
                Q117_HardwareAccessories_Mortise = Group36_HardwareAccessories.Questions("Mortise")
                ' "Sash Lift Handle Color" (Q118), "Bottom Sash Lift Handle(s)" (Q139) and "Sash
                ' Lift Handle Quantity" (Q140) share words but are three separate lookups, each
                ' paired with its own field.
                Q118_HardwareAccessories_SashLiftHandleColor = Group36_HardwareAccessories.Questions("Sash Lift Handle Color")
                Q119_HardwareAccessories_StrikeType = Group36_HardwareAccessories.Questions("Strike Type")
                Q120_HardwareAccessories_HingeType = Group36_HardwareAccessories.Questions("Hinge Type")
                ' "Hinge Color" follows "Hinge Type" in Q120. The two names differ only in the
                ' last word, so the string on each line must be checked against its field name.
                Q121_HardwareAccessories_HingeColor = Group36_HardwareAccessories.Questions("Hinge Color")
                ' Only the question reference is stored here. Its answer reaches QV122 as the
                ' backend name, and only in the copy pass.
                Q122_HardwareAccessories_LockHeight = Group36_HardwareAccessories.Questions("Lock Height")
                Q123_HardwareAccessories_Backset = Group36_HardwareAccessories.Questions("Backset")
                ' The long name "Include Construction Door Panel" must be typed identically in the
                ' fallback. The field name cannot be used to check it, because it drops the
                ' spaces.
                Q125_HardwareAccessories_IncludeConstructionDoorPanel = Group36_HardwareAccessories.Questions("Include Construction Door Panel")
                ' Field numbers jump from Q125 to Q128 here. The gap affects only naming, not the
                ' lookups.
                Q128_HardwareAccessories_TravelBag = Group36_HardwareAccessories.Questions("Travel Bag")
                ' The hyphen in "Multi-Point" is part of the lookup string and has no counterpart
                ' in the field name AwningMultiPointHardware.
                Q129_HardwareAccessories_AwningMultiPointHardware = Group36_HardwareAccessories.Questions("Awning Multi-Point Hardware")
                ' The spaced hyphens are part of the string passed to the lookup. They must not be
                ' trimmed to look like the field name.
                Q133_HardwareAccessories_SecurityLockTiltTurnorInswingOnlyUnit = Group36_HardwareAccessories.Questions("Security Lock - Tilt-Turn or Inswing Only Unit")
                ' "Friction Limiter" in Q134 is distinct from the sash limiter question on the
                ' next line, whose name carries its own hyphen and slash.
                Q134_HardwareAccessories_FrictionLimiter = Group36_HardwareAccessories.Questions("Friction Limiter")
                ' This single name contains both " - " and " / ". It is one question, stored whole
                ' in Q135, not two names joined together.
                Q135_HardwareAccessories_SashLimiterTiltOnlyHopperUnit = Group36_HardwareAccessories.Questions("Sash Limiter - Tilt Only / Hopper Unit")
                ' "Coastal Hardware" and "Egress Hardware" on the next line are separate questions
                ' with consecutive fields Q136 and Q137.
                Q136_HardwareAccessories_CoastalHardware = Group36_HardwareAccessories.Questions("Coastal Hardware")
                Q137_HardwareAccessories_EgressHardware = Group36_HardwareAccessories.Questions("Egress Hardware")
                ' "With Hardware", "Window Hardware", "Door Hardware", "Operating Hardware" and
                ' "Coastal Hardware" are all distinct questions. Each must stay paired with its
                ' own field here, in the fallback and in the answer copy.
                Q138_HardwareAccessories_WithHardware = Group36_HardwareAccessories.Questions("With Hardware")
                ' As with "Screen(s) Applied", the "(s)" stays in the string. The field name
                ' BottomSashLiftHandles drops the parentheses.
                Q139_HardwareAccessories_BottomSashLiftHandles = Group36_HardwareAccessories.Questions("Bottom Sash Lift Handle(s)")
                ' This line only stores the question. The quantity itself is read from
                ' CurrentAnswerBackendName later, in the copy pass.
                Q140_HardwareAccessories_SashLiftHandleQuantity = Group36_HardwareAccessories.Questions("Sash Lift Handle Quantity")
                Q141_HardwareAccessories_SashLimitClips = Group36_HardwareAccessories.Questions("Sash Limit Clips")
                ' This long name is a single key. The field spells it without spaces, and the same
                ' spelling must appear in the fallback text.
                Q142_HardwareAccessories_ChainandPulleyandComplimentaryScrews = Group36_HardwareAccessories.Questions("Chain and Pulley and Complimentary Screws")
                Q143_HardwareAccessories_OgeeLugs = Group36_HardwareAccessories.Questions("Ogee Lugs")
                ' Q145 follows Q143, so no field numbered 144 is used in any pass.
                Q145_HardwareAccessories_FixedSash = Group36_HardwareAccessories.Questions("Fixed Sash")
                Q146_HardwareAccessories_CustodialLock = Group36_HardwareAccessories.Questions("Custodial Lock")
                Q147_HardwareAccessories_HoppeLock = Group36_HardwareAccessories.Questions("Hoppe Lock")
                ' This pass stores only the question reference. Its answer is read only in the
                ' copy pass.
                Q148_HardwareAccessories_AmountofCheckRailLocks = Group36_HardwareAccessories.Questions("Amount of Check Rail Locks")
                ' The digit in "Class 5 Balance" belongs to the name, kept as Class5Balance in the
                ' field. The field's own number, 149, is what ties it to QV149.
                Q149_HardwareAccessories_Class5Balance = Group36_HardwareAccessories.Questions("Class 5 Balance")
                Q150_HardwareAccessories_Closer = Group36_HardwareAccessories.Questions("Closer")
                ' "Keyed Alike" in Q151 is looked up by its own name, and nothing in this method
                ' links it to the lock questions around it.
                Q151_HardwareAccessories_KeyedAlike = Group36_HardwareAccessories.Questions("Keyed Alike")
                ' Q151 to Q153 skips Q152, and Q153 to Q156 skips two more. The fallback and copy
                ' passes have the same gaps.
                Q153_HardwareAccessories_HalfCylinderonInactivePanel = Group36_HardwareAccessories.Questions("Half Cylinder on Inactive Panel")
                ' "Top Flush Bolts" and "Bottom Flush Bolts" are separate questions, and "Flush
                ' Bolts Color" in Q180 is a third.
                Q156_HardwareAccessories_TopFlushBolts = Group36_HardwareAccessories.Questions("Top Flush Bolts")
                Q157_HardwareAccessories_BottomFlushBolts = Group36_HardwareAccessories.Questions("Bottom Flush Bolts")
                ' Q157 to Q160 skips two numbers, and the gap is the same in all three passes.
                Q160_HardwareAccessories_RadiusEdgePrep = Group36_HardwareAccessories.Questions("Radius Edge Prep")
                Q161_HardwareAccessories_PeepSite = Group36_HardwareAccessories.Questions("Peep Site")
                Q162_HardwareAccessories_MailslotPrep = Group36_HardwareAccessories.Questions("Mailslot Prep")
                ' "Jamb Reinforcement Plate" is distinct from "Jambliner" in Q37, even though both
                ' begin with "Jamb".
                Q163_HardwareAccessories_JambReinforcementPlate = Group36_HardwareAccessories.Questions("Jamb Reinforcement Plate")
                ' Q165 follows Q163, so Q164 is not used by this method.
                Q165_HardwareAccessories_ApplyNewStrikes = Group36_HardwareAccessories.Questions("Apply New Strikes")
                Q166_HardwareAccessories_AuxiliarySecurityLock = Group36_HardwareAccessories.Questions("Auxiliary Security Lock")
                Q167_HardwareAccessories_OperatingHardware = Group36_HardwareAccessories.Questions("Operating Hardware")
                ' "Bypass Handle" in Q168 is followed by Q170, so Q169 does not appear in any
                ' pass.
                Q168_HardwareAccessories_BypassHandle = Group36_HardwareAccessories.Questions("Bypass Handle")
                ' "Apply Hardware Channel", "Apply Wheels" and "Apply Edge Pull" share the "Apply"
                ' prefix with "Apply New Strikes" in Q165, but all four are separate lookups.
                Q170_HardwareAccessories_ApplyHardwareChannel = Group36_HardwareAccessories.Questions("Apply Hardware Channel")
                Q171_HardwareAccessories_ApplyWheels = Group36_HardwareAccessories.Questions("Apply Wheels")
                Q172_HardwareAccessories_ApplyEdgePull = Group36_HardwareAccessories.Questions("Apply Edge Pull")
                ' The " / " with its spaces is part of the question name, not a separator between
                ' two questions.
                Q173_HardwareAccessories_HandleEscutcheonPrep = Group36_HardwareAccessories.Questions("Handle / Escutcheon Prep")
                ' "Finger Pull - Primary Panel" keeps the spaced hyphen in the string, while the
                ' field name FingerPullPrimaryPanel drops it.
                Q174_HardwareAccessories_FingerPullPrimaryPanel = Group36_HardwareAccessories.Questions("Finger Pull - Primary Panel")
                ' The Secondary Panel variant differs from the previous line only in its last
                ' words. Each keeps its own field: Q175 here and Q174 above.
                Q175_HardwareAccessories_FingerPullSecondaryPanel = Group36_HardwareAccessories.Questions("Finger Pull - Secondary Panel")
                ' "Finger Pull" is a question of its own. It is separate from the Primary Panel
                ' and Secondary Panel variants on the neighbouring lines.
                Q176_HardwareAccessories_FingerPull = Group36_HardwareAccessories.Questions("Finger Pull")
                ' "Exterior Finger Pull Prep" is a fourth, separate finger pull question, held in
                ' Q177.
                Q177_HardwareAccessories_ExteriorFingerPullPrep = Group36_HardwareAccessories.Questions("Exterior Finger Pull Prep")
                ' "Primary Panel Hardware" and "Secondary Panel Hardware" in Q178 and Q179 are
                ' separate from the finger pull panel questions in Q174 and Q175.
                Q178_HardwareAccessories_PrimaryPanelHardware = Group36_HardwareAccessories.Questions("Primary Panel Hardware")
                Q179_HardwareAccessories_SecondaryPanelHardware = Group36_HardwareAccessories.Questions("Secondary Panel Hardware")
                ' "Flush Bolts Color" is a separate lookup from the bolt questions in Q156 and
                ' Q157.
                Q180_HardwareAccessories_FlushBoltsColor = Group36_HardwareAccessories.Questions("Flush Bolts Color")
                Q181_HardwareAccessories_RollerCatch = Group36_HardwareAccessories.Questions("Roller Catch")
                ' "Hardware Kit" in Q182 is another hardware question with its own field.
                Q182_HardwareAccessories_HardwareKit = Group36_HardwareAccessories.Questions("Hardware Kit")
                ' "Astragal" here and "With Astragal" above are different questions, held in Q183
                ' and Q38. Keep each string with its own field in all three passes.
                Q183_HardwareAccessories_Astragal = Group36_HardwareAccessories.Questions("Astragal")
                ' "Storm Window Mesh Type" fills Q191, not Q69, which holds the shorter "Mesh
                ' Type".
                Q191_HardwareAccessories_StormWindowMeshType = Group36_HardwareAccessories.Questions("Storm Window Mesh Type")
                ' Field numbers jump from Q183 to Q191 and Q193 here, and then to Q275. The
                ' fallback and copy passes follow the same numbers.
                Q193_HardwareAccessories_StormWindowInsertGlassType = Group36_HardwareAccessories.Questions("Storm Window Insert Glass Type")
                ' "Panel Automation" is stored in Q275 and copied to QV275.
                Q275_HardwareAccessories_PanelAutomation = Group36_HardwareAccessories.Questions("Panel Automation")
                ' The slash and parentheses stay in the name string, while the field name spells
                ' the same question without them. The fallback call repeats the text exactly.
                Q278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLook = Group36_HardwareAccessories.Questions("Additional Handle Set(s) to Split Int/Ext Look")
                ' "Additional Door Handle Color" and "Additional Door Handle Type" in Q279 and
                ' Q280 are separate from "Door Handle Type" in Q113.
                Q279_HardwareAccessories_AdditionalDoorHandleColor = Group36_HardwareAccessories.Questions("Additional Door Handle Color")
                ' Q280 is the last line of this block. It must also have matching lines at the end
                ' of the fallback and copy passes.
                Q280_HardwareAccessories_AdditionalDoorHandleType = Group36_HardwareAccessories.Questions("Additional Door Handle Type")
            End If
            ' This runs whether or not the own group was found. When Group36 is Nothing, none of
            ' the Q fields were assigned above, so every field that is still Nothing is tried on
            ' the parent. This method itself asks only oWindow.ParentWindow and does not walk
            ' further up.
            If oWindow.ParentWindow IsNot Nothing Then
                ' grp is only a receiving slot for FindQuestion. It is shared by every call below
                ' and never read afterwards in this method. The group found on the parent
                ' therefore never ends up in Group36.
                Dim grp As QuestionGroup = Nothing
                ' The Is Nothing guard gives this window's own question priority. The parent is
                ' asked only for questions the own group did not supply. The code depends on
                ' FindQuestion filling in the last argument, since no return value is used. For
                ' example, if this window's group yields "Jambliner" but not "Hoppe Lock", Q37
                ' keeps the window's own question and only Q147 is looked up on the parent. The
                ' group name passed here must stay the same literal as the QuestionGroups lookup
                ' above.
                If Q37_HardwareAccessories_Jambliner Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Jambliner", grp, Q37_HardwareAccessories_Jambliner)
                ' The guard, the name text and the last argument must all refer to the same
                ' question. Here Q38 is tested and passed with "With Astragal", the same text the
                ' own-group pass used for Q38.
                If Q38_HardwareAccessories_WithAstragal Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "With Astragal", grp, Q38_HardwareAccessories_WithAstragal)
                ' Each call names the group by text rather than passing Group36. This matters
                ' because Group36 may be Nothing when this block runs.
                If Q55_HardwareAccessories_UltraScreen Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Ultra Screen", grp, Q55_HardwareAccessories_UltraScreen)
                ' The "#" must be present here too. Without it, this call would ask the parent for
                ' a different name than the own-group pass used for Q56.
                If Q56_HardwareAccessories_144Screen Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "#144 Screen", grp, Q56_HardwareAccessories_144Screen)
                ' Each guarded line is independent. If the parent supplies "Screen" but not
                ' "Screen Track", Q67 is filled, Q68 stays as it was, and only QV67 is refreshed
                ' below.
                If Q67_HardwareAccessories_Screen Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Screen", grp, Q67_HardwareAccessories_Screen)
                If Q68_HardwareAccessories_ScreenTrack Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Screen Track", grp, Q68_HardwareAccessories_ScreenTrack)
                ' The fallback for Q69 uses "Mesh Type", not "Storm Window Mesh Type", which is
                ' asked for separately on the Q191 line.
                If Q69_HardwareAccessories_MeshType Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Mesh Type", grp, Q69_HardwareAccessories_MeshType)
                If Q70_HardwareAccessories_ScreensApplied Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Screen(s) Applied", grp, Q70_HardwareAccessories_ScreensApplied)
                If Q71_HardwareAccessories_RetractableScreenSideCover Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Retractable Screen Side Cover", grp, Q71_HardwareAccessories_RetractableScreenSideCover)
                ' When the own group supplied every question, every guard here is false and no
                ' call runs. The block itself is still entered whenever a parent window exists.
                If Q77_HardwareAccessories_StormWindowCombination Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Storm Window Combination", grp, Q77_HardwareAccessories_StormWindowCombination)
                If Q102_HardwareAccessories_ProtectiveSillCover Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Protective Sill Cover", grp, Q102_HardwareAccessories_ProtectiveSillCover)
                ' grp is not reset to Nothing between calls. Each executed call receives whatever
                ' value grp holds after the previous executed call.
                If Q107_HardwareAccessories_HardwareColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Hardware Color", grp, Q107_HardwareAccessories_HardwareColor)
                If Q108_HardwareAccessories_HandleStyle Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Handle Style", grp, Q108_HardwareAccessories_HandleStyle)
                ' Keep the field name identical in the guard and the call on every line. If a
                ' guard tested one field but the call passed another, a field the own group had
                ' already filled could be replaced from the parent.
                If Q109_HardwareAccessories_LockType Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Lock Type", grp, Q109_HardwareAccessories_LockType)
                If Q110_HardwareAccessories_WindowHardware Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Window Hardware", grp, Q110_HardwareAccessories_WindowHardware)
                If Q112_HardwareAccessories_DoorHardware Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Door Hardware", grp, Q112_HardwareAccessories_DoorHardware)
                If Q113_HardwareAccessories_DoorHandleType Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Door Handle Type", grp, Q113_HardwareAccessories_DoorHandleType)
                ' Example: the own group yields "Boring" and "Mortise" but not "Deadlock Bore" or
                ' "Edge Bore". Then only the Q115 and Q116 calls run, and Q114 and Q117 keep this
                ' window's questions.
                If Q114_HardwareAccessories_Boring Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Boring", grp, Q114_HardwareAccessories_Boring)
                If Q115_HardwareAccessories_DeadlockBore Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Deadlock Bore", grp, Q115_HardwareAccessories_DeadlockBore)
                If Q116_HardwareAccessories_EdgeBore Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Edge Bore", grp, Q116_HardwareAccessories_EdgeBore)
                If Q117_HardwareAccessories_Mortise Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Mortise", grp, Q117_HardwareAccessories_Mortise)
                If Q118_HardwareAccessories_SashLiftHandleColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Sash Lift Handle Color", grp, Q118_HardwareAccessories_SashLiftHandleColor)
                If Q119_HardwareAccessories_StrikeType Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Strike Type", grp, Q119_HardwareAccessories_StrikeType)
                If Q120_HardwareAccessories_HingeType Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Hinge Type", grp, Q120_HardwareAccessories_HingeType)
                If Q121_HardwareAccessories_HingeColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Hinge Color", grp, Q121_HardwareAccessories_HingeColor)
                If Q122_HardwareAccessories_LockHeight Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Lock Height", grp, Q122_HardwareAccessories_LockHeight)
                If Q123_HardwareAccessories_Backset Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Backset", grp, Q123_HardwareAccessories_Backset)
                ' The long name must match the own-group text exactly, including the spaces that
                ' the field name leaves out.
                If Q125_HardwareAccessories_IncludeConstructionDoorPanel Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Include Construction Door Panel", grp, Q125_HardwareAccessories_IncludeConstructionDoorPanel)
                If Q128_HardwareAccessories_TravelBag Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Travel Bag", grp, Q128_HardwareAccessories_TravelBag)
                If Q129_HardwareAccessories_AwningMultiPointHardware Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Awning Multi-Point Hardware", grp, Q129_HardwareAccessories_AwningMultiPointHardware)
                ' This name must match the own-window lookup character for character, including
                ' the hyphens and spacing.
                If Q133_HardwareAccessories_SecurityLockTiltTurnorInswingOnlyUnit Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Security Lock - Tilt-Turn or Inswing Only Unit", grp, Q133_HardwareAccessories_SecurityLockTiltTurnorInswingOnlyUnit)
                If Q134_HardwareAccessories_FrictionLimiter Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Friction Limiter", grp, Q134_HardwareAccessories_FrictionLimiter)
                ' The spaced hyphen and slash stay in this text, matching the own-group lookup for
                ' Q135.
                If Q135_HardwareAccessories_SashLimiterTiltOnlyHopperUnit Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Sash Limiter - Tilt Only / Hopper Unit", grp, Q135_HardwareAccessories_SashLimiterTiltOnlyHopperUnit)
                If Q136_HardwareAccessories_CoastalHardware Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Coastal Hardware", grp, Q136_HardwareAccessories_CoastalHardware)
                If Q137_HardwareAccessories_EgressHardware Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Egress Hardware", grp, Q137_HardwareAccessories_EgressHardware)
                If Q138_HardwareAccessories_WithHardware Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "With Hardware", grp, Q138_HardwareAccessories_WithHardware)
                ' The "(s)" is kept here, as in the own-group lookup for Q139.
                If Q139_HardwareAccessories_BottomSashLiftHandles Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Bottom Sash Lift Handle(s)", grp, Q139_HardwareAccessories_BottomSashLiftHandles)
                If Q140_HardwareAccessories_SashLiftHandleQuantity Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Sash Lift Handle Quantity", grp, Q140_HardwareAccessories_SashLiftHandleQuantity)
                If Q141_HardwareAccessories_SashLimitClips Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Sash Limit Clips", grp, Q141_HardwareAccessories_SashLimitClips)
                ' The name is repeated verbatim from the own-group pass. Editing its spelling on
                ' one line only would make the two lookups target different names.
                If Q142_HardwareAccessories_ChainandPulleyandComplimentaryScrews Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Chain and Pulley and Complimentary Screws", grp, Q142_HardwareAccessories_ChainandPulleyandComplimentaryScrews)
                If Q143_HardwareAccessories_OgeeLugs Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Ogee Lugs", grp, Q143_HardwareAccessories_OgeeLugs)
                If Q145_HardwareAccessories_FixedSash Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Fixed Sash", grp, Q145_HardwareAccessories_FixedSash)
                If Q146_HardwareAccessories_CustodialLock Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Custodial Lock", grp, Q146_HardwareAccessories_CustodialLock)
                ' A parent question placed in Q147 is the parent's own object, so QV147 below
                ' reads the answer as it stands on the parent window.
                If Q147_HardwareAccessories_HoppeLock Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Hoppe Lock", grp, Q147_HardwareAccessories_HoppeLock)
                If Q148_HardwareAccessories_AmountofCheckRailLocks Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Amount of Check Rail Locks", grp, Q148_HardwareAccessories_AmountofCheckRailLocks)
                ' "Class 5 Balance" keeps the space and digit exactly as in the own-group lookup.
                If Q149_HardwareAccessories_Class5Balance Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Class 5 Balance", grp, Q149_HardwareAccessories_Class5Balance)
                If Q150_HardwareAccessories_Closer Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Closer", grp, Q150_HardwareAccessories_Closer)
                If Q151_HardwareAccessories_KeyedAlike Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Keyed Alike", grp, Q151_HardwareAccessories_KeyedAlike)
                If Q153_HardwareAccessories_HalfCylinderonInactivePanel Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Half Cylinder on Inactive Panel", grp, Q153_HardwareAccessories_HalfCylinderonInactivePanel)
                ' "Top Flush Bolts" and "Bottom Flush Bolts" each have their own guard, so one can
                ' come from this window and the other from the parent.
                If Q156_HardwareAccessories_TopFlushBolts Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Top Flush Bolts", grp, Q156_HardwareAccessories_TopFlushBolts)
                If Q157_HardwareAccessories_BottomFlushBolts Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Bottom Flush Bolts", grp, Q157_HardwareAccessories_BottomFlushBolts)
                ' After this block, some Q fields may reference this window's questions and others
                ' the parent's, and nothing records which source each came from.
                If Q160_HardwareAccessories_RadiusEdgePrep Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Radius Edge Prep", grp, Q160_HardwareAccessories_RadiusEdgePrep)
                If Q161_HardwareAccessories_PeepSite Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Peep Site", grp, Q161_HardwareAccessories_PeepSite)
                If Q162_HardwareAccessories_MailslotPrep Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Mailslot Prep", grp, Q162_HardwareAccessories_MailslotPrep)
                If Q163_HardwareAccessories_JambReinforcementPlate Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Jamb Reinforcement Plate", grp, Q163_HardwareAccessories_JambReinforcementPlate)
                ' "Apply New Strikes" is asked for by its full name, and the guard keeps any
                ' question the own group already put in Q165.
                If Q165_HardwareAccessories_ApplyNewStrikes Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Apply New Strikes", grp, Q165_HardwareAccessories_ApplyNewStrikes)
                If Q166_HardwareAccessories_AuxiliarySecurityLock Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Auxiliary Security Lock", grp, Q166_HardwareAccessories_AuxiliarySecurityLock)
                ' If this call leaves Q167 Nothing, the copy pass skips QV167 as well.
                If Q167_HardwareAccessories_OperatingHardware Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Operating Hardware", grp, Q167_HardwareAccessories_OperatingHardware)
                If Q168_HardwareAccessories_BypassHandle Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Bypass Handle", grp, Q168_HardwareAccessories_BypassHandle)
                If Q170_HardwareAccessories_ApplyHardwareChannel Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Apply Hardware Channel", grp, Q170_HardwareAccessories_ApplyHardwareChannel)
                If Q171_HardwareAccessories_ApplyWheels Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Apply Wheels", grp, Q171_HardwareAccessories_ApplyWheels)
                If Q172_HardwareAccessories_ApplyEdgePull Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Apply Edge Pull", grp, Q172_HardwareAccessories_ApplyEdgePull)
                ' The spaced slash is kept here, as in the own-group lookup for Q173.
                If Q173_HardwareAccessories_HandleEscutcheonPrep Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Handle / Escutcheon Prep", grp, Q173_HardwareAccessories_HandleEscutcheonPrep)
                ' The Primary and Secondary Panel finger pull calls differ in only one word, so
                ' check each against its field, Q174 or Q175.
                If Q174_HardwareAccessories_FingerPullPrimaryPanel Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Finger Pull - Primary Panel", grp, Q174_HardwareAccessories_FingerPullPrimaryPanel)
                If Q175_HardwareAccessories_FingerPullSecondaryPanel Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Finger Pull - Secondary Panel", grp, Q175_HardwareAccessories_FingerPullSecondaryPanel)
                ' "Finger Pull" alone asks the parent for that exact name, not for any of the
                ' longer finger pull names.
                If Q176_HardwareAccessories_FingerPull Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Finger Pull", grp, Q176_HardwareAccessories_FingerPull)
                If Q177_HardwareAccessories_ExteriorFingerPullPrep Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Exterior Finger Pull Prep", grp, Q177_HardwareAccessories_ExteriorFingerPullPrep)
                If Q178_HardwareAccessories_PrimaryPanelHardware Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Primary Panel Hardware", grp, Q178_HardwareAccessories_PrimaryPanelHardware)
                If Q179_HardwareAccessories_SecondaryPanelHardware Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Secondary Panel Hardware", grp, Q179_HardwareAccessories_SecondaryPanelHardware)
                If Q180_HardwareAccessories_FlushBoltsColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Flush Bolts Color", grp, Q180_HardwareAccessories_FlushBoltsColor)
                If Q181_HardwareAccessories_RollerCatch Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Roller Catch", grp, Q181_HardwareAccessories_RollerCatch)
                If Q182_HardwareAccessories_HardwareKit Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Hardware Kit", grp, Q182_HardwareAccessories_HardwareKit)
                ' The plain "Astragal" text goes with Q183. "With Astragal" has its own call for
                ' Q38 near the top of this block.
                If Q183_HardwareAccessories_Astragal Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Astragal", grp, Q183_HardwareAccessories_Astragal)
                ' This call is for Q191 and is separate from the Q69 "Mesh Type" call.
                If Q191_HardwareAccessories_StormWindowMeshType Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Storm Window Mesh Type", grp, Q191_HardwareAccessories_StormWindowMeshType)
                If Q193_HardwareAccessories_StormWindowInsertGlassType Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Storm Window Insert Glass Type", grp, Q193_HardwareAccessories_StormWindowInsertGlassType)
                ' "Panel Automation" has no special characters, but like every line it still
                ' depends on matching the own-group text for Q275.
                If Q275_HardwareAccessories_PanelAutomation Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Panel Automation", grp, Q275_HardwareAccessories_PanelAutomation)
                ' The slash and parentheses repeat the own-group text for Q278 exactly.
                If Q278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLook Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Additional Handle Set(s) to Split Int/Ext Look", grp, Q278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLook)
                If Q279_HardwareAccessories_AdditionalDoorHandleColor Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Additional Door Handle Color", grp, Q279_HardwareAccessories_AdditionalDoorHandleColor)
                ' A question added to the list needs its own guarded FindQuestion line in this
                ' block. A question missing from this block is never looked up on the parent.
                If Q280_HardwareAccessories_AdditionalDoorHandleType Is Nothing Then oWindow.ParentWindow.FindQuestion("Hardware-Accessories", "Additional Door Handle Type", grp, Q280_HardwareAccessories_AdditionalDoorHandleType)
            End If
            ' This block has to stay after the parent-window fallback. A question that only the
            ' parent window supplies is still Nothing before that step, so if this copy ran
            ' earlier its answer would be skipped. Each guard also keeps CurrentAnswerBackendName
            ' from being read on a Nothing reference. When a question is still Nothing, its QV
            ' field is not assigned and keeps whatever value it already had. A later call
            ' therefore does not clear an answer stored by an earlier one.
            If Q37_HardwareAccessories_Jambliner IsNot Nothing Then QV37_HardwareAccessories_JamblinerAnswer = Q37_HardwareAccessories_Jambliner.CurrentAnswerBackendName
            ' QV38 receives Q38's answer whether Q38 came from this window's group or from the
            ' parent.
            If Q38_HardwareAccessories_WithAstragal IsNot Nothing Then QV38_HardwareAccessories_WithAstragalAnswer = Q38_HardwareAccessories_WithAstragal.CurrentAnswerBackendName
            ' Example: with no own group and a parent that has "Ultra Screen", Q55 references the
            ' parent's question, and QV55 gets that question's current answer backend name.
            If Q55_HardwareAccessories_UltraScreen IsNot Nothing Then QV55_HardwareAccessories_UltraScreenAnswer = Q55_HardwareAccessories_UltraScreen.CurrentAnswerBackendName
            ' The value is read once, during this call. A later change of the question's answer
            ' reaches QV56 only when this method runs again.
            If Q56_HardwareAccessories_144Screen IsNot Nothing Then QV56_HardwareAccessories_144ScreenAnswer = Q56_HardwareAccessories_144Screen.CurrentAnswerBackendName
            ' Guard, source and target carry the same number: Q67 is tested, Q67 is read and QV67
            ' is written.
            If Q67_HardwareAccessories_Screen IsNot Nothing Then QV67_HardwareAccessories_ScreenAnswer = Q67_HardwareAccessories_Screen.CurrentAnswerBackendName
            If Q68_HardwareAccessories_ScreenTrack IsNot Nothing Then QV68_HardwareAccessories_ScreenTrackAnswer = Q68_HardwareAccessories_ScreenTrack.CurrentAnswerBackendName
            ' QV69 holds the "Mesh Type" answer, while the "Storm Window Mesh Type" answer goes to
            ' QV191 further down.
            If Q69_HardwareAccessories_MeshType IsNot Nothing Then QV69_HardwareAccessories_MeshTypeAnswer = Q69_HardwareAccessories_MeshType.CurrentAnswerBackendName
            If Q70_HardwareAccessories_ScreensApplied IsNot Nothing Then QV70_HardwareAccessories_ScreensAppliedAnswer = Q70_HardwareAccessories_ScreensApplied.CurrentAnswerBackendName
            If Q71_HardwareAccessories_RetractableScreenSideCover IsNot Nothing Then QV71_HardwareAccessories_RetractableScreenSideCoverAnswer = Q71_HardwareAccessories_RetractableScreenSideCover.CurrentAnswerBackendName
            If Q77_HardwareAccessories_StormWindowCombination IsNot Nothing Then QV77_HardwareAccessories_StormWindowCombinationAnswer = Q77_HardwareAccessories_StormWindowCombination.CurrentAnswerBackendName
            ' To know whether QV102 was refreshed in this call, check Q102 as well, since a value
            ' in QV102 alone may come from an earlier call.
            If Q102_HardwareAccessories_ProtectiveSillCover IsNot Nothing Then QV102_HardwareAccessories_ProtectiveSillCoverAnswer = Q102_HardwareAccessories_ProtectiveSillCover.CurrentAnswerBackendName
            If Q107_HardwareAccessories_HardwareColor IsNot Nothing Then QV107_HardwareAccessories_HardwareColorAnswer = Q107_HardwareAccessories_HardwareColor.CurrentAnswerBackendName
            If Q108_HardwareAccessories_HandleStyle IsNot Nothing Then QV108_HardwareAccessories_HandleStyleAnswer = Q108_HardwareAccessories_HandleStyle.CurrentAnswerBackendName
            If Q109_HardwareAccessories_LockType IsNot Nothing Then QV109_HardwareAccessories_LockTypeAnswer = Q109_HardwareAccessories_LockType.CurrentAnswerBackendName
            If Q110_HardwareAccessories_WindowHardware IsNot Nothing Then QV110_HardwareAccessories_WindowHardwareAnswer = Q110_HardwareAccessories_WindowHardware.CurrentAnswerBackendName
            If Q112_HardwareAccessories_DoorHardware IsNot Nothing Then QV112_HardwareAccessories_DoorHardwareAnswer = Q112_HardwareAccessories_DoorHardware.CurrentAnswerBackendName
            If Q113_HardwareAccessories_DoorHandleType IsNot Nothing Then QV113_HardwareAccessories_DoorHandleTypeAnswer = Q113_HardwareAccessories_DoorHandleType.CurrentAnswerBackendName
            ' The four bore answers, QV114 to QV117, are copied in the same order as their
            ' lookups, though the order has no effect on the values.
            If Q114_HardwareAccessories_Boring IsNot Nothing Then QV114_HardwareAccessories_BoringAnswer = Q114_HardwareAccessories_Boring.CurrentAnswerBackendName
            If Q115_HardwareAccessories_DeadlockBore IsNot Nothing Then QV115_HardwareAccessories_DeadlockBoreAnswer = Q115_HardwareAccessories_DeadlockBore.CurrentAnswerBackendName
            If Q116_HardwareAccessories_EdgeBore IsNot Nothing Then QV116_HardwareAccessories_EdgeBoreAnswer = Q116_HardwareAccessories_EdgeBore.CurrentAnswerBackendName
            If Q117_HardwareAccessories_Mortise IsNot Nothing Then QV117_HardwareAccessories_MortiseAnswer = Q117_HardwareAccessories_Mortise.CurrentAnswerBackendName
            ' The "Sash Lift Handle Color" answer goes to QV118, and the handle quantity further
            ' down goes to QV140.
            If Q118_HardwareAccessories_SashLiftHandleColor IsNot Nothing Then QV118_HardwareAccessories_SashLiftHandleColorAnswer = Q118_HardwareAccessories_SashLiftHandleColor.CurrentAnswerBackendName
            If Q119_HardwareAccessories_StrikeType IsNot Nothing Then QV119_HardwareAccessories_StrikeTypeAnswer = Q119_HardwareAccessories_StrikeType.CurrentAnswerBackendName
            If Q120_HardwareAccessories_HingeType IsNot Nothing Then QV120_HardwareAccessories_HingeTypeAnswer = Q120_HardwareAccessories_HingeType.CurrentAnswerBackendName
            If Q121_HardwareAccessories_HingeColor IsNot Nothing Then QV121_HardwareAccessories_HingeColorAnswer = Q121_HardwareAccessories_HingeColor.CurrentAnswerBackendName
            If Q122_HardwareAccessories_LockHeight IsNot Nothing Then QV122_HardwareAccessories_LockHeightAnswer = Q122_HardwareAccessories_LockHeight.CurrentAnswerBackendName
            If Q123_HardwareAccessories_Backset IsNot Nothing Then QV123_HardwareAccessories_BacksetAnswer = Q123_HardwareAccessories_Backset.CurrentAnswerBackendName
            ' With Option Explicit On, a misspelled QV name does not compile unless a field of
            ' that name exists. A swap between two existing fields still compiles and stores the
            ' answer in the wrong place.
            If Q125_HardwareAccessories_IncludeConstructionDoorPanel IsNot Nothing Then QV125_HardwareAccessories_IncludeConstructionDoorPanelAnswer = Q125_HardwareAccessories_IncludeConstructionDoorPanel.CurrentAnswerBackendName
            If Q128_HardwareAccessories_TravelBag IsNot Nothing Then QV128_HardwareAccessories_TravelBagAnswer = Q128_HardwareAccessories_TravelBag.CurrentAnswerBackendName
            If Q129_HardwareAccessories_AwningMultiPointHardware IsNot Nothing Then QV129_HardwareAccessories_AwningMultiPointHardwareAnswer = Q129_HardwareAccessories_AwningMultiPointHardware.CurrentAnswerBackendName
            ' QV133's name mirrors Q133's. The copy does not use the lookup text, only the field.
            If Q133_HardwareAccessories_SecurityLockTiltTurnorInswingOnlyUnit IsNot Nothing Then QV133_HardwareAccessories_SecurityLockTiltTurnorInswingOnlyUnitAnswer = Q133_HardwareAccessories_SecurityLockTiltTurnorInswingOnlyUnit.CurrentAnswerBackendName
            If Q134_HardwareAccessories_FrictionLimiter IsNot Nothing Then QV134_HardwareAccessories_FrictionLimiterAnswer = Q134_HardwareAccessories_FrictionLimiter.CurrentAnswerBackendName
            If Q135_HardwareAccessories_SashLimiterTiltOnlyHopperUnit IsNot Nothing Then QV135_HardwareAccessories_SashLimiterTiltOnlyHopperUnitAnswer = Q135_HardwareAccessories_SashLimiterTiltOnlyHopperUnit.CurrentAnswerBackendName
            If Q136_HardwareAccessories_CoastalHardware IsNot Nothing Then QV136_HardwareAccessories_CoastalHardwareAnswer = Q136_HardwareAccessories_CoastalHardware.CurrentAnswerBackendName
            If Q137_HardwareAccessories_EgressHardware IsNot Nothing Then QV137_HardwareAccessories_EgressHardwareAnswer = Q137_HardwareAccessories_EgressHardware.CurrentAnswerBackendName
            ' The "With Hardware" answer goes to QV138 only, and the other hardware answers are
            ' copied on their own lines.
            If Q138_HardwareAccessories_WithHardware IsNot Nothing Then QV138_HardwareAccessories_WithHardwareAnswer = Q138_HardwareAccessories_WithHardware.CurrentAnswerBackendName
            If Q139_HardwareAccessories_BottomSashLiftHandles IsNot Nothing Then QV139_HardwareAccessories_BottomSashLiftHandlesAnswer = Q139_HardwareAccessories_BottomSashLiftHandles.CurrentAnswerBackendName
            ' The quantity is stored as the answer's backend name, exactly as returned. This
            ' method does no conversion, so any numeric reading of the quantity happens where the
            ' QV field is used.
            If Q140_HardwareAccessories_SashLiftHandleQuantity IsNot Nothing Then QV140_HardwareAccessories_SashLiftHandleQuantityAnswer = Q140_HardwareAccessories_SashLiftHandleQuantity.CurrentAnswerBackendName
            If Q141_HardwareAccessories_SashLimitClips IsNot Nothing Then QV141_HardwareAccessories_SashLimitClipsAnswer = Q141_HardwareAccessories_SashLimitClips.CurrentAnswerBackendName
            If Q142_HardwareAccessories_ChainandPulleyandComplimentaryScrews IsNot Nothing Then QV142_HardwareAccessories_ChainandPulleyandComplimentaryScrewsAnswer = Q142_HardwareAccessories_ChainandPulleyandComplimentaryScrews.CurrentAnswerBackendName
            If Q143_HardwareAccessories_OgeeLugs IsNot Nothing Then QV143_HardwareAccessories_OgeeLugsAnswer = Q143_HardwareAccessories_OgeeLugs.CurrentAnswerBackendName
            If Q145_HardwareAccessories_FixedSash IsNot Nothing Then QV145_HardwareAccessories_FixedSashAnswer = Q145_HardwareAccessories_FixedSash.CurrentAnswerBackendName
            If Q146_HardwareAccessories_CustodialLock IsNot Nothing Then QV146_HardwareAccessories_CustodialLockAnswer = Q146_HardwareAccessories_CustodialLock.CurrentAnswerBackendName
            ' If Q147 came from the parent, QV147 reflects the parent's current answer, which may
            ' differ from anything set on this window.
            If Q147_HardwareAccessories_HoppeLock IsNot Nothing Then QV147_HardwareAccessories_HoppeLockAnswer = Q147_HardwareAccessories_HoppeLock.CurrentAnswerBackendName
            ' As with the handle quantity, the amount is copied as the backend name with no
            ' conversion here.
            If Q148_HardwareAccessories_AmountofCheckRailLocks IsNot Nothing Then QV148_HardwareAccessories_AmountofCheckRailLocksAnswer = Q148_HardwareAccessories_AmountofCheckRailLocks.CurrentAnswerBackendName
            If Q149_HardwareAccessories_Class5Balance IsNot Nothing Then QV149_HardwareAccessories_Class5BalanceAnswer = Q149_HardwareAccessories_Class5Balance.CurrentAnswerBackendName
            If Q150_HardwareAccessories_Closer IsNot Nothing Then QV150_HardwareAccessories_CloserAnswer = Q150_HardwareAccessories_Closer.CurrentAnswerBackendName
            If Q151_HardwareAccessories_KeyedAlike IsNot Nothing Then QV151_HardwareAccessories_KeyedAlikeAnswer = Q151_HardwareAccessories_KeyedAlike.CurrentAnswerBackendName
            If Q153_HardwareAccessories_HalfCylinderonInactivePanel IsNot Nothing Then QV153_HardwareAccessories_HalfCylinderonInactivePanelAnswer = Q153_HardwareAccessories_HalfCylinderonInactivePanel.CurrentAnswerBackendName
            ' QV156 and QV157 are filled independently, so one can be refreshed while the other
            ' keeps an older value.
            If Q156_HardwareAccessories_TopFlushBolts IsNot Nothing Then QV156_HardwareAccessories_TopFlushBoltsAnswer = Q156_HardwareAccessories_TopFlushBolts.CurrentAnswerBackendName
            If Q157_HardwareAccessories_BottomFlushBolts IsNot Nothing Then QV157_HardwareAccessories_BottomFlushBoltsAnswer = Q157_HardwareAccessories_BottomFlushBolts.CurrentAnswerBackendName
            If Q160_HardwareAccessories_RadiusEdgePrep IsNot Nothing Then QV160_HardwareAccessories_RadiusEdgePrepAnswer = Q160_HardwareAccessories_RadiusEdgePrep.CurrentAnswerBackendName
            If Q161_HardwareAccessories_PeepSite IsNot Nothing Then QV161_HardwareAccessories_PeepSiteAnswer = Q161_HardwareAccessories_PeepSite.CurrentAnswerBackendName
            If Q162_HardwareAccessories_MailslotPrep IsNot Nothing Then QV162_HardwareAccessories_MailslotPrepAnswer = Q162_HardwareAccessories_MailslotPrep.CurrentAnswerBackendName
            If Q163_HardwareAccessories_JambReinforcementPlate IsNot Nothing Then QV163_HardwareAccessories_JambReinforcementPlateAnswer = Q163_HardwareAccessories_JambReinforcementPlate.CurrentAnswerBackendName
            If Q165_HardwareAccessories_ApplyNewStrikes IsNot Nothing Then QV165_HardwareAccessories_ApplyNewStrikesAnswer = Q165_HardwareAccessories_ApplyNewStrikes.CurrentAnswerBackendName
            If Q166_HardwareAccessories_AuxiliarySecurityLock IsNot Nothing Then QV166_HardwareAccessories_AuxiliarySecurityLockAnswer = Q166_HardwareAccessories_AuxiliarySecurityLock.CurrentAnswerBackendName
            ' QV167 holds the "Operating Hardware" answer, kept apart from QV110, QV112, QV136 and
            ' QV138.
            If Q167_HardwareAccessories_OperatingHardware IsNot Nothing Then QV167_HardwareAccessories_OperatingHardwareAnswer = Q167_HardwareAccessories_OperatingHardware.CurrentAnswerBackendName
            If Q168_HardwareAccessories_BypassHandle IsNot Nothing Then QV168_HardwareAccessories_BypassHandleAnswer = Q168_HardwareAccessories_BypassHandle.CurrentAnswerBackendName
            If Q170_HardwareAccessories_ApplyHardwareChannel IsNot Nothing Then QV170_HardwareAccessories_ApplyHardwareChannelAnswer = Q170_HardwareAccessories_ApplyHardwareChannel.CurrentAnswerBackendName
            If Q171_HardwareAccessories_ApplyWheels IsNot Nothing Then QV171_HardwareAccessories_ApplyWheelsAnswer = Q171_HardwareAccessories_ApplyWheels.CurrentAnswerBackendName
            If Q172_HardwareAccessories_ApplyEdgePull IsNot Nothing Then QV172_HardwareAccessories_ApplyEdgePullAnswer = Q172_HardwareAccessories_ApplyEdgePull.CurrentAnswerBackendName
            ' QV173 is filled from the question found under "Handle / Escutcheon Prep", whichever
            ' window held it.
            If Q173_HardwareAccessories_HandleEscutcheonPrep IsNot Nothing Then QV173_HardwareAccessories_HandleEscutcheonPrepAnswer = Q173_HardwareAccessories_HandleEscutcheonPrep.CurrentAnswerBackendName
            If Q174_HardwareAccessories_FingerPullPrimaryPanel IsNot Nothing Then QV174_HardwareAccessories_FingerPullPrimaryPanelAnswer = Q174_HardwareAccessories_FingerPullPrimaryPanel.CurrentAnswerBackendName
            If Q175_HardwareAccessories_FingerPullSecondaryPanel IsNot Nothing Then QV175_HardwareAccessories_FingerPullSecondaryPanelAnswer = Q175_HardwareAccessories_FingerPullSecondaryPanel.CurrentAnswerBackendName
            ' QV176 holds the plain "Finger Pull" answer, while the panel variants go to QV174 and
            ' QV175.
            If Q176_HardwareAccessories_FingerPull IsNot Nothing Then QV176_HardwareAccessories_FingerPullAnswer = Q176_HardwareAccessories_FingerPull.CurrentAnswerBackendName
            If Q177_HardwareAccessories_ExteriorFingerPullPrep IsNot Nothing Then QV177_HardwareAccessories_ExteriorFingerPullPrepAnswer = Q177_HardwareAccessories_ExteriorFingerPullPrep.CurrentAnswerBackendName
            If Q178_HardwareAccessories_PrimaryPanelHardware IsNot Nothing Then QV178_HardwareAccessories_PrimaryPanelHardwareAnswer = Q178_HardwareAccessories_PrimaryPanelHardware.CurrentAnswerBackendName
            If Q179_HardwareAccessories_SecondaryPanelHardware IsNot Nothing Then QV179_HardwareAccessories_SecondaryPanelHardwareAnswer = Q179_HardwareAccessories_SecondaryPanelHardware.CurrentAnswerBackendName
            If Q180_HardwareAccessories_FlushBoltsColor IsNot Nothing Then QV180_HardwareAccessories_FlushBoltsColorAnswer = Q180_HardwareAccessories_FlushBoltsColor.CurrentAnswerBackendName
            If Q181_HardwareAccessories_RollerCatch IsNot Nothing Then QV181_HardwareAccessories_RollerCatchAnswer = Q181_HardwareAccessories_RollerCatch.CurrentAnswerBackendName
            If Q182_HardwareAccessories_HardwareKit IsNot Nothing Then QV182_HardwareAccessories_HardwareKitAnswer = Q182_HardwareAccessories_HardwareKit.CurrentAnswerBackendName
            ' QV183 takes the "Astragal" answer and QV38 the "With Astragal" answer, and the two
            ' are never combined here.
            If Q183_HardwareAccessories_Astragal IsNot Nothing Then QV183_HardwareAccessories_AstragalAnswer = Q183_HardwareAccessories_Astragal.CurrentAnswerBackendName
            ' QV191 holds the "Storm Window Mesh Type" answer, separate from the "Mesh Type"
            ' answer in QV69.
            If Q191_HardwareAccessories_StormWindowMeshType IsNot Nothing Then QV191_HardwareAccessories_StormWindowMeshTypeAnswer = Q191_HardwareAccessories_StormWindowMeshType.CurrentAnswerBackendName
            If Q193_HardwareAccessories_StormWindowInsertGlassType IsNot Nothing Then QV193_HardwareAccessories_StormWindowInsertGlassTypeAnswer = Q193_HardwareAccessories_StormWindowInsertGlassType.CurrentAnswerBackendName
            If Q275_HardwareAccessories_PanelAutomation IsNot Nothing Then QV275_HardwareAccessories_PanelAutomationAnswer = Q275_HardwareAccessories_PanelAutomation.CurrentAnswerBackendName
            ' QV278 pairs with Q278, the question found under "Additional Handle Set(s) to Split
            ' Int/Ext Look".
            If Q278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLook IsNot Nothing Then QV278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLookAnswer = Q278_HardwareAccessories_AdditionalHandleSetstoSplitIntExtLook.CurrentAnswerBackendName
            ' Both additional door handle answers, QV279 and QV280, are copied separately from the
            ' "Door Handle Type" answer in QV113.
            If Q279_HardwareAccessories_AdditionalDoorHandleColor IsNot Nothing Then QV279_HardwareAccessories_AdditionalDoorHandleColorAnswer = Q279_HardwareAccessories_AdditionalDoorHandleColor.CurrentAnswerBackendName
            ' A question added to the list also needs its own guarded copy line here. Without it,
            ' its QV field is never filled even when the question itself is found.
            If Q280_HardwareAccessories_AdditionalDoorHandleType IsNot Nothing Then QV280_HardwareAccessories_AdditionalDoorHandleTypeAnswer = Q280_HardwareAccessories_AdditionalDoorHandleType.CurrentAnswerBackendName
        End Sub

    End Class
End Class
