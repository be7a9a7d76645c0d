/*
 * Keeps chart series in an ArrayList and subscribes to each stored series' PropertiesChanged, so
 * an edit to any series is re-raised as this collection's Changed event. Single adds and indexer
 * sets go through OnAdd, which subscribes, pushes the web-mode flag into the series' FillStyle,
 * names an unnamed series after its position and then raises both events. Removal paths
 * unsubscribe a series before taking it out, so a series that has left no longer reaches Changed.
 * Insert and AddRange do their own wiring instead of calling OnAdd.
 */
using System;
using System.Collections ;
namespace Valdezo.Charts.Multiple
{
 /// <summary>
 /// Ordered list of MultipleProperties series. Changed is raised on edits and whenever a series
 /// raises PropertiesChanged through the handler added on insert. SeriesChanged is raised only when
 /// a series is added or set.
 /// </summary>
 public sealed class SeriesCollection:IList,ICollection,IEnumerable
 {
  /// <summary>
  /// Holds plain objects; the typed indexer casts each element to MultipleProperties on read, so
  /// every stored element must be one.
  /// </summary>
  private ArrayList innerArray;
  private bool webMode;
  #region events
  internal event EventHandler Changed;
  internal event EventHandler SeriesChanged;
  #endregion
  /// <summary>
  /// The parameterless constructor starts in web mode.
  /// </summary>
  public SeriesCollection():this(true)
  {
  }
  /// <summary>
  /// The webmode flag is pushed into the FillStyle of every series added through Add, Insert or the
  /// indexer setter.
  /// </summary>
  public SeriesCollection(bool webmode)
  {
   innerArray=new ArrayList();
   webMode=webmode;
  }

  internal ArrayList InnerArray
  {
   get{return innerArray;}
  }
  #region indexers

  public MultipleProperties this[int index]
  {
   get
   {
    if (index<0 || index >= InnerArray.Count)
     throw new System.ArgumentOutOfRangeException("index", index, string.Format("Invalid Argumnet {0}: {1}","index",index.ToString()));
    return (MultipleProperties)InnerArray[index];
   }
   set
   {
    if (value==null)
     throw new ArgumentNullException("index");
    if (index<0 || index >= InnerArray.Count)
     throw new System.ArgumentOutOfRangeException("index", index, string.Format("Invalid Argumnet {0}: {1}","index",index.ToString()));
    // This reads the old element, because the assignment has not happened yet, so the outgoing
    // series is unsubscribed before it is replaced.
    this[index].PropertiesChanged-=new EventHandler(SeriesPropertiesChanged);
    InnerArray[index]=value;
    // The new series is already stored at index, which OnAdd needs because it reads the element
    // back through the indexer.
    OnAdd(index);
   }
  }
  object IList.this[int index]
  {
   get{return this[index];}
   // A value that is not a MultipleProperties fails this cast with InvalidCastException before any
   // check in the typed setter runs.
   set{this[index]=(MultipleProperties)value;}
  }
  #endregion
  #region Properties
  /// <summary>
  /// Same value as Count.
  /// </summary>
  public int Length
  {
   get{return InnerArray.Count;}
  }
  public int Count
  {
   get{return InnerArray.Count;}
  }
  public bool IsReadOnly
  {
   get{return false;}
  }

  bool IList.IsFixedSize 
  {
   get{return false;}
  }
  bool ICollection.IsSynchronized 
  {
   get{return false;}
  }
  object ICollection.SyncRoot
  {
   get{return this;}
  }
  public override string ToString()
  {
   return "Series Collection";
  }
  #endregion

  public void AddRange(MultipleProperties[] items)
  {
   InnerArray.AddRange(items);
   // OnAddRange walks every stored series, not only the new ones; it removes each handler before
   // adding it, so each series keeps exactly one subscription.
   OnAddRange();
   OnChanged();
  }
  public void AddRange(object[] items)
  {
   // The typed indexer casts on read, so each element of this array must be a MultipleProperties.
   InnerArray.AddRange(items);
   OnAddRange();
   OnChanged();
  }

  public int Add(MultipleProperties item)
  {
   // ArrayList.Add returns the new element's position, which equals the old Count; with two series
   // stored, the new one gets index 2 and, if unnamed, the name "Series#2".
   int index=InnerArray.Add(item);
   OnAdd(index);
   return index;
  }

  public int Add(object item)
  {
   int index=InnerArray.Add(item);
   OnAdd(index);
   return index;
  }

