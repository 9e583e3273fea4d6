/*
 * Lets a property grid edit a command-name string through a modal CommandEditorForm.
 */
#region Using Directives

using System;
using System.Windows.Forms.Design;
using System.Drawing.Design;
using System.ComponentModel;

#endregion

namespace Elegant.Ui
{
	public class CommandEditor : UITypeEditor
	{
		#region Methods

		/// <summary>
		/// Returns the chosen command's name, or null when OK is pressed with nothing selected. Any
		/// other dialog result falls back to the base editor, which returns the value unchanged.
		/// </summary>
		public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
		{
			CommandEditorForm form = new CommandEditorForm(true, (string)value, provider);
			if (form.ShowDialog(((IUIService)provider.GetService(typeof(IUIService))).GetDialogOwnerWindow()) != System.Windows.Forms.DialogResult.OK)
			{
				return base.EditValue(context, provider, value);
			}

			if (form.SelectedCommand == null)
			{
				return null;
			}
			return form.SelectedCommand.Name;
		}

		public override UITypeEditorEditStyle GetEditStyle(ITypeDescriptorContext context)
		{
			return UITypeEditorEditStyle.Modal;
		}

		#endregion
	}
}
