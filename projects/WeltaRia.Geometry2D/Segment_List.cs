using System;
using System.Collections;

namespace WeltaRia.Geometry2D {
	/// <summary>
	/// A dictionary of segment objects.
	/// </summary>
	public class Segment_List : DictionaryBase {
		/// <summary>
		/// Enables calling one segment from the dictionary.
		/// </summary>
		public Segment this[int key] {
			get {
				// Key 0 wraps to the last segment, so callers can step backward from key 1.
				if (key == 0) {
					return this[Count];
				}
				// Count + 1 wraps to the first segment only while that key is still empty.
				if (key == Count+1 && Dictionary[key] == null) {
					return this[1];
				}
				return((Segment) Dictionary[key]);
			}
			set { Dictionary[key] = value; }
		}
		
		/// <summary>
		/// The list of the keys used in the dictionary.
		/// </summary>
		public ICollection Keys {
			get { return(Dictionary.Keys); }
		}

		/// <summary>
		/// The list of the values contained in the dictionary.
		/// </summary>
		public ICollection Values {
			get { return(Dictionary.Values); }
		}

	
		/// <summary>
		/// Adds the key and value to the end of the dictionary.
		/// </summary>
		/// <param name="key"></param>
		/// <param name="value"></param>
		public void Add(int key, Segment value) {
			Dictionary.Add(key, value);
		}
		
		/// <summary>
		/// Adds a dictionary to the middle of the dictionary. The key represent the location of the 
		/// segment in the dictionary.
		/// </summary>
		/// <param name="key"></param>
		/// <param name="value_list"></param>
		public void Add(int key, Segment_List value_list) {
			int temp_count = Count;
			// Holds the segments after key, which must move up; the one at key is replaced.
			Segment[] temp_array = new Segment[temp_count - key];
			for (int index = key + 1; index <= temp_count; index++) {
				temp_array[index - key - 1] = this[index];
			}

			for (int index = 0; index < value_list.Count; index++) {
				// The inserted list is read from key 1, so it must be keyed from 1 without gaps.
				this[key + index] = value_list[index + 1];
			}

			for (int index = 0; index < temp_count - key; index++) {
				this[key + value_list.Count + index] = temp_array[index];
			}
		}
		
		/// <summary>
		/// Returns whether not a key is contained in the dictionary.
		/// </summary>
		/// <param name="key"></param>
		/// <returns></returns>
		public bool Contains(int key) {
			return(Dictionary.Contains(key));
		}

		/// <summary>
		/// Removes the Segment at the given key.
		/// </summary>
		/// <param name="key"></param>
		public void Remove(int key) {
			Dictionary.Remove(key);
		}

		/// <summary>
		/// Returns a clone of itself.
		/// </summary>
		/// <returns></returns>
		public Segment_List Clone() {
			Segment_List	segment_clone_list	= new Segment_List();
			for (int index = 1; index <= this.Count; index++) {
				// Keys 1 to Count must all exist; a gap returns null and Clone then throws.
				segment_clone_list[index] = this[index].Clone();
			}
			return segment_clone_list;
		}
	}
}
