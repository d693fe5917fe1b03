/*
 * Gives code that takes an IClipboard the system clipboard; the class holds no state of its own,
 * so every result and exception comes straight from System.Windows.Forms.Clipboard.
 */
using OperatingSystemDependencies.Interfaces;
using System;
using System.Drawing;
using System.Windows.Forms;
namespace OperatingSystemDependencies.Systems.Real
{
    /// <summary>
    /// Forwards each member to the static System.Windows.Forms.Clipboard; like it, every call must
    /// come from an STA thread.
    /// </summary>
    internal class RealClipboard : IClipboard
    {
        #region Members of the IClipboard interface
        public bool ContainsText(TextDataFormat format)
        {
            return Clipboard.ContainsText(format);
        }

        public bool ContainsImage()
        {
            return Clipboard.ContainsImage();
        }

        public void Clear()
        {
            Clipboard.Clear();
        }

        public string GetText(TextDataFormat format)
        {
            // Gives an empty string, not null, when the clipboard holds no text in that format.
            return Clipboard.GetText(format);
        }

        public Image GetImage()
        {
            return Clipboard.GetImage();
        }

        public IDataObject GetDataObject()
        {
            return Clipboard.GetDataObject();
        }

        public void SetText(string text, TextDataFormat format)
        {
            // Clipboard.SetText throws ArgumentNullException when text is null or empty, so
            // callers must check first.
            Clipboard.SetText(text, format);
        }

        public void SetImage(Image image)
        {
            Clipboard.SetImage(image);
        }

        public void SetDataObject(Object data, bool copy)
        {
            // With copy true the data stays on the clipboard after this process exits; with false
            // it stays only while the process runs.
            Clipboard.SetDataObject(data, copy);
        }
        #endregion
    }//End of class RealClipboard
}//End of namespace OperatingSystemDependencies.Systems.Real
