/*
 * Lets the designer serializer generate code that recreates a BackgroundBorder with its
 * parameterless constructor; all other conversions use the expandable-object behaviour. Because
 * the descriptor is marked incomplete, the serializer follows the construction with assignments of
 * the border's individual properties.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using System.Globalization;
using System.Reflection;


namespace Valdezo.Glib.Design.TypeConverters {

    public class BackgroundBorderTypeConverter : ExpandableObjectConverter {

        public override bool CanConvertTo(ITypeDescriptorContext context, Type destType) {
            if (destType == typeof(InstanceDescriptor))
                return true;
            else
                return base.CanConvertTo(context, destType);
        }

        public override object ConvertTo(ITypeDescriptorContext context, CultureInfo culture, object value, Type destType) {
            if (destType == typeof(InstanceDescriptor)) {
                Valdezo.Elements.Background.BackgroundBorder l = (Valdezo.Elements.Background.BackgroundBorder)value;
                // BackgroundBorder needs a public parameterless constructor for this lookup to
                // find it.
                ConstructorInfo ci = typeof(Valdezo.Elements.Background.BackgroundBorder).GetConstructor(new Type[] { });
                return new InstanceDescriptor(ci, null, false);
            }
            else
                return base.ConvertTo(context, culture, value, destType);
        }
    }
}
