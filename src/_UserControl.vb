Imports System.Windows.Forms
Imports System.ComponentModel

''' <summary>
''' Base user control; LoadUserPreferences only raises SettingsChanged and leaves any reload to
''' that event's handlers.
''' </summary>
Public Class _UserControl
    Implements IPreferences
    Event SettingsChanged()

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

#Region " IPreferences "

    Public Sub LoadUserPreferences() Implements IPreferences.LoadUserPreferences
        RaiseEvent SettingsChanged()
    End Sub

#End Region

End Class
