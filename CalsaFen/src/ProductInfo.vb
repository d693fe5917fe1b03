''' <summary>
''' A value type holding descriptive strings about an installed product; ReleaseDate is nullable, so
''' an unknown date is Nothing rather than a default Date.
''' </summary>
Friend Structure ProductInfo
    Friend Name As String
    Friend Version As String
    Friend Edition As String
    Friend RegistryRoot As String
    Friend Locale As String
    Friend CommandLine As String
    Friend InstallPath As String
    Friend ReleaseDate As Date?
End Structure
