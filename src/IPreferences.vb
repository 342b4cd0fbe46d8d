''' <summary>
''' A contract for objects that reload user preferences when asked.
''' </summary>
Public Interface IPreferences
    Sub LoadUserPreferences()
End Interface
