namespace Elegant.Ui
{
	using System;

	/// <summary>
	/// Exposes the two paint managers a navigation bar theme must supply: one for the grouped bar
	/// and one for its item containers.
	/// </summary>
	public interface INavigationBarPaintManagerFactory : IPaintManagerFactory, IDisposable
	{
		IGroupedNavigationBarPaintManager GroupedNavigationBarPaintManager { get; }
		INavigationBarGroupItemsContainerPaintManager NavigationBarGroupItemsContainerPaintManager { get; }
	}
}
