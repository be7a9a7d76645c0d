/*
 * Checks raw text taken from editor input fields and reports the first problem by throwing a plain
 * Exception whose message comes from the Strings resources. Every method is static and returns
 * nothing, so a caller treats a normal return as acceptance and reads the exception message for
 * display. The string checks read Length first, so passing null raises a NullReferenceException
 * rather than one of these messages. The numeric checks only test that the text parses, and the
 * parsed value is thrown away.
 */
using System;
using WeltaRiaEditor.TemplatesLogicCore;

namespace WeltaRiaEditor {
    public class Validation {
        /// <summary>
        /// The name must be 1 to 50 UTF-16 code units long, and whitespace counts, so "   " passes.
        /// A 51-character name formats the message with ("name", 50, 51).
        /// </summary>
        public static void ValidateTxtName(string txtName) {
            if (txtName.Length == 0)
                throw new Exception(WeltaRiaEditor.TemplatesLogicCore.Strings.TheNameIsRequired);
            else if (txtName.Length > 50)
                throw new Exception(string.Format(WeltaRiaEditor.TemplatesLogicCore.Strings.TheNameIsTooLong, "name", 50, txtName.Length));
        }

        public static void ValidateTxtBackendName(string txtBackendName)
        {
            // This overload formats BackendNameExceededCharLimit with 50, as ValidateBackendName
            // does, so the limit appears in the message.
            if (txtBackendName.Length == 0)
                throw new Exception(Strings.BackendNameRequired);
            else if (txtBackendName.Length > 50)
                throw new Exception(string.Format(Strings.BackendNameExceededCharLimit, 50));
        }

        /// <summary>
        /// The same two checks as ValidateTxtName, but the upper limit is 100 instead of 50, so a
        /// 60-character setting name passes here and would fail there.
        /// </summary>
        public static void ValidateSettingTxtName(string txtName) {
            if (txtName.Length == 0)
                throw new Exception(WeltaRiaEditor.TemplatesLogicCore.Strings.TheNameIsRequired);
            else if (txtName.Length > 100)
                throw new Exception(string.Format(WeltaRiaEditor.TemplatesLogicCore.Strings.TheNameIsTooLong, "name", 100, txtName.Length));
        }

        /// <summary>
        /// Only the upper bound is checked, so an empty string value is accepted and 201 characters
        /// is the first length rejected.
        /// </summary>
        public static void ValidateTxtSVal(string txtSVal) {
            if (txtSVal.Length > 200)
                throw new Exception(string.Format(Strings.StringValueIsTooLong, 200));
        }

        public static void ValidateTxtFVal(string txtFVal) {
            // Unlike ValidateTxtValue, empty text is allowed and skips parsing, which leaves this
            // field optional.
            if (txtFVal.Length > 0) {
                // float.Parse without a format provider uses the current culture, so whether "1,5"
                // or "1.5" parses depends on the machine's regional settings.
                try {
                    float.Parse(txtFVal);
                }
                catch {
                    throw new Exception(Strings.FloatValueMustBeNumerical);
                }
            }
        }

        /// <summary>
        /// Empty and unparsable input give the same message. int.Parse allows surrounding
        /// whitespace, so " 3 " passes, while "3.5" and anything above 2147483647 are rejected.
        /// </summary>
        public static void ValidateTxtOrder(string txtOrder) {
            if (txtOrder.Length == 0)
                throw new Exception(Strings.EnterValueForOrderField);

            try {
                int.Parse(txtOrder);
            }
            catch {
                throw new Exception(Strings.EnterValueForOrderField);
            }
        }

        /// <summary>
        /// Follows the same pattern as ValidateTxtOrder, with a whole number required for the lead
        /// time.
        /// </summary>
        public static void ValidateTxtLeadTime(string txtLeadTime)
        {
            if (txtLeadTime.Length == 0)
                throw new Exception(Strings.EnterValueForLeadTimeField);

            try
            {
                int.Parse(txtLeadTime);
            }
            catch
            {
                throw new Exception(Strings.EnterValueForLeadTimeField);
            }
        }

