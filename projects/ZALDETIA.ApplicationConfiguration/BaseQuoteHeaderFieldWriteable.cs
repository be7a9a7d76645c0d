using System.Data.SqlClient;

using ZALDETIA.BusinessLayer;

namespace ZALDETIA.ApplicationConfiguration
{
	/// <summary>
	/// Each setter stores its value as given, with no check for null, empty or duplicate values.
	/// </summary>
	public class BaseQuoteHeaderFieldWriteable : BaseQuoteHeaderField
	{
		public BaseQuoteHeaderFieldWriteable(string internalName, int order) : base(internalName, order)
		{
		}

		/// <summary>
		/// The copy constructor leaves ShowControlToUser false, because the hiding property below
		/// has its own storage that base(copyFrom) never sets. Set it again after copying.
		/// </summary>
		public BaseQuoteHeaderFieldWriteable(BaseQuoteHeaderField copyFrom) : base(copyFrom)
		{
		}

		/// <summary>
		/// Gets/sets whether the visible configuration should also include a control to show the
		/// configuration to the user; hides the base class's implementation of this property.
		/// </summary>
		new public bool ShowControlToUser
		{
			// This property hides the base one rather than overriding it, so code holding a
			// BaseQuoteHeaderField reference reads the base value and never this one.
			get;
			set;
		}

		/// <summary>
		/// Sets the Visible property.
		/// </summary>
		/// <param name="value"></param>
		public void SetVisible(bool value)
		{
			Visible = value;
		}

		/// <summary>
		/// Sets the VisibleToAllUsers property.
		/// </summary>
		/// <param name="value"></param>
		public void SetVisibleToAllUsers(bool value)
		{
			VisibleToAllUsers = value;
		}

		/// <summary>
		/// Sets the ReadOnly property.
		/// </summary>
		/// <param name="value"></param>
		public void SetReadOnly(bool value)
		{
			ReadOnly = value;
		}

		/// <summary>
		/// Sets the ReadOnlyExternal property.
		/// </summary>
		/// <param name="value"></param>
		public void SetReadOnlyExternal(bool value)
		{
			ReadOnlyExternal = value;
		}

		/// <summary>
		/// Sets the Required property.
		/// </summary>
		/// <param name="value"></param>
		public void SetRequired(bool value)
		{
			Required = value;
		}

		/// <summary>
		/// Sets the OverrideEditSecurity property.
		/// </summary>
		/// <param name="value"></param>
		public void SetOverrideEditSecurity(string value)
		{
			OverrideEditSecurity = value;
		}

		/// <summary>
		/// Sets the Name property.
		/// </summary>
		/// <param name="value"></param>
		public void SetName(string value)
		{
			Name = value;
		}

		/// <summary>
		/// Sets the name of the list to use in the ConfigurableList drop-list box. Use this when the
		/// field can have multiple values.
		/// </summary>
		/// <param name="value">The ConfigurableList to assign to the field.</param>
		public void SetConfigurableList(string value)
		{
			ConfigurableList = value;
		}

		/// <summary>
		/// Sets the default answer for this field. This is the default value visible to the user when
		/// the user loads the quote screen and is the baseline for this value in the user's business
		/// conditions list.
		/// </summary>
		/// <param name="value">The default value to assign to the field.</param>
		public void SetDefaultAnswer(string value)
		{
			DefaultAnswer = value;
		}
	}
}
