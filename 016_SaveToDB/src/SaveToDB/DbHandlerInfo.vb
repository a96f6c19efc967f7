' Describes one event handler attached to a database object: the object's schema, name and column,
' an event name mapped to an event type, and a target-sheet string parsed into an output kind,
' worksheet name, window side and transpose mode. The handler's own DbObjectInfo supplies the
' handler type. That type sets the default output and the menu icons, and it decides the validity
' and parameter-confirmation checks. The TargetOutput getter stores the default it works out the
' first time it is read, so the handler object info should be filled in before then.
' HandlerConnectedObject is built on first use from ConnectionInfo and the handler object info,
' then cached.
Imports Galtario.Core
Imports Galtario.Core.Excel.Connector
Imports Galtario.Data

Namespace SaveToDB
Friend Class DbHandlerInfo
    Implements IDbHandlerInfo

    ''' <summary>
    ''' Connection the handler runs against; while it is Nothing, HandlerQueryObject and
    ''' HandlerConnectedObject both return Nothing.
    ''' </summary>
    Friend ConnectionInfo As DbConnectedObjectInfo = Nothing

    ''' <summary>
    ''' Writes backing fields directly, so the EventName and TargetSheet setters never run and the
    ''' parsed values are taken over as they are instead of being parsed again. The cached connected
    ''' object and LastCommandText are not copied, so the connected object is rebuilt from the
    ''' copied data on first use.
    ''' </summary>
    Friend Sub CopyFrom(ByVal handler As DbHandlerInfo)
        With handler

            ' The connection object is assigned by reference, so both handlers point at the same
            ' instance.
            Me.ConnectionInfo = .ConnectionInfo

            Me.ObjectSchema = .ObjectSchema
            Me.ObjectName = .ObjectName
            Me.ColumnName = .ColumnName

            Me._EventName = .EventName
            Me._EventType = .EventType
            Me._TargetSheet = .TargetSheet
            Me.MenuOrder = .MenuOrder
            Me.EditParameters = .EditParameters

            ' Reading .TargetOutput goes through the source's getter: a Browser output on a
            ' non-web handler arrives here as Popup, and an unset output is resolved from the
            ' source's handler type, and also stored in the source.
            Me._TargetOutput = .TargetOutput
            Me._TargetWorkSheetName = .TargetWorkSheetName
            Me._TargetWindow = .TargetWindow
            Me._TargetTranspose = .TargetTranspose
            ' Fills this instance's own DbObjectInfo instead of sharing the source's, so later
            ' edits to one handler's object info do not reach the other.
            Me._HandlerObjectInfo.CopyFromObjectInfo(.HandlerObjectInfo)

        End With
    End Sub

    Public Property ObjectSchema As String Implements IDbHandlerInfo.ObjectSchema
    Public Property ObjectName As String Implements IDbHandlerInfo.ObjectName
    Public Property ColumnName As String Implements IDbHandlerInfo.ColumnName

    Private _EventName As String
    ''' <summary>
    ''' The setter keeps the raw text but matches it case-insensitively; for example "DoubleClick"
    ''' becomes DOUBLECLICK and maps to DbEventType.DoubleClick, while any unmatched text gives
    ''' Unknown.
    ''' </summary>
    Public Property EventName As String Implements IDbHandlerInfo.EventName
        Get
            Return _EventName
        End Get
        Set(value As String)
            _EventName = value
            Dim tmpVal As String = UCase(value)
            If tmpVal = "CONTEXTMENU" Then
                _EventType = DbEventType.ContextMenu
            ElseIf tmpVal = "DOUBLECLICK" Then
                _EventType = DbEventType.DoubleClick
            ElseIf tmpVal = "CHANGE" Then
                _EventType = DbEventType.Change
            ElseIf tmpVal = "ACTIONS" Then
                _EventType = DbEventType.Actions
            ElseIf tmpVal = "SELECTIONCHANGE" Then
                _EventType = DbEventType.SelectionChange
            Else
                _EventType = DbEventType.Unknown
            End If
        End Set
    End Property

    ''' <summary>
    ''' Changes only through the EventName setter or CopyFrom; it is not settable on its own.
    ''' </summary>
    Private _EventType As DbEventType = DbEventType.Unknown
    Public ReadOnly Property EventType As DbEventType
        Get
            Return _EventType
        End Get
    End Property

    Private _TargetSheet As String
    Public Property TargetSheet As String Implements IDbHandlerInfo.TargetSheet
        Get
            Return _TargetSheet
        End Get
        Set(value As String)
            ' Every assignment resets and reparses all target fields, so the old output, worksheet
            ' name, window and transpose values never survive a new value.
            _TargetSheet = value
            ParseTargetSheet()
        End Set
    End Property

    Public Property MenuOrder As String Implements IDbHandlerInfo.MenuOrder
    Public Property EditParameters As String Implements IDbHandlerInfo.EditParameters

    ''' <summary>
    ''' Confirmation needs a non-separator handler that supports parameters and a connected object
    ''' with at least one parameter. Actions events then confirm unless EditParameters is set to a
    ''' false value; ContextMenu events confirm only when EditParameters is set to a true value; all
    ''' other events never confirm.
    ''' </summary>
    Friend ReadOnly Property IsConfirmParameters As Boolean
        Get
            If HandlerType.IsMenuSeparator Then
                Return False
            End If

            If Not HandlerType.IsParametersSupported Then
                Return False
            End If

            ' Reading HandlerConnectedObject may build and cache the connected object as a side
            ' effect.
            If HandlerConnectedObject Is Nothing _
                OrElse HandlerConnectedObject.Parameters.Count = 0 Then
                Return False
            End If

            If _EventType = DbEventType.Actions Then
                If Not String.IsNullOrEmpty(EditParameters) _
                    AndAlso Not DbSqlHelper.GetBooleanValue(EditParameters) _
                Then
                    Return False
                End If
                Return True
            ElseIf _EventType = DbEventType.ContextMenu Then
                If Not String.IsNullOrEmpty(EditParameters) _
                    AndAlso DbSqlHelper.GetBooleanValue(EditParameters) _
                Then
                    Return True
                End If
            End If

            Return False
        End Get
    End Property

    ''' <summary>
    ''' Change events need a routine, HTTP or code handler, and they reject separators, refresh and
    ''' command handlers. DoubleClick and SelectionChange reject the same three types and a Reload
    ''' output; every other event type passes.
    ''' </summary>
    Friend ReadOnly Property IsCorrect As Boolean
        Get
            Select Case EventType
                Case DbEventType.Change
                    If HandlerType.IsMenuSeparator _
                        OrElse HandlerType.IsRunRefresh _
                        OrElse HandlerType.IsRunCmd _
                        Then
                        Return False
                    End If
                    If Not HandlerType.IsDbRoutine _
                        AndAlso Not HandlerType.IsHttp _
                        AndAlso Not HandlerType.IsDbCode _
                    Then
                        Return False
                    End If
                Case DbEventType.DoubleClick
                    If HandlerType.IsMenuSeparator _
                        OrElse HandlerType.IsRunRefresh _
                        OrElse HandlerType.IsRunCmd _
                        Then
                        Return False
                    End If
                    ' Uses the TargetOutput getter, so an unset output is resolved to its default
                    ' before the Reload test.
                    Select Case Me.TargetOutput
                        Case DbTargetOutput.Reload
                            Return False
                        Case Else
                    End Select
                Case DbEventType.SelectionChange
                    If HandlerType.IsMenuSeparator _
                        OrElse HandlerType.IsRunRefresh _
                        OrElse HandlerType.IsRunCmd _
                        Then
                        Return False
                    End If
                    Select Case Me.TargetOutput
                        Case DbTargetOutput.Reload
                            Return False
                        Case Else
                    End Select
                Case Else
            End Select
            Return True
        End Get
    End Property

    Friend ReadOnly Property IsTaskPane As Boolean
        Get
            ' Reads the backing field, so no default output is worked out and no Browser-to-Popup
            ' substitution happens here.
            Return _TargetOutput = DbTargetOutput.TaskPane
        End Get
    End Property

    ''' <summary>
    ''' Nothing gives the enum's zero value, the state ParseTargetSheet also restores when no
    ''' transpose token is present.
    ''' </summary>
    Private _TargetTranspose As FormGrid.ShowDataMode = Nothing
    Friend Property TargetTranspose As FormGrid.ShowDataMode
        Get
            Return _TargetTranspose
        End Get
        Private Set
            _TargetTranspose = Value
        End Set
    End Property

    Private _TargetOutput As DbTargetOutput = DbTargetOutput.None
    ''' <summary>
    ''' An explicit Browser on a non-web handler is reported as Popup without changing the stored
    ''' value. When nothing was set, the default is derived and stored: HTTP gives Browser,
    ''' separators, macros, commands and refresh give None, and every other type gives Popup. A
    ''' stored None is worked out again on each read.
    ''' </summary>
    Public ReadOnly Property TargetOutput As DbTargetOutput
        Get
            If _TargetOutput = DbTargetOutput.Browser _
                AndAlso Not HandlerType.IsWeb Then
                Return DbTargetOutput.Popup
            End If

            If _TargetOutput <> DbTargetOutput.None Then
                Return _TargetOutput
            End If

            If HandlerType.IsHttp Then
                _TargetOutput = DbTargetOutput.Browser
            ElseIf HandlerType.IsMenuSeparator Then
                _TargetOutput = DbTargetOutput.None
            ElseIf HandlerType.IsRunMacro Then
                _TargetOutput = DbTargetOutput.None
            ElseIf HandlerType.IsRunCmd Then
                _TargetOutput = DbTargetOutput.None
            ElseIf HandlerType.IsRunRefresh Then
                _TargetOutput = DbTargetOutput.None
            Else
                _TargetOutput = DbTargetOutput.Popup
            End If

            Return _TargetOutput
        End Get
    End Property

    Private _TargetWorkSheetName As String
    Public ReadOnly Property TargetWorkSheetName As String
        Get
            Return _TargetWorkSheetName
        End Get
    End Property

    Private _TargetWindow As TableViews.WindowSide = TableViews.WindowSide.None
    Public ReadOnly Property TargetWindow As TableViews.WindowSide
        Get
            Return _TargetWindow
        End Get
    End Property

    ''' <summary>
    ''' Splits on spaces and matches each token case-insensitively; a later token overrides an
    ''' earlier one for the same field, and unrecognised words are joined with single spaces to form
    ''' the worksheet name.
    ''' </summary>
    Private Sub ParseTargetSheet()
        _TargetOutput = DbTargetOutput.None
        _TargetWorkSheetName = Nothing
        _TargetWindow = TableViews.WindowSide.None
        _TargetTranspose = Nothing

        If String.IsNullOrEmpty(_TargetSheet) Then
            Exit Sub
        End If

        Dim wText As String
        ' RemoveEmptyEntries collapses repeated spaces, so "Sales  Data" yields the name "Sales
        ' Data".
        For Each wText In _TargetSheet.Split(New Char() {CChar(" ")}, StringSplitOptions.RemoveEmptyEntries)
            Select Case wText.ToUpperInvariant()
                Case "_POPUP"
                    _TargetOutput = DbTargetOutput.Popup
                Case "_BROWSER"
                    _TargetOutput = DbTargetOutput.Browser
                Case "_RELOAD"
                    _TargetOutput = DbTargetOutput.Reload
                Case "_SAVEAS"
                    _TargetOutput = DbTargetOutput.SaveAs
                Case "_RIGHTWINDOW"
                    _TargetWindow = TableViews.WindowSide.Right
                Case "_LEFTWINDOW"
                    _TargetWindow = TableViews.WindowSide.Left
                Case "_TOPWINDOW"
                    _TargetWindow = TableViews.WindowSide.Top
                Case "_BOTTOMWINDOW"
                    _TargetWindow = TableViews.WindowSide.Bottom
                Case "_TRANSPOSE"
                    _TargetTranspose = FormGrid.ShowDataMode.Transpose
                Case "_TRANSPOSEAUTO"
                    _TargetTranspose = FormGrid.ShowDataMode.TransposeAuto
                Case "_TASKPANE"
                    _TargetOutput = DbTargetOutput.TaskPane
                Case Else
                    ' TrimStart drops the leading space that Nothing & " " & word produces for the
                    ' first word.
                    _TargetWorkSheetName = (_TargetWorkSheetName & " " & wText).TrimStart()
            End Select
        Next

        ' A window token forces Worksheet output even after _POPUP or _BROWSER, and "_NEW" fills
        ' an empty name; for example "_RightWindow" gives output Worksheet, name "_NEW", window
        ' Right. Without a window, a bare name such as "Orders" also becomes Worksheet, while
        ' "_Popup Orders" stays Popup with name "Orders".
        If _TargetWindow <> TableViews.WindowSide.None Then
            _TargetOutput = DbTargetOutput.Worksheet
            If String.IsNullOrEmpty(_TargetWorkSheetName) Then
                _TargetWorkSheetName = "_NEW"
            End If
        ElseIf _TargetOutput = DbTargetOutput.None Then
            If Not String.IsNullOrEmpty(_TargetWorkSheetName) Then
                _TargetOutput = DbTargetOutput.Worksheet
            End If
        End If
    End Sub


    ''' <summary>
    ''' Handler type is checked before output, so refresh, macro and command handlers get a fixed id
    ''' whatever their output; other outputs return 0.
    ''' </summary>
    Public ReadOnly Property FaceID As Integer
        Get
            If HandlerType.IsRunRefresh Then
                Return 1952
            End If

            If HandlerType.IsRunMacro Then
                Return 186
            End If

            If HandlerType.IsRunCmd Then
                Return 156
            End If

            ' Goes through the TargetOutput getter, so a Browser target on a non-web handler gets
            ' the Popup icon.
            Select Case TargetOutput
                Case DbTargetOutput.Worksheet
                    Return 3892
                Case DbTargetOutput.Popup
                    Return 1550
                Case DbTargetOutput.Browser
                    Return 1576
                Case Else
                    Return 0
            End Select
        End Get
    End Property

    ''' <summary>
    ''' Follows the same order of checks as FaceID, returning built-in Office image names and
    ''' Nothing for outputs without an icon.
    ''' </summary>
    Public ReadOnly Property ImageMso As String
        Get
            If HandlerType.IsRunRefresh Then
                Return "RefreshAll"
            End If

            If HandlerType.IsRunMacro Then
                Return "MacroPlay"
            End If

            If HandlerType.IsRunCmd Then
                Return "MailMergeGoToNextRecord"
            End If

            Select Case TargetOutput
                Case DbTargetOutput.Worksheet
                    Return "CreateTable"
                Case DbTargetOutput.Popup
                    Return "ChartShowData"
                Case DbTargetOutput.Browser
                    Return "HyperlinkInsert"
                Case Else
                    Return Nothing
            End Select
        End Get
    End Property
    ''' <summary>
    ''' Created with the instance and never replaced; CopyFrom and the Handler* properties change
    ''' its contents in place.
    ''' </summary>
    Private _HandlerObjectInfo As New DbObjectInfo

    Public ReadOnly Property HandlerObjectInfo As DbObjectInfo
        Get
            Return _HandlerObjectInfo
        End Get
    End Property

    ''' <summary>
    ''' The getter asks the connection's server provider to compose the query object from the stored
    ''' schema and name. The setter passes the text to SetQueryObject, so what is read back depends
    ''' on the provider, not only on the text that was set.
    ''' </summary>
    Public Property HandlerQueryObject As String
        Get
            If ConnectionInfo Is Nothing Then Return Nothing
            With ConnectionInfo.Connection.Provider.Server
                Return .GetQueryObject(_HandlerObjectInfo.ObjectSchema, _HandlerObjectInfo.ObjectName)
            End With
        End Get
        Set(value As String)
            _HandlerObjectInfo.SetQueryObject(value)
        End Set
    End Property

    ''' <summary>
    ''' This and the other Handler* and TranslatedHandler* properties pass straight through to the
    ''' handler object info.
    ''' </summary>
    Public Property HandlerSchema As String Implements IDbHandlerInfo.HandlerSchema
        Get
            Return _HandlerObjectInfo.ObjectSchema
        End Get
        Set(value As String)
            _HandlerObjectInfo.ObjectSchema = value
        End Set
    End Property

    Public Property HandlerName As String Implements IDbHandlerInfo.HandlerName
        Get
            Return _HandlerObjectInfo.ObjectName
        End Get
        Set(value As String)
            _HandlerObjectInfo.ObjectName = value
        End Set
    End Property

    Public Property HandlerCode As String Implements IDbHandlerInfo.HandlerCode
        Get
            Return _HandlerObjectInfo.ObjectCode
        End Get
        Set(value As String)
            _HandlerObjectInfo.ObjectCode = value
        End Set
    End Property

    Public Property TranslatedHandlerName As String Implements IDbHandlerInfo.TranslatedHandlerName
        Get
            Return _HandlerObjectInfo.TranslatedName
        End Get
        Set(value As String)
            _HandlerObjectInfo.TranslatedName = value
        End Set
    End Property

    Public Property TranslatedHandlerDescription As String Implements IDbHandlerInfo.TranslatedHandlerDescription
        Get
            Return _HandlerObjectInfo.TranslatedDescription
        End Get
        Set(value As String)
            _HandlerObjectInfo.TranslatedDescription = value
        End Set
    End Property

    Public Property TranslatedHandlerComment As String Implements IDbHandlerInfo.TranslatedHandlerComment
        Get
            Return _HandlerObjectInfo.TranslatedComment
        End Get
        Set(value As String)
            _HandlerObjectInfo.TranslatedComment = value
        End Set
    End Property

    ''' <summary>
    ''' Drives the default output, the icons and the validity and confirmation checks, so changing
    ''' the object info changes all of them.
    ''' </summary>
    Public ReadOnly Property HandlerType As DbObjectType Implements IDbHandlerInfo.HandlerType
        Get
            Return _HandlerObjectInfo.ObjectType
        End Get
    End Property

    Private _LastCommandText As String
    Friend Property LastCommandText As String
        Get
            Return _LastCommandText
        End Get
        Set(value As String)
            _LastCommandText = value
        End Set
    End Property
    ''' <summary>
    ''' Once built, it is never reset here, so later changes to ConnectionInfo or the handler object
    ''' info do not rebuild it. A Nothing result is not cached, so creation is tried again on the
    ''' next read.
    ''' </summary>
    Private _HandlerConnectedObject As DbConnectedObjectInfo
    Friend ReadOnly Property HandlerConnectedObject As DbConnectedObjectInfo
        Get
            If _HandlerConnectedObject Is Nothing Then
                _HandlerConnectedObject = CreateHandlerConnectedObject()
            End If
            Return _HandlerConnectedObject
        End Get
    End Property

    ''' <summary>
    ''' Builds a connected object on the same workbook with the connection's Excel connection string
    ''' and the handler's object info. It shares the query list and sets QueryLocked and AutoLoad.
    ''' </summary>
    Private Function CreateHandlerConnectedObject() As DbConnectedObjectInfo
        If ConnectionInfo Is Nothing Then
            Return Nothing
        End If

        ' Reading HandlerQueryObject asks the server provider to compose the name, so an empty
        ' schema and name can still give a non-empty result, depending on the provider.
        If String.IsNullOrEmpty(HandlerQueryObject) Then
            Return Nothing
        End If

        Dim retInfo As New DbConnectedObjectInfo(ConnectionInfo.DbWorkbook)
        With retInfo
            With .Connection
                .ExcelConnectionString = ConnectionInfo.Connection.ExcelConnectionString
            End With
            .CopyFromObjectInfo(_HandlerObjectInfo)

            .QueryList = ConnectionInfo.QueryList

            .QueryLocked = True
            .AutoLoad = True
        End With

        Return retInfo
    End Function

    ''' <summary>
    ''' Values produced by the EventName setter; Unknown covers any text that is not matched.
    ''' </summary>
    Friend Enum DbEventType As Integer
        Unknown
        Change
        ContextMenu
        DoubleClick
        SelectionChange
        Actions
    End Enum

    ''' <summary>
    ''' None marks an output that was not chosen by ParseTargetSheet; the TargetOutput getter
    ''' replaces it with a default that depends on the handler type.
    ''' </summary>
    Friend Enum DbTargetOutput As Integer
        None
        Worksheet
        Popup
        Browser
        Reload
        SaveAs
        TaskPane
    End Enum
End Class

End Namespace
