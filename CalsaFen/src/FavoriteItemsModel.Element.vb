' An immutable record of one favorite code element: its project and file, the element's full name
' and declaration, the caret's line offset from the element start, the text of that line, and a
' kind label and glyph. GetUniqueKey joins the identifying fields into the dictionary key.
' PopulateListViewItem fills a list row. Reposition reopens the file and navigates back to the
' line, first checking the saved offset and then searching the element body for the saved line
' text if the offset no longer matches.
Option Strict On
Option Explicit On
Option Infer Off

Imports System.IO

Friend Class FavoriteItem

#Region "Fields"

    Private _host As AddInHost
    Private _projectUniqueName As String
    Private _projectItemFileName As String
    Private _fullName As String
    Private _name As String
    ''' <summary>
    ''' The caret line minus the element's start line, as computed when the favorite was added.
    ''' Reposition adds it back to the current start line.
    ''' </summary>
    Private _relativeLine As Integer
    ''' <summary>
    ''' The full text of the saved line, shown trimmed in the list and compared untrimmed in
    ''' Reposition.
    ''' </summary>
    Private _lineText As String
    Private _kindDescription As String
    Private _imageKind As AddInSupport.GlyphKind
    Private _declaration As String

#End Region

    ''' <summary>
    ''' Stores every value unchanged, with no validation.
    ''' </summary>
    Friend Sub New(ByVal host As AddInHost, ByVal projectUniqueName As String, ByVal projectItemFileName As String, ByVal fullName As String, ByVal name As String, ByVal relativeLine As Integer, ByVal lineText As String, ByVal kindDescription As String, ByVal imageKind As AddInSupport.GlyphKind, ByVal declaration As String)
        _host = host
        _projectUniqueName = projectUniqueName
        _projectItemFileName = projectItemFileName
        _fullName = fullName
        _name = name
        _relativeLine = relativeLine
        _lineText = lineText
        _kindDescription = kindDescription
        _imageKind = imageKind
        _declaration = declaration
    End Sub

#Region "Properties"

    Friend ReadOnly Property ProjectUniqueName() As String
        Get
            Return _projectUniqueName
        End Get
    End Property

    Friend ReadOnly Property ProjectItemFileName() As String
        Get
            Return _projectItemFileName
        End Get
    End Property

    Friend ReadOnly Property FullName() As String
        Get
            Return _fullName
        End Get
    End Property

    Friend ReadOnly Property Name() As String
        Get
            Return _name
        End Get
    End Property

    Friend ReadOnly Property RelativeLine() As Integer
        Get
            Return _relativeLine
        End Get
    End Property

    Friend ReadOnly Property LineText() As String
        Get
            Return _lineText
        End Get
    End Property

    Friend ReadOnly Property KindDescription() As String
        Get
            Return _kindDescription
        End Get
    End Property

    Friend ReadOnly Property Declaration() As String
        Get
            Return _declaration
        End Get
    End Property

    Friend ReadOnly Property ImageKind() As AddInSupport.GlyphKind
        Get
            Return _imageKind
        End Get
    End Property

#End Region

    ''' <summary>
    ''' Get the key of the favorite item (ProjectUniqueName_ProjectItemFileName_FullName_Declaration_RelativeLine)
    ''' </summary>
    ''' <returns>An identification of the favorite item.</returns>
    Friend Function GetUniqueKey() As String
        ' Name, line text, kind and glyph are not part of the key, so items that differ only in
        ' those fields share a key. For example, project "A.vbproj", file "B.vb", full name
        ' "N.C.M", declaration "Sub M()" and offset 2 give "A.vbproj_B.vb_N.C.M_Sub M()_2".
        Return _projectUniqueName & "_" & _projectItemFileName & "_" & _fullName & "_" & _declaration & "_" & _relativeLine.ToString()
    End Function

#Region "Methods"

    Friend Sub PopulateListViewItem(ByVal item As SolutionItem)
        With item
            .Text = _name
            ' Spaces and tabs are trimmed from both ends for display only, and the stored text is
            ' kept as is.
            .SubItems.Add(_lineText.Trim(" "c, ControlChars.Tab))
            .SubItems.Add(_projectItemFileName)
            .SubItems.Add(_kindDescription)
            ' Only the file-name part of the project's unique name is shown.
            .SubItems.Add(Path.GetFileName(_projectUniqueName))
        End With
    End Sub

    ''' <summary>
    ''' Returns True only when a target line was found and shown in the editor. An empty project
    ''' name, a missing project item or a start line of 0 return False with no message.
    ''' </summary>
    Friend Function Reposition() As Boolean
        Dim lineFound As Boolean
        Dim res As Boolean = False
        Dim res1 As AddInSupport.FindOption
        Dim newLine As Integer
        Dim lineInfo As Integer
        Dim GotoLine As Integer = 0
        Dim elem As CodeModelItem
        Dim item As ProjectItemWrapper
        Dim line As EnvDTE.EditPoint = Nothing
        If Me.ProjectUniqueName <> "" Then
            item = ProjectItemWrapper.FindProjectItem(_host, Me.ProjectUniqueName, Me.ProjectItemFileName, Definitions.ItemOptions.Default, Definitions.FileOptions.Open)
            If item IsNot Nothing Then
                elem = item.FindCodeElement(Me.FullName, Me.Declaration)
                Dim lineText As String
                If elem Is Nothing Then
                    Dim message As String
                    Dim args As String()
                    ' A second lookup without the declaration tells a missing name apart from a
                    ' name whose declaration changed, so the matching message is shown.
                    If item.FindCodeElement(Me.FullName, "") Is Nothing Then
                        args = New String() {Me.FullName}
                        message = _host.GetString("MsgCodeElementWithFullNameNotFound", args)
                    Else
                        args = New String() {Me.FullName, Me.Declaration}
                        message = _host.GetString("MsgCodeElementWithFullNameAndDeclarationNotFound", args)
                    End If
                    _host.ShowMessage(message, System.Windows.Forms.MessageBoxButtons.OK, System.Windows.Forms.MessageBoxIcon.Exclamation)
                Else
                    lineInfo = elem.GetStartLine()
                    If lineInfo <> 0 Then
                        newLine = lineInfo + Me.RelativeLine
                        lineText = EditHelper.GetLineText(_host, item.Document, newLine)
                        If lineText = Me.LineText Then
                            GotoLine = newLine
                        Else
                            ' Otherwise the element body is searched downward from line starts for
                            ' the saved text, and the search sets line to the match position.
                            res1 = AddInSupport.FindOption.Down Or AddInSupport.FindOption.LineStart
                            Dim endPoint As EnvDTE.EditPoint = Nothing
                            Dim tr As EnvDTE.TextRanges = Nothing
                            If EditHelper.FindPatternInElement(_host, elem, AddInSupport.ElementPart.Body, Me.LineText, res1, AddInSupport.CommentHandling.None, AddInSupport.ContentFilter.None, line, endPoint, tr, lineFound) Then
                                If lineFound Then
                                    GotoLine = line.Line
                                End If
                            End If
                        End If

                        ' GotoLine stays 0 when neither the offset check nor the search finds the
                        ' line, and the method then returns False without showing a message.
                        If GotoLine <> 0 Then
                            ' The target line is shown with the caret at column 1.
                            item.ShowTextDocument(GotoLine, 1, GotoLine, 1)
                            res = True
                        End If
                    End If
                End If
            End If
        End If
        Return res
    End Function

    Public Overrides Function Equals(ByVal obj As Object) As Boolean
        Dim res As Boolean = False
        Dim other As FavoriteItem = TryCast(obj, FavoriteItem)
        ' All nine stored values are compared, so this is stricter than the equality of
        ' GetUniqueKey.
        If other IsNot Nothing AndAlso other.ProjectUniqueName = Me.ProjectUniqueName AndAlso other.ProjectItemFileName = Me.ProjectItemFileName AndAlso other.FullName = Me.FullName AndAlso other.Name = Me.Name AndAlso other.RelativeLine = Me.RelativeLine AndAlso other.LineText = Me.LineText AndAlso other.KindDescription = Me.KindDescription AndAlso other.Declaration = Me.Declaration AndAlso other.ImageKind = Me.ImageKind Then
            res = True
        End If
        Return res
    End Function

    ''' <summary>
    ''' Returns one "Label: value" line per stored field, each ending with a carriage return and
    ''' line feed.
    ''' </summary>
    Public Function ToString3() As String
        Dim text As String = Nothing
        text = text & "ProjectUniqueName: " & Me.ProjectUniqueName & vbCrLf
        text = text & "ProjectItemFileName: " & Me.ProjectItemFileName & vbCrLf
        text = text & "FullName: " & Me.FullName & vbCrLf
        text = text & "Name: " & Me.Name & vbCrLf
        text = text & "RelativeLine: " & Me.RelativeLine.ToString() & vbCrLf
        text = text & "LineText: " & Me.LineText & vbCrLf
        text = text & "KindDescription: " & Me.KindDescription & vbCrLf
        text = text & "Declaration: " & Me.Declaration & vbCrLf
        text = text & "Image: " & Me.ImageKind.ToString() & vbCrLf
        Return text
    End Function

#End Region

End Class
