''' <summary>
''' A control hosted in a tool window of the add-in. The host calls Initialize once the window
''' exists, Activate each time it is shown, RefreshCaptions when the texts change and UnInitialize
''' when the window goes away.
''' </summary>
Friend Interface IAssistantHost
    Sub Initialize(ByVal host As AddInHost, ByVal window As WindowWrapper)
    Sub Activate()
    Sub RefreshCaptions()
    Sub UnInitialize()
End Interface
