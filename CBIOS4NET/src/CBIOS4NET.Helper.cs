/*
 * Turns strings into zero-terminated ASCII byte arrays.
 */
using System;
using System.Data;
using System.Windows.Forms;
using System.Text;
using CBIOS4NET;

static class Helper
{
    public static int MaxPasswordLength = 16;

    public static Byte[] GetASCIIBytes(String str)
    {
        Byte[] result = null;
        result = Encoding.ASCII.GetBytes(str);
        // Resizing adds one zero byte, so "abc" gives 61 62 63 00.
        Array.Resize<Byte>(ref result, result.Length + 1);
        return result;
    }
}
