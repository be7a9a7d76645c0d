/*
 * Holds one answer for an NFRC configuration field and classifies every field type through static
 * switch tables. Each instance keeps a field type and a value, which is text, a decimal with its
 * text form, or one of two special states, null or unanswered; the properties have private
 * setters, so only the constructors set them. The static methods say whether a field type is
 * stored as a decimal, uses a dropdown, may be used in new rules, may be null, or uses
 * unique-value IDs from the local database. A separate method gives the order of field types for
 * the target dropdown. ToString puts the special states first and then uses FieldIsDecimalField to
 * choose which stored value to print.
 */
using TormeVex;
using ZALDETIA.PKTools.DBInterface;
using ZALDETIA.PKTools.DBInterface.RecordsV2;

using System;
using System.Collections.Generic;

namespace WeltaRiaEditor
{
    /// <summary>
    /// Instances cannot be changed after construction, so a different answer means building a new
    /// object with one of the three constructors.
    /// </summary>
    public class NFRCConfigurationValue
    {
        /// <summary>
        /// Stores the text as given, and ID comes from the caller. DecimalValue keeps its default
        /// of 0, so if this constructor is used for a field type that FieldIsDecimalField reports
        /// as decimal, ToString prints "0" rather than Value.
        /// </summary>
        public NFRCConfigurationValue(TormeVex.NFRCFields FieldType, int ID, string Value)
        {
            // The parameters have the same names as the properties, so "this." is needed here;
            // without it each assignment would write the parameter back to itself and leave the
            // property unset.
            this.FieldType = FieldType;
            this.ID = ID;
            this.Value = Value;
            IsNull = false;
            IsUnanswered = false;
        }

        /// <summary>
        /// Keeps both forms of the number: DecimalValue for ToString on decimal fields, and Value
        /// as its text so callers that only read Value still see it.
        /// </summary>
        public NFRCConfigurationValue(TormeVex.NFRCFields FieldType, int ID, decimal DecimalValue)
        {
            this.FieldType = FieldType;
            this.ID = ID;
            this.DecimalValue = DecimalValue;
            // decimal.ToString uses the current culture and keeps the scale of the decimal, so
            // 1.50m becomes "1.50", and the separator may be a comma under some cultures.
            Value = DecimalValue.ToString();
            IsNull = false;
            IsUnanswered = false;
        }

        /// <summary>
        /// Builds a placeholder with no real value. ID and DecimalValue stay at their default of 0,
        /// so callers should check IsNull and IsUnanswered before reading them.
        /// </summary>
        public NFRCConfigurationValue(TormeVex.NFRCFields FieldType, SpecialNFRCConfigurationValues specialValue)
        {
            this.FieldType = FieldType;
            this.Value = string.Empty; // Since not specified
            // Each flag is set by comparing specialValue with one member, so a value other than
            // Null or Unanswered leaves both flags false and the object looks like an ordinary
            // empty string answer.
            this.IsNull = specialValue == SpecialNFRCConfigurationValues.Null;
            this.IsUnanswered = specialValue == SpecialNFRCConfigurationValues.Unanswered;
        }
        /// <summary>
        /// Decides how every static helper and ToString treat this instance; the constructors set
        /// it and nothing changes it afterwards.
        /// </summary>
        public TormeVex.NFRCFields FieldType { get; private set; }
        public int ID { get; private set; } // This gets assigned a value when the value matches to an existing unique value in the local COG database.
        /// <summary>
        /// Empty for special values and the decimal's text for decimal answers. It is never null
        /// when built through these constructors unless a caller passes null to the string
        /// constructor.
        /// </summary>
        public string Value { get; private set; }
        /// <summary>
        /// Only the decimal constructor sets it. ToString reads it for any field type that
        /// FieldIsDecimalField reports as decimal.
        /// </summary>
        public decimal DecimalValue { get; private set; }

        /// <summary>
        /// True only when built with SpecialNFRCConfigurationValues.Null. ToString checks it after
        /// IsUnanswered, so unanswered takes priority if both were ever true.
        /// </summary>
        public bool IsNull { get; private set; }

