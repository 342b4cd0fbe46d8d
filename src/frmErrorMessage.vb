' Shows an exception in a dialog with two views: a short one with just the message, and a detailed
' one listing each public property of the exception with its value. Setting Exception fills both
' the message label and the property list, so it must be set before the form is shown. The shared
' ApplicationGlobals.ShowErrorDetails setting chooses the view on load. The details button flips
' that setting, so later dialogs open in the last chosen view. SetFormSize followed by ResizeForm
' reapplies the height, visibility and layout.
Imports System.Reflection
Imports MotifScore.Enums
Imports MotifScore.Globals
Imports MotifScore.Constants

Public Class frmErrorMessage
    Inherits _WinForms

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    Private Sub cmdOK_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdOK.Click
        Me.Hide()
        Me.Close()
    End Sub

    Public WriteOnly Property Exception() As System.Exception
        Set(ByVal Value As System.Exception)
            Try
                ' If Value is Nothing this line throws, and the catch shows that error in a plain
                ' message box instead.
                lblMessage.Text = Value.Message
                LoadProp(Value)
            Catch ex As System.Exception
                System.Windows.Forms.MessageBox.Show(ex.Message)
            End Try
        End Set
    End Property

    ''' <summary>
    ''' Indexed properties cannot be read without arguments, so they get an "&lt;array&gt;"
    ''' placeholder; null values show as the text "Nothing". For example, the Message property
    ''' becomes a row with "Message" in the first column and the exception text in the second.
    ''' </summary>
    Private Sub LoadProp(ByRef Value As Object)
        Dim PropInfo() As PropertyInfo
        Dim ValueThis As Object

        PropInfo = Value.GetType.GetProperties
        lvProperties.Items.Clear()
        For Each tempPropInfo As PropertyInfo In PropInfo
            If tempPropInfo.GetIndexParameters.Length = 0 Then
                ValueThis = tempPropInfo.GetValue(Value, Nothing)
                If ValueThis Is Nothing Then
                    ListViewMakeRow(lvProperties, tempPropInfo.Name, "Nothing")
                Else
                    ListViewMakeRow(lvProperties, tempPropInfo.Name, ValueThis.ToString)
                End If
            Else
                ListViewMakeRow(lvProperties, tempPropInfo.Name, "<array>")
            End If
            tempPropInfo = Nothing
        Next
    End Sub

    ''' <summary>
    ''' item_title fills the first column, and each extra string becomes the next subitem in order;
    ''' with no extras, only the first column is filled.
    ''' </summary>
    Private Sub ListViewMakeRow(ByVal lvw As ListView, ByVal item_title As String, ByVal ParamArray subitem_titles() As String)
        Dim lvi As ListViewItem
        Dim i As Integer

        lvi = lvw.Items.Add(item_title)
        For i = subitem_titles.GetLowerBound(0) To subitem_titles.GetUpperBound(0)
            lvi.SubItems.Add(subitem_titles(i))
        Next i
    End Sub

    Private Sub frmErrorMessage_Load(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Load
        ' Errors while sizing or setting the title are skipped, so the dialog still opens.
        On Error Resume Next
        SetFormSize()
        Me.Text = Application.ProductName & " - Ver " & ApplicationGlobals.AssemblyInfo.Version
        Me.BringToFront()
    End Sub

    Private Sub frmErrorMessage_Resize(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MyBase.Resize
        ResizeForm()
    End Sub

    Private Sub SetFormSize()
        ' The detailed view is 306 high with the property list; the short view is 150 high with
        ' the icon and message. The button caption names what the next click will do.
        If ApplicationGlobals.ShowErrorDetails = ErrorMode.Detailed Then
            Me.Height = 306
            lblError.Visible = True
            lvProperties.Visible = True
            picError.Visible = False
            lblMessage.Visible = False
            cmdShowDetails.Text = "Hide &Details"
        Else
            Me.Height = 150
            lblError.Visible = False
            lvProperties.Visible = False
            picError.Visible = True
            lblMessage.Visible = True
            cmdShowDetails.Text = "Show &Details"
        End If
        ' Processes pending window messages so the height change is handled before the method
        ' returns.
        Application.DoEvents()
    End Sub

    Private Sub ResizeForm()
        On Error Resume Next
        Dim Gap As Integer = 20

        ' The buttons are pinned to the bottom right, and the list fills the space above them; for
        ' example, with Height 150 and a 23-high button, Top = 150 - 23 - 20 - 10 = 97.
        cmdOK.Top = Me.Height - cmdOK.Height - Gap - 10
        cmdOK.Left = Me.Width - cmdOK.Width - Gap
        cmdShowDetails.Top = cmdOK.Top
        cmdShowDetails.Left = cmdOK.Left - cmdShowDetails.Width - Gap
        lvProperties.Width = Me.Width - lvProperties.Left - Gap
        lvProperties.Height = cmdOK.Top - lvProperties.Top - Gap
    End Sub

    Private Sub cmdShowDetails_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles cmdShowDetails.Click
        If ApplicationGlobals.ShowErrorDetails = ErrorMode.Detailed Then
            ApplicationGlobals.ShowErrorDetails = ErrorMode.ErrorOnly
        Else
            ApplicationGlobals.ShowErrorDetails = ErrorMode.Detailed
        End If
        SetFormSize()
        ResizeForm()
    End Sub

End Class
