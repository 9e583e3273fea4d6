using System.ComponentModel.Design;
using System.Windows.Forms.Design;

namespace Elegant.Ui
{
    /// <summary>
    /// Represents a designer for all components.
    /// </summary>
    public class ComponentDesigner : System.ComponentModel.Design.ComponentDesigner
    {
        /// <summary>
        /// Each service is fetched on first access and cached. A null result is not cached, so a
        /// missing service is requested again on the next access.
        /// </summary>
        private IDesignerHost _designerHost;
        private IComponentChangeService _componentChangeService;
        private ISelectionService _selectionService;
        private IUIService _uiService;

        /// <summary>
        /// Gets the designer host.
        /// </summary>
        /// <value>
        /// The designer host.
        /// </value>
        public IDesignerHost DesignerHost
        {
            get
            {
                if (_designerHost == null)
                {
                    // GetService returns null when the component has no site or the host lacks the
                    // service, and the cast then yields null rather than throwing.
                    _designerHost = (IDesignerHost)GetService(typeof(IDesignerHost));
                }

                return _designerHost;
            }
        }

        /// <summary>
        /// Gets the component change service.
        /// </summary>
        /// <value>
        /// The component change service.
        /// </value>
        public IComponentChangeService ComponentChangeService
        {
            get
            {
                if (_componentChangeService == null)
                {
                    _componentChangeService = (IComponentChangeService)GetService(typeof(IComponentChangeService));
                }

                return _componentChangeService;
            }
        }

        /// <summary>
        /// Gets the selection service.
        /// </summary>
        /// <value>
        /// The selection service.
        /// </value>
        public ISelectionService SelectionService
        {
            get
            {
                if (_selectionService == null)
                {
                    _selectionService = (ISelectionService)GetService(typeof(ISelectionService));
                }

                return _selectionService;
            }
        }

        /// <summary>
        /// Gets the UI service.
        /// </summary>
        /// <value>
        /// The UI service.
        /// </value>
        public IUIService UiService
        {
            get
            {
                if (_uiService == null)
                {
                    _uiService = (IUIService)GetService(typeof(IUIService));
                }

                return _uiService;
            }
        }
    }
}
