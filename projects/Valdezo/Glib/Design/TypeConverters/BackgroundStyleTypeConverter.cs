/*
 * Hides one property of a background style in the property grid according to the value's web mode:
 * FillObject is hidden in web mode and FillObjectWeb otherwise. The value must implement
 * ISupportWebMode.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design.Serialization;
using Valdezo.Utils.Serialization;
using Valdezo.Utils.Debug;

namespace Valdezo.Glib.Design.TypeConverters
{
    public class BackgroundStyleTypeConverter : ExpandableObjectConverter {

        public override PropertyDescriptorCollection GetProperties (ITypeDescriptorContext context, object value, Attribute[] attributes) {

            // The cast sits outside the try block, so a value without ISupportWebMode throws to
            // the caller.
            bool webMode = ((ISupportWebMode)value).WebMode;
            PropertyDescriptorCollection pdc = TypeDescriptor.GetProperties(value, attributes);
            int c = pdc.Count;
            // The array is sized for exactly one hidden property; when neither name matches, the
            // last write overruns it and the catch below returns the unfiltered collection.
            PropertyDescriptor[] pdcNew = new PropertyDescriptor[c - 1];
            int currentIndex = 0;
            
            try {
                foreach (PropertyDescriptor pd in pdc) {
                    if( webMode && pd.DisplayName.Equals("FillObject") ){
                        continue;
                    }else if( !webMode && pd.DisplayName.Equals("FillObjectWeb")){
                        continue;
                    }
                    pdcNew[currentIndex] = pd;
                    currentIndex ++;
                    
                }
                return new PropertyDescriptorCollection(pdcNew);

            }catch(Exception exp){
                MDebug.Log(" (TypeConverter) Error ??? " + exp.Message.ToString() + exp.StackTrace.ToString());
                // On any failure the full, unfiltered property set is shown.
                return TypeDescriptor.GetProperties(value, attributes);
            }
        }

        /// <summary>
        /// Returning true makes the grid ask GetProperties for the sub-properties it lists.
        /// </summary>
        public override bool GetPropertiesSupported(ITypeDescriptorContext context){
            return true;
        }
    }
}
