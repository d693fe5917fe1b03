' Pairs a display name with a language value for a Windows Forms combo box and provides the shared
' routines that fill the box and select an entry. InitializeLanguagesComboBox runs first: it
' clears the box, adds a localized regional-settings entry followed by fixed native-language
' names, and selects the first. SelectLanguage then matches items by language value, and ToString
' supplies the text the box shows.
Imports System.Windows.Forms

Friend Class JSLanguageInfo

  Private _language As Definitions.Language
  Private _name As String

  Friend Sub New(ByVal name As String, ByVal language As Definitions.Language)
    _name = name
    _language = language
  End Sub


  Friend ReadOnly Property Language() As Definitions.Language
    Get
      Return _language
    End Get
  End Property


  Public Overrides Function ToString() As String
    Return _name
  End Function


  ''' <summary>
  ''' Leaves the selection unchanged when no item has the language; the For Each cast requires every
  ''' item in the box to be a JSLanguageInfo.
  ''' </summary>
  Friend Shared Sub SelectLanguage(ByVal comboBox As ComboBox, ByVal language As Definitions.Language)
    For Each item As JSLanguageInfo In comboBox.Items
      If item.Language = language Then
        comboBox.SelectedItem = item
        Return
      End If
    Next
  End Sub


  Friend Shared Sub InitializeLanguagesComboBox(ByVal context As AddInHost, ByVal comboBox As ComboBox)
    comboBox.Items.Clear()
    comboBox.Items.Add(New JSLanguageInfo(context.GetString("TextTheLanguageOfTheRegionalSettings"), Definitions.Language.RegionalSettings))
    comboBox.Items.Add(New JSLanguageInfo("English", Definitions.Language.English))
    comboBox.Items.Add(New JSLanguageInfo("Español", Definitions.Language.Spanish))
    comboBox.Items.Add(New JSLanguageInfo("Italiano", Definitions.Language.Italian))
    comboBox.Items.Add(New JSLanguageInfo("Français", Definitions.Language.French))
    comboBox.Items.Add(New JSLanguageInfo("Deutsch", Definitions.Language.German))
    comboBox.Items.Add(New JSLanguageInfo("Nederlands", Definitions.Language.Dutch))
    comboBox.Items.Add(New JSLanguageInfo("Português (Portugal)", Definitions.Language.Portuguese))
    comboBox.Items.Add(New JSLanguageInfo("Català", Definitions.Language.Catalan))
    comboBox.SelectedIndex = 0
  End Sub

End Class
