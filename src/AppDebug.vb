Public Class AppDebug

    Enum DebugModes
        DebugModeOff
        DebugModeOn
    End Enum

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Dim m_debugMode As DebugModes
    Public Property DebugMode() As DebugModes
        Get
            Return m_debugMode
        End Get
        Set(ByVal Value As DebugModes)
            m_debugMode = Value
            ' The enum value is the ImageList index: off uses image 0 and on uses image 1, so the
            ' image order must match the enum.
            picDebug.Image = ImageList1.Images(m_debugMode)
        End Set
    End Property
End Class
