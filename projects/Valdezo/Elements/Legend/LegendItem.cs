// One entry of a legend: its symbol, colour and text, and for some charts a value or range.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;
using Valdezo.Elements.Background;

namespace Valdezo.Elements.Legend
{
	public class LegendItem
	{
		private LegendSymbol symbol;
		private Color symbolColor;
		/// <summary>
		/// Starts empty rather than null, and the SymbolColors setter turns null into an empty
		/// array, so readers can use Length without a null check.
		/// </summary>
		private Color[] symbolColors = new Color[0];
		private string text;
		private float value;
		private float minimumValue;
		private float maximumValue;
		private string markerType;
		private bool bubbleLighting;
		private Brush brush;
		private BackgroundFillObject backgroundFillObject;

		/// <summary>
		/// Raised after any property setter stores its value, even when the new value equals the
		/// old one; the constructors assign the fields directly and raise nothing.
		/// </summary>
		public event EventHandler ValueChanged;

		/// <summary>
		/// Defaults to a black square symbol with empty text.
		/// </summary>
		public LegendItem() : this(LegendSymbol.Square, Color.Black, string.Empty) { }

		public LegendItem(LegendSymbol symbol, Color symbolColor, string text)
		{
			this.symbol = symbol;
			this.symbolColor = symbolColor;
			this.text = text;
		}

		/// <summary>
		/// Every setter follows the same pattern: store the value, then notify.
		/// </summary>
		public LegendSymbol Symbol { get { return symbol; } set { symbol = value; OnValueChanged(); } }
		public Color SymbolColor { get { return symbolColor; } set { symbolColor = value; OnValueChanged(); } }
		public Color[] SymbolColors { get { return symbolColors; } set { symbolColors = value ?? new Color[0]; OnValueChanged(); } }
		public string Text { get { return text; } set { text = value; OnValueChanged(); } }
		public float Value { get { return value; } set { this.value = value; OnValueChanged(); } }
		public float MinimumValue { get { return minimumValue; } set { minimumValue = value; OnValueChanged(); } }
		public float MaximumValue { get { return maximumValue; } set { maximumValue = value; OnValueChanged(); } }
		public string MarkerType { get { return markerType; } set { markerType = value; OnValueChanged(); } }
		public bool BubbleLighting { get { return bubbleLighting; } set { bubbleLighting = value; OnValueChanged(); } }
		/// <summary>
		/// Stores the brush reference as given; nothing in this class disposes it.
		/// </summary>
		public Brush Brush { get { return brush; } set { brush = value; OnValueChanged(); } }
		public BackgroundFillObject BackgroundFillObject { get { return backgroundFillObject; } set { backgroundFillObject = value; OnValueChanged(); } }

		private void OnValueChanged()
		{
			// Raises ValueChanged only when a handler is attached.
			if (ValueChanged != null) ValueChanged(this, EventArgs.Empty);
		}
	}
}
