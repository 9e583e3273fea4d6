/*
 * Dialog that collects a command name and closes with DialogResult.OK only after the name passes
 * two checks: no existing command is found by CommandManager.FindCommandByName, and
 * DTEHelper.IsValidIdentifier accepts it against the DTE obtained from the supplied service
 * provider. The caller reads the accepted name from the public NameTextBox.
 */
using System;
using System.Windows.Forms;
using EnvDTE;

namespace Elegant.Ui
{
    public partial class AddCommandForm : Form
    {
        private readonly IServiceProvider _serviceProvider;
        public AddCommandForm(IServiceProvider provider)
        {
            this._serviceProvider = provider;
            InitializeComponent();
        }        

        private void OkButton_Click(object sender, EventArgs e)
        {
            // A non-null result counts as a clash; returning without setting DialogResult keeps
            // the dialog open so the user can edit the name.
            if (CommandManager.FindCommandByName(NameTextBox.Text) != null)
            {
                MessageBox.Show(this, "A command with this name already exists.", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            else if (!DTEHelper.IsValidIdentifier(DTEHelper.GetDTE(this._serviceProvider), NameTextBox.Text))
            {
                MessageBox.Show(this, "The command must conform to identifier-naming rules.", this.Text, MessageBoxButtons.OK, MessageBoxIcon.Error);
                return;
            }
            this.DialogResult = DialogResult.OK;
            this.Close();
        }

        private void CancelBtn_Click(object sender, EventArgs e)
        {
            this.DialogResult = DialogResult.Cancel;
            this.Close();
        }

        private void NameTextBox_TextChanged(object sender, EventArgs e)
        {
            // OK stays disabled while the box is empty, so the name checks above never run on an
            // empty string.
            this.OkButton.Enabled = !string.IsNullOrEmpty(NameTextBox.Text);
        }
    }
}