  public System.Collections.IEnumerator GetEnumerator()
  {
   return InnerArray.GetEnumerator();
  }

  public void RemoveAt(int index)
  {
   if (index<0 || index >= InnerArray.Count)
    throw new System.ArgumentOutOfRangeException("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));
   // Unsubscribed through the indexer while the series is still stored.
   this[index].PropertiesChanged-=new EventHandler(SeriesPropertiesChanged);
   InnerArray.RemoveAt(index);
   OnChanged();
  }

  public void Remove(object item)
  {
   // Finds the first match by Equals and removes only that one; an item that is not found is
   // ignored.
   int ind=InnerArray.IndexOf(item , 0);
   if(ind!= -1)
    RemoveAt(ind);
  }

  public void Insert(int index,object item)
  {
   if (item==null)
    throw new System.ArgumentNullException(string.Format("Invalid Argument {0}: {1}","value","null"));
   // An index equal to Count appends.
   if (index<0 || index > InnerArray.Count)
    throw new System.ArgumentOutOfRangeException("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));
   InnerArray.Insert(index,item);
   // Insert wires the handler and web mode itself rather than calling OnAdd, so the series keeps a
   // null Name and SeriesChanged is not raised.
   this[index].PropertiesChanged+=new EventHandler(SeriesPropertiesChanged);
   ((Valdezo.Glib.Design.ISupportWebMode)this[index].FillStyle).WebMode=webMode;
   OnChanged();
  }

  public int IndexOf(object item)
  {
   if (item==null)
    throw new System.ArgumentNullException(string.Format("Invalid Argument {0}: {1}","value","null"));
   return InnerArray.IndexOf(item , 0);
  }

  public void Clear()
  {
   // Handlers are removed while Count still reflects the old contents, before the list is emptied.
   for (int i=0;i< Count;i++)
    this[i].PropertiesChanged-=new EventHandler(SeriesPropertiesChanged);
   InnerArray.Clear();
   OnChanged();
  }

  public bool Contains(object item)
  {
   // Goes through IndexOf, so a null item throws ArgumentNullException instead of returning false.
   return !(IndexOf(item)==-1);
  }

  void ICollection.CopyTo(Array dest,int index)
  {
   int count = InnerArray.Count;
   // Element i goes to dest[index + i]; index 2 with three series fills positions 2 to 4.
   for (int i = 0; i < count; ++i)
    dest.SetValue(InnerArray[i], i + index);
  }

  void IList.RemoveAt(int index)
  {
   if (index<0 || index >= InnerArray.Count)
    throw new System.ArgumentOutOfRangeException("index", index, string.Format("Invalid Argumnet {0}: {1}", "index", index.ToString()));
   this[index].PropertiesChanged-=new EventHandler(SeriesPropertiesChanged);
   InnerArray.RemoveAt(index);
   OnChanged();
  }

  void IList.Remove(object item)
  {
   int ind=InnerArray.IndexOf(item , 0);
   if(ind!= -1)
    RemoveAt(ind);
  }

  int IList.Add(object item)
  {
   int index=InnerArray.Add(item);
   OnAdd(index);
   return index;
  }
  private void OnRemove()
  {
  }
  /// <summary>
  /// OnAdd works on the element at index, so it must run right after the item is stored there.
  /// </summary>
  private void OnAdd(int index)
  {
   this[index].PropertiesChanged+=new EventHandler(SeriesPropertiesChanged);
   ((Valdezo.Glib.Design.ISupportWebMode)this[index].FillStyle).WebMode=webMode;
   // The number is the position at the moment of adding and is not updated when earlier series are
   // later removed.
   if (this[index].Name==null)
    this[index].Name="Series#" + index;
   OnChanged();
   OnSeriesChanged(EventArgs.Empty);
  }
  private void OnAddRange()
  {
   for (int i=0;i< Count;i++)
   {
    this[i].PropertiesChanged-=new EventHandler(SeriesPropertiesChanged);
    this[i].PropertiesChanged+=new EventHandler(SeriesPropertiesChanged);
   }
  }
  private void OnSeriesChanged(EventArgs e)
  {
   if (SeriesChanged!=null)
    SeriesChanged(this,e);
  }
  private void OnChanged()
  {
   if(Changed != null)
    Changed(this,System.EventArgs.Empty);
  }
  private void SeriesPropertiesChanged(object sender,System.EventArgs e)
  {
   // The series that changed is not passed on; listeners see this collection as the sender.
   OnChanged();
  }

 }
}
