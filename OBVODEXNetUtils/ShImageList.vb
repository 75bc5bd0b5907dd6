' Shares the shell's system image lists of file icons with list-view controls, using shared state
' only. Initialize must run first because it fetches the small and large list handles. Until then,
' SetLVImageList returns False, GetShIconIndex returns -1 and GetShImageListHandle returns zero.
' SetLVImageList attaches a stored handle to a list view. GetShIconIndex finds a file's position
' in those lists, so list items can point at it.
Imports System.Runtime.InteropServices

Public Class ShImageList
	Private Declare Auto Function SHGetFileInfo Lib "shell32.dll" (ByVal pszPath As String, ByVal dwFileAttributes As Integer, ByRef psfi As SHFILEINFO, ByVal cbFileInfo As Integer, ByVal uFlags As Integer) As IntPtr
	Private Declare Auto Function SendMessage Lib "user32" (ByVal hWnd As IntPtr, ByVal wMsg As Int32, ByVal wParam As Integer, ByVal lParam As IntPtr) As Integer

	Private Const SHGFI_ICON As Integer = &H100
	Private Const SHGFI_SMALLICON As Integer = &H1
	Private Const SHGFI_LARGEICON As Integer = &H0
	Private Const SHGFI_USEFILEATTRIBUTES As Integer = &H10
	Private Const SHGFI_FILE_ATTRIBUTE_NORMAL As Integer = &H80
	''' <summary>
	''' SHGFI_SYSICONINDEX makes SHGetFileInfo return the system image list handle and
	''' fill iIcon with an index into it, instead of an icon handle.
	''' </summary>
	Private Const SHGFI_SYSICONINDEX As Integer = &H4000

	Private Const LVM_FIRST As Integer = &H1000
	Private Const LVM_SETIMAGELIST As Integer = (LVM_FIRST + 3)

	Private Const LVSIL_NORMAL As Integer = 0
	Private Const LVSIL_SMALL As Integer = 1
	Private Const LVSIL_STATE As Integer = 2

	Private Structure SHFILEINFO
		Public hIcon As IntPtr  ' : icon 
		Public iIcon As Int32   ' : icon index 
		Public dwAttributes As Int32 ' : SFGAO_ flags 
		<MarshalAs(UnmanagedType.ByValTStr, SizeConst:=260)> Public szDisplayName As String ' : Display name (or path name) 
		<MarshalAs(UnmanagedType.ByValTStr, SizeConst:=80)> Public szTypeName As String ' : Type name 
	End Structure

	''' <summary>
	''' A single shared buffer that every SHGetFileInfo call overwrites, so each result must be read
	''' straight after its call.
	''' </summary>
	Private Shared shinfo As SHFILEINFO
	''' <summary>
	''' dwflag always carries SHGFI_SYSICONINDEX, so every SHGetFileInfo call here yields an image
	''' list handle and an index rather than an icon that would need destroying.
	''' </summary>
	Private Shared dwflag As Integer = SHGFI_SYSICONINDEX
	Private Shared hImgListSmall, hImgListLarge As IntPtr
	Private Shared _initialized As Boolean = False
	Public Sub New()
		'do nothing
	End Sub

	Public Shared Sub Initialize()
		hImgListSmall = IntPtr.Zero : hImgListLarge = IntPtr.Zero
		dwflag = SHGFI_SYSICONINDEX
		hImgListLarge = GetShLargeImageListHandle()
		hImgListSmall = GetShSmallImageListHandle()
		_initialized = True
	End Sub
	Public Shared Function SetLVImageList(ByVal hListView As IntPtr, ByVal size As SHGFI_SizeEnum) As Boolean
		If _initialized Then
			' The large list goes in as LVSIL_NORMAL.
			Dim target As Int32 = LVSIL_NORMAL
			Dim hSource As IntPtr = hImgListLarge
			If size = SHGFI_SizeEnum.SHGFI_SMALLICON Then
				target = LVSIL_SMALL
				hSource = hImgListSmall
			End If
			' Set image list in the listview control.
			SendMessage(hListView, LVM_SETIMAGELIST, target, hSource)
			Return True
		Else
			Return False
		End If
	End Function
	Public Shared Function GetShIconIndex(ByVal fName As String) As Integer
		If _initialized Then
			' Get the file information.
			SHGetFileInfo(fName, 0, shinfo, Marshal.SizeOf(shinfo), dwflag Or SHGFI_SMALLICON)
			Dim intIconIndexSmall As Integer = shinfo.iIcon

			' Get the file information - large icon.
			SHGetFileInfo(fName, 0, shinfo, Marshal.SizeOf(shinfo), dwflag Or SHGFI_LARGEICON)
			Dim intIconIndexLarge As Integer = shinfo.iIcon
			' The index is returned only when the small and large lookups agree: 5 and 5 gives 5,
			' while 5 and 7 falls through to -1.
			If intIconIndexSmall = intIconIndexLarge Then
				' Return the icon index.
				Return shinfo.iIcon
			End If
		End If
		Return -1

	End Function
	Public Shared Function GetShImageListHandle(ByVal size As SHGFI_SizeEnum) As IntPtr

		If _initialized Then
			If size = SHGFI_SizeEnum.SHGFI_SMALLICON Then
				' A zero handle, for instance from a lookup in Initialize that returned nothing,
				' is fetched again here before it is returned.
				If hImgListSmall.Equals(IntPtr.Zero) Then
					hImgListSmall = GetShSmallImageListHandle()
				End If
				Return hImgListSmall
			Else
				If hImgListLarge.Equals(IntPtr.Zero) Then
					hImgListLarge = GetShLargeImageListHandle()
				End If
				Return hImgListLarge
			End If
		Else
			Return IntPtr.Zero
		End If
	End Function
	Private Shared Function GetShSmallImageListHandle() As IntPtr
		' The name bmp with SHGFI_USEFILEATTRIBUTES needs no real file, and the image list handle
		' comes back as the function result rather than in shinfo.
		Return SHGetFileInfo("bmp", SHGFI_FILE_ATTRIBUTE_NORMAL, shinfo, Marshal.SizeOf(shinfo), dwflag Or SHGFI_SMALLICON Or SHGFI_USEFILEATTRIBUTES)
	End Function
	Private Shared Function GetShLargeImageListHandle() As IntPtr
		Return SHGetFileInfo("bmp", SHGFI_FILE_ATTRIBUTE_NORMAL, shinfo, Marshal.SizeOf(shinfo), dwflag Or SHGFI_LARGEICON Or SHGFI_USEFILEATTRIBUTES)
	End Function

	Public Shared ReadOnly Property Initialized() As Boolean
		Get
			Return _initialized
		End Get
	End Property

End Class
