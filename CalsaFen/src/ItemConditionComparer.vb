Imports System.Windows.Forms

''' <summary>
''' Editor of one condition of a collection's items: the property compared, the comparison and
''' the values, chosen among the properties of the item kind that the collection editor passes.
''' </summary>
Friend Class ItemConditionComparer
    Inherits UserControl
    Implements IItemEditor

    Private ReadOnly _editor As New ConditionEditorControl()
    Private _host As AddInHost
    Private _condition As ItemCondition

    Public Sub New()
        MyBase.New()
        Me.Size = New Drawing.Size(_editor.Width, _editor.Height)
        _editor.Dock = DockStyle.Fill
        Me.Controls.Add(_editor)
    End Sub

    ''' <param name="argument">The properties the condition can test, a List(Of PropertyItem).</param>
    Private Sub LoadItem(ByVal host As AddInHost, ByVal item As IExportable, ByVal argument As Object, ByVal isReadOnly As Boolean) Implements IItemEditor.LoadItem
        _host = host
        _condition = TryCast(item, ItemCondition)
        _editor.LoadProperty(host, "ConditionUICollectionItemCondition", _
            Definitions.ConditionFlags.PropertyEditor Or Definitions.ConditionFlags.OperatorEditor Or Definitions.ConditionFlags.Value)
        _editor.ApplyCondition(_condition, isReadOnly, TryCast(argument, List(Of PropertyItem)))
    End Sub

    ''' <summary>
    ''' The edited condition, or Nothing when the values are not valid or no property is chosen.
    ''' </summary>
    Private Function SaveItem(ByRef errorMessage As String) As IExportable Implements IItemEditor.SaveItem
        Dim condition As ItemCondition = _condition
        If condition Is Nothing Then condition = New ItemCondition(_host)
        If _editor.CommitCondition(condition) Then
            Return condition
        End If
        Return Nothing
    End Function

End Class
