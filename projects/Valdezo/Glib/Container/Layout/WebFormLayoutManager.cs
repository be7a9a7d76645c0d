/*
 * Layout manager for System.Web.UI controls behind the ILayoutManager interface; the constructor
 * creates the components Hashtable, so it is non-null on every instance.
 */
using System;
using System.Collections;
using System.Web;
using System.Web.UI;

using Valdezo.Glib.Axis;
using Valdezo.Glib.Drawing;
using Valdezo.Glib.Container;

namespace Valdezo.Glib.Container.Layout
{
	public class WebFormLayoutManager : ILayoutManager
	{
		private Hashtable components;

		public WebFormLayoutManager()
		{
			this.components = new Hashtable();
		}

		public void DoLayout(object sender, System.EventArgs e)
		{
		}

		private void UpdateLayout(System.Web.UI.Control parent)
		{
		}

		private void SetScaleFactor(System.Web.UI.Control parent)
		{
		}
	}
}
