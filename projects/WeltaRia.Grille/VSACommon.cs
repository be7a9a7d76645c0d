/*
 * Adds no behavior to AVSACommon and only supplies fixed backend texts for groups, questions and
 * answers. Each is a const, so its value is compiled into every assembly that uses it, and
 * changing one means rebuilding those callers too. Comparing with ordinary string equality needs
 * the exact text, including case, spaces and inch marks.
 */
namespace WeltaRia
{
    /// <summary>
    /// The generic common PK object of a brand, made when the PK has none; and the backend names of
    /// the questions and answers the PK libraries read through it (as the libraries name them elsewhere).
    /// </summary>
    public class VSACommon : AVSACommon
    {
        public const string VSA_GroupName_HardwareAccessories = "Hardware-Accessories";
        public const string VSA_GroupName_Unit = "Unit";
        /// <summary>
        /// Several answers share one text ("Yes" three times, "No" and "Standard" twice each), so
        /// an answer text alone does not say which question it belongs to.
        /// </summary>
        public const string VSA_QuestionAnswer_ApplyHardware_No = "No";
        public const string VSA_QuestionAnswer_ApplyHardware_Yes = "Yes";
        /// <summary>
        /// Backsets come in two unit systems: inch fractions ending in an escaped double quote, and
        /// millimetre sizes with a space before "mm".
        /// </summary>
        public const string VSA_QuestionAnswer_Backset_2_3_4 = "2-3/4\"";
        public const string VSA_QuestionAnswer_Backset_2_3_8 = "2-3/8\"";
        public const string VSA_QuestionAnswer_Backset_35 = "35 mm";
        public const string VSA_QuestionAnswer_Backset_45 = "45 mm";
        public const string VSA_QuestionAnswer_Backset_60 = "60 mm";
        /// <summary>
        /// The one-hole text uses the singular "Hole" and the two-hole text the plural "Holes", so
        /// one pattern built from a count would not match both.
        /// </summary>
        public const string VSA_QuestionAnswer_BoreOption_Bore1Hole = "Bore 1 Hole";
        public const string VSA_QuestionAnswer_BoreOption_Bore2Holes = "Bore 2 Holes";
        public const string VSA_QuestionAnswer_ComponentBackOrder = "Component Back Order";
        public const string VSA_QuestionAnswer_CustomLock_Yes = "Yes";
        /// <summary>
        /// Four of these begin with "No Lock". A prefix test matches "No Lock" and its three
        /// variants, while an exact test matches only one.
        /// </summary>
        public const string VSA_QuestionAnswer_DoorHardware_FlushBolt = "Flush Bolt";
        public const string VSA_QuestionAnswer_DoorHardware_NoLock = "No Lock";
        public const string VSA_QuestionAnswer_DoorHardware_NoLockCustomPrep = "No Lock - Custom Prep";
        public const string VSA_QuestionAnswer_DoorHardware_NoLockDisplayBoreOptions = "No Lock - Display Bore Options";
        public const string VSA_QuestionAnswer_DoorHardware_NoLockNoPrep = "No Lock - No Prep";
        public const string VSA_QuestionAnswer_DoorHardware_SinglePoint = "Single Point";
        /// <summary>
        /// Handle location and lock height share the numbers 16, 28 1/2 and 39 1/2 but differ in
        /// the trailing words, so one text cannot stand for the other.
        /// </summary>
        public const string VSA_QuestionAnswer_HandleLocation_16 = "16\" Handle Height";
        public const string VSA_QuestionAnswer_HandleLocation_28_1_2 = "28 1/2\" Handle Height";
        public const string VSA_QuestionAnswer_HandleLocation_39_1_2 = "39 1/2\" Handle Height";
        public const string VSA_QuestionAnswer_LockHeight_28_1_2 = "28 1/2\" Lock Height";
        public const string VSA_QuestionAnswer_LockHeight_39_1_2 = "39 1/2\" Lock Height";
        public const string VSA_QuestionAnswer_LockHeight_Inch16 = "16\" Lock Height";
        public const string VSA_QuestionAnswer_LockHeight_Inch54 = "54\" Lock Height";
        public const string VSA_QuestionAnswer_LockHeight_Standard = "Standard";
        /// <summary>
        /// The text matched here is "Push Out", not "Yes" as with the other Yes-named answers.
        /// </summary>
        public const string VSA_QuestionAnswer_PushOut_Yes = "Push Out";
        public const string VSA_QuestionAnswer_SubUnitType_AstragalOnly = "Astragal Only";
        public const string VSA_QuestionAnswer_SubUnitType_CompleteUnit = "Complete Unit";
        public const string VSA_QuestionAnswer_SubUnitType_FrameOnly = "Frame Only";
        public const string VSA_QuestionAnswer_SubUnitType_MullKitComponentUnit = "Mull Kit";
        public const string VSA_QuestionAnswer_SubUnitType_SashOnly = "Sash Only";
        public const string VSA_QuestionAnswer_UnitHinging_SDLT = "SDLT";
        public const string VSA_QuestionAnswer_Vintage_Pre907 = "Pre-#907";
        public const string VSA_QuestionAnswer_WindowHandleType_ElectronicOperator = "Electronic Operator";
        public const string VSA_QuestionAnswer_WindowHandleType_Evo = "Evo";
        public const string VSA_QuestionAnswer_WindowHandleType_NoHardware = "No Hardware";
        public const string VSA_QuestionAnswer_WindowHandleType_Standard = "Standard";
        public const string VSA_QuestionAnswer_WindowHardware_No = "No";
        public const string VSA_QuestionAnswer_WindowHardware_Yes = "Yes";
        /// <summary>
        /// Six question names carry the HA_ prefix and five the Unit prefix, and a field's name
        /// does not always match its text, as with "Hinging".
        /// </summary>
        public const string VSA_QuestionName_HA_54Lock = "54 Lock";
        public const string VSA_QuestionName_HA_DoorHandleType = "Door Handle Type";
        public const string VSA_QuestionName_HA_DoorHardware = "Door Hardware";
        public const string VSA_QuestionName_HA_HandleLocation = "Handle Location";
        public const string VSA_QuestionName_HA_WindowHandleType = "Window Handle Type";
        public const string VSA_QuestionName_HA_WindowHardware = "Window Hardware";
        public const string VSA_QuestionName_UnitHinging = "Hinging";
        public const string VSA_QuestionName_UnitModel = "Model";
        public const string VSA_QuestionName_UnitSubType = "Sub Unit Type";
        public const string VSA_QuestionName_UnitType = "Unit Type";
        public const string VSA_QuestionName_UnitVintage = "Vintage";
    }
}
