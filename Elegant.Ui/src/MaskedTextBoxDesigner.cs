/*
 * Designer for MaskedTextBox. It adds a Set Mask smart-tag action and swaps the Text and
 * PasswordChar property descriptors for this designer's private properties of the same names.
 * Those properties read and write the control itself: PasswordChar reports the stored character
 * even while the system password character is active, and Text handles the mask as described on
 * its accessors.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Collections;
using System.Windows.Forms;

namespace Elegant.Ui
{
	internal class MaskedTextBoxDesigner : ControlDesigner
	{
      public override DesignerActionListCollection ActionLists
      {
         get
         {
            return new DesignerActionListCollection { new MaskedTextBoxActionList(this.Component) };
         }
      }

      /// <summary>
      /// The empty override means nothing is applied here when a new masked text box is set up.
      /// </summary>
      [Obsolete("This method has been deprecated. Use InitializeNewComponent instead.")]
      public override void OnSetComponentDefaults()
      {
      }

		protected override void PreFilterProperties(IDictionary properties)
		{
			base.PreFilterProperties(properties);

			// Replace the designer serialization attribute for certain properties
			string[] names = new string[] { "Text", "PasswordChar" };
			// Passing an empty attribute array keeps the attributes of the original descriptor;
			// only the owner changes to this designer, so the private properties below are used.
			Attribute[] attributes = new Attribute[0];

			for (int i = 0; i < names.Length; i++)
			{
				PropertyDescriptor descriptor = (PropertyDescriptor)properties[names[i]];
				if (descriptor != null)
					properties[names[i]] = TypeDescriptor.CreateProperty(typeof(MaskedTextBoxDesigner), descriptor, attributes);
			}
		}

		private char PasswordChar
		{
			get
			{
				MaskedTextBox maskedTextBox = (MaskedTextBox)this.Control;

				// While UseSystemPasswordChar is on, PasswordChar reads back the system character.
				// The flag is switched off briefly to read the stored one and is then restored.
				if (maskedTextBox.UseSystemPasswordChar)
				{
					maskedTextBox.UseSystemPasswordChar = false;
					char passwordChar = maskedTextBox.PasswordChar;
					maskedTextBox.UseSystemPasswordChar = true;
					return passwordChar;
				}
				else
				{
					return maskedTextBox.PasswordChar;
				}
			}
			set
			{
				((MaskedTextBox)this.Control).PasswordChar = value;
			}
		}

		private string Text
		{
			get
			{
				MaskedTextBox maskedTextBox = (MaskedTextBox)this.Control;

            // With a mask, only the characters that were typed are returned, with no prompts or
            // literals. For example, mask 000-0000 showing 555-1234 yields 5551234.
            if (String.IsNullOrEmpty(maskedTextBox.Mask))
               return maskedTextBox.Text;
            else
               return maskedTextBox.MaskedTextProvider.ToString(false, false);
			}
			set
			{
				MaskedTextBox maskedTextBox = (MaskedTextBox)this.Control;

            if (String.IsNullOrEmpty(maskedTextBox.Mask))
            {
               maskedTextBox.Text = value;
            }
            else
            {
               // Deserialize the text by supporting squeezing...
               // Default UITypeEditor for MaskedTextBox.Text doesn't support squeezing, but this one does
               bool resetOnSpace = maskedTextBox.ResetOnSpace;
               // Saves the control's three flags so they can be restored after the assignment.
               bool resetOnPrompt = maskedTextBox.ResetOnPrompt;
               bool skipLiterals = maskedTextBox.SkipLiterals;
               // With these flags on, a value such as 5551234 fills the mask positions in order
               // and skips the literal dash, which matches what the getter produced.
               maskedTextBox.ResetOnSpace = true;
               maskedTextBox.ResetOnPrompt = true;
               maskedTextBox.SkipLiterals = true;
               maskedTextBox.Text = value;
               // Restores the control's own settings, so only this single assignment uses the
               // temporary flags.
               maskedTextBox.ResetOnSpace = resetOnSpace;
               maskedTextBox.ResetOnPrompt = resetOnPrompt;
               maskedTextBox.SkipLiterals = skipLiterals;
            }
			}
		}
	}
}
