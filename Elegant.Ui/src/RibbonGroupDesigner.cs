/*
 * Designer for ribbon groups that turns off the outline drawn around them.
 */
namespace Elegant.Ui
{
	public class RibbonGroupDesigner : ControlStripDesigner
	{
		protected override bool DrawOutline
		{
			get
			{
				return false;
			}
		}
	}
}
