using System;
using System.Collections.Generic;
using System.Linq;

namespace WeltaRia.Geometry2D
{
    /// <summary>
    /// A collection of Shapes that can be accessed by index value.
    /// </summary>
    /// <remarks>This collection of shapes inherits from System.Collections.DictionaryBase.  The parent class contains
    /// methods that drive a dictionary of shape objects.</remarks>
    public class Shape_List : System.Collections.DictionaryBase
    {
        /// <summary>
        /// Reading a key that is absent returns null. Setting a key adds it or replaces it.
        /// </summary>
        public Shape this[int key]
        {
            get { return ((Shape)Dictionary[key]); }
            set { Dictionary[key] = value; }
        }

        public System.Collections.ICollection Keys
        {
            get
            {
                return (Dictionary.Keys);
            }
        }

        public System.Collections.ICollection Values
        {
            get
            {
                return (Dictionary.Values);
            }
        }

        /// <summary>
        /// Adding a key that already exists throws.
        /// </summary>
        public void Add(int key, Shape value)
        {
            Dictionary.Add(key, value);
        }

        public bool Contains(int key)
        {
            return (Dictionary.Contains(key));
        }

        public void Remove(int key)
        {
            Dictionary.Remove(key);
        }

    }
}
