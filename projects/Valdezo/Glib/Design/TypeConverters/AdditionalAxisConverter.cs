/*
 * Lets the designer serializer generate code that recreates an AdditionalAxis with its
 * parameterless constructor; other conversions fall back to the expandable-object behaviour. The
 * descriptor is marked incomplete, so the serializer also writes the object's individual property
 * values after construction.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Globalization;
using System.Reflection;

namespace Valdezo.Glib.Design.TypeConverters {
    public class AdditionalAxisConverter : ExpandableObjectConverter {

        public override bool CanConvertTo(ITypeDescriptorContext context, Type destType) {
            if (destType == typeof(InstanceDescriptor))
                return true;
            else
                return base.CanConvertTo(context, destType);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destType) {
            if (destType == typeof(InstanceDescriptor)) {
                AdditionalAxis l = (AdditionalAxis)value;
                // AdditionalAxis needs a public parameterless constructor for this lookup to find
                // it.
                ConstructorInfo ci = typeof(AdditionalAxis).GetConstructor(new Type[] { });
                return new InstanceDescriptor(ci, null, false);
            }
            else
                return base.ConvertTo(context, culture, value, destType);
        }
    }
}
