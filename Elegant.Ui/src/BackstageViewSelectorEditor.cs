/*
 * Property-grid drop-down editor that lists the BackstageView components on the design surface, a
 * "(none)" entry and a link-styled entry that creates a new BackstageView. EditValue stores the
 * context and provider for one edit, so that SetValue, which receives the user's pick, can reach
 * the designer host; SetValue clears both afterwards. The owner-draw and mouse handlers give the
 * create entry underlined blue text and a hand cursor.
 */
using System;
using System.ComponentModel;
using System.ComponentModel.Design;
using System.Drawing;
using System.Windows.Forms;
using System.Windows.Forms.Design;

namespace Elegant.Ui
{
    public class BackstageViewSelectorEditor : ObjectSelectorEditor
    {
        private const string CreateBackstageViewCommandLabel = "Create Backstage View";
        private IServiceProvider _serviceProvider;
        private ITypeDescriptorContext _typeDescriptorContext;
        /// <summary>
        /// Keeps the DrawNode and MouseMove handlers from being added again each time the tree is
        /// refilled; the flag belongs to this editor instance.
        /// </summary>
        private bool _subscribedToPaintNodeEvent;

        protected override void FillTreeWithData(Selector selector, ITypeDescriptorContext context, IServiceProvider provider)
        {
            base.FillTreeWithData(selector, context, provider);

            IDesignerHost host = (IDesignerHost)provider.GetService(typeof(IDesignerHost));
            if (host == null)
            {
                return;
            }

            selector.BeginUpdate();
            // "(none)" carries a null value, so choosing it sets the property to null.
            selector.Nodes.Add(new SelectorNode("(none)", null));
            foreach (object component in host.Container.Components)
            {
                BackstageView backstageView = component as BackstageView;

                if (backstageView != null)
                {
                    SelectorNode selectorNode = new SelectorNode(backstageView.Name, backstageView);
                    selector.Nodes.Add(selectorNode);
                }
            }
            // The label string doubles as the node's value, and SetValue recognises the pick by
            // comparing the value with this same constant.
            selector.Nodes.Add(new SelectorNode(CreateBackstageViewCommandLabel, CreateBackstageViewCommandLabel));
            selector.EndUpdate();

            if (!_subscribedToPaintNodeEvent)
            {
                _subscribedToPaintNodeEvent = true;
                selector.DrawNode += Selector_DrawNode;
                selector.MouseMove += Selector_MouseMove;
                // OwnerDrawText makes the tree raise DrawNode; Selector_DrawNode paints only the
                // create entry itself and lets every other node draw by default.
                selector.DrawMode = TreeViewDrawMode.OwnerDrawText;
            }
        }

        private static void Selector_MouseMove(object sender, MouseEventArgs e)
        {
            TreeView treeView = (TreeView)sender;
            TreeNode hotNode = treeView.GetNodeAt(e.Location);
            if (hotNode != null && hotNode.Text == CreateBackstageViewCommandLabel)
            {
                treeView.Cursor = Cursors.Hand;
            }
            else
            {
                treeView.Cursor = Cursors.Default;
            }
        }

        private static void Selector_DrawNode(object sender, DrawTreeNodeEventArgs e)
        {
            if (e.Node.Text == CreateBackstageViewCommandLabel)
            {
                TreeView treeView = (TreeView)sender;
                Rectangle rect = e.Bounds;
                // Shifts the text 3 pixels right while keeping the right edge fixed; for example,
                // bounds at X=20 with Width=100 become X=23 with Width=97.
                rect.X = rect.X + 3;
                rect.Width = rect.Width - 3;
                using (Font underlinedFont = new Font(treeView.Font, FontStyle.Underline))
                {
                    GdiUtilities.DrawText(e.Graphics, rect, underlinedFont, Color.Blue, TextFormatFlags.SingleLine, e.Node.Text);
                }
            }
            else
            {
                e.DrawDefault = true;
            }
        }

        public override object EditValue(ITypeDescriptorContext context, IServiceProvider provider, object value)
        {
            // Both are held only while base.EditValue shows the drop-down, during which the pick
            // arrives through SetValue.
            _serviceProvider = provider;
            _typeDescriptorContext = context;
            return base.EditValue(context, provider, value);
        }

        public override void SetValue(object value)
        {
            bool selectedCreateBackstageViewCommand = false;
            if (value is string && (string)value == CreateBackstageViewCommandLabel)
            {
                selectedCreateBackstageViewCommand = true;
                if (_serviceProvider != null)
                {
                    IDesignerHost host = (IDesignerHost)_serviceProvider.GetService(typeof(IDesignerHost));
                    if (host != null)
                    {
                        // The label is swapped for a newly created BackstageView; without a
                        // provider or a host, the raw label string goes on to base.SetValue
                        // unchanged.
                        value = BackstageView.CreateBackstageViewAsComponent(host, CalculateBackstageViewPreferredBounds(_typeDescriptorContext), true);
                    }
                }
            }

            base.SetValue(value);

            // Only the create command closes the drop-down here, and only after base.SetValue has
            // received the new component.
            if (_serviceProvider != null && selectedCreateBackstageViewCommand)
            {
                IWindowsFormsEditorService service = (IWindowsFormsEditorService)_serviceProvider.GetService(typeof(IWindowsFormsEditorService));
                if (service != null)
                {
                    service.CloseDropDown();
                }
            }

            // Cleared after every pick, so a later SetValue without a fresh EditValue finds no
            // provider and passes the create label through unchanged.
            _serviceProvider = null;
            _typeDescriptorContext = null;
        }

        /// <summary>
        /// The base version returns Rectangle.Empty; subclasses can override it to compute the new
        /// view's bounds from the context.
        /// </summary>
        protected virtual Rectangle CalculateBackstageViewPreferredBounds(ITypeDescriptorContext context)
        {
            return Rectangle.Empty;
        }
    }
}
