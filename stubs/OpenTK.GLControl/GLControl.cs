// Stand-in for OpenTK.GLControl, OpenTK's WinForms control that hosts an OpenGL context.
// A plain double-buffered UserControl that creates no OpenGL context: it keeps the requested
// GraphicsMode and VSync and raises Resize and the mouse events as any control does. It paints a
// plain notice and does NOT raise Paint: the callers' Paint handlers issue GL calls, and OpenTK's
// GL calls without a current context abort the process (native null entry points).
// MakeCurrent and SwapBuffers have no context to act on.
using System.Drawing;
using System.Windows.Forms;
using OpenTK.Graphics;

namespace OpenTK
{
    public class GLControl : UserControl
    {
        public GLControl() : this(null) { }
        public GLControl(GraphicsMode mode)
        {
            GraphicsMode = mode;
            SetStyle(ControlStyles.AllPaintingInWmPaint | ControlStyles.UserPaint | ControlStyles.OptimizedDoubleBuffer | ControlStyles.ResizeRedraw, true);
        }
        public GraphicsMode GraphicsMode { get; }
        public bool VSync { get; set; }
        /// <summary>False: this stand-in has no OpenGL context.</summary>
        public bool HasValidContext => false;
        public void MakeCurrent() { }
        public void SwapBuffers() { }

        protected override void OnPaint(PaintEventArgs e)
        {
            e.Graphics.Clear(BackColor);
            TextRenderer.DrawText(e.Graphics, "3D view not available: no OpenGL renderer in this build.", Font,
                ClientRectangle, ForeColor, TextFormatFlags.HorizontalCenter | TextFormatFlags.VerticalCenter | TextFormatFlags.WordBreak);
        }
    }
}
