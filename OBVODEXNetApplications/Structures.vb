''' <summary>
''' Plain data holders with public fields and no behaviour, grouping image sequence settings, a
''' product's name and identifier, and system version details.
''' </summary>
Public Structure ImageSequenceData
    ''' <summary>
    ''' SequenceType is held as a plain Integer, not as an ImageSequenceTypeEnum.
    ''' </summary>
    Public SequenceType As Integer
    Public Directory As String
    Public FileType As ImageTypeEnum
    Public Extension As String
    Public FirstNumber As Integer
    Public LastNumber As Integer
    Public CurrentNumber As Integer
    ' Used to zero fill the file number. eg: cha1.bmp, cha01.bmp, cha001.bmp
    Public FileDigits As Integer
    Public Prefix As String
End Structure
Public Structure ProductData
    Public ProductName As String
    Public ProductID As String
End Structure
Public Structure SystemData
    Public SystemFilePath As String
    Public SoftwareVersionString As String
    Public FirmwareVersionString As String
    Public SoftwareVersion As String
    Public FirmwareVersion As String
    Public SoftwareName As String
    Public FullSoftwareVersionName As String
    Public FullFirmwareVersionName As String
    Public SystemType As String
    ''' <summary>
    ''' This is an untyped ArrayList and is Nothing in a new instance, so it must be assigned before
    ''' use.
    ''' </summary>
    Public Products As ArrayList
    ''' <summary>
    ''' Valid is False in a new instance until it is set.
    ''' </summary>
    Public Valid As Boolean
End Structure
