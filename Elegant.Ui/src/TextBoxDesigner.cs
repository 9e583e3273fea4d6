/*
 * Offers a Multiline smart-tag action. The property is read and written through TypeDescriptor, so
 * changes go through the component's property descriptor as a property-grid edit would.
 */
using System.ComponentModel.Design;
using System.ComponentModel;

namespace Elegant.Ui
{
	internal class TextBoxDesigner : ControlDesigner
	{
		/// <summary>
		/// A new action list is built on each read.
		/// </summary>
		public override DesignerActionListCollection ActionLists
		{
			get
			{
				var collection = new DesignerActionListCollection();
				collection.Add(new TextBoxActionList(Component));
				return collection;
			}
		}

		public bool Multiline
		{
			get
			{
				return (bool)TypeDescriptor.GetProperties(Component)["Multiline"].GetValue(Component);
			}
			set
			{
				TypeDescriptor.GetProperties(Component)["Multiline"].SetValue(Component, value);
			}
		}
	}
}
