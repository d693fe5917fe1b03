''' <summary>
''' Add a new method with the NewMethodAssistant tool
''' </summary>
''' <remarks></remarks>
Friend Class NewMethodAssistantCommand
    Inherits FieldRefactorCommand

    ''' <summary>
    ''' Settings for the current run. A normal invocation replaces them in Execute. For any other
    ''' command source, Execute reuses whatever SetSettings or an earlier run left here.
    ''' </summary>
    Private _settings As NewMethodSettings
    Private _methodName As String
    ''' <summary>
    ''' These _last fields keep the choices from the most recent confirmed dialog. Execute copies
    ''' them into freshly created settings so the dialog reopens with them. Note the return kind
    ''' starts as Void, while NewMethodSettings defaults it to NotSet.
    ''' </summary>
    Private _lastReturnKind As AddInSupport.AccessLevel = AddInSupport.AccessLevel.Void
    Private _lastScope As AddInSupport.MemberRole = AddInSupport.MemberRole.Method
    Private _lastModifier As Definitions.BodyStyle = Definitions.BodyStyle.Default
    Private _lastVisibility As Definitions.AccessFlags = Definitions.AccessFlags.Default
    Private _lastTemplate As String
    Private _lastPlacement As Definitions.NameSource = Definitions.NameSource.Automatic
    Private _lastPrefix As String
    Private _lastSuffix As String

    Friend Sub New(ByVal host As AddInHost)
        MyBase.New(host, "NewMethodAssistant", 122, AddInSupport.CommandFlags2.CodeWindow, "TextCommandNewMethodAssistant")
    End Sub

    Friend Sub SetSettings(ByVal settings As NewMethodSettings)
        _settings = settings
    End Sub

    Friend Function MethodName() As String
        Return _methodName
    End Function

    Protected Overrides Function Execute() As Boolean
        Dim result As Boolean = False
        ' Only a normal invocation builds new settings from the active editor. For other sources,
        ' the settings already held are used unchanged, and the remembered choices are not copied
        ' in.
        If Me.Host().CommandSource() = Definitions.CommandDefinition.Normal Then
            _settings = CreateContext(ExecutionFlags.Option2 Or ExecutionFlags.Option4)
            If _settings IsNot Nothing Then
                Dim selection As EnvDTE.TextSelection = EditHelper.GetSelection(Me.Host(), _settings._document)
                If selection IsNot Nothing Then
                    ' The selection is trimmed so that leading or trailing whitespace and line
                    ' breaks do not reach the dialog. With no selection, the field keeps its
                    ' default.
                    _settings._selectedText = selection.Text.Trim()
                End If
                _settings._returnKind = _lastReturnKind
                _settings._scope = _lastScope
                _settings._modifier = _lastModifier
                _settings._visibility = _lastVisibility
                _settings._template = _lastTemplate
                _settings._placement = _lastPlacement
                _settings._prefix = _lastPrefix
                _settings._suffix = _lastSuffix
            End If
        End If
        ' If CreateContext returned Nothing and no settings were held from before, no dialog is
        ' shown and the command reports False.
        If _settings IsNot Nothing Then
            result = ShowAssistant()
        End If
        Return result
    End Function

    Private Function ShowAssistant() As Boolean
        Dim result As Boolean = False
        If _settings IsNot Nothing Then
            ' Any dialog result other than Cancel counts as success. _methodName is handed to
            ' PromptName and is what MethodName later returns.
            If PromptName(_settings, Me.Host().GetString("TextCommandNewMethodAssistant"), _methodName) <> DialogResult.Cancel Then
                result = True
            End If
            ' The remembered choices are overwritten only after confirmation, so cancelling leaves
            ' the previous defaults for the next run.
            If result Then
                _lastReturnKind = _settings._returnKind
                _lastScope = _settings._scope
                _lastModifier = _settings._modifier
                _lastVisibility = _settings._visibility
                _lastTemplate = _settings._template
                _lastPlacement = _settings._placement
                _lastPrefix = _settings._prefix
                _lastSuffix = _settings._suffix
            End If
        End If
        Return result
    End Function

End Class
