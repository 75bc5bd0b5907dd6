' Returns managed copies of the shell's small or large icon for a file path. Each method asks
' SHGetFileInfo for an icon handle and, if none came back, retries by the file name alone. It then
' clones the icon into an Icon object that the caller owns and destroys the native handle. Dispose
' only sets the disposed flag.
Imports System.Drawing
Imports System.Runtime.InteropServices

Public Class ShellFileIcon
	Implements IDisposable
	Private Declare Auto Function SHGetFileInfo Lib "shell32.dll" (ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As IntPtr
	Private Declare Auto Function DestroyIcon Lib "user32.dll" (ByVal hIcon As IntPtr) As Integer

	Private Const SHGFI_ICON As Integer = &H100
	Private Const SHGFI_SMALLICON As Integer = &H1
	Private Const SHGFI_LARGEICON As Integer = &H0
	Private Const SHGFI_USEFILEATTRIBUTES As Integer = &H10
	Private Const SHGFI_FILE_ATTRIBUTE_NORMAL As Integer = &H80

	Private Structure SHFILEINFO
		Public hIcon As IntPtr  ' : icon 
		Public iIcon As Int32   ' : icon index 
		Public dwAttributes As Int32 ' : SFGAO_ flags 
		<MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public szDisplayName As String ' : Display name (or path name) 
		<MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> Public szTypeName As String ' : Type name 
	End Structure

	Private disposed As Boolean = False

	Public Function GetSmallIcon(ByVal fName As String) As Icon
		Dim mIcon As Icon
		Dim FI As SHFILEINFO = New SHFILEINFO
		Dim Flags As Integer = SHGFI_ICON Or SHGFI_SMALLICON

		SHGetFileInfo(fName, SHGFI_FILE_ATTRIBUTE_NORMAL, FI, Marshal.SizeOf(FI), Flags)
		' A path that cannot be read gets the icon of its file type, found by its name alone.
		If FI.hIcon = IntPtr.Zero Then SHGetFileInfo(fName, SHGFI_FILE_ATTRIBUTE_NORMAL, FI, Marshal.SizeOf(FI), Flags Or SHGFI_USEFILEATTRIBUTES)
		' The clone is made while FI.hIcon is still valid, because the handle is destroyed on the
		' next line.
		mIcon = CType(Icon.FromHandle(FI.hIcon).Clone, Icon)
		DestroyIcon(FI.hIcon)

		Return mIcon
	End Function

	Public Function GetLargeIcon(ByVal fName As String) As Icon
		Dim mIcon As Icon
		Dim FI As SHFILEINFO = New SHFILEINFO
		' Leaving out SHGFI_SMALLICON means SHGFI_LARGEICON, which is zero.
		Dim Flags As Integer = SHGFI_ICON
		SHGetFileInfo(fName, SHGFI_FILE_ATTRIBUTE_NORMAL, FI, Marshal.SizeOf(FI), Flags)
		If FI.hIcon = IntPtr.Zero Then SHGetFileInfo(fName, SHGFI_FILE_ATTRIBUTE_NORMAL, FI, Marshal.SizeOf(FI), Flags Or SHGFI_USEFILEATTRIBUTES)
		mIcon = CType(Icon.FromHandle(FI.hIcon).Clone, Icon)
		' Unlike GetSmallIcon, a failure to destroy the handle here shows a message box through
		' DestroyFileIcon.
		DestroyFileIcon(FI.hIcon)
		Return mIcon
	End Function

	Private Function DestroyFileIcon(ByVal hIcon As IntPtr) As Integer
		Dim returnCode As Integer
		returnCode = DestroyIcon(hIcon)
		' DestroyIcon returns zero when it fails.
		If returnCode = 0 Then
			MsgBox("destroy failed")
		End If
	End Function

	Public Sub Dispose() Implements IDisposable.Dispose
		Dispose(True)
		GC.SuppressFinalize(Me)
	End Sub
	Protected Overridable Sub Dispose(ByVal disposing As Boolean)
		If Not Me.disposed Then
			If disposing Then
			End If
		End If
		Me.disposed = True
	End Sub
End Class