        /// <summary>
        /// True only when built with SpecialNFRCConfigurationValues.Unanswered, and it is the first
        /// thing ToString checks.
        /// </summary>
        public bool IsUnanswered { get; private set; }

        /// <summary>
        /// Sorts every known field type into decimal (true) or not decimal (false). For example,
        /// FT_UValue returns true and FT_Tvis returns false. Any field type in neither list throws,
        /// including FT_GlassClassification, which other methods here do accept. A new enum member
        /// must therefore be added to one of these lists before ToString or any caller uses it.
        /// </summary>
        public static bool FieldIsDecimalField(TormeVex.NFRCFields FieldType)
        {
            switch (FieldType)
            {
                case TormeVex.NFRCFields.FT_FrameWidth:
                case TormeVex.NFRCFields.FT_MullionWidth:
                case TormeVex.NFRCFields.FT_MullionCondWidth:
                case TormeVex.NFRCFields.FT_GlassConductivity:
                case TormeVex.NFRCFields.FT_IGUWidth:
                case TormeVex.NFRCFields.FT_ThermalBreakWidth:
                case TormeVex.NFRCFields.FT_UValue:
                case TormeVex.NFRCFields.FT_VTRatio:
                case TormeVex.NFRCFields.FT_Emissivity:
                case TormeVex.NFRCFields.FT_SolarAbsCorr1:
                case TormeVex.NFRCFields.FT_SolarAbsCorr2:
                case TormeVex.NFRCFields.FT_SolarAbsCorr3:
                case TormeVex.NFRCFields.FT_Tarcog_Pressure:
                case TormeVex.NFRCFields.FT_TarcogEmissivity:
                case TormeVex.NFRCFields.FT_Gvalue:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E1:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E2:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E3:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E4:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E5:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E6:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E7:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E8:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E9:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E10:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E11:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E12:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E13:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E14:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E15:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E16:
                case TormeVex.NFRCFields.FT_FrameEmissivityFront:
                case TormeVex.NFRCFields.FT_FrameEmissivityBack:
                case TormeVex.NFRCFields.FT_FrameAbsBack:
                case TormeVex.NFRCFields.FT_FourxenShading:
                case TormeVex.NFRCFields.FT_FivexenShading:
                case TormeVex.NFRCFields.FT_FrameUfactor:
                    return true;

                // These types return false even where the name suggests a number, for example the
                // SHGC angle fields and FT_Tvis. Their values are kept as text in Value, and
                // ToString prints that text.
                case TormeVex.NFRCFields.FT_BSDF:
                case TormeVex.NFRCFields.FT_EmissivitySurface:
                case TormeVex.NFRCFields.FT_Assembly:
                case TormeVex.NFRCFields.FT_Gap1Orientation:
                case TormeVex.NFRCFields.FT_Gap2Orientation:
                case TormeVex.NFRCFields.FT_FrameSolarModelType:
                case TormeVex.NFRCFields.FT_ContributesToBinkley:
                case TormeVex.NFRCFields.FT_UFactorStandard:
                case TormeVex.NFRCFields.FT_UTilt:
                case TormeVex.NFRCFields.FT_UValueType:
                case TormeVex.NFRCFields.FT_CFactor:
                case TormeVex.NFRCFields.FT_GasNameGap1:
                case TormeVex.NFRCFields.FT_GasNameGap2:
                case TormeVex.NFRCFields.FT_GasConductivityGap1:
                case TormeVex.NFRCFields.FT_GasConductivityGap2:
                case TormeVex.NFRCFields.FT_GasMWGap1:
                case TormeVex.NFRCFields.FT_GasMWGap2:
                case TormeVex.NFRCFields.FT_FrameEmissivityParticipation:
                case TormeVex.NFRCFields.FT_FrameAbsorptanceParticipation:
                case TormeVex.NFRCFields.FT_FrameConductivityParticipation:
                case TormeVex.NFRCFields.FT_FrameGasConductivity:
                case TormeVex.NFRCFields.FT_FrameGasMW:
                case TormeVex.NFRCFields.FT_GlassUfactorGap1:
                case TormeVex.NFRCFields.FT_GlassUfactorGap2:
                case TormeVex.NFRCFields.FT_ROTBased:
                case TormeVex.NFRCFields.FT_ElectroTransparent1:
                case TormeVex.NFRCFields.FT_ElectroTransparent2:
                case TormeVex.NFRCFields.FT_ElectroTransparent3:
                case TormeVex.NFRCFields.FT_ElectroTransparent4:
                case TormeVex.NFRCFields.FT_TEffectiveCMethod:
                case TormeVex.NFRCFields.FT_TabularCMethod:
                case TormeVex.NFRCFields.FT_ContributesToMullionAnalysis:
                case TormeVex.NFRCFields.FT_CalcTempGroup:
                case TormeVex.NFRCFields.FT_DividedOrSpacer:
                case TormeVex.NFRCFields.FT_FrameAbsFront:
                case TormeVex.NFRCFields.FT_FourxenWindow:
                case TormeVex.NFRCFields.FT_InfraredLoadCheck:
                case TormeVex.NFRCFields.FT_Tvis:
                case TormeVex.NFRCFields.FT_Glazing1Width:
                case TormeVex.NFRCFields.FT_Glazing2Width:
                case TormeVex.NFRCFields.FT_Glazing3Width:
                case TormeVex.NFRCFields.FT_Glazing4Width:
                case TormeVex.NFRCFields.FT_SHGC0:
                case TormeVex.NFRCFields.FT_SHGC10:
                case TormeVex.NFRCFields.FT_SHGC20:
                case TormeVex.NFRCFields.FT_SHGC30:
                case TormeVex.NFRCFields.FT_SHGC40:
                case TormeVex.NFRCFields.FT_SHGC50:
                case TormeVex.NFRCFields.FT_SHGC60:
                case TormeVex.NFRCFields.FT_SHGC70:
                case TormeVex.NFRCFields.FT_SHGC80:
                case TormeVex.NFRCFields.FT_SHGC90:
                case TormeVex.NFRCFields.FT_SHGCBln:
                case TormeVex.NFRCFields.FT_TvisBln:
                    return false;

                // Only unlisted field types reach this branch. It throws a plain System.Exception
                // rather than an argument exception, so callers that catch narrower exception
                // types will not catch it.
                default:
                    throw new System.Exception("Invalid NFRC field type");
            }
        }


