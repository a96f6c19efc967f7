Imports System.ComponentModel

Namespace SaveToDB.Forms
    ''' <summary>
    ''' A row of FormSaveLoad: a table to save or reload, whether it is chosen (Apply) and the
    ''' outcome (Status). AppliedCount counts the chosen rows of the list last built.
    ''' </summary>
    Friend Class DbListObjectInfo
        Implements INotifyPropertyChanged

        ''' <summary>
        ''' Raised by the Apply and Status setters. UpdateListObject raises it with an empty
        ''' property name, which tells a bound grid that every property may have changed.
        ''' </summary>
        Public Event PropertyChanged As PropertyChangedEventHandler Implements INotifyPropertyChanged.PropertyChanged

        ''' <summary>
        ''' Shared by all rows and changed only by the Apply setters, one up or down per change. It
        ''' therefore counts the chosen rows only if it is zero before a list of unchecked rows is
        ''' built.
        ''' </summary>
        Friend Shared Property AppliedCount As Integer

        Friend ReadOnly Property DbListObject As DbListObject
        Friend Property SaveBeforeReload As Boolean

        Friend Sub New(ByVal dlo As DbListObject)
            _DbListObject = dlo
        End Sub

        Public Property Apply As Boolean
            Get
                Return _Apply
            End Get
            Set(value As Boolean)
                ' Setting the current value again returns early, so the count is not changed twice
                ' for one row and no event is raised.
                If value = _Apply Then Return
                _Apply = value
                AppliedCount += If(value, 1, -1)
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Apply"))
            End Set
        End Property
        Private _Apply As Boolean

        Public Property Status As String
            Get
                Return _Status
            End Get
            Set(value As String)
                ' Unlike Apply, Status raises the event on every set, even when the text does not
                ' change.
                _Status = value
                RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs("Status"))
            End Set
        End Property
        Private _Status As String

        ''' <summary>
        ''' This and the following display properties read through the DbListObject on every get.
        ''' They show its last known sheet and table names and its current connection, which is why
        ''' a reload only needs to raise the event.
        ''' </summary>
        Public ReadOnly Property Sheet As String
            Get
                Return DbListObject.LastSheetName
            End Get
        End Property

        Public ReadOnly Property TableName As String
            Get
                Return DbListObject.LastListObjectName
            End Get
        End Property

        Public ReadOnly Property TranslatedName As String
            Get
                Return DbListObject.TranslatedName
            End Get
        End Property

        Public ReadOnly Property UserName As String
            Get
                Return DbListObject.Connection.UserName
            End Get
        End Property

        Public ReadOnly Property Database As String
            Get
                Return DbListObject.Connection.DatabaseOrFileName
            End Get
        End Property

        Public ReadOnly Property Server As String
            Get
                Return DbListObject.Connection.ServerDisplayName
            End Get
        End Property

        ''' <summary>
        ''' A reload may replace the table, so the shown values are read again.
        ''' </summary>
        Friend Sub UpdateListObject()
            RaiseEvent PropertyChanged(Me, New PropertyChangedEventArgs(String.Empty))
        End Sub
    End Class
End Namespace
