Option Strict On
Option Explicit On
Imports System.Windows.Forms
Imports System.Drawing
Namespace Global.Galtario.Core

#Region "Class FormService"
Public NotInheritable Class FormService

    Private Sub New()
    End Sub

    ''' <summary>
    ''' Setzt die Ausrichtung der Textboxinhalte anhand des ersten nicht-null
    ''' Wertes der ersten drei Zeilen (maximal).
    ''' </summary>
    ''' <param name="table"></param>
    Public Shared Sub SetDataGridViewAlignment(ByVal table As DataGridView)
        If table Is Nothing Then Return
        ' The value type is taken from at most 3 rows, and the decimal places are counted over
        ' at most 10 rows. checkLenRows is never below checkRows, so both loops index existing
        ' rows.
        Dim checkRows As Integer = If(table.Rows.Count > 3, 3, table.Rows.Count)
        Dim checkLenRows As Integer = If(table.Rows.Count > 10, 10, table.Rows.Count)
        If checkRows = 0 Then Return

        Dim value As Object
        For Each col As DataGridViewColumn In table.Columns
            If TypeOf col Is DataGridViewTextBoxColumn Then
                value = Nothing
                For rowIndex As Integer = 0 To checkRows - 1
                    value = table.Rows(rowIndex).Cells(col.Name).Value
                    ' The search for a type sample skips both Nothing and DBNull.
                    If value IsNot Nothing AndAlso Not (TypeOf value Is System.DBNull) Then Exit For
                Next

                If value IsNot Nothing AndAlso Not (TypeOf value Is System.DBNull) Then
                    ' The match is on the full type name string. Integer, Decimal and other
                    ' numeric types fall into Case Else and are right aligned without a
                    ' format.
                    Select Case value.GetType().ToString()
                        Case "System.String", "System.Char", "System.DateTime", "System.Boolean"
                            ' non numeric values are aligned left
                        Case "System.Double"
                            col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                            Dim decimalPlaces As Integer = 0
                            Dim str As String
                            For rowIndex As Integer = 0 To checkLenRows - 1
                                value = table.Rows(rowIndex).Cells(col.Name).Value
                                If value Is Nothing Then Continue For

                                ' The invariant culture makes "." the decimal separator
                                ' whatever the user's locale. A value printed in exponent
                                ' form, such as 1E-05, has no "." and counts as 0 places.
                                str = Convert.ToString(value, System.Globalization.CultureInfo.InvariantCulture)
                                If str.IndexOf("."c) > 0 AndAlso decimalPlaces < str.Length - str.IndexOf("."c) - 1 Then
                                    decimalPlaces = str.Length - str.IndexOf("."c) - 1
                                End If
                            Next

                            ' Nur 2 Nachkommastellen: Formatierung sichern
                            If decimalPlaces = 2 Then
                                col.DefaultCellStyle.Format = "f2"
                            End If
                        Case Else
                            col.DefaultCellStyle.Alignment = DataGridViewContentAlignment.MiddleRight
                    End Select
                End If
            End If
        Next col
    End Sub ' SetDataGridViewAlignment

    ''' <summary>
    ''' The default AutoSizeMode option for a DataGridView is AllCells. If any column within
    ''' the grid has autosizing enabled and the total of the column widths is less than the
    ''' client area of the grid, the autosizing columns expand proportionately to fill the
    ''' available space.
    ''' 
    ''' A column is autosized only if its AutoSizeMode is set to AllCells, AllCellsExceptHeader,
    ''' DisplayedCells, or DisplayedCellsExceptHeader. Setting its AutoSizeMode to any other value,
    ''' including NotSet, will prevent the proportional resizing of the column when you call any
    ''' automatic width-adjustment method such as AutoResizeColumn(Int32) or AutoResizeColumns().
    ''' 
    ''' This method sets the column which would be the largest to fill to enable autoadjusting of other columns.
    ''' </summary>
    ''' <param name="form">current form, can't be null</param>
    ''' <param name="table">current grid, can't be null</param>
    Public Shared Sub ResizeDataGridViewColumns(ByVal form As Form, ByVal table As DataGridView)
        If form Is Nothing OrElse table Is Nothing Then Return

        table.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

        Dim anyAutoFill As Boolean = False
        Dim maxWidth As Integer = 0
        Dim maxWidthColumn As Integer = 0
        For i As Integer = 0 To table.ColumnCount - 1
            ' GetPreferredWidth with fixedHeight True measures for the current row heights. On
            ' equal widths the first such column stays the widest, because the comparison is
            ' strict.
            Dim w As Integer = table.Columns(i).GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, True)
            If w > maxWidth Then
                maxWidth = w
                maxWidthColumn = i
            End If

            ' Columns of at least 150 pixels share the remaining grid width. Narrower columns
            ' keep their content width.
            If w >= 150 Then
                table.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                anyAutoFill = True
            Else
                table.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            End If
        Next

        ' No column wider than 150 pixels
        If Not anyAutoFill Then
            table.Columns(maxWidthColumn).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        End If
    End Sub

    ''' <summary>
    ''' Resize the form according to the grid width and adapt the column width to columns
    ''' See <c>ResizeDataGridViewColumns</c>
    ''' </summary>
    ''' <param name="form">current form</param>
    ''' <param name="table">current grid</param>
    Public Shared Sub ResizeFormAndDataGridViewColumns(ByVal form As Form, ByVal table As DataGridView)
        If form Is Nothing OrElse table Is Nothing OrElse table.ColumnCount = 0 Then Return

        table.AutoSizeColumnsMode = DataGridViewAutoSizeColumnsMode.AllCells

        ' Formular anpassen: Breite und Höhe

        ' 1. Breite
        Dim addWidth As Integer = form.Width - table.Width

        Dim maxWidth As Integer = 0
        Dim maxWidthColumn As Integer = 0
        For i As Integer = 0 To table.ColumnCount - 1
            ' Every column is reset to AllCells first, so that only the columns chosen below
            ' fill.
            table.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.AllCells
            Dim w As Integer = table.Columns(i).GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, True)
            If w > maxWidth Then
                maxWidth = w
                maxWidthColumn = i
            End If
            addWidth += w
        Next

        ' 2. Höhe
        Dim workArea As Rectangle = Screen.PrimaryScreen.WorkingArea
        ' The form height outside the grid, plus the grid's preferred height, gives the height
        ' needed to show all rows. It is capped at 100 pixels below the working area.
        Dim addHeight As Integer = form.Height - table.Height +
                       table.PreferredSize.Height
        If addHeight < workArea.Height - 100 Then
            form.Height = addHeight
        Else
            form.Height = workArea.Height - 100
        End If

        If addWidth < workArea.Width - 100 Then
            form.Width = addWidth

            ' Everything fits, so the widest column takes up any leftover space.
            table.Columns(maxWidthColumn).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
        Else
            form.Width = workArea.Width - 100

            ' If wider then set all wider than 150 to fill
            Dim anyAutoFill As Boolean = False
            For i As Integer = 0 To table.ColumnCount - 1
                ' The form is capped in width, so every column of 150 pixels or more shares
                ' the space. If there is none, the widest column fills alone.
                If table.Columns(i).GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, True) >= 150 Then
                    table.Columns(i).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
                    anyAutoFill = True
                End If
            Next
            If Not anyAutoFill Then
                table.Columns(maxWidthColumn).AutoSizeMode = DataGridViewAutoSizeColumnMode.Fill
            End If
        End If
        CenterIfNotVisible(form)
    End Sub

    ''' <summary>
    ''' Resize the form according to the grid width and height calculated beginning with 5
    ''' pixel frame (left, top, right and bottom).
    ''' The width includes the pixel width of the grid's columns. The height includes the preferred
    ''' height of the grid and the form's initial height.
    ''' </summary>
    ''' <param name="form">current form</param>
    ''' <param name="table">current grid</param>
    Public Shared Sub ResizeFormByDataGridView(ByVal form As Form, ByVal table As DataGridView)
        ResizeFormByDataGridView(form, table, 0)
    End Sub

    ''' <summary>
    ''' Resize the form according to the grid width and height calculated beginning with 5
    ''' pixel frame (left, top, right and bottom).
    ''' The width includes the pixel width of the grid's columns. The height includes the preferred
    ''' height of the grid and the form's initial height.
    ''' </summary>
    ''' <param name="form">current form</param>
    ''' <param name="table">current grid</param>
    ''' <param name="maxRows">maximum displayed rows, Zero for all</param>
    Public Shared Sub ResizeFormByDataGridView(ByVal form As Form, ByVal table As DataGridView, ByVal maxRows As Integer)
        If form Is Nothing OrElse table Is Nothing Then Return

        Dim extendHeight As Integer = table.PreferredSize.Height
        Dim extendWidth As Integer = 5  ' left edge space

        ' Adopt height to the maximum number of rows
        If maxRows > 0 AndAlso table.RowCount > maxRows Then
            ' This assumes every row has the height and divider of row 0. Example: 50 rows,
            ' maxRows 20 and 22 pixel rows give 50 minus 20, times 22, which is 660 pixels
            ' less.
            extendHeight -= (table.RowCount - maxRows) * (table.Rows(0).Height +
                table.Rows(0).DividerHeight)
            ' The hidden rows bring a vertical scrollbar, and these 15 pixels make room for
            ' it.
            extendWidth += 15  ' scrollbar width
        End If
        ' The form only grows here and is never shrunk to the grid.
        If extendHeight > table.Height Then
            form.Height += extendHeight - table.Height
        End If

        ' width
        Dim w As Integer
        For Each column As DataGridViewColumn In table.Columns
            If column.Visible Then
                w = column.GetPreferredWidth(DataGridViewAutoSizeColumnMode.AllCells, True)
                If w < column.MinimumWidth Then
                    w = column.MinimumWidth
                End If
                extendWidth += w
            End If
        Next
        ' PreferredSize.Width also covers row headers and borders. When the column sum falls
        ' short of it but still exceeds the current width, the preferred width is used.
        If extendWidth < table.PreferredSize.Width AndAlso extendWidth > table.Width Then
            extendWidth = table.PreferredSize.Width
        End If
        If extendWidth > table.Width Then
            ' Set the width of the form to the required width
            ' (i.e. the width of the grid + difference from
            ' the form width to the DataGridView width  i.e. frame)
            form.Width += extendWidth - table.Width
        End If

        table.AutoResizeColumns()

        ' The size is capped first, so that CenterIfNotVisible then sees a form smaller than
        ' the working area and can center it.
        FitToScreen(form)
        CenterIfNotVisible(form)

    End Sub

    ' Form on screen, 100 pixel less than screen size
    Friend Shared Sub FitToScreen(ByVal form As Form)
        ' Only the primary screen is used, whichever screen shows the form. Height loses 100
        ' pixels and the top is 50 pixels down, which centers the form vertically. Example: a
        ' 1040 working area gives a 940 pixel form at top 50. Width loses 200 pixels with a
        ' 100 pixel left offset.
        If form.Height > Screen.PrimaryScreen.WorkingArea.Height - 100 Then
            form.Height = Screen.PrimaryScreen.WorkingArea.Height - 100
            form.Top = Screen.PrimaryScreen.WorkingArea.Top + 50
        End If
        If form.Width > Screen.PrimaryScreen.WorkingArea.Width - 200 Then
            form.Width = Screen.PrimaryScreen.WorkingArea.Width - 200
            form.Left = Screen.PrimaryScreen.WorkingArea.Left + 100
        End If
    End Sub

    ' Center form if not visible
    Friend Shared Sub CenterIfNotVisible(ByVal form As Form)
        Dim wa As Rectangle = Screen.PrimaryScreen.WorkingArea
        ' The form is moved only when it sticks out past the bottom or right edge and still
        ' fits. Example: a working area of height 1040 and a form of 800 give top = wa.Top +
        ' 120.
        If form.Bottom > wa.Bottom AndAlso
           form.Height < wa.Height Then form.Top = wa.Top + (wa.Height - form.Height) \ 2
        If form.Right > wa.Right AndAlso
           form.Width < wa.Width Then form.Left = wa.Left + (wa.Width - form.Width) \ 2
    End Sub

    ''' <summary>
    ''' Readonly CheckBoxCell as a checked check box or unchecked check box
    ''' </summary>
    ''' <param name="e">Parameter from the CellPainting event function</param>
    ''' <param name="renderWithVisualStyles">Use CheckBoxRenderer (True) or
    ''' manual draw(False)</param>
    ''' <param name="checked">True for checked check box, 
    ''' False for unchecked check box</param>
    Public Shared Sub DrawReadOnlyCheckBox(ByVal e As DataGridViewCellPaintingEventArgs,
           ByVal renderWithVisualStyles As Boolean, ByVal checked As Boolean)
        If e Is Nothing Then Return

        If renderWithVisualStyles Then
            ' True also paints the selection background, so a selected cell keeps its
            ' highlight behind the box.
            e.PaintBackground(e.ClipBounds, True)
            ' The box sits at a fixed 5, 4 offset from the cell corner and is not centered.
            Dim pos As New Point(e.CellBounds.X + 5, e.CellBounds.Y + 4)
            If checked Then
                ' The disabled states make the box look read-only.
                CheckBoxRenderer.DrawCheckBox(e.Graphics, pos,
                                              VisualStyles.CheckBoxState.CheckedDisabled)
            Else
                CheckBoxRenderer.DrawCheckBox(e.Graphics, pos,
                                                VisualStyles.CheckBoxState.UncheckedDisabled)
            End If
            ' Handled stops the default painting from drawing over the box. With
            ' renderWithVisualStyles False nothing is set, and the default cell painting
            ' applies.
            e.Handled = True
        End If
    End Sub
End Class

#End Region

#Region "Class FormSettings"

''' <summary>
''' Store window state, size, location and column width of width in local app settings file
''' Per form/dialog is stored in one section named as the form's name.
''' </summary>
Public Class FormSettings
    Inherits System.Configuration.ApplicationSettingsBase

    Private DefaultProvider As New System.Configuration.LocalFileSettingsProvider

    Public Shared ReadOnly Property [Default]() As FormSettings
        Get
            Return DefaultInstance
        End Get
    End Property
    ''' <summary>
    ''' Synchronized wraps the single shared instance for access from more than one thread.
    ''' </summary>
    Private Shared DefaultInstance As FormSettings =
             CType(Synchronized(New FormSettings), FormSettings)

    Private Sub New()
        MyBase.New()
        Me.DefaultProvider.Initialize("LocalFileSettingsProvider",
                                      New Collections.Specialized.NameValueCollection)
        ' Properties are registered against this provider, so it must be in the Providers
        ' collection.
        Me.Providers.Add(Me.DefaultProvider)
    End Sub

    ''' <summary>
    ''' Register a property in the app settings file 
    ''' </summary>
    ''' <param name="propertyName">the name of a form property</param>
    ''' <param name="propertyType"></param>
    ''' <param name="defaultValue"></param>
    Private Shared Sub RegisterSettingsProperty(
                       ByVal propertyName As String,
                       ByVal propertyType As Type,
                       ByVal defaultValue As String)
        ' Properties live on the one shared instance and are not tied to SettingsKey, so a
        ' name is registered only once for all forms. The default value from that first
        ' registration stays in effect, even if a later call passes a different default.
        If [Default].Properties(propertyName) Is Nothing Then
            Dim provider As System.Configuration.SettingsProvider =
                            [Default].DefaultProvider
            Dim attr As New System.Configuration.SettingsAttributeDictionary
            ' User scope makes the value writable and stores it per user. The local file
            ' provider does not write application-scoped settings.
            Dim scope As System.Configuration.SettingAttribute =
                                    New System.Configuration.UserScopedSettingAttribute
            attr.Add(scope.TypeId, scope)
            Dim p As New System.Configuration.SettingsProperty(
                        propertyName, propertyType, provider,
                        False, defaultValue,
                        System.Configuration.SettingsSerializeAs.String,
                        attr, True, True)
            [Default].Properties.Add(p)
        End If
    End Sub
    ''' <summary>
    ''' Set the property in the app settings file if the property is registered
    ''' </summary>
    ''' <param name="propertyName"></param>
    ''' <param name="value"></param>
    Private Shared Sub SaveSettingsProperty(ByVal propertyName As String, ByVal value As Object)
        If [Default].Properties(propertyName) IsNot Nothing Then
            [Default].Item(propertyName) = value
        End If
    End Sub

    Public Shared Function LoadFormProperty(ByVal form As Form,
                        ByVal propertyName As String,
                        ByVal propertyType As Type,
                        ByVal defaultValue As String) As Object
        ' Returns Nothing when there is no form, and also on any argument or configuration
        ' error, so callers must handle Nothing.
        If form Is Nothing Then Return Nothing

        Try
            ' Every open instance of one form class shares the same settings section. So does
            ' any other form class with the same simple type name in another namespace.
            [Default].SettingsKey = form.GetType().Name
            RegisterSettingsProperty(propertyName, propertyType, defaultValue)
            ' Reload discards the cached values so that Item is read for the key just set and
            ' includes the property just registered.
            [Default].Reload()
            Return [Default].Item(propertyName)
        Catch ex As ArgumentException
            ' need to do nothing meaningful
        Catch ex As System.Configuration.ConfigurationException
            ' need to do nothing meaningful
        End Try
        Return Nothing
    End Function
    Public Shared Sub SaveFormProperty(ByVal form As Form,
                        ByVal propertyName As String,
                        ByVal propertyType As Type,
                        ByVal value As Object)
        If form Is Nothing Then Return
        Try
            [Default].SettingsKey = form.GetType().Name
            ' The value's string is used as the default only when the property is not
            ' registered yet.
            RegisterSettingsProperty(propertyName, propertyType,
                                     If(value Is Nothing, "", value.ToString()))
            SaveSettingsProperty(propertyName, value)
        Catch ex As ArgumentException
            ' need to do nothing meaningful
        Catch ex As System.Configuration.ConfigurationException
            ' Configuration errors while saving are shown to the user, while argument errors
            ' are ignored.
            MsgBox(ex.Message)
        End Try
    End Sub

    Private Shared Sub SetFormSizeAndLocation(ByVal f As Form,
                  ByVal location As Point, ByVal size As Size)
        ' A zero size is the registered default "0, 0" and means nothing was stored yet, so
        ' the form keeps its designer bounds. The size is capped to the working area of the
        ' screen nearest the stored location, but the location itself is used unchanged.
        ' Example: a stored 2000 x 900 on a 1920 x 1040 working area becomes 1920 x 900.
        If size.Width <> 0 AndAlso size.Height <> 0 Then
            Dim screenRect As Drawing.Rectangle = Screen.FromPoint(location).WorkingArea
            size.Width = Math.Min(size.Width, screenRect.Width)
            size.Height = Math.Min(size.Height, screenRect.Height)
            f.Location = location
            f.Size = size
        End If
    End Sub

    Public Shared Sub LoadFormState(ByVal form As Form)
        If form Is Nothing Then Return
        Try
            [Default].SettingsKey = form.GetType().Name
            RegisterSettingsProperty("WindowState", GetType(FormWindowState),
                                     FormWindowState.Normal.ToString)
            RegisterSettingsProperty("Location", GetType(Point), "0, 0")
            RegisterSettingsProperty("Size", GetType(Size), "0, 0")
            [Default].Reload()

            ' Normal is 0, so any other stored state, including Minimized, restores as
            ' Maximized.
            If CInt([Default].Item("WindowState")) <> 0 Then
                form.WindowState = FormWindowState.Maximized
            Else
                form.WindowState = FormWindowState.Normal
                Dim location As Point = CType([Default].Item("Location"), Point)
                Dim size As Size = CType([Default].Item("Size"), Size)
                SetFormSizeAndLocation(form, location, size)
            End If

            For Each ctrl As Control In form.Controls
                LoadControl(ctrl)
            Next ctrl
        Catch ex As ArgumentException
            ' need to do nothing meaningful
        Catch ex As System.Configuration.ConfigurationException
            ' need to do nothing meaningful
        End Try
    End Sub

    Public Shared Sub SaveFormState(ByVal form As Form)
        If form Is Nothing Then Return
        Try
            [Default].SettingsKey = form.GetType().Name
            SaveSettingsProperty("WindowState", form.WindowState)
            ' Bounds are saved only in the Normal state, so maximizing a window never
            ' overwrites its last normal location and size.
            If form.WindowState = FormWindowState.Normal Then
                SaveSettingsProperty("Location", form.Location)
                SaveSettingsProperty("Size", form.Size)
            End If
            ' This save persists the form's own state before the controls are visited, so it
            ' is kept even if a control save then throws.
            [Default].Save()

            For Each ctrl As Control In form.Controls
                SaveControl(ctrl)
            Next ctrl
            [Default].Save()
        Catch ex As ArgumentException
            ' need to do nothing meaningful
        Catch ex As System.Configuration.ConfigurationException
            MsgBox(ex.Message)
        End Try
    End Sub

    Friend Shared Sub LoadControl(ByVal ctrl As Control)
        ' The match is on the exact type name, so a subclass of SplitContainer or DataGridView
        ' is not restored itself. Its children are still visited below.
        Select Case ctrl.GetType().ToString()
            Case GetType(SplitContainer).ToString()
                LoadControl(CType(ctrl, SplitContainer))
            Case GetType(DataGridView).ToString()
                LoadControl(CType(ctrl, DataGridView))
            Case Else
        End Select

        For Each child As Control In ctrl.Controls
            LoadControl(child)
        Next child
    End Sub

    Friend Shared Sub SaveControl(ByVal ctrl As Control)
        Select Case ctrl.GetType().ToString()
            Case GetType(SplitContainer).ToString()
                SaveControl(CType(ctrl, SplitContainer))
            Case GetType(DataGridView).ToString()
                SaveControl(CType(ctrl, DataGridView))
            Case Else
        End Select

        For Each child As Control In ctrl.Controls
            SaveControl(child)
        Next child
    End Sub

    Friend Shared Sub LoadControl(ByVal ctrl As SplitContainer)
        ' The key is the control name plus the property name. Control names must therefore be
        ' unique within the form, wherever they sit in the hierarchy. The current distance is
        ' the default, so on the first run the designer value is kept.
        RegisterSettingsProperty(ctrl.Name & ".SplitterDistance",
             ctrl.SplitterDistance.GetType(), ctrl.SplitterDistance.ToString(
                                  System.Globalization.CultureInfo.InvariantCulture))
        [Default].Reload()
        ctrl.SplitterDistance = CType([Default].Item(ctrl.Name & ".SplitterDistance"), Integer)
    End Sub

    Friend Shared Sub SaveControl(ByVal ctrl As SplitContainer)
        RegisterSettingsProperty(ctrl.Name & ".SplitterDistance",
                        ctrl.SplitterDistance.GetType(), ctrl.SplitterDistance.ToString(
                                            System.Globalization.CultureInfo.InvariantCulture))

        SaveSettingsProperty(ctrl.Name & ".SplitterDistance", ctrl.SplitterDistance)
    End Sub

    Friend Shared Sub LoadControl(ByVal ctrl As DataGridView)
        ' All width properties are registered first so that one Reload reads them together.
        For Each column As DataGridViewColumn In ctrl.Columns
            Dim resizing As DataGridViewAutoSizeColumnMode = column.AutoSizeMode
            If resizing = DataGridViewAutoSizeColumnMode.None OrElse
                resizing = DataGridViewAutoSizeColumnMode.NotSet Then
                RegisterSettingsProperty(ctrl.Name & "." & column.Name & ".Width",
                    column.Width.GetType(), column.Width.ToString(
                                         System.Globalization.CultureInfo.InvariantCulture))
            End If
        Next column
        [Default].Reload()

        For Each column As DataGridViewColumn In ctrl.Columns
            ' Only user-resizable columns without autosizing get a stored width. Applying a
            ' width to an autosized column would fight its AutoSizeMode.
            If column.Resizable <> DataGridViewTriState.False Then
                Dim resizing As DataGridViewAutoSizeColumnMode = column.AutoSizeMode
                If resizing = DataGridViewAutoSizeColumnMode.None OrElse
                    resizing = DataGridViewAutoSizeColumnMode.NotSet Then
                    column.Width = CType([Default].Item(ctrl.Name & "." & column.Name & ".Width"),
                                         Integer)
                End If
            End If
        Next column
    End Sub

    Friend Shared Sub SaveControl(ByVal ctrl As DataGridView)
        For Each column As DataGridViewColumn In ctrl.Columns
            If column.Resizable <> DataGridViewTriState.False Then
                Dim resizing As DataGridViewAutoSizeColumnMode = column.AutoSizeMode
                If resizing = DataGridViewAutoSizeColumnMode.None OrElse
                    resizing = DataGridViewAutoSizeColumnMode.NotSet Then
                    RegisterSettingsProperty(ctrl.Name & "." & column.Name & ".Width",
                        column.Width.GetType(), column.Width.ToString(
                                             System.Globalization.CultureInfo.InvariantCulture))
                    SaveSettingsProperty(ctrl.Name & "." & column.Name & ".Width", column.Width)
                End If
            End If
        Next column
    End Sub
End Class
#End Region

#Region "Class AppHelp"
Public NotInheritable Class AppHelp

    Private Sub New()
    End Sub

    Private Shared _HelpFile As String = Nothing
    Friend Shared Property HelpFile() As String
        Get
            Return _HelpFile
        End Get
        Set(ByVal value As String)
            _HelpFile = value
        End Set
    End Property

    ''' <summary>
    ''' Search the language independent part of the helpfile, search for specific language at run time.
    ''' </summary>
    ''' <param name="path">Search path</param>
    ''' <param name="baseFileName">Part of file name to help file</param>
    ''' <param name="cultureInfo">Culture of request</param>
    ''' <remarks>
    ''' Call this method at application start to load the help file for your application. If the parameter baseFileName
    ''' contains the extension "chm", this extension is removed.
    ''' </remarks>
    Public Shared Sub Load(ByVal path As String, ByVal baseFileName As String,
                           ByVal cultureInfo As Globalization.CultureInfo)
        ' HelpFile becomes Nothing when no file is found, and ShowHelp then does nothing.
        HelpFile = FindHelpFile(path, baseFileName, cultureInfo)
    End Sub

    ''' <summary>
    ''' Search for the language independent part of the helpfile, search for specific language at run time.
    ''' </summary>
    ''' <param name="path">Search path</param>
    ''' <param name="baseFileName">Part of file name to help file</param>
    ''' <param name="cultureInfo">Culture of request</param>
    ''' <returns>The full qualified file name (path + "\" + name + ext) or Nothing on error</returns>
    ''' <remarks>
    ''' Call this method at application start to load the help file for your application. If the parameter baseFileName 
    ''' contains the extension "chm", this extension is removed.
    ''' 
    ''' The help file name is:
    ''' path + "\" + [Trimmed baseFileName] - + [language id 
    ''' 2 letter ISO] cultureInfo + ".chm"
    ''' 
    ''' The search order for the help file is:
    ''' <list type="bullet">
    '''    <item>Search start with path\help</item>
    '''    <item>Followed by search with path</item>
    '''    <item>The search steps with language set (-de, _de, -fr, _fr)...</item>
    '''    <item>The search steps with name + ".chm" and path</item>
    ''' </list>
    ''' 
    ''' The search stops at the first found help file and then the file's path is returned. If no file is found,
    ''' <c>Nothing</c> is returned.
    ''' </remarks>
    Public Shared Function FindHelpFile(ByVal path As String,
                                        ByVal baseFileName As String,
                                        ByVal cultureInfo As System.Globalization.CultureInfo) As String
        If String.IsNullOrEmpty(baseFileName) Then Return Nothing
        ' A missing culture falls back to English.
        If cultureInfo Is Nothing Then cultureInfo = New System.Globalization.CultureInfo("en-US")
        If baseFileName.EndsWith(".chm", StringComparison.OrdinalIgnoreCase) Then
            baseFileName = baseFileName.Substring(0, baseFileName.Length - 4)
        End If

        Dim searchPath As New List(Of String)
        ' For English the language pass is skipped, so the "-en" and "_en" names are not tried
        ' twice.
        If cultureInfo.TwoLetterISOLanguageName <> "en" Then
            searchPath.AddRange(New String() {"-" & cultureInfo.TwoLetterISOLanguageName,
                                              "_" & cultureInfo.TwoLetterISOLanguageName})
        End If
        searchPath.AddRange(New String() {"-en", "_en", ""})  ' Allways tiny "-en" or "_en" or all plain

        ' Example: base "Manual.chm" in path p with culture de-DE tries, in order,
        ' p\help\Manual-de.chm, Manual_de.chm, Manual-en.chm, Manual_en.chm and Manual.chm,
        ' then the same five names in p. The first that exists is returned.
        Dim pathList As String() = New String() {path & "\help", path}
        For Each pathItem As String In pathList
            ' Seach for help files in possible language suffixes using the .chm extension
            For Each language As String In searchPath
                If IO.File.Exists(pathItem & "\" & baseFileName & language & ".chm") Then
                    Return pathItem & "\" & baseFileName & language & ".chm"
                End If
            Next
        Next

        ' No such file found
        Return Nothing
    End Function

    Public Shared Sub ShowHelp(ByVal parent As Control,
                        ByVal command As HelpNavigator,
                        ByVal parameter As Object)
        ' Nothing happens when Load has not run or found no file.
        If Not String.IsNullOrEmpty(HelpFile) Then
            Windows.Forms.Help.ShowHelp(parent, HelpFile, command, parameter)
        End If
    End Sub
End Class
#End Region
End Namespace