        /// <summary>
        /// Only the six listed types return false, so they have no dropdown. Every other value,
        /// including types that FieldIsDecimalField rejects, returns true and never throws, so this
        /// method cannot be used to check whether a field type is known.
        /// </summary>
        public static bool NFRCFieldUsesDropdown(TormeVex.NFRCFields FieldType)
        {
            switch (FieldType)
            {
                case TormeVex.NFRCFields.FT_BSDF:
                case TormeVex.NFRCFields.FT_Assembly:
                case TormeVex.NFRCFields.FT_Glazing1Width:
                case TormeVex.NFRCFields.FT_Glazing2Width:
                case TormeVex.NFRCFields.FT_Glazing3Width:
                case TormeVex.NFRCFields.FT_Glazing4Width:
                    return false;

                default:
                    return true;
            }
        }

        /// <summary>
        /// Starts from "allowed" and lets only the listed cases override it, so any field type not
        /// named here, known or not, returns true. Configuration is only read for the emissivity
        /// and frame cases, so a null Configuration would throw a NullReferenceException only for
        /// those field types. For example, with UsingDynamicNFRCRatingsTable true, FT_Assembly
        /// gives false and FT_SHGC40 gives true; with it false, the results are reversed.
        /// </summary>
        public static bool NFRCFieldAllowedInNewRules(TormeVex.NFRCFields FieldType, NFRCConfiguration Configuration,
            bool UsingDynamicNFRCRatingsTable)
        {
                bool fieldAllowedForNewRules = true;

                switch (FieldType)
                {
                    case TormeVex.NFRCFields.FT_Assembly:
                        // Assembly rules and dynamic-ratings fields are mutually exclusive. This
                        // case is the exact inverse of the dynamic-only group further down.
                        fieldAllowedForNewRules = !UsingDynamicNFRCRatingsTable;
                        break;

                    // These fields are emissivity dependent, so only are exported in the client data if applicable
                    case TormeVex.NFRCFields.FT_Tarcog_Emis_E1:
                    case TormeVex.NFRCFields.FT_Tarcog_Emis_E2:
                    case TormeVex.NFRCFields.FT_Tarcog_Emis_E3:
                    case TormeVex.NFRCFields.FT_Tarcog_Emis_E4:
                    case TormeVex.NFRCFields.FT_Tarcog_Emis_E5:
                    case TormeVex.NFRCFields.FT_Tarcog_Emis_E6:
                    case TormeVex.NFRCFields.FT_Tarcog_Emis_E7:
                    case TormeVex.NFRCFields.FT_Tarcog_Emis_E8:
                    case TormeVex.NFRCFields.FT_Tarcog_Emis_E9:
                    case TormeVex.NFRCFields.FT_Tarcog_Emis_E10:
                    case TormeVex.NFRCFields.FT_Tarcog_Emis_E11:
                    case TormeVex.NFRCFields.FT_Tarcog_Emis_E12:
                    case TormeVex.NFRCFields.FT_Tarcog_Emis_E13:
                    case TormeVex.NFRCFields.FT_Tarcog_Emis_E14:
                    case TormeVex.NFRCFields.FT_Tarcog_Emis_E15:
                    case TormeVex.NFRCFields.FT_Tarcog_Emis_E16:
                        // All sixteen Tarcog emissivity slots share one switch, so turning
                        // UseEmissivitySurface off hides every one of them, with no per-slot
                        // choice.
                        fieldAllowedForNewRules = Configuration.UseEmissivitySurface;
                        break;

                    // Only the back emissivity is gated on UseFrameEmissivity.
                    // FT_FrameEmissivityFront is not listed and falls through to the default, so
                    // it stays allowed.
                    case TormeVex.NFRCFields.FT_FrameEmissivityBack:
                        fieldAllowedForNewRules = Configuration.UseFrameEmissivity;
                        break;

                    // Similarly, only the back absorptance depends on UseFrameAbsorptance, and
                    // FT_FrameAbsFront is always allowed.
                    case TormeVex.NFRCFields.FT_FrameAbsBack:
                        fieldAllowedForNewRules = Configuration.UseFrameAbsorptance;
                        break;

                    // These fields are only valid for dynamic ratings data
                    case TormeVex.NFRCFields.FT_InfraredLoadCheck:
                    case TormeVex.NFRCFields.FT_Tvis:
                    case TormeVex.NFRCFields.FT_Glazing1Width:
                    case TormeVex.NFRCFields.FT_Glazing2Width:
                    case TormeVex.NFRCFields.FT_Glazing3Width:
                    case TormeVex.NFRCFields.FT_Glazing4Width:
                    case TormeVex.NFRCFields.FT_SHGC0:
                    case TormeVex.NFRCFields.FT_SHGC10:
                    case TormeVex.NFRCFields.FT_SHGC20:
                    case TormeVex.NFRCFields.FT_SHGC30:
                    case TormeVex.NFRCFields.FT_SHGC40:
                    case TormeVex.NFRCFields.FT_SHGC50:
                    case TormeVex.NFRCFields.FT_SHGC60:
                    case TormeVex.NFRCFields.FT_SHGC70:
                    case TormeVex.NFRCFields.FT_SHGC80:
                    case TormeVex.NFRCFields.FT_SHGC90:
                    case TormeVex.NFRCFields.FT_SHGCBln:
                    case TormeVex.NFRCFields.FT_TvisBln:
                        // The glazing widths, the SHGC angle set and the Tvis fields are offered
                        // only when the dynamic ratings table is in use.
                        fieldAllowedForNewRules = UsingDynamicNFRCRatingsTable;
                        break;
                    default:
                        break;
                }

                return fieldAllowedForNewRules;
        }


