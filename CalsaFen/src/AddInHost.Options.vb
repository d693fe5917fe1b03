Imports System.IO

Partial Class AddInHost

    Private _optionsManager As OptionsStore

    ''' <summary>
    ''' The one options store: every settings page and the options file they are kept in.
    ''' </summary>
    Friend ReadOnly Property OptionsManager() As OptionsStore
        Get
            If _optionsManager Is Nothing Then
                _optionsManager = New OptionsStore(Me, Path.Combine(SettingsFolder, "CalsaFen7" & AppConstants.PersonalOptionsKey & ".xml"))
            End If
            Return _optionsManager
        End Get
    End Property

    ''' <summary>
    ''' Folder of the options file, under the user's application data.
    ''' </summary>
    Friend ReadOnly Property SettingsFolder() As String
        Get
            Return Path.Combine(Environment.GetFolderPath(Environment.SpecialFolder.ApplicationData), AppConstants.CompanyName, "CalsaFen7")
        End Get
    End Property

    ''' <summary>
    ''' Shows the options dialog on the page of settingsType (the first page when Nothing). args
    ''' is handed to that page's Navigate.
    ''' </summary>
    Friend Function ShowOptions(ByVal owner As IWin32Window, ByVal settingsType As Type, ByVal args As Object, ByVal mode As AddInSupport.ReportMode, ByVal reserved1 As Object, ByVal reserved2 As Object) As DialogResult
        Using form As New HostForm(Me)
            Return form.ShowOptions(owner, settingsType, args)
        End Using
    End Function

    ''' <summary>
    ''' Name of a local variable from the nomenclature of the New Method assistant: the type tag
    ''' and the method name replace their variables in template.
    ''' </summary>
    Friend Function ApplyLocalNomenclature(ByVal template As String, ByVal methodName As String, ByVal typeTag As String) As String
        Dim result As String = ApplyTypeTag(template, typeTag)
        result = ReplacePlaceholder(result, Definitions.ExpressionItemId.FunctionName, methodName, Definitions.ExpansionMode.None)
        Return ReplacePlaceholder(result, Definitions.ExpressionItemId.MemberName, methodName, Definitions.ExpansionMode.None)
    End Function

    ''' <summary>
    ''' Name of the value parameter of a property setter: the type tag and the property name (as
    ''' written, or with a lower-case first letter) replace their variables in template.
    ''' </summary>
    Friend Function ApplyParameterNomenclature(ByVal template As String, ByVal propertyName As String, ByVal typeTag As String) As String
        Dim result As String = ApplyTypeTag(template, typeTag)
        result = ReplacePlaceholder(result, Definitions.ExpressionItemId.PropertyName, propertyName, Definitions.ExpansionMode.None)
        If propertyName <> "" Then
            propertyName = Char.ToLowerInvariant(propertyName(0)) & propertyName.Substring(1)
        End If
        Return ReplacePlaceholder(result, Definitions.ExpressionItemId.PropertyNameLower, propertyName, Definitions.ExpansionMode.None)
    End Function

    Private Function ApplyTypeTag(ByVal template As String, ByVal typeTag As String) As String
        Dim result As String = ReplacePlaceholder(template, Definitions.ExpressionItemId.TypePrefix, typeTag, Definitions.ExpansionMode.None)
        Return ReplacePlaceholder(result, Definitions.ExpressionItemId.VariablePrefix, typeTag, Definitions.ExpansionMode.None)
    End Function

End Class
