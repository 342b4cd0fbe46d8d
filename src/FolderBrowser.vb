' Shows the Windows shell folder picker, owned by a given form, and returns the chosen file-system
' directory as a string. BrowseForFolder fills a BrowseInfo structure and calls SHBrowseForFolder
' to get an item ID list. SHGetPathFromIDList converts that list into a preallocated path buffer,
' and CoTaskMemFree then releases the list. Any exception is passed to ShowError, and the function
' returns an empty string.
Imports MotifScore.Utils.CommonRoutines

Public Class FolderBrowser
    Inherits _UserControl

    Public Sub New()
        MyBase.New()

        'This call is required by the Windows Form Designer.
        InitializeComponent()

        'Add any initialization after the InitializeComponent() call

    End Sub

    ''' <summary>
    ''' These are the ANSI entry points, and the shell writes the path into pszPath, so the caller
    ''' must pass a buffer of at least MAX_PATH characters.
    ''' </summary>
    Private Declare Function SHGetPathFromIDList Lib "shell32.dll" Alias "SHGetPathFromIDListA" (ByVal nPidl As Integer, ByVal pszPath As String) As Integer
    Private Declare Function SHBrowseForFolder Lib "shell32.dll" Alias "SHBrowseForFolderA" (ByRef lpBrowseInfo As BrowseInfo) As Integer
    Private Declare Sub CoTaskMemFree Lib "ole32.dll" (ByVal PV_Renamed As Integer)

    ''' <summary>
    ''' The field order and types must match the shell's browse-info layout, which is passed by
    ''' reference, or the shell reads the wrong values.
    ''' </summary>
    Private Structure BrowseInfo
        Public hWndOwner As IntPtr
        Public pidlRoot As Integer
        Public sDisplayName As String
        Public sTitle As String
        Public ulFlags As Integer
        Public lpfn As Integer
        Public lParam As Integer
        Public iImage As Integer
    End Structure

    ''' <summary>
    ''' These are bit flags that can be combined with Or; only BIF_RETURNONLYFSDIRS is used here.
    ''' </summary>
    Const BIF_RETURNONLYFSDIRS As Short = 1
    Const BIF_DONTGOBELOWDOMAIN As Short = 2
    Const BIF_STATUSTEXT As Short = 4
    Const BIF_RETURNFSANCESTORS As Short = 8
    Const BIF_BROWSEFORCOMPUTER As Short = 4096
    Const BIF_BROWSEFORPRINTER As Short = 8192

    Const MAX_PATH As Short = 260

    Public Function BrowseForFolder(ByRef Title As String, ByRef WinForm As Form) As String
        Try
            Dim bi As BrowseInfo
            Dim iRet As Integer
            Dim ItemPath As String = New String(Chr(32), MAX_PATH)

            bi.hWndOwner = WinForm.Handle
            bi.pidlRoot = 0
            bi.sDisplayName = Space(260)
            bi.sTitle = Title
            bi.ulFlags = BIF_RETURNONLYFSDIRS
            bi.lpfn = 0
            bi.lParam = 0
            bi.iImage = 0

            ' When the user cancels, this returns 0, SHGetPathFromIDList then returns 0, and the
            ' result is an empty string.
            iRet = SHBrowseForFolder(bi)
            If SHGetPathFromIDList(iRet, ItemPath) = 0 Then
                ItemPath = ""
            Else
                ' For example, a buffer holding "C:\Data", a null character and leftover spaces is
                ' cut at the null to give "C:\Data".
                If ItemPath.IndexOf(Chr(0)) >= 0 Then ItemPath = ItemPath.Substring(0, ItemPath.IndexOf(Chr(0)))
                ItemPath = ItemPath.Trim
            End If

            ' The shell allocates the ID list, so it is freed once the path has been read.
            CoTaskMemFree(iRet)
            Return ItemPath

        Catch ex As Exception
            ShowError(ex, Nothing, Nothing, "")
            Return ""
        End Try
    End Function

End Class
