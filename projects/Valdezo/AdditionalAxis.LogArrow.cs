// The piece of AdditionalAxis that holds the direction of its log labels.
using System;
using System.Collections;
using System.ComponentModel;
using System.Drawing;
using System.Drawing.Drawing2D;

namespace Valdezo
{
	public partial class AdditionalAxis
	{
		private bool logArrow;

		/// <summary>Whether the log labels are listed from the largest power down.</summary>
		[DefaultValue(false), Description("Whether the log labels are listed from the largest power down.")]
		public bool LogArrow
		{
			get { return logArrow; }
			set { logArrow = value; }
		}
	}
}
