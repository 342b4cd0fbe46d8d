' Settings reads a server name, user name and password through ConfigurationOptions when it is
' constructed, and Save writes them back to the same file. The constructor and Save each call
' Initialize on that file first, and Save sets all three options before calling Store.
Imports MotifScore.Constants
Imports MotifScore.ConfigurationOptions


Public Class Settings
       Public ServerName As String
       Public UserName As String
       Public Password As String

	Sub New()
           ConfigurationOptions.Initialize("MyConfig.cfg")
           ReadConfigValues()
           ' VB compares Nothing as equal to "", so a missing ServerName also leads to
           ' LoadDefault, which resets all three fields.
           If ServerName = "" Then
               LoadDefault()
           End If
       End Sub

       Public Sub Save()
           ConfigurationOptions.Initialize("MyConfig.cfg")
           WriteconfigValues()
           ConfigurationOptions.Store()
       End Sub

       Private Sub ReadConfigValues()
           ' These keys must match the ones WriteconfigValues uses, or saved values will not load
           ' back.
           ServerName = ConfigurationOptions.GetOption("ServerName")
           UserName = ConfigurationOptions.GetOption("UserName")
           Password = ConfigurationOptions.GetOption("Password")
       End Sub

       Private Sub WriteconfigValues()
           ConfigurationOptions.SetOption("ServerName", ServerName)
           ConfigurationOptions.SetOption("UserName", UserName)
           ConfigurationOptions.SetOption("Password", Password)
       End Sub

       'PRIVATE SUBROUTINE LoadDefault
           '--------------------------------------------------------------------
           ' DISCRIPTION: Restore Default Settings
           '--------------------------------------------------------------------
       Private Sub LoadDefault()

           'SERVER PATH
           Me.ServerName = ""
           Me.UserName = ""
           Me.Password = ""

       End Sub
       
   End Class
