using System;
using System.Drawing.Design;
using System.ComponentModel;
using System.Drawing.Drawing2D;
using System.Web;
using System.Web.UI;
using Valdezo.Glib.Drawing;


namespace Valdezo.Glib.Axis.Label
{
	/// <summary>
	/// Represents a custom axis label style class. 
	/// </summary>
	[TypeConverterAttribute(typeof(ExpandableObjectConverter))]
	public sealed class CustomAxisLabelStyle
	{
		/// <summary>
		/// Created lazily on first access to Items, so the change handler is attached exactly once.
		/// </summary>
		CustomAxisLabelCollection itemsCollection = null;
		private bool visible;

		#region Event handlers

		[Browsable(false)]
		public event EventHandler ValueChanged;

		#endregion

		/// <summary>
		/// Initializes a new instance of the <see cref="CustomAxisLabelStyle"/> class.
		/// </summary>
		public CustomAxisLabelStyle()
		{ }

		/// <summary>
		/// Gets or sets custom axis labels' display/hide.
		/// </summary>
		/// <value><c>true</c> if visible; otherwise, <c>false</c>.</value>
		[NotifyParentPropertyAttribute(true)]
		[DefaultValueAttribute(false)]
		[DescriptionAttribute("Determines whether visible or hidden")]
		public bool Visible
		{
			set 
			{ 
				if (visible != value)
				{
					visible = value;
					OnChanged();
				}
			}
			get 
			{ return visible; }
		}

		/// <summary>
		/// Gets the custom axis label items collection.
		/// </summary>
		/// <value>The items.</value>
		[DescriptionAttribute("The collection of  the custom axis label items.")]
		[NotifyParentPropertyAttribute(true)]
		[DesignerSerializationVisibility(DesignerSerializationVisibility.Content)]
		[PersistenceMode(PersistenceMode.InnerProperty)]
		public CustomAxisLabelCollection Items
		{
			get
			{
				// The handler is wired only here, when the collection is created; replacing the
				// field elsewhere would lose change propagation.
				if (itemsCollection == null)
				{
					itemsCollection = CreateItemsCollection();
					// Item edits bubble up as this style's ValueChanged, letting the chart redraw.
					itemsCollection.InnerStyleChanged += new EventHandler(ItemsCollectionValueChanged);
				}
				return itemsCollection;
			}
		}

		/// <summary>
		/// Converts this object into a representation String.
		/// </summary>
		/// <returns> a string that represents <see cref="CustomAxisLabelStyle">CustomAxisLabelStyle</see>.</returns>
		public override string ToString()
		{return "Custom Axis Label Style";}

		/// <summary>
		/// Creates the items collection.
		/// </summary>
		/// <returns>A custom label collection</returns>
		private CustomAxisLabelCollection CreateItemsCollection()
		{ return new CustomAxisLabelCollection(); }

		/// <summary>
		/// Items the collection value changed.
		/// </summary>
		/// <param name="sender">The source of the event.</param>
		/// <param name="e">The <see cref="T:System.EventArgs"/> instance containing the event data.</param>
		private void ItemsCollectionValueChanged(object sender, EventArgs e)
		{ OnChanged(); }
	
		/// <summary>
		/// Raises the value changed event.
		/// </summary>
		private void OnChanged()
		{ if (ValueChanged != null) ValueChanged(this, EventArgs.Empty); }
	}
}
