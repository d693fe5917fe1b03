Imports System.Runtime.InteropServices

''' <summary>
''' The control the IDE puts in each of the add-in's tool windows (AppConstants.ToolWindowProgId).
''' It holds one of the add-in's own controls, docked to fill it.
''' </summary>
<ComVisible(True), ProgId(AppConstants.ToolWindowProgId), Guid(AppConstants.ToolWindowClsid)>
Public NotInheritable Class ToolWindowControl
    Inherits UserControl

    Friend Sub SetContent(ByVal content As Control)
        SuspendLayout()
        Controls.Clear()
        content.Dock = DockStyle.Fill
        Controls.Add(content)
        ResumeLayout(True)
    End Sub

End Class
