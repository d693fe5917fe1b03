''' <summary>
''' Wraps one options page and the UserControl it supplies, so a host dialog can load, lock and
''' close the control while its errors are reported. The constructor asks the page for its control
''' once. If that throws, the error is shown and the control stays Nothing, after which TryLoad
''' returns False and SetReadOnly and Close do nothing. TryLoad fills the control from the page and
''' takes its Description as the title. Errors are passed to the add-in host together with the
''' control's type.
''' </summary>
Friend Class PageHost
    Private _addin As AddInHost
    Private _optionsPage As OptionsPageBase
    Private _userControl As UserControl
    Private _category As AddInSupport.OptionsCategory
    Private _displayName As String
    Private _icon As Image
    Private _optionName As String

    Friend Sub New(ByVal addin As AddInHost, ByVal page As OptionsPageBase, ByVal pageName As String)
        Me._addin = addin
        _optionsPage = page
        _category = page.Category
        _optionName = pageName
        ' If the control cannot be created, the error is logged and _userControl stays Nothing.
        ' The icon is then skipped, TryLoad returns False and SetReadOnly does nothing.
        Try
            ' Create an instance of the UserControl
            Me._userControl = page.Control
        Catch ex As Exception
            addin.ShowException(ex, "")
        End Try

        ' Get the icon of the UserControl
        If Not (Me._userControl Is Nothing) AndAlso TypeOf (Me._userControl) Is IOptionsPage Then
            Dim userControl = CType(Me._userControl, IOptionsPage)
            ' The icon index depends on the IDE version reported by the host, and CInt turns it
            ' into an index into the explanation-panel image list.
            Dim iconIndex = userControl.IconIndex(addin.Ide.Version)
            Me._icon = addin.ThemeManager.GetPrimaryImages(Definitions.ImageKind.ExplanationPanel).ImageList.Images(CInt(iconIndex))
        End If
    End Sub

    ' Call UserControl.InitDialogBox
    Friend Function TryLoad() As Boolean
        Dim ok = False
        Dim userControl As IOptionsPage = Nothing
        Try
            If Not (Me._userControl Is Nothing) AndAlso TypeOf (Me._userControl) Is IOptionsPage Then
                userControl = CType(Me._userControl, IOptionsPage)
                ' Loading comes first, so Description and the form layout are read only after the
                ' page has its options.
                userControl.LoadOptions(_optionsPage)
                _displayName = userControl.Description
                FormLayout.InitializeForm(Nothing, Me._userControl)
                ' Reached only when loading, title and layout all succeed; a control that is not
                ' an IOptionsPage leaves ok False.
                ok = True
            End If
        Catch ex As Exception
            _addin.ShowException(ex, Me._userControl.GetType())
            If userControl IsNot Nothing Then
                ' When loading fails after the cast, the page is told to dispose and TryLoad
                ' returns False.
                userControl.DisposePage()
            End If
        End Try
        Return ok
    End Function

    ' Pass the flag to the UserControl
    Friend Sub SetReadOnly(ByVal isReadOnly As Boolean)
        If TypeOf Me._userControl Is IOptionsPage Then
            Dim userControl = CType(Me._userControl, IOptionsPage)
            userControl.SetReadOnly(isReadOnly)
        End If
    End Sub

    ' Call UserControl.Clear and dispose the UserControl
    Friend Sub Close()
        If TypeOf Me._userControl Is IOptionsPage Then
            Dim userControl = CType(Me._userControl, IOptionsPage)
            Try
                ' DisposePage runs before the control itself is disposed; if it throws, Dispose is
                ' skipped and the error goes to HandleError.
                userControl.DisposePage()
                Me._userControl.Dispose()
            Catch ex As Exception
                HandleError(ex)
            End Try
        End If
    End Sub

    ' Log an exception of the UserControl
    Friend Sub HandleError(ByVal ex As Exception)
        _addin.ShowException(ex, Me._userControl.GetType())
    End Sub

    Friend ReadOnly Property PageControl() As UserControl
        Get
            Return _userControl
        End Get
    End Property

    Friend ReadOnly Property OptionsPage() As OptionsPageBase
        Get
            Return _optionsPage
        End Get
    End Property

    Friend ReadOnly Property Title() As String
        Get
            ' Stays Nothing until TryLoad has read the control's Description.
            Return _displayName
        End Get
    End Property

    Friend ReadOnly Property HelpKeyword() As String
        Get
            Dim userControl = CType(Me._userControl, IOptionsPage)
            Dim name As String = Nothing
            Try
                ' Any exception while reading the keyword is swallowed and Nothing is returned.
                name = userControl.HelpKeyword
            Catch ex As Exception
            End Try
            Return name
        End Get
    End Property

    Friend ReadOnly Property Category() As AddInSupport.OptionsCategory
        Get
            Return _category
        End Get
    End Property

    Friend ReadOnly Property Icon() As Image
        Get
            Return _icon
        End Get
    End Property

    Friend ReadOnly Property OptionName() As String
        Get
            Return Me._optionName
        End Get
    End Property
End Class