        // These fields never allow a NULL value, instead subsituting with a regular value.
        // NULL is a valid value for other not-listed fields.
        public static bool FieldIsAllowNullValue(TormeVex.NFRCFields FieldType)
        {
            // Only the listed types return false. Everything else, including types unknown to the
            // other switch methods, returns true without throwing, so the default here is "null
            // allowed". FT_GlassClassification is listed here even though FieldIsDecimalField and
            // UsesUniqueValuesIDInLocalDatabase throw for it.
            switch (FieldType)
            {
                case TormeVex.NFRCFields.FT_BSDF:
                case TormeVex.NFRCFields.FT_EmissivitySurface:
                case TormeVex.NFRCFields.FT_Assembly:
                case TormeVex.NFRCFields.FT_FourxenShading:
                case TormeVex.NFRCFields.FT_FivexenShading:
                case TormeVex.NFRCFields.FT_FrameUfactor:
                case TormeVex.NFRCFields.FT_FourxenWindow:
                case TormeVex.NFRCFields.FT_GlassClassification:
                case TormeVex.NFRCFields.FT_InfraredLoadCheck:
                case TormeVex.NFRCFields.FT_Tvis:
                case TormeVex.NFRCFields.FT_Glazing1Width:
                case TormeVex.NFRCFields.FT_Glazing2Width:
                case TormeVex.NFRCFields.FT_Glazing3Width:
                case TormeVex.NFRCFields.FT_Glazing4Width:
                    return false;
                default:
                    break;
            }

            // Reached from the default break, so the list above holds only the exceptions, and
            // adding a type to it is the only way to forbid null.
            return true;
        }



