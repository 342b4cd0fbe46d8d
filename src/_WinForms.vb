' LoadUserPreferences only raises SettingsChanged and leaves the actual reloading to the event's
' handlers.
Imports System.Windows.Forms

Public Class _WinForms
    Implements IPreferences
    Event SettingsChanged()

    Public Sub LoadUserPreferences() Implements IPreferences.LoadUserPreferences
        RaiseEvent SettingsChanged()
    End Sub


End Class
