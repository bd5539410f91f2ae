''' <summary>
''' Opens the Windows shell's Properties dialog for a given file path. It fills a SHELLEXECUTEINFO
''' structure with the "properties" verb and passes it to ShellExecuteEx. The class keeps no state,
''' and its one shared method does all the work. The marshalled size goes in cbSize, and the flag
''' lets the shell run shortcut-menu verbs.
''' </summary>
Public Class FileProperties

#Region "Declarations"

    Private Declare Unicode Function ShellExecuteEx Lib "shell32.dll" (ByRef s As SHELLEXECUTEINFO) As Integer

    Private Const SW_SHOW As Integer = &H5
    Private Const SEE_MASK_INVOKEIDLIST As Integer = &HC
    'http://msdn.microsoft.com/en-us/library/windows/desktop/bb759784(v=vs.85).aspx
    'http://www.vbforums.com/showthread.php?112513-VB6-Showing-File-Properties

    <Runtime.InteropServices.StructLayout(Runtime.InteropServices.LayoutKind.Sequential, CharSet:=Runtime.InteropServices.CharSet.Unicode)> Private Structure SHELLEXECUTEINFO
        Public cbSize As Integer
        Public fMask As Integer
        Public hwnd As IntPtr
        Public lpVerb As String
        Public lpFile As String
        Public lpParameters As String
        Public lpDirectory As String
        Public nShow As Integer
        Public hInstApp As IntPtr
        Public lpIDList As IntPtr
        Public lpClass As String
        Public hkeyClass As IntPtr
        Public dwHotKey As Integer
        Public hIcon As IntPtr
        Public hProcess As IntPtr
    End Structure

#End Region 'Declarations

#Region "Methods"

    Public Shared Sub DisplayFileProperties(ByVal sFullFileAndPathName As String)
        Dim shInfo As New SHELLEXECUTEINFO()

        shInfo.cbSize = Runtime.InteropServices.Marshal.SizeOf(shInfo)
        shInfo.lpFile = sFullFileAndPathName
        shInfo.nShow = SW_SHOW
        shInfo.fMask = SEE_MASK_INVOKEIDLIST
        shInfo.lpVerb = "properties"

        ShellExecuteEx(shInfo)
    End Sub

#End Region 'Methods
End Class
