using System.Windows.Forms;
using System.ComponentModel.Design;

namespace Elegant.Ui.Grid.Design
{
    /// <summary>
    /// Provides an extension of ComponentDesigner functionality for UnboundGridControl.
    /// </summary>
    public class UnboundGridControlDesigner : GridControlDesigner
    {
    }
}
