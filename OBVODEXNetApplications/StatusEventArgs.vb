''' <summary>
''' Carries one progress report to event handlers: status text and code, whether the work is
''' continuing, percent complete and time remaining. All values are set in the constructor and
''' exposed through read-only properties. The fields are Friend, though, so code in the same
''' assembly can still change them afterwards. No range is enforced on the percent or time values.
''' </summary>
Public Class StatusEventArgs
    Inherits EventArgs

    Friend _statusString As String
    Friend _continuing As Boolean
    Friend _statusCode As Integer
    Friend _percentComplete As Integer
    Friend _timeRemaining As Integer

    Sub New(ByVal StatusString As String, ByVal StatusCode As Integer, ByVal Continuing As Boolean, ByVal PercentComplete As Integer, ByVal TimeRemaining As Integer)
        Me._statusString = StatusString
        Me._statusCode = StatusCode
        Me._continuing = Continuing
        Me._percentComplete = PercentComplete
        Me._timeRemaining = TimeRemaining
    End Sub

    Public ReadOnly Property StatusString() As String
        Get
            Return Me._statusString
        End Get
    End Property

    Public ReadOnly Property Continuing() As Boolean
        Get
            Return Me._continuing
        End Get
    End Property

    Public ReadOnly Property StatusCode() As Integer
        Get
            Return Me._statusCode
        End Get
    End Property

    Public ReadOnly Property PercentComplete() As Integer
        Get
            Return Me._percentComplete
        End Get
    End Property

    Public ReadOnly Property TimeRemaining() As Integer
        Get
            Return Me._timeRemaining
        End Get
    End Property
End Class
