''' <summary>
''' Named constants shared across the program for project kinds, image and file formats, path
''' length, archive and launch actions, and wait dialogs.
''' </summary>
Public Enum ProjectTypeEnum
    Intellect = 0
    FrameWork = 1
End Enum
Public Enum ImageTypeEnum
    bmp
    jpeg
    png
    tiff
    gif
    jpg
    other
End Enum
Public Enum SupportedFileTypesEnum
    dvtisys
    flash
    bitmap
    jpg
    jpeg
End Enum
Public Enum DirectoryPathLength
    ' Windows XP
    WindowsXP = 256
End Enum
Public Enum EMAction
    Unzip
    Zip
    OpenInIntellect
    OpenInEmulatorManager
    AddZip 'Adds a .zip extension
    SendToOBVODEX
    UnzipTo
    ZipTo
    AddZipTo
    ''' <summary>
    ''' The explicit values 98 and 99 keep these two apart from the actions above, which count up
    ''' from zero.
    ''' </summary>
    OpenEM = 98
    DoNothing = 99
End Enum
Public Enum WaitDialogType
    Zipping
    Unzipping
    LaunchingIntellect
    LaunchingEM
End Enum
Public Enum ImageSequenceTypeEnum
    auto
End Enum
