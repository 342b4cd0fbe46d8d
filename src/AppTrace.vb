Public Class AppTrace

    Enum TraceModes
        TraceModeOff
        TraceModeOn
    End Enum

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Dim m_TraceMode As TraceModes
    Public Property TraceMode() As TraceModes
        Get
            Return m_TraceMode
        End Get
        Set(ByVal Value As TraceModes)
            m_TraceMode = Value
            ' The enum value is the ImageList index: off uses image 0 and on uses image 1, so the
            ' image order must match the enum.
            picDebug.Image = ImageList1.Images(m_TraceMode)
        End Set
    End Property
End Class
