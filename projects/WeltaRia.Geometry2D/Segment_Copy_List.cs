using System;
using System.Collections;

namespace WeltaRia.Geometry2D {

	/// <summary>
	/// A class made for containing Segment_Copy objects and accessing them
	/// with integer keys.
	/// </summary>
	public class Segment_Copy_List : DictionaryBase {

		/// <summary>
		/// The Segment_Copy is referenced with an integer key.
		/// </summary>
		public Segment_Copy this[int key] {
			// A missing key returns null rather than throwing.
			get { return((Segment_Copy) Dictionary[key]); }
			set { Dictionary[key] = value; }
		}

		/// <summary>
		/// Contains a list of the Segment_Copy objects' keys.
		/// </summary>
		public ICollection Keys {
			get { return(Dictionary.Keys); }
		}

		/// <summary>
		/// Contains a list of all the Segment_Copy objects.
		/// </summary>
		public ICollection Values {
			get { return(Dictionary.Values); }
		}

		/// <summary>
		/// Adds a Segment_Copy to the class as well as its integer reference.
		/// </summary>
		/// <param name="key">The integer to be referenced by.</param>
		/// <param name="value">The Segment_Copy being added.</param>
		public void Add(int key, Segment_Copy value) {
			// Throws when the key is already present.
			Dictionary.Add(key, value);
		}

		/// <summary>
		/// Checks to see if the key given is already referenced by another
		/// Segment_Copy.
		/// </summary>
		/// <param name="key">The key being checked.</param>
		public bool Contains(int key) {
			return(Dictionary.Contains(key));
		}
		
		/// <summary>
		/// Removes the segment with the integer passed.
		/// </summary>
		/// <param name="key">The integer reference to the Segment_Copy being removed.</param>
		public void Remove(int key) {
			// Removing a key leaves a gap, and the keyed loops in Picture then read null at that
			// key.
			Dictionary.Remove(key);
		}
	}
}