        /// <summary>
        /// Returns the NFRCFields in an order optimized for the target dropdown menu
        /// </summary>
        public static IEnumerable<TormeVex.NFRCFields> GetNFRCFieldsForTargetDropdown()
        {
            // This is an iterator, so nothing runs until the sequence is enumerated, and each new
            // enumeration starts again at FT_BSDF. The order of the yield statements is the order
            // the dropdown shows, so moving a line changes the UI order. The sequence yields 87
            // values, and FT_GlassClassification is not among them.
            yield return TormeVex.NFRCFields.FT_BSDF;
            yield return TormeVex.NFRCFields.FT_EmissivitySurface;
            // The dynamic-ratings fields InfraredLoadCheck, Tvis and the glazing widths come right
            // after the surface choices, before FT_Assembly. The SHGC group comes last.
            yield return TormeVex.NFRCFields.FT_InfraredLoadCheck;
            yield return TormeVex.NFRCFields.FT_Tvis;
            yield return TormeVex.NFRCFields.FT_Glazing1Width;
            yield return TormeVex.NFRCFields.FT_Glazing2Width;
            yield return TormeVex.NFRCFields.FT_Glazing3Width;
            yield return TormeVex.NFRCFields.FT_Glazing4Width;
            yield return TormeVex.NFRCFields.FT_Assembly;
            yield return TormeVex.NFRCFields.FT_Gap1Orientation;
            yield return TormeVex.NFRCFields.FT_Gap2Orientation;
            yield return TormeVex.NFRCFields.FT_FrameSolarModelType;
            yield return TormeVex.NFRCFields.FT_ContributesToBinkley;
            yield return TormeVex.NFRCFields.FT_UFactorStandard;
            yield return TormeVex.NFRCFields.FT_UTilt;
            yield return TormeVex.NFRCFields.FT_UValueType;
            yield return TormeVex.NFRCFields.FT_CFactor;
            yield return TormeVex.NFRCFields.FT_FrameWidth;
            yield return TormeVex.NFRCFields.FT_MullionWidth;
            yield return TormeVex.NFRCFields.FT_MullionCondWidth;
            yield return TormeVex.NFRCFields.FT_GlassConductivity;
            yield return TormeVex.NFRCFields.FT_IGUWidth;
            yield return TormeVex.NFRCFields.FT_ThermalBreakWidth;
            yield return TormeVex.NFRCFields.FT_UValue;
            yield return TormeVex.NFRCFields.FT_VTRatio;
            yield return TormeVex.NFRCFields.FT_Emissivity;
            yield return TormeVex.NFRCFields.FT_SolarAbsCorr1;
            yield return TormeVex.NFRCFields.FT_SolarAbsCorr2;
            yield return TormeVex.NFRCFields.FT_SolarAbsCorr3;
            yield return TormeVex.NFRCFields.FT_Tarcog_Pressure;
            yield return TormeVex.NFRCFields.FT_TarcogEmissivity;
            yield return TormeVex.NFRCFields.FT_Gvalue;
            yield return TormeVex.NFRCFields.FT_GasNameGap1;
            yield return TormeVex.NFRCFields.FT_GasNameGap2;
            yield return TormeVex.NFRCFields.FT_GasConductivityGap1;
            yield return TormeVex.NFRCFields.FT_GasConductivityGap2;
            yield return TormeVex.NFRCFields.FT_GasMWGap1;
            yield return TormeVex.NFRCFields.FT_GasMWGap2;
            yield return TormeVex.NFRCFields.FT_FrameEmissivityParticipation;
            yield return TormeVex.NFRCFields.FT_FrameAbsorptanceParticipation;
            yield return TormeVex.NFRCFields.FT_FrameConductivityParticipation;
            yield return TormeVex.NFRCFields.FT_FrameGasConductivity;
            yield return TormeVex.NFRCFields.FT_FrameGasMW;
            yield return TormeVex.NFRCFields.FT_GlassUfactorGap1;
            yield return TormeVex.NFRCFields.FT_GlassUfactorGap2;
            yield return TormeVex.NFRCFields.FT_ROTBased;
            // The sixteen emissivity slots are yielded in numeric order E1 to E16, which matches
            // the order in which NFRCFieldAllowedInNewRules gates them as one group.
            yield return TormeVex.NFRCFields.FT_Tarcog_Emis_E1;
            yield return TormeVex.NFRCFields.FT_Tarcog_Emis_E2;
            yield return TormeVex.NFRCFields.FT_Tarcog_Emis_E3;
            yield return TormeVex.NFRCFields.FT_Tarcog_Emis_E4;
            yield return TormeVex.NFRCFields.FT_Tarcog_Emis_E5;
            yield return TormeVex.NFRCFields.FT_Tarcog_Emis_E6;
            yield return TormeVex.NFRCFields.FT_Tarcog_Emis_E7;
            yield return TormeVex.NFRCFields.FT_Tarcog_Emis_E8;
            yield return TormeVex.NFRCFields.FT_Tarcog_Emis_E9;
            yield return TormeVex.NFRCFields.FT_Tarcog_Emis_E10;
            yield return TormeVex.NFRCFields.FT_Tarcog_Emis_E11;
            yield return TormeVex.NFRCFields.FT_Tarcog_Emis_E12;
            yield return TormeVex.NFRCFields.FT_Tarcog_Emis_E13;
            yield return TormeVex.NFRCFields.FT_Tarcog_Emis_E14;
            yield return TormeVex.NFRCFields.FT_Tarcog_Emis_E15;
            yield return TormeVex.NFRCFields.FT_Tarcog_Emis_E16;
            yield return TormeVex.NFRCFields.FT_ElectroTransparent1;
            yield return TormeVex.NFRCFields.FT_ElectroTransparent2;
            yield return TormeVex.NFRCFields.FT_ElectroTransparent3;
            // The frame emissivity and absorptance entries sit between ElectroTransparent3 and
            // ElectroTransparent4, so the electro-transparent fields are not contiguous in the
            // dropdown.
            yield return TormeVex.NFRCFields.FT_FrameEmissivityFront;
            yield return TormeVex.NFRCFields.FT_FrameEmissivityBack;
            yield return TormeVex.NFRCFields.FT_FrameAbsBack;
            yield return TormeVex.NFRCFields.FT_ElectroTransparent4;
            yield return TormeVex.NFRCFields.FT_TEffectiveCMethod;
            yield return TormeVex.NFRCFields.FT_TabularCMethod;
            yield return TormeVex.NFRCFields.FT_ContributesToMullionAnalysis;
            yield return TormeVex.NFRCFields.FT_CalcTempGroup;
            yield return TormeVex.NFRCFields.FT_DividedOrSpacer;
            yield return TormeVex.NFRCFields.FT_FrameAbsFront;
            yield return TormeVex.NFRCFields.FT_SHGC0;
            yield return TormeVex.NFRCFields.FT_SHGC10;
            yield return TormeVex.NFRCFields.FT_SHGC20;
            yield return TormeVex.NFRCFields.FT_SHGC30;
            yield return TormeVex.NFRCFields.FT_SHGC40;
            yield return TormeVex.NFRCFields.FT_SHGC50;
            yield return TormeVex.NFRCFields.FT_SHGC60;
            yield return TormeVex.NFRCFields.FT_SHGC70;
            yield return TormeVex.NFRCFields.FT_SHGC80;
            yield return TormeVex.NFRCFields.FT_SHGC90;
            yield return TormeVex.NFRCFields.FT_SHGCBln;
            yield return TormeVex.NFRCFields.FT_TvisBln;
        }

