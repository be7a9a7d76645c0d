/*
 * Exposes the doughnut chart's series styles as an IList whose storage is the owner's
 * seriesArrayList, so this object holds no items itself and every wrapper over the same owner sees
 * the same entries. Every call that changes the list updates it first and then raises Changed. The
 * typed indexer and RemoveAt check the index and throw ArgumentOutOfRangeException; the typed
 * indexer setter, Insert and IndexOf reject null.
 */
namespace Valdezo.Charts.Doughnut
{
	using System;
	using System.Collections;
    using Valdezo.Glib.Drawing;
    using Valdezo.Glib.Axis;
    using Valdezo.Glib.Styles;
    using Valdezo.Elements.Legend;
	/// <summary>
	/// Series styles of the doughnut chart, stored in the owner's list.
	/// </summary>
    [Serializable]
	public class DoughnutSeriesStyleCollection : IList, ICollection, IEnumerable
	{
        /// <summary>
        /// Supplies the backing list; it must not be null, because every member reads through it.
        /// </summary>
        DoughnutProperties owner;

        public event EventHandler Changed;

		public DoughnutSeriesStyleCollection(DoughnutProperties owner)
		{
			this.owner = owner;
		}

        internal ArrayList InnerArray
        {
            get {return owner.seriesArrayList;}
        }

        /// <summary>
        /// The getter casts the stored item, so an object of another type added through Add(object)
        /// throws InvalidCastException here.
        /// </summary>
        public BackgroundSeriesStyle this[int index]
        {
            get
            {
                if(index < 0 || index >= InnerArray.Count)
                    throw new ArgumentOutOfRangeException("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));
                return (BackgroundSeriesStyle)InnerArray[index];
            }
            set
            {
                if(value == null)
                    throw new ArgumentNullException("value");
                if(index < 0 || index >= InnerArray.Count)
                    throw new ArgumentOutOfRangeException("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));
                InnerArray[index] = value;
                OnChanged();
            }
        }

        object IList.this[int index]
        {
            get {return this[index];}
            // A value of another type fails the cast with InvalidCastException; null passes the
            // cast and is then rejected by the typed setter.
            set {this[index] = (BackgroundSeriesStyle)value;}
        }

        public int Length
        {
            get {return InnerArray.Count;}
        }

        public int Count
        {
            get {return InnerArray.Count;}
        }

        public bool IsReadOnly
        {
            get {return false;}
        }

        bool IList.IsFixedSize
        {
            get {return false;}
        }

        bool ICollection.IsSynchronized
        {
            get {return false;}
        }

        object ICollection.SyncRoot
        {
            get {return this;}
        }

        /// <summary>
        /// The whole batch raises Changed only once.
        /// </summary>
        public void AddRange(BackgroundSeriesStyle[] items)
        {
            InnerArray.AddRange(items);
            OnChanged();
        }

        public void AddRange(object[] items)
        {
            // No type or null check is made, unlike the typed indexer.
            InnerArray.AddRange(items);
            OnChanged();
        }

        public int Add(BackgroundSeriesStyle item)
        {
            int index = InnerArray.Add(item);
            OnChanged();
            return index;
        }

        /// <summary>
        /// Accepts any object, including null, without checking it.
        /// </summary>
        public int Add(object item)
        {
            int index = InnerArray.Add(item);
            OnChanged();
            return index;
        }

        public IEnumerator GetEnumerator()
        {
            return InnerArray.GetEnumerator();
        }

        public void RemoveAt(int index)
        {
            if(index < 0 || index >= InnerArray.Count)
                throw new ArgumentOutOfRangeException("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));
            InnerArray.RemoveAt(index);
            OnChanged();
        }

        /// <summary>
        /// Nothing happens and no event is raised when the item is not found.
        /// </summary>
        public void Remove(object item)
        {
            int index = InnerArray.IndexOf(item, 0);
            if(index != -1)
                RemoveAt(index);
        }

        public void Insert(int index, object item)
        {
            if(item == null)
                throw new ArgumentNullException(string.Format("Invalid Argument {0}: {1}", "value", "null"));
            // Index equal to Count appends.
            if(index < 0 || index > InnerArray.Count)
                throw new ArgumentOutOfRangeException("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));
            Valdezo.Utils.Debug.MDebug.Log(" Addd ");
            InnerArray.Insert(index, item);
            OnChanged();
        }

        /// <summary>
        /// Uses the list's IndexOf, so it returns -1 when the item is absent.
        /// </summary>
        public int IndexOf(object item)
        {
            if(item == null)
                throw new ArgumentNullException(string.Format("Invalid Argument {0}: {1}", "value", "null"));
            return InnerArray.IndexOf(item, 0);
        }

        /// <summary>
        /// Clear raises Changed, like the other mutators.
        /// </summary>
        public void Clear()
        {
            InnerArray.Clear();
            OnChanged();
        }

        /// <summary>
        /// Goes through IndexOf, so a null item throws ArgumentNullException instead of returning
        /// false.
        /// </summary>
        public bool Contains(object item)
        {
            return !(IndexOf(item) == -1);
        }

        void ICollection.CopyTo(Array dest, int index)
        {
            // Copies item i to dest[index + i] without checking bounds; Array.SetValue throws when
            // dest is too short.
            int count = InnerArray.Count;
            for(int i = 0; i < count; i++)
                dest.SetValue(InnerArray[i], i + index);
        }

        int IList.Add(object item)
        {
            int index = InnerArray.Add(item);
            OnChanged();
            return index;
        }

        /// <summary>
        /// Passes this collection as the sender, with empty event data.
        /// </summary>
        private void OnChanged()
        {
            if(Changed != null)
                Changed(this, EventArgs.Empty);
        }
	}
}
