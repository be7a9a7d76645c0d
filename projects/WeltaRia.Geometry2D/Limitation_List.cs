/*
 * Maps integer keys to Limitation objects through DictionaryBase with typed access; the indexer
 * setter adds or replaces an entry, while Add throws when the key already exists.
 */
using System;
using System.Collections;
using WeltaRia.Geometry2D;
namespace WeltaRia.Geometry2D
{
	public class Limitation_List : DictionaryBase
	{
		public Limitation this[int key]
		{
			get
			{
				// A key that is absent yields null.
				return (Limitation)this.Dictionary[key];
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

		public void Add(int key, Limitation value)
		{
			this.Dictionary.Add(key, value);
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
