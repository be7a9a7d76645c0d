using System;
using System.ComponentModel;
using System.Collections;

namespace Valdezo.Data
{
   /// <summary>
   /// Represents a set of numeric data and provides properties to retrieve characteristic 
   /// values from the set.
   /// </summary>
   [Serializable]
   public sealed class SeriesData : IList
   {
      /// <summary>
      /// Holds every value as a boxed double.
      /// </summary>
      private ArrayList items;

      /// <summary>
      /// Initializes a new instance of the SeriesData class.
      /// </summary>
      public SeriesData()
      {
         items = new ArrayList();
      }

      internal ArrayList InnerArray
      {
         // Returns the live list itself, so changes made through it change this series.
         get{ return items; }
      }

      #region Collection Methods

      /// <summary>
      /// Add a value to the SeriesData.
      /// </summary>
      public int Add( double value )
      {
         int index = items.Add( value );
         return index;
      }

      /// <summary>
      /// Adds elements of a collection to the SeriesData.
      /// </summary>
      [EditorBrowsable(EditorBrowsableState.Never)]
      public void AddRange( ICollection c )
      {
         items.AddRange( c );
      }

      /// <summary>
      /// Removes the element at the specified index of the SeriesData.
      /// </summary>
      public void RemoveAt( int index )
      {
         if( index < 0 || index >= items.Count )
            throw new ArgumentOutOfRangeException( "index", index, 
               String.Format( "Invalid Argumnet {0}: {1}", "index", index.ToString() ) );

         items.RemoveAt( index );
      }

      /// <summary>
      /// Removes the first occurrence of a specific value from the SeriesData.
      /// </summary>
      public void Remove( double value )
      {
         // Only the first matching value is removed. A value that is not present leaves the series
         // unchanged.
         int index = items.IndexOf( value, 0 );

         if( index != -1 )
            RemoveAt( index );
      }

      /// <summary>
      /// Inserts a new value into the SeriesData.
      /// </summary>
      public void Insert( int index, double value )
      {
         // An index equal to Count is allowed and appends the value at the end.
         if( index < 0 || index > items.Count )
            throw new ArgumentOutOfRangeException( "index", index, 
               String.Format( "Invalid Argumnet {0}: {1}", "index", index.ToString() ) );

         items.Insert( index, value );
      }

      /// <summary>
      /// Searches for the specified Object and returns the zero-based index of the first occurrence within the entire SeriesData.
      /// </summary>
      public int IndexOf( double value )
      {
         // Matching uses Double.Equals on the boxed values, which treats NaN as equal to NaN.
         return items.IndexOf( value, 0 );
      }

      /// <summary>
      /// Removes all elements from the SeriesData.
      /// </summary>
      public void Clear()
      {
         items.Clear();
      }
  
      /// <summary>
      /// Determines whether an element is in the SeriesData.
      /// </summary>
      public bool Contains( double value )
      {
         return IndexOf( value ) != -1;
      }

      void ICollection.CopyTo( Array dest, int index )
      {
         int count = items.Count;
         // Copies one element at a time, so the target's element type must accept a boxed double.
         // Values land starting at dest[index].
         for( int i = 0; i < count; ++i )
            dest.SetValue( items[i], i + index );
      }
      #endregion

      #region Properties

      /// <summary>
      /// Gets the maximum value stored in this SeriesData.
      /// </summary>
      public double Max
      {
         get
         {
            // An empty series reports 0.0 rather than throwing.
            if( Count == 0 )
               return 0.0;

            // Sort a copy so the stored order of the series stays unchanged. For example, values
            // 3, 1, 2 sort to 1, 2, 3 and give Max 3, while the list still reads 3, 1, 2.
            ArrayList a = (ArrayList) items.Clone();
            a.Sort();

            double max = (double) a[Count - 1];

            a = null;

            return max;
         }
      }

      /// <summary>
      /// Gets the minimum value stored in this SeriesData.
      /// </summary>
      public double Min
      {
         get
         {
            // An empty series reports 0.0 rather than throwing.
            if( Count == 0 )
               return 0.0;

            // Sort a copy, as in Max. Double.CompareTo orders NaN below every number, so any NaN
            // in the series becomes the minimum.
            ArrayList a = (ArrayList) items.Clone();
            a.Sort();

            double min = (double) a[0];

            a = null;

            return min;
         }
      }

      /// <summary>
      /// Gets the element at the specified index in the SeriesData.
      /// </summary>
      public double this[int index]
      {
         get
         {
            if( index < 0 || index >= items.Count )
               throw new ArgumentOutOfRangeException( "index", index, 
                  String.Format( "Invalid Argumnet {0}: {1}", "index", index.ToString() ) );

            return (double) items[ index ];
         }
      }

      object IList.this[int index]
      {
         get { return (double) this[index]; }
         // The value must be a boxed double. A boxed int fails the unboxing cast. Range checks
         // come from ArrayList, not from the typed indexer.
         set { items[index] = (double) value; }
      }

      /// <summary>
      /// Gets an enumerator that can iterate through the SeriesData.
      /// </summary>
      public IEnumerator GetEnumerator()
      {
         return items.GetEnumerator();
      }

      /// <summary>
      /// Gets the number of elements contained in this SeriesData.
      /// </summary>
      [Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      public int Count
      {
         get{ return items.Count; }
      }

      /// <summary>
      /// Copies the entire SeriesData to a compatible one-dimensional Array, 
      /// starting at the specified index of the target array.
      /// </summary>
      public void CopyTo( Array array, int index )
      {
         items.CopyTo( array, index );
      }

      /// <summary>
      /// Gets a value indicating whether access to the SeriesData is synchronized (thread-safe).
      /// </summary>
      [Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      public bool IsSynchronized
      {
         get{ return false; }
      }

      /// <summary>
      /// Gets an object that can be used to synchronize access to the SeriesData.
      /// </summary>
      [Browsable(false),DesignerSerializationVisibility(DesignerSerializationVisibility.Hidden)]
      public object SyncRoot
      {
         // Callers that lock on SyncRoot lock on this instance.
         get{ return this; }
      }

      bool IList.IsFixedSize
      {
         get{ return false; }
      }

      bool IList.IsReadOnly
      {
         get{ return false; }
      }

      int IList.Add( object item )
         { if( item == null ) throw new ArgumentNullException("item");
         // Unboxing needs an exact double, so a boxed int such as 5 throws InvalidCastException.
         return Add( (double) item ); }

      void IList.Clear()
         { Clear(); }

      bool IList.Contains( object item )
         { return Contains( (double) item ); }

      int IList.IndexOf( object item )
         { if( item == null ) throw new ArgumentNullException("item");
         return IndexOf( (double) item ); }

      void IList.Insert( int index, object item )
         { if( item == null ) throw new ArgumentNullException("item");
         Insert( index, (double) item ); }

      void IList.Remove( object item )
         { if( item == null ) throw new ArgumentNullException("item");
         Remove( (double) item ); }

      void IList.RemoveAt( int index )
      { RemoveAt(index); }
   }
   #endregion
}
