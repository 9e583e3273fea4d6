// Stands in for DevExpress.Utils: only the POINT structure that MOD_Anchors3D.vb declares.
namespace DevExpress.Utils.Drawing.Helpers
{
    public static class NativeMethods
    {
        public struct POINT { public int X, Y; }
    }
}
