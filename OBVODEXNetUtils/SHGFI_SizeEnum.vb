''' <summary>
''' Picks small or large shell icons, and its values match the SHGFI size flags.
''' </summary>
Public Enum SHGFI_SizeEnum
	SHGFI_SMALLICON = 1
	SHGFI_LARGEICON = 0
End Enum
