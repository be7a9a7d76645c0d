/*
 * Chooses the data template for discount details by looking up a fixed resource key from the
 * container.
 */
using System.Windows;
using System.Windows.Controls;

namespace ObbeLor.Views
{
	public class DiscountDetailsDataTemplateSelector : DataTemplateSelector
	{
		public override DataTemplate SelectTemplate(object item, DependencyObject container)
		{
			FrameworkElement fe = container as FrameworkElement;

			if (fe == null)
				return null;

			DataTemplate template = SelectDataTemplate(item, fe);

			if (template == null)
				template = base.SelectTemplate(item, container);

			return template;
		}

		/// <summary>
		/// The item is ignored, so every item gets the "DiscountDetailsView" template; a resource
		/// that is not a DataTemplate leads to the base selector.
		/// </summary>
		private DataTemplate SelectDataTemplate(object item, FrameworkElement fe)
		{
			if (fe.FindResource("DiscountDetailsView") != null)
				return fe.FindResource("DiscountDetailsView") as DataTemplate;

			return null;
		}
	}
}