        /// <summary>
        /// True means the field's answers are matched against unique values in the local database,
        /// which is when the ID property receives a value. Every type that FieldIsDecimalField
        /// reports as decimal is in the false list, so decimal answers never carry such an ID. As
        /// with FieldIsDecimalField, a type in neither list throws, so both switches must be
        /// updated together when a field type is added.
        /// </summary>
        public static bool UsesUniqueValuesIDInLocalDatabase(TormeVex.NFRCFields FieldType)
        {
            switch (FieldType)
            {
                case TormeVex.NFRCFields.FT_GasNameGap1:
                case TormeVex.NFRCFields.FT_GasNameGap2:
                case TormeVex.NFRCFields.FT_GasConductivityGap1:
                case TormeVex.NFRCFields.FT_GasConductivityGap2:
                case TormeVex.NFRCFields.FT_GasMWGap1:
                case TormeVex.NFRCFields.FT_GasMWGap2:
                case TormeVex.NFRCFields.FT_FrameEmissivityParticipation:
                case TormeVex.NFRCFields.FT_FrameAbsorptanceParticipation:
                case TormeVex.NFRCFields.FT_FrameConductivityParticipation:
                case TormeVex.NFRCFields.FT_FrameGasConductivity:
                case TormeVex.NFRCFields.FT_FrameGasMW:
                case TormeVex.NFRCFields.FT_GlassUfactorGap1:
                case TormeVex.NFRCFields.FT_GlassUfactorGap2:
                case TormeVex.NFRCFields.FT_ROTBased:
                case TormeVex.NFRCFields.FT_ElectroTransparent1:
                case TormeVex.NFRCFields.FT_ElectroTransparent2:
                case TormeVex.NFRCFields.FT_ElectroTransparent3:
                case TormeVex.NFRCFields.FT_ElectroTransparent4:
                case TormeVex.NFRCFields.FT_TEffectiveCMethod:
                case TormeVex.NFRCFields.FT_TabularCMethod:
                case TormeVex.NFRCFields.FT_ContributesToMullionAnalysis:
                case TormeVex.NFRCFields.FT_CalcTempGroup:
                case TormeVex.NFRCFields.FT_DividedOrSpacer:
                case TormeVex.NFRCFields.FT_FrameAbsFront:
                // InfraredLoadCheck, Tvis and the SHGC angle fields use unique-value IDs, but the
                // glazing widths from the same dynamic-ratings group do not; they are in the false
                // list below.
                case TormeVex.NFRCFields.FT_InfraredLoadCheck:
                case TormeVex.NFRCFields.FT_Tvis:
                case TormeVex.NFRCFields.FT_SHGC0:
                case TormeVex.NFRCFields.FT_SHGC10:
                case TormeVex.NFRCFields.FT_SHGC20:
                case TormeVex.NFRCFields.FT_SHGC30:
                case TormeVex.NFRCFields.FT_SHGC40:
                case TormeVex.NFRCFields.FT_SHGC50:
                case TormeVex.NFRCFields.FT_SHGC60:
                case TormeVex.NFRCFields.FT_SHGC70:
                case TormeVex.NFRCFields.FT_SHGC80:
                case TormeVex.NFRCFields.FT_SHGC90:
                case TormeVex.NFRCFields.FT_SHGCBln: //SHGC Bell should be the same as SHGC for getting the unque values
                case TormeVex.NFRCFields.FT_TvisBln:
                    return true;

                case TormeVex.NFRCFields.FT_BSDF:
                case TormeVex.NFRCFields.FT_EmissivitySurface:
                case TormeVex.NFRCFields.FT_Assembly:
                case TormeVex.NFRCFields.FT_Gap1Orientation:
                case TormeVex.NFRCFields.FT_Gap2Orientation:
                case TormeVex.NFRCFields.FT_FrameSolarModelType:
                case TormeVex.NFRCFields.FT_ContributesToBinkley:
                case TormeVex.NFRCFields.FT_UFactorStandard:
                case TormeVex.NFRCFields.FT_UTilt:
                case TormeVex.NFRCFields.FT_UValueType:
                case TormeVex.NFRCFields.FT_CFactor:
                case TormeVex.NFRCFields.FT_FrameWidth:
                case TormeVex.NFRCFields.FT_MullionWidth:
                case TormeVex.NFRCFields.FT_MullionCondWidth:
                case TormeVex.NFRCFields.FT_GlassConductivity:
                case TormeVex.NFRCFields.FT_IGUWidth:
                case TormeVex.NFRCFields.FT_ThermalBreakWidth:
                case TormeVex.NFRCFields.FT_UValue:
                case TormeVex.NFRCFields.FT_VTRatio:
                case TormeVex.NFRCFields.FT_Emissivity:
                case TormeVex.NFRCFields.FT_SolarAbsCorr1:
                case TormeVex.NFRCFields.FT_SolarAbsCorr2:
                case TormeVex.NFRCFields.FT_SolarAbsCorr3:
                case TormeVex.NFRCFields.FT_Tarcog_Pressure:
                case TormeVex.NFRCFields.FT_TarcogEmissivity:
                case TormeVex.NFRCFields.FT_Gvalue:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E1:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E2:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E3:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E4:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E5:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E6:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E7:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E8:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E9:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E10:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E11:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E12:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E13:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E14:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E15:
                case TormeVex.NFRCFields.FT_Tarcog_Emis_E16:
                case TormeVex.NFRCFields.FT_FrameEmissivityFront:
                case TormeVex.NFRCFields.FT_FrameEmissivityBack:
                case TormeVex.NFRCFields.FT_FrameAbsBack:
                case TormeVex.NFRCFields.FT_FourxenShading:
                case TormeVex.NFRCFields.FT_FivexenShading:
                case TormeVex.NFRCFields.FT_FrameUfactor:
                case TormeVex.NFRCFields.FT_FourxenWindow:
                case TormeVex.NFRCFields.FT_Glazing1Width:
                case TormeVex.NFRCFields.FT_Glazing2Width:
                case TormeVex.NFRCFields.FT_Glazing3Width:
                case TormeVex.NFRCFields.FT_Glazing4Width:
                    return false;

                // This branch throws in the same way as FieldIsDecimalField, so the two methods
                // reject the same unknown types.
                default:
                    throw new System.Exception("Invalid NFRC field type");
            }
        }

        /// <summary>
        /// The special states are checked before the field type, so null or unanswered placeholders
        /// print "Unanswered" or "NULL" without calling FieldIsDecimalField. This means they never
        /// throw, even for a field type that FieldIsDecimalField rejects. An ordinary answer whose
        /// type is not in that switch makes ToString throw.
        /// </summary>
        public override string ToString()
        {
            if (IsUnanswered)
                return "Unanswered";

            if (IsNull)
                return "NULL";

            // For a decimal field built with 0.35m this prints "0.35" from DecimalValue, formatted
            // in the current culture. For a non-decimal field it returns the stored text
            // unchanged.
            if (FieldIsDecimalField(FieldType))
                return DecimalValue.ToString();
            else
                return Value;
        }
    }
}
