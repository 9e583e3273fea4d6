/*
 * Declares the three action modes a grouped navigation bar item can use: Action, RadioSelection
 * and Selection.
 */
namespace Elegant.Ui
{
	using System;

	public enum GroupedNavigationBarItemActionMode
	{
		Action,
		RadioSelection,
		Selection
	}
}
