/*
 * Generic base for copyable drawing objects, where T is the derived type so Clone and DeepClone
 * return it; the defaults return default(T), and the copy methods do nothing but return true.
 */
using System;

namespace WeltaRiaEditor
{
    public abstract class ADrawingLogicObject<T>
        where T : ADrawingLogicObject<T>
    {
        public ADrawingLogicObject()
        {

        }

        public virtual T Clone()
        {
            return default(T);
        }

        public virtual T DeepClone()
        {
            return default(T);
        }

        public virtual Boolean Copy( T SourceObject )
        {
            return true;
        }

        public virtual Boolean DeepCopy( T SourceObject )
        {
            return true;
        }
    }
}
