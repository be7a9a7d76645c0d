/*
 * Property-only attribute, at most one per property, carrying a single boolean fixed at
 * construction and read back through Properties.
 */
using System;

namespace Valdezo.Glib.Design.Attributes
{
	[AttributeUsage(AttributeTargets.Property, AllowMultiple=false)]
	public class ChartBrowsablePropertiesAttribute : Attribute
	{
		private Boolean properties;

		public ChartBrowsablePropertiesAttribute(Boolean properties)
		{
			this.properties = properties;
		}

		public Boolean Properties
		{
			get{ return this.properties; }
		}
	}
}
