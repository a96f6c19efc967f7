Imports Microsoft.Office.Core

Namespace SaveToDB
''' <summary>
''' Holds one pane's saved state: position, size, dock, caption, order and column layout.
''' </summary>
Friend Class TaskPartInfo
    ''' <summary>
    ''' Reading returns the stored pane unchanged; only this setter fills Control from it.
    ''' </summary>
    Friend Property TaskPane As Microsoft.Office.Tools.CustomTaskPane
        Get
            Return _TaskPane
        End Get
        Set
            ' Setting TaskPane also sets Control. DirectCast throws if the pane's control is not a
            ' TaskPaneControl, and Nothing clears Control.
            _TaskPane = Value
            If _TaskPane Is Nothing Then
                Control = Nothing
            Else
                ' The cast goes through the TaskPane getter, which returns the value stored just
                ' above, so the control comes from the pane assigned in this same call.
                Control = DirectCast(TaskPane.Control, TaskPaneControl)
            End If
        End Set
    End Property
    Private _TaskPane As Microsoft.Office.Tools.CustomTaskPane
    ''' <summary>
    ''' Control has its own setter, so a caller can replace it without touching TaskPane, after
    ''' which it need not be that pane's control; it stays Nothing until either property is set.
    ''' </summary>
    Friend Property Control As TaskPaneControl
        Get
            Return _Control
        End Get
        Set(value As TaskPaneControl)
            _Control = value
        End Set
    End Property
    Private _Control As TaskPaneControl

    ''' <summary>
    ''' Loaded and Resized are plain fields that start False; nothing in this class sets or clears
    ''' them.
    ''' </summary>
    Friend Loaded As Boolean
    Friend Resized As Boolean

    ''' <summary>
    ''' HasChanges is stored as given; assigning other properties here does not raise it, so callers
    ''' set it themselves.
    ''' </summary>
    Friend Property HasChanges As Boolean
        Get
            Return _HasChanges
        End Get
        Set
            _HasChanges = Value
        End Set
    End Property
    Private _HasChanges As Boolean

    ''' <summary>
    ''' WorksheetName is not part of ID, so entries on different worksheets with the same
    ''' ListObjectName and Name give equal IDs.
    ''' </summary>
    Friend Property WorksheetName As String
        Get
            Return _WorksheetName
        End Get
        Set
            _WorksheetName = Value
        End Set
    End Property
    Private _WorksheetName As String
    Friend Property ListObjectName As String
        Get
            Return _ListObjectName
        End Get
        Set
            _ListObjectName = Value
        End Set
    End Property
    Private _ListObjectName As String
    Friend Property Name As String
        Get
            Return _Name
        End Get
        Set
            _Name = Value
        End Set
    End Property
    Private _Name As String

    ''' <summary>
    ''' ID is rebuilt on every read, so it changes as soon as ListObjectName or Name is assigned,
    ''' and a value read earlier no longer matches.
    ''' </summary>
    Friend ReadOnly Property ID As String
        Get
            ' The NUL separator keeps pairs apart: ListObjectName "A" with Name "BC" gives a
            ' different ID from "AB" with "C". A Nothing part concatenates as empty.
            Return ListObjectName & vbNullChar & Name
        End Get
    End Property

    Friend Property Caption As String
        Get
            Return _Caption
        End Get
        Set(value As String)
            _Caption = value
        End Set
    End Property
    Private _Caption As String
    ''' <summary>
    ''' Closed, like the values below it, is only stored: no setter checks its input or acts on the
    ''' pane.
    ''' </summary>
    Friend Property Closed As Boolean
        Get
            Return _Closed
        End Get
        Set(value As Boolean)
            _Closed = value
        End Set
    End Property
    Private _Closed As Boolean
    ''' <summary>
    ''' Order starts at 0, so entries never given an order all share that value.
    ''' </summary>
    Friend Property Order As Integer
        Get
            Return _Order
        End Get
        Set(value As Integer)
            _Order = value
        End Set
    End Property
    Private _Order As Integer
    ''' <summary>
    ''' Until assigned, DockPosition holds the enumeration's zero value and both docked sizes hold
    ''' 0.
    ''' </summary>
    Friend Property DockPosition As Microsoft.Office.Core.MsoCTPDockPosition
        Get
            Return _DockPosition
        End Get
        Set(value As Microsoft.Office.Core.MsoCTPDockPosition)
            _DockPosition = value
        End Set
    End Property
    Private _DockPosition As Microsoft.Office.Core.MsoCTPDockPosition
    Friend Property DockedWidth As Integer
        Get
            Return _DockedWidth
        End Get
        Set(value As Integer)
            _DockedWidth = value
        End Set
    End Property
    Private _DockedWidth As Integer
    Friend Property DockedHeight As Integer
        Get
            Return _DockedHeight
        End Get
        Set(value As Integer)
            _DockedHeight = value
        End Set
    End Property
    Private _DockedHeight As Integer

    ''' <summary>
    ''' Left, Top, Width and Height are kept apart from the docked sizes, so each set can be stored
    ''' without overwriting the other.
    ''' </summary>
    Friend Property Left As Integer
        Get
            Return _Left
        End Get
        Set
            _Left = Value
        End Set
    End Property
    Private _Left As Integer
    Friend Property Top As Integer
        Get
            Return _Top
        End Get
        Set
            _Top = Value
        End Set
    End Property
    Private _Top As Integer
    Friend Property Width As Integer
        Get
            Return _Width
        End Get
        Set
            _Width = Value
        End Set
    End Property
    Private _Width As Integer
    Friend Property Height As Integer
        Get
            Return _Height
        End Get
        Set
            _Height = Value
        End Set
    End Property
    Private _Height As Integer

    ''' <summary>
    ''' No code here relates ControlWidth and ControlHeight to Width and Height, so changing one
    ''' pair leaves the other as it was.
    ''' </summary>
    Friend Property ControlWidth As Integer
        Get
            Return _ControlWidth
        End Get
        Set
            _ControlWidth = Value
        End Set
    End Property
    Private _ControlWidth As Integer
    Friend Property ControlHeight As Integer
        Get
            Return _ControlHeight
        End Get
        Set
            _ControlHeight = Value
        End Set
    End Property
    Private _ControlHeight As Integer
    ''' <summary>
    ''' The list is created once and cannot be replaced, so callers change its contents rather than
    ''' assign a new list.
    ''' </summary>
    Friend ReadOnly Property Columns As New List(Of DataGridViewColumnInfo)

End Class
End Namespace
