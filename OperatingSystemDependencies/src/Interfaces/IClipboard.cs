using System.Drawing;
using System.Windows.Forms;
using System;
namespace OperatingSystemDependencies.Interfaces
{
    //Based on Clipboard in System.Windows.Forms
    public interface IClipboard
    {
        /// <summary>
        /// Mirrors the static System.Windows.Forms.Clipboard members so clipboard access can be
        /// replaced in tests.
        /// </summary>
        bool ContainsText(TextDataFormat format);
        bool ContainsImage();
        void Clear();
        string GetText(TextDataFormat format);
        Image GetImage();
        IDataObject GetDataObject();
        void SetText(string text, TextDataFormat format);
        void SetImage(Image image);
        void SetDataObject(Object data, bool copy);
    }//End of interface IClipboard
}//End of namespace OperatingSystemDependencies.Interfaces
