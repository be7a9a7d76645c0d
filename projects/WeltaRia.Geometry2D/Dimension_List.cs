/*
 * Maps integer keys to Dimension objects through DictionaryBase, adding typed access and a splice
 * that inserts a whole list at one key.
 */
using System;
using System.Collections;
using WeltaRia.Geometry2D;
namespace WeltaRia.Geometry2D
{
	public class Dimension_List : DictionaryBase
	{
		public Dimension this[int key]
		{
			get
			{
				return (Dimension)this.Dictionary[key];
			}
			set
			{
				this.Dictionary[key] = value;
			}
		}

		public ICollection Keys
		{
			get
			{
				return this.Dictionary.Keys;
			}
		}

		public ICollection Values
		{
			get
			{
				return this.Dictionary.Values;
			}
		}

		public void Add(int key, Dimension value)
		{
			this.Dictionary.Add(key, value);
		}

		/// <summary>
		/// Inserts value_list (keyed from one) at key, replacing the entry there and shifting later entries up. Needs contiguous
		/// keys from one.
		/// </summary>
		public void Add(int key, Dimension_List value_list)
		{
			// Entries after key are saved first because the writes below reuse their keys; e.g.
			// count 5, key 2, three items: keys 3 to 5 are saved, the list fills 2 to 4, and the
			// saved ones move to 5 to 7.
			int count = this.Count;
			Dimension[] array = new Dimension[count - key];
			for (int i = key + 1; i <= count; i++)
			{
				array[i - key - 1] = this[i];
			}
			for (int i = 0; i < value_list.Count; i++)
			{
				this[key + i] = value_list[i + 1];
			}
			for (int i = 0; i < count - key; i++)
			{
				this[key + value_list.Count + i] = array[i];
			}
		}

		public bool Contains(int key)
		{
			return this.Dictionary.Contains(key);
		}

		public void Remove(int key)
		{
			this.Dictionary.Remove(key);
		}
	}
}
