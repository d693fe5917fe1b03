using System;
using System.Text;
using System.Runtime.InteropServices;
namespace OperatingSystemDependencies.Libraries
{
    /// <summary>
    /// P/Invoke declarations for user32.
    /// </summary>
    internal static class NativeMethods
    {
        //https://pinvoke.net/default.aspx/user32/GetWindowText.html

        [DllImport("user32", EntryPoint = "GetWindowTextW", CharSet = CharSet.Unicode, ExactSpelling = true)]
        private static extern int GetWindowText(IntPtr hWnd, StringBuilder lpString, int nMaxCount);

        //Gets the text of the title bar of a window 
        //https://learn.microsoft.com/en-us/windows/win32/winmsg/using-windows#obtaining-text
        internal static string GetWindowTextByHwnd(IntPtr windowHandle)
        {
            string windowText = "";
            // One extra slot leaves room for the terminating null, since nMaxCount counts it;
            // longer titles are cut to 299 characters.
            StringBuilder outText = new StringBuilder(300 + 1);
            // A return of 0 means an empty title, an invalid handle or a failure; all three give
            // an empty string.
            int length = GetWindowText(windowHandle, outText, 300);
            if (length > 0)
            {
                try
                {
                    windowText = outText.ToString(0, length);
                }
                catch
                {
                    //Do nothing
                }
            }
            return windowText;
        }
    }//End of static class NativeMethods
}//End of namespace OperatingSystemDependencies.Libraries
