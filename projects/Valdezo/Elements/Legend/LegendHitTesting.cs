/*
 * Holds hit-test regions for legend entries: each LegendHitTestInfo pairs a GraphicsPath with an
 * index, text and tooltip, and its HitTest reports whether a point lies inside that path.
 * LegendHitTest is an ArrayList-backed list of such entries that raises Changed after every
 * indexer set, add, remove or clear. LegendHitTestEventArgs copies one entry's tooltip, text and
 * index so event handlers get those values without the path.
 */
using System;
using System.Collections;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo.Elements.Legend
{

	public sealed class LegendHitTest
	{
		/// <summary>
		/// The list is untyped: Add and AddRange accept any object, so the indexer's cast throws
		/// InvalidCastException when it reads an entry of another type.
		/// </summary>
		private ArrayList al = null;

		public LegendHitTest()
		{
			al = new ArrayList();
		}

		public LegendHitTestInfo this[int index]
		{
			get
			{
				// Valid indexes run from 0 to Count minus 1; with 3 entries, index 3 throws.
				if(index<0 || index >= this.al.Count)
					throw new ArgumentOutOfRangeException("index", index, string.Format(" Invalid Argumnet {0} : {1}", "index", index.ToString()));

				return (LegendHitTestInfo)this.al[index];
			}

			set
			{
				// Only the indexer setter rejects null; Add and AddRange store null entries.
				if(value == null)
					throw new ArgumentNullException("value");
				
				if(index<0 || index >= this.al.Count)
					throw new ArgumentOutOfRangeException("index", index, string.Format(" Invalid Argumnet {0} : {1}", "index", index.ToString()));
			
				this.al[index] = value;

				this.OnChanged();
			}
		}

		public int Count
		{
			get
			{
				return this.al.Count;
			}
		}

		public event System.EventHandler Changed;

		public object[] ToArray()
		{
			return this.al.ToArray();
		}

		public void AddRange(object[] items)
		{
			this.al.AddRange(items);

			this.OnChanged();
		}

		public void Add(object item)
		{
			this.al.Add(item);
			
			this.OnChanged();
		}

		public void Remove(object item)
		{			
			// Changed is raised even when the item was not in the list, since ArrayList.Remove
			// then does nothing.
			this.al.Remove(item);
			
			this.OnChanged();
		}

		public void RemoveAt(int index)
		{
			this.al.RemoveAt(index);
			
			this.OnChanged();
		}

		public void Clear()
		{
			this.al.Clear();
			
			this.OnChanged();
		}

		protected void OnChanged()
		{
			if(this.Changed != null)
				this.Changed(this,EventArgs.Empty);
		}

	}

	
	public class LegendHitTestEventArgs : EventArgs
	{
		private string toolTip;
		private string text;
		private int index;

		public LegendHitTestEventArgs(LegendHitTestInfo info)
		{			
			// A null info leaves the strings null and the index 0.
			if(info != null)
			{
				this.toolTip = info.ToolTip;
				this.index = info.Index;
				this.text = info.Text;
			}
		}

		
		public string ToolTip
		{
			get
			{
				return this.toolTip;
			}
		}

		public string Text
		{
			get
			{
				return this.text;
			}
		}

		public int Index
		{
			get
			{
				return this.index;
			}
		}
	}


	public sealed class LegendHitTestInfo
	{

		private int index;
		private GraphicsPath path;
		private string text;
		private string toolTip;

		public LegendHitTestInfo()
		{}

		public LegendHitTestInfo(GraphicsPath path,int index,string text,string tooltip)
		{
			this.path = path;			
			this.index = index;			
			this.text = text;
			this.toolTip = tooltip;
		}

		public LegendHitTestInfo(RectangleF bound,int index,string text,string tooltip)
		{
			// The path holds only this rectangle, so HitTest checks whether a point falls inside
			// it.
			this.path = new GraphicsPath();
			path.AddRectangle(bound);

			this.index = index;
			this.text = text;
			this.toolTip = tooltip;		
		}

		
		public string Text
		{
			get
			{
				return text;
			}
			set
			{
				// Text, ToolTip and Index raise OnChanged only when the new value differs from the
				// stored one.
				if(text != value)
				{
					text = value;
					Hit_Changed();
				}
			}
		}

		public string ToolTip
		{
			get
			{
				return toolTip;
			}
			set
			{
				if(toolTip != value)
				{
					toolTip = value;
					Hit_Changed();
				}
			}
		}

		public int Index
		{
			get
			{
				return index;
			}
			set
			{
				if(index != value)
				{
					index = value;
					Hit_Changed();
				}
			}
		}

		[System.ComponentModel.EditorBrowsable(System.ComponentModel.EditorBrowsableState.Never)]
		public GraphicsPath Path
		{
			get
			{
				return this.path;
			}
		}

		// hit testing
		public bool HitTest(PointF point)
		{
			return path.IsVisible(point);
		}
	

		public override string ToString()
		{
			// Returning the tooltip makes an entry show its tooltip wherever it is displayed as a
			// string.
			return this.toolTip;
		}

		public event System.EventHandler OnChanged;

		protected void Hit_Changed()
		{
			if(OnChanged!=null)
				OnChanged(this,EventArgs.Empty);
		}

	}
}