        /// <summary>
        /// Unlike ValidateTxtFVal, empty text is rejected here, with the same message used for text
        /// that fails to parse.
        /// </summary>
        public static void ValidateTxtValue(string txtValue) {
            if (txtValue.Length == 0)
                throw new Exception(Strings.ValueMustBeNumerical);

            try {
                float.Parse(txtValue);
            }
            catch {
                throw new Exception(Strings.ValueMustBeNumerical);
            }
        }

        /// <summary>
        /// Accepts any text int.Parse can read, so negative numbers and zero pass as IDs.
        /// </summary>
        public static void ValidateTxtID(string txtID) {
            if (txtID.Length == 0)
                throw new Exception(Strings.EnterValueForIntegerID);

            try {
                int.Parse(txtID);
            }
            catch {
                throw new Exception(Strings.EnterValueForIntegerID);
            }
        }

        /// <summary>
        /// Only null is rejected. Any selected object, whatever its type or content, passes.
        /// </summary>
        public static void ValidateDropDown(object selecteditem) {
            if (selecteditem == null) throw new Exception(Strings.OneOfTheDropDownControlsHasAnInvalidSelection);
        }

        /// <summary>
        /// This and the following offset and distance checks share one shape: empty text or text
        /// float.Parse cannot read throws that field's own message, and negative values are
        /// accepted.
        /// </summary>
        public static void ValidateBarThickness(string txtBarThickness) {
            if (txtBarThickness.Length == 0)
                throw new Exception(Strings.EnterNumberForBarThicknessField);

            try {
                float.Parse(txtBarThickness);
            }
            catch {
                throw new Exception(Strings.EnterNumberForBarThicknessField);
            }
        }

        public static void ValidateMinDistance(string txtMinDistance) {
            if (txtMinDistance.Length == 0)
                throw new Exception(Strings.EnterNumberForMinimumDistanceField);

            try {
                float.Parse(txtMinDistance);
            }
            catch {
                throw new Exception(Strings.EnterNumberForMinimumDistanceField);
            }
        }

        public static void ValidateHeadOffset(string txtHeadOffset) {
            if (txtHeadOffset.Length == 0)
                throw new Exception(Strings.EnterNumberForLitespeedHeadOffestField);

            try {
                float.Parse(txtHeadOffset);
            }
            catch {
                throw new Exception(Strings.EnterNumberForLitespeedHeadOffestField);
            }
        }

        public static void ValidateSideOffset(string txtSideOffset) {
            if (txtSideOffset.Length == 0)
                throw new Exception(Strings.EnterNumberForLitespeedSideOffestField);

            try {
                float.Parse(txtSideOffset);
            }
            catch {
                throw new Exception(Strings.EnterNumberForLitespeedSideOffestField);
            }
        }

        public static void ValidateInteriorOffset(string txtInteriorOffset) {
            if (txtInteriorOffset.Length == 0)
                throw new Exception(Strings.EnterNumberForInteriorGrilleOffestField);

            try {
                float.Parse(txtInteriorOffset);
            }
            catch {
                throw new Exception(Strings.EnterNumberForInteriorGrilleOffestField);
            }
        }

        public static void ValidateInternalOffset(string txtInternalOffset) {
            if (txtInternalOffset.Length == 0)
                throw new Exception(Strings.EnterNumberForInternalGrilleOffestField);

            try {
                float.Parse(txtInternalOffset);
            }
            catch {
                throw new Exception(Strings.EnterNumberForInternalGrilleOffestField);
            }
        }

        public static void ValidateExteriorOffset(string txtExteriorOffset) {
            if (txtExteriorOffset.Length == 0)
                throw new Exception(Strings.EnterNumberForExteriorGrilleOffestField);

            try {
                float.Parse(txtExteriorOffset);
            }
            catch {
                throw new Exception(Strings.EnterNumberForExteriorGrilleOffestField);
            }
        }

        /// <summary>
        /// Same rules and messages as ValidateTxtBackendName: 1 to 50 characters, with 50 formatted
        /// into the over-limit message.
        /// </summary>
        public static void ValidateBackendName(string txtBackendName)
        {
            if (txtBackendName.Length == 0)
                throw new Exception(Strings.BackendNameRequired);
            else if (txtBackendName.Length > 50)
                throw new Exception(string.Format(Strings.BackendNameExceededCharLimit, 50));
        }


    }
}
