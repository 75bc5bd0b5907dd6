''' <summary>
''' Provides data for the <see cref="OBVODEX.Net.Controls.DirectoryListView.ViewChanged" langword="ViewChanged"></see> event.
''' </summary>
''' <remarks>
''' This class Provides the Old and the New values of the views when the Views in the 
''' DirectoryListView change
''' </remarks>
Public Class ViewChangedEventArgs
    Inherits EventArgs

    ''' <summary>
    ''' Friend, so only code in this assembly can create these arguments. Both views are fixed
    ''' here and cannot be changed by handlers.
    ''' </summary>
    Friend Sub New(ByVal oldView As Windows.Forms.View, ByVal newView As Windows.Forms.View)
        _oldView = oldView
        _newView = newView
    End Sub

    ''' <summary>
    ''' Assigned only in the constructor and never validated, so any View value passed in is
    ''' reported unchanged.
    ''' </summary>
    Private _oldView As Windows.Forms.View
    Private _newView As Windows.Forms.View


    ''' <summary>
    ''' Gets the Old View
    ''' </summary>
    ''' <returns>
    ''' One of the values specified in the <see cref="Windows.Forms.View">System.Windows.Forms.View</see> Enumeration
    ''' </returns>
    Public ReadOnly Property OldView() As Windows.Forms.View
        Get
            Return _oldView
        End Get
    End Property

    ''' <summary>
    ''' Gets the New View
    ''' </summary>
    ''' <returns>
    ''' One of the values specified in the <see cref="Windows.Forms.View">System.Windows.Forms.View</see> Enumeration
    ''' </returns>
    Public ReadOnly Property NewView() As Windows.Forms.View
        Get
            Return _newView
        End Get
    End Property
End Class
