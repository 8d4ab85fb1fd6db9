''' <summary>
''' The events UI_ViewModel raises to the views. A timeout is how long, in milliseconds, the view
''' shows the message before clearing it.
''' </summary>
Public Delegate Sub SettingsSavedEventHandler()
Public Delegate Sub RefreshLanguageEventHandler()
Public Delegate Sub NonCriticalErrorEventHandler(timeout As Integer)
Public Delegate Sub CriticalErrorEventHandler(timeout As Integer)
Public Delegate Sub DisplayInformationEventHandler(timeout As Integer)
