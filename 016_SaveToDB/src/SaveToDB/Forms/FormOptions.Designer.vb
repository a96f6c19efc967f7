Namespace SaveToDB.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormOptions
    Inherits System.Windows.Forms.Form

    'Форма переопределяет dispose для очистки списка компонентов.
    <System.Diagnostics.DebuggerNonUserCode()> _
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Является обязательной для конструктора форм Windows Forms
    Private components As System.ComponentModel.IContainer

    'Примечание: следующая процедура является обязательной для конструктора форм Windows Forms
    'Для ее изменения используйте конструктор форм Windows Form.  
    'Не изменяйте ее в редакторе исходного кода.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.TabPageCommonOptions = New System.Windows.Forms.TabPage()
        Me.CheckBoxGenerateSingleLineSQL = New System.Windows.Forms.CheckBox()
        Me.TextBoxCommandTimeout = New System.Windows.Forms.TextBox()
        Me.LabelGroupConnectionOptions = New System.Windows.Forms.Label()
        Me.LabelCommandTimeout = New System.Windows.Forms.Label()
        Me.LabelConnectionTimeout = New System.Windows.Forms.Label()
        Me.TextBoxConnectionTimeout = New System.Windows.Forms.TextBox()
        Me.LabelWorkbookDataLanguage = New System.Windows.Forms.Label()
        Me.LabelGroupLanguages = New System.Windows.Forms.Label()
        Me.ComboBoxDefaultDataLanguage = New System.Windows.Forms.ComboBox()
        Me.ComboBoxWorkbookDataLanguage = New System.Windows.Forms.ComboBox()
        Me.ComboBoxDisplayLanguage = New System.Windows.Forms.ComboBox()
        Me.LabelDefaultDataLanguage = New System.Windows.Forms.Label()
        Me.LabelDisplayLanguage = New System.Windows.Forms.Label()
        Me.TabPageFeatureOptions = New System.Windows.Forms.TabPage()
        Me.CheckBoxPivotTableDoubleClick = New System.Windows.Forms.CheckBox()
        Me.LabelGroupAdvancedFeatures = New System.Windows.Forms.Label()
        Me.LabelGroupWindows = New System.Windows.Forms.Label()
        Me.LabelGroupTableViewsRibbon = New System.Windows.Forms.Label()
        Me.CheckBoxAutoOpenLastFile = New System.Windows.Forms.CheckBox()
        Me.CheckBoxAutoFilterRow = New System.Windows.Forms.CheckBox()
        Me.CheckBoxDoubleClickCalendar = New System.Windows.Forms.CheckBox()
        Me.CheckBoxAutoHideTaskbarMdiWindows = New System.Windows.Forms.CheckBox()
        Me.CheckBoxAutoArrangeWindows = New System.Windows.Forms.CheckBox()
        Me.CheckBoxAutoActivateTableRelatedWindows = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowTableViewsContextMenu = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowTableViewsUrlMenu = New System.Windows.Forms.CheckBox()
        Me.TabPageTabPageRibbonOptions = New System.Windows.Forms.TabPage()
        Me.CheckBoxShowTableViewsAtDesignTab = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowTableViewsAtViewTab = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowTableViewsAtDataTab = New System.Windows.Forms.CheckBox()
        Me.CheckBoxShowInfoGroup = New System.Windows.Forms.CheckBox()
        Me.LabelGroupRibbonOptions = New System.Windows.Forms.Label()
        Me.TextBoxParameterHistoryLimit = New System.Windows.Forms.TextBox()
        Me.LabelParameterHistoryLimit = New System.Windows.Forms.Label()
        Me.TabPageDeveloperOptions = New System.Windows.Forms.TabPage()
        Me.ButtonCleanImageCache = New System.Windows.Forms.Button()
        Me.ButtonOpenHomeDirectory = New System.Windows.Forms.Button()
        Me.LabelGroupOtherOptions = New System.Windows.Forms.Label()
        Me.ButtonDisableSqlDebug = New System.Windows.Forms.Button()
        Me.ButtonCleanSheets = New System.Windows.Forms.Button()
        Me.ButtonEnableSqlDebug = New System.Windows.Forms.Button()
        Me.LabelGroupSqlDebugMode = New System.Windows.Forms.Label()
        Me.ButtonHideSheets = New System.Windows.Forms.Button()
        Me.LabelGroupDataSheets = New System.Windows.Forms.Label()
        Me.ButtonShowSheets = New System.Windows.Forms.Button()
        Me.ButtonRemoveSheets = New System.Windows.Forms.Button()
        Me.ButtonAddSheets = New System.Windows.Forms.Button()
        Me.CheckBoxHideAdvancedMenuItems = New System.Windows.Forms.CheckBox()
        Me.PanelBottom.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.TabPageCommonOptions.SuspendLayout()
        Me.TabPageFeatureOptions.SuspendLayout()
        Me.TabPageTabPageRibbonOptions.SuspendLayout()
        Me.TabPageDeveloperOptions.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonOK)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 428)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(410, 34)
        Me.PanelBottom.TabIndex = 0
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonHelp.Location = New System.Drawing.Point(12, 5)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(75, 23)
        Me.ButtonHelp.TabIndex = 2
        Me.ButtonHelp.Text = "&Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Location = New System.Drawing.Point(242, 5)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 1
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(323, 5)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 0
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'PanelTop
        '
        Me.PanelTop.Controls.Add(Me.TabControl)
        Me.PanelTop.Dock = System.Windows.Forms.DockStyle.Fill
        Me.PanelTop.Location = New System.Drawing.Point(0, 0)
        Me.PanelTop.Name = "PanelTop"
        Me.PanelTop.Padding = New System.Windows.Forms.Padding(7)
        Me.PanelTop.Size = New System.Drawing.Size(410, 428)
        Me.PanelTop.TabIndex = 1
        '
        'TabControl
        '
        Me.TabControl.Controls.Add(Me.TabPageCommonOptions)
        Me.TabControl.Controls.Add(Me.TabPageFeatureOptions)
        Me.TabControl.Controls.Add(Me.TabPageTabPageRibbonOptions)
        Me.TabControl.Controls.Add(Me.TabPageDeveloperOptions)
        Me.TabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl.Location = New System.Drawing.Point(7, 7)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(396, 414)
        Me.TabControl.TabIndex = 0
        '
        'TabPageCommonOptions
        '
        Me.TabPageCommonOptions.Controls.Add(Me.CheckBoxGenerateSingleLineSQL)
        Me.TabPageCommonOptions.Controls.Add(Me.TextBoxCommandTimeout)
        Me.TabPageCommonOptions.Controls.Add(Me.LabelGroupConnectionOptions)
        Me.TabPageCommonOptions.Controls.Add(Me.LabelCommandTimeout)
        Me.TabPageCommonOptions.Controls.Add(Me.LabelConnectionTimeout)
        Me.TabPageCommonOptions.Controls.Add(Me.TextBoxConnectionTimeout)
        Me.TabPageCommonOptions.Controls.Add(Me.LabelWorkbookDataLanguage)
        Me.TabPageCommonOptions.Controls.Add(Me.LabelGroupLanguages)
        Me.TabPageCommonOptions.Controls.Add(Me.ComboBoxDefaultDataLanguage)
        Me.TabPageCommonOptions.Controls.Add(Me.ComboBoxWorkbookDataLanguage)
        Me.TabPageCommonOptions.Controls.Add(Me.ComboBoxDisplayLanguage)
        Me.TabPageCommonOptions.Controls.Add(Me.LabelDefaultDataLanguage)
        Me.TabPageCommonOptions.Controls.Add(Me.LabelDisplayLanguage)
        Me.TabPageCommonOptions.Location = New System.Drawing.Point(4, 22)
        Me.TabPageCommonOptions.Name = "TabPageCommonOptions"
        Me.TabPageCommonOptions.Padding = New System.Windows.Forms.Padding(7)
        Me.TabPageCommonOptions.Size = New System.Drawing.Size(388, 388)
        Me.TabPageCommonOptions.TabIndex = 0
        Me.TabPageCommonOptions.Text = "Common Options"
        Me.TabPageCommonOptions.UseVisualStyleBackColor = True
        '
        'CheckBoxGenerateSingleLineSQL
        '
        Me.CheckBoxGenerateSingleLineSQL.AutoSize = True
        Me.CheckBoxGenerateSingleLineSQL.Location = New System.Drawing.Point(13, 285)
        Me.CheckBoxGenerateSingleLineSQL.Name = "CheckBoxGenerateSingleLineSQL"
        Me.CheckBoxGenerateSingleLineSQL.Size = New System.Drawing.Size(316, 17)
        Me.CheckBoxGenerateSingleLineSQL.TabIndex = 48
        Me.CheckBoxGenerateSingleLineSQL.Text = "Generate single-line SQL statements for Microsoft SQL Server"
        Me.CheckBoxGenerateSingleLineSQL.UseVisualStyleBackColor = True
        '
        'TextBoxCommandTimeout
        '
        Me.TextBoxCommandTimeout.AutoCompleteCustomSource.AddRange(New String() {"60", "120", "180", "600"})
        Me.TextBoxCommandTimeout.Location = New System.Drawing.Point(300, 250)
        Me.TextBoxCommandTimeout.Name = "TextBoxCommandTimeout"
        Me.TextBoxCommandTimeout.Size = New System.Drawing.Size(75, 20)
        Me.TextBoxCommandTimeout.TabIndex = 5
        Me.TextBoxCommandTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelGroupConnectionOptions
        '
        Me.LabelGroupConnectionOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelGroupConnectionOptions.BackColor = System.Drawing.Color.AliceBlue
        Me.LabelGroupConnectionOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelGroupConnectionOptions.ForeColor = System.Drawing.Color.DimGray
        Me.LabelGroupConnectionOptions.Location = New System.Drawing.Point(10, 179)
        Me.LabelGroupConnectionOptions.Name = "LabelGroupConnectionOptions"
        Me.LabelGroupConnectionOptions.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.LabelGroupConnectionOptions.Size = New System.Drawing.Size(368, 23)
        Me.LabelGroupConnectionOptions.TabIndex = 47
        Me.LabelGroupConnectionOptions.Text = "Database Options"
        Me.LabelGroupConnectionOptions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelCommandTimeout
        '
        Me.LabelCommandTimeout.AutoSize = True
        Me.LabelCommandTimeout.Location = New System.Drawing.Point(13, 253)
        Me.LabelCommandTimeout.Name = "LabelCommandTimeout"
        Me.LabelCommandTimeout.Size = New System.Drawing.Size(117, 13)
        Me.LabelCommandTimeout.TabIndex = 38
        Me.LabelCommandTimeout.Text = "Command timeout, sec:"
        Me.LabelCommandTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelConnectionTimeout
        '
        Me.LabelConnectionTimeout.AutoSize = True
        Me.LabelConnectionTimeout.Location = New System.Drawing.Point(13, 219)
        Me.LabelConnectionTimeout.Name = "LabelConnectionTimeout"
        Me.LabelConnectionTimeout.Size = New System.Drawing.Size(124, 13)
        Me.LabelConnectionTimeout.TabIndex = 37
        Me.LabelConnectionTimeout.Text = "Connection timeout, sec:"
        Me.LabelConnectionTimeout.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxConnectionTimeout
        '
        Me.TextBoxConnectionTimeout.AutoCompleteCustomSource.AddRange(New String() {"30", "60"})
        Me.TextBoxConnectionTimeout.Location = New System.Drawing.Point(300, 212)
        Me.TextBoxConnectionTimeout.Name = "TextBoxConnectionTimeout"
        Me.TextBoxConnectionTimeout.Size = New System.Drawing.Size(75, 20)
        Me.TextBoxConnectionTimeout.TabIndex = 4
        Me.TextBoxConnectionTimeout.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelWorkbookDataLanguage
        '
        Me.LabelWorkbookDataLanguage.AutoSize = True
        Me.LabelWorkbookDataLanguage.Location = New System.Drawing.Point(13, 124)
        Me.LabelWorkbookDataLanguage.Name = "LabelWorkbookDataLanguage"
        Me.LabelWorkbookDataLanguage.Size = New System.Drawing.Size(148, 13)
        Me.LabelWorkbookDataLanguage.TabIndex = 29
        Me.LabelWorkbookDataLanguage.Text = "This workbook data language"
        Me.LabelWorkbookDataLanguage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelGroupLanguages
        '
        Me.LabelGroupLanguages.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelGroupLanguages.BackColor = System.Drawing.Color.AliceBlue
        Me.LabelGroupLanguages.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelGroupLanguages.ForeColor = System.Drawing.Color.DimGray
        Me.LabelGroupLanguages.Location = New System.Drawing.Point(10, 16)
        Me.LabelGroupLanguages.Name = "LabelGroupLanguages"
        Me.LabelGroupLanguages.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.LabelGroupLanguages.Size = New System.Drawing.Size(368, 23)
        Me.LabelGroupLanguages.TabIndex = 45
        Me.LabelGroupLanguages.Text = "Languages"
        Me.LabelGroupLanguages.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ComboBoxDefaultDataLanguage
        '
        Me.ComboBoxDefaultDataLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxDefaultDataLanguage.FormattingEnabled = True
        Me.ComboBoxDefaultDataLanguage.Location = New System.Drawing.Point(180, 87)
        Me.ComboBoxDefaultDataLanguage.Name = "ComboBoxDefaultDataLanguage"
        Me.ComboBoxDefaultDataLanguage.Size = New System.Drawing.Size(195, 21)
        Me.ComboBoxDefaultDataLanguage.TabIndex = 40
        '
        'ComboBoxWorkbookDataLanguage
        '
        Me.ComboBoxWorkbookDataLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxWorkbookDataLanguage.FormattingEnabled = True
        Me.ComboBoxWorkbookDataLanguage.Location = New System.Drawing.Point(180, 121)
        Me.ComboBoxWorkbookDataLanguage.Name = "ComboBoxWorkbookDataLanguage"
        Me.ComboBoxWorkbookDataLanguage.Size = New System.Drawing.Size(195, 21)
        Me.ComboBoxWorkbookDataLanguage.TabIndex = 1
        '
        'ComboBoxDisplayLanguage
        '
        Me.ComboBoxDisplayLanguage.DropDownStyle = System.Windows.Forms.ComboBoxStyle.DropDownList
        Me.ComboBoxDisplayLanguage.FormattingEnabled = True
        Me.ComboBoxDisplayLanguage.Location = New System.Drawing.Point(180, 53)
        Me.ComboBoxDisplayLanguage.Name = "ComboBoxDisplayLanguage"
        Me.ComboBoxDisplayLanguage.Size = New System.Drawing.Size(195, 21)
        Me.ComboBoxDisplayLanguage.TabIndex = 0
        '
        'LabelDefaultDataLanguage
        '
        Me.LabelDefaultDataLanguage.AutoSize = True
        Me.LabelDefaultDataLanguage.Location = New System.Drawing.Point(13, 90)
        Me.LabelDefaultDataLanguage.Name = "LabelDefaultDataLanguage"
        Me.LabelDefaultDataLanguage.Size = New System.Drawing.Size(112, 13)
        Me.LabelDefaultDataLanguage.TabIndex = 41
        Me.LabelDefaultDataLanguage.Text = "Default data language"
        Me.LabelDefaultDataLanguage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelDisplayLanguage
        '
        Me.LabelDisplayLanguage.AutoSize = True
        Me.LabelDisplayLanguage.Location = New System.Drawing.Point(13, 56)
        Me.LabelDisplayLanguage.Name = "LabelDisplayLanguage"
        Me.LabelDisplayLanguage.Size = New System.Drawing.Size(96, 13)
        Me.LabelDisplayLanguage.TabIndex = 28
        Me.LabelDisplayLanguage.Text = "Interface language"
        Me.LabelDisplayLanguage.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPageFeatureOptions
        '
        Me.TabPageFeatureOptions.Controls.Add(Me.CheckBoxPivotTableDoubleClick)
        Me.TabPageFeatureOptions.Controls.Add(Me.LabelGroupAdvancedFeatures)
        Me.TabPageFeatureOptions.Controls.Add(Me.LabelGroupWindows)
        Me.TabPageFeatureOptions.Controls.Add(Me.LabelGroupTableViewsRibbon)
        Me.TabPageFeatureOptions.Controls.Add(Me.CheckBoxAutoOpenLastFile)
        Me.TabPageFeatureOptions.Controls.Add(Me.CheckBoxAutoFilterRow)
        Me.TabPageFeatureOptions.Controls.Add(Me.CheckBoxDoubleClickCalendar)
        Me.TabPageFeatureOptions.Controls.Add(Me.CheckBoxAutoHideTaskbarMdiWindows)
        Me.TabPageFeatureOptions.Controls.Add(Me.CheckBoxAutoArrangeWindows)
        Me.TabPageFeatureOptions.Controls.Add(Me.CheckBoxAutoActivateTableRelatedWindows)
        Me.TabPageFeatureOptions.Controls.Add(Me.CheckBoxShowTableViewsContextMenu)
        Me.TabPageFeatureOptions.Controls.Add(Me.CheckBoxShowTableViewsUrlMenu)
        Me.TabPageFeatureOptions.Location = New System.Drawing.Point(4, 22)
        Me.TabPageFeatureOptions.Name = "TabPageFeatureOptions"
        Me.TabPageFeatureOptions.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageFeatureOptions.Size = New System.Drawing.Size(388, 388)
        Me.TabPageFeatureOptions.TabIndex = 2
        Me.TabPageFeatureOptions.Text = "Excel Options"
        Me.TabPageFeatureOptions.UseVisualStyleBackColor = True
        '
        'CheckBoxPivotTableDoubleClick
        '
        Me.CheckBoxPivotTableDoubleClick.AutoSize = True
        Me.CheckBoxPivotTableDoubleClick.Location = New System.Drawing.Point(13, 316)
        Me.CheckBoxPivotTableDoubleClick.Name = "CheckBoxPivotTableDoubleClick"
        Me.CheckBoxPivotTableDoubleClick.Size = New System.Drawing.Size(270, 17)
        Me.CheckBoxPivotTableDoubleClick.TabIndex = 50
        Me.CheckBoxPivotTableDoubleClick.Text = "Filter source Excel tables on pivot table double-click"
        Me.CheckBoxPivotTableDoubleClick.UseVisualStyleBackColor = True
        '
        'LabelGroupAdvancedFeatures
        '
        Me.LabelGroupAdvancedFeatures.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelGroupAdvancedFeatures.BackColor = System.Drawing.Color.AliceBlue
        Me.LabelGroupAdvancedFeatures.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelGroupAdvancedFeatures.ForeColor = System.Drawing.Color.DimGray
        Me.LabelGroupAdvancedFeatures.Location = New System.Drawing.Point(10, 233)
        Me.LabelGroupAdvancedFeatures.Name = "LabelGroupAdvancedFeatures"
        Me.LabelGroupAdvancedFeatures.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.LabelGroupAdvancedFeatures.Size = New System.Drawing.Size(368, 23)
        Me.LabelGroupAdvancedFeatures.TabIndex = 49
        Me.LabelGroupAdvancedFeatures.Text = "Advanced Features"
        Me.LabelGroupAdvancedFeatures.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelGroupWindows
        '
        Me.LabelGroupWindows.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelGroupWindows.BackColor = System.Drawing.Color.AliceBlue
        Me.LabelGroupWindows.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelGroupWindows.ForeColor = System.Drawing.Color.DimGray
        Me.LabelGroupWindows.Location = New System.Drawing.Point(10, 115)
        Me.LabelGroupWindows.Name = "LabelGroupWindows"
        Me.LabelGroupWindows.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.LabelGroupWindows.Size = New System.Drawing.Size(368, 23)
        Me.LabelGroupWindows.TabIndex = 48
        Me.LabelGroupWindows.Text = "Window Management Options"
        Me.LabelGroupWindows.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelGroupTableViewsRibbon
        '
        Me.LabelGroupTableViewsRibbon.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelGroupTableViewsRibbon.BackColor = System.Drawing.Color.AliceBlue
        Me.LabelGroupTableViewsRibbon.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelGroupTableViewsRibbon.ForeColor = System.Drawing.Color.DimGray
        Me.LabelGroupTableViewsRibbon.Location = New System.Drawing.Point(10, 16)
        Me.LabelGroupTableViewsRibbon.Name = "LabelGroupTableViewsRibbon"
        Me.LabelGroupTableViewsRibbon.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.LabelGroupTableViewsRibbon.Size = New System.Drawing.Size(368, 23)
        Me.LabelGroupTableViewsRibbon.TabIndex = 47
        Me.LabelGroupTableViewsRibbon.Text = "Menus && Groups"
        Me.LabelGroupTableViewsRibbon.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CheckBoxAutoOpenLastFile
        '
        Me.CheckBoxAutoOpenLastFile.AutoSize = True
        Me.CheckBoxAutoOpenLastFile.Location = New System.Drawing.Point(13, 339)
        Me.CheckBoxAutoOpenLastFile.Name = "CheckBoxAutoOpenLastFile"
        Me.CheckBoxAutoOpenLastFile.Size = New System.Drawing.Size(186, 17)
        Me.CheckBoxAutoOpenLastFile.TabIndex = 10
        Me.CheckBoxAutoOpenLastFile.Text = "Open the last workbook at startup"
        Me.CheckBoxAutoOpenLastFile.UseVisualStyleBackColor = True
        '
        'CheckBoxAutoFilterRow
        '
        Me.CheckBoxAutoFilterRow.AutoSize = True
        Me.CheckBoxAutoFilterRow.Location = New System.Drawing.Point(13, 293)
        Me.CheckBoxAutoFilterRow.Name = "CheckBoxAutoFilterRow"
        Me.CheckBoxAutoFilterRow.Size = New System.Drawing.Size(235, 17)
        Me.CheckBoxAutoFilterRow.TabIndex = 9
        Me.CheckBoxAutoFilterRow.Text = "Change auto filters using the row over tables"
        Me.CheckBoxAutoFilterRow.UseVisualStyleBackColor = True
        '
        'CheckBoxDoubleClickCalendar
        '
        Me.CheckBoxDoubleClickCalendar.AutoSize = True
        Me.CheckBoxDoubleClickCalendar.Location = New System.Drawing.Point(13, 270)
        Me.CheckBoxDoubleClickCalendar.Name = "CheckBoxDoubleClickCalendar"
        Me.CheckBoxDoubleClickCalendar.Size = New System.Drawing.Size(199, 17)
        Me.CheckBoxDoubleClickCalendar.TabIndex = 8
        Me.CheckBoxDoubleClickCalendar.Text = "Launch the calendar on double-click"
        Me.CheckBoxDoubleClickCalendar.UseVisualStyleBackColor = True
        '
        'CheckBoxAutoHideTaskbarMdiWindows
        '
        Me.CheckBoxAutoHideTaskbarMdiWindows.AutoSize = True
        Me.CheckBoxAutoHideTaskbarMdiWindows.Location = New System.Drawing.Point(13, 197)
        Me.CheckBoxAutoHideTaskbarMdiWindows.Name = "CheckBoxAutoHideTaskbarMdiWindows"
        Me.CheckBoxAutoHideTaskbarMdiWindows.Size = New System.Drawing.Size(260, 17)
        Me.CheckBoxAutoHideTaskbarMdiWindows.TabIndex = 7
        Me.CheckBoxAutoHideTaskbarMdiWindows.Text = "Hide workbook windows in the Windows Taskbar"
        Me.CheckBoxAutoHideTaskbarMdiWindows.UseVisualStyleBackColor = True
        '
        'CheckBoxAutoArrangeWindows
        '
        Me.CheckBoxAutoArrangeWindows.AutoSize = True
        Me.CheckBoxAutoArrangeWindows.Location = New System.Drawing.Point(13, 174)
        Me.CheckBoxAutoArrangeWindows.Name = "CheckBoxAutoArrangeWindows"
        Me.CheckBoxAutoArrangeWindows.Size = New System.Drawing.Size(181, 17)
        Me.CheckBoxAutoArrangeWindows.TabIndex = 6
        Me.CheckBoxAutoArrangeWindows.Text = "Auto-arrange workbook windows"
        Me.CheckBoxAutoArrangeWindows.UseVisualStyleBackColor = True
        '
        'CheckBoxAutoActivateTableRelatedWindows
        '
        Me.CheckBoxAutoActivateTableRelatedWindows.AutoSize = True
        Me.CheckBoxAutoActivateTableRelatedWindows.Location = New System.Drawing.Point(13, 151)
        Me.CheckBoxAutoActivateTableRelatedWindows.Name = "CheckBoxAutoActivateTableRelatedWindows"
        Me.CheckBoxAutoActivateTableRelatedWindows.Size = New System.Drawing.Size(194, 17)
        Me.CheckBoxAutoActivateTableRelatedWindows.TabIndex = 5
        Me.CheckBoxAutoActivateTableRelatedWindows.Text = "Auto-activate table related windows"
        Me.CheckBoxAutoActivateTableRelatedWindows.UseVisualStyleBackColor = True
        '
        'CheckBoxShowTableViewsContextMenu
        '
        Me.CheckBoxShowTableViewsContextMenu.AutoSize = True
        Me.CheckBoxShowTableViewsContextMenu.Location = New System.Drawing.Point(13, 77)
        Me.CheckBoxShowTableViewsContextMenu.Name = "CheckBoxShowTableViewsContextMenu"
        Me.CheckBoxShowTableViewsContextMenu.Size = New System.Drawing.Size(258, 17)
        Me.CheckBoxShowTableViewsContextMenu.TabIndex = 1
        Me.CheckBoxShowTableViewsContextMenu.Text = "Show the Table Views menu at the context menu"
        Me.CheckBoxShowTableViewsContextMenu.UseVisualStyleBackColor = True
        '
        'CheckBoxShowTableViewsUrlMenu
        '
        Me.CheckBoxShowTableViewsUrlMenu.AutoSize = True
        Me.CheckBoxShowTableViewsUrlMenu.Location = New System.Drawing.Point(13, 54)
        Me.CheckBoxShowTableViewsUrlMenu.Name = "CheckBoxShowTableViewsUrlMenu"
        Me.CheckBoxShowTableViewsUrlMenu.Size = New System.Drawing.Size(251, 17)
        Me.CheckBoxShowTableViewsUrlMenu.TabIndex = 0
        Me.CheckBoxShowTableViewsUrlMenu.Text = "Show the Open URL menu at the context menu"
        Me.CheckBoxShowTableViewsUrlMenu.UseVisualStyleBackColor = True
        '
        'TabPageTabPageRibbonOptions
        '
        Me.TabPageTabPageRibbonOptions.Controls.Add(Me.CheckBoxHideAdvancedMenuItems)
        Me.TabPageTabPageRibbonOptions.Controls.Add(Me.CheckBoxShowTableViewsAtDesignTab)
        Me.TabPageTabPageRibbonOptions.Controls.Add(Me.CheckBoxShowTableViewsAtViewTab)
        Me.TabPageTabPageRibbonOptions.Controls.Add(Me.CheckBoxShowTableViewsAtDataTab)
        Me.TabPageTabPageRibbonOptions.Controls.Add(Me.CheckBoxShowInfoGroup)
        Me.TabPageTabPageRibbonOptions.Controls.Add(Me.LabelGroupRibbonOptions)
        Me.TabPageTabPageRibbonOptions.Controls.Add(Me.TextBoxParameterHistoryLimit)
        Me.TabPageTabPageRibbonOptions.Controls.Add(Me.LabelParameterHistoryLimit)
        Me.TabPageTabPageRibbonOptions.Location = New System.Drawing.Point(4, 22)
        Me.TabPageTabPageRibbonOptions.Name = "TabPageTabPageRibbonOptions"
        Me.TabPageTabPageRibbonOptions.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageTabPageRibbonOptions.Size = New System.Drawing.Size(388, 388)
        Me.TabPageTabPageRibbonOptions.TabIndex = 3
        Me.TabPageTabPageRibbonOptions.Text = "Ribbon Options"
        Me.TabPageTabPageRibbonOptions.UseVisualStyleBackColor = True
        '
        'CheckBoxShowTableViewsAtDesignTab
        '
        Me.CheckBoxShowTableViewsAtDesignTab.AutoSize = True
        Me.CheckBoxShowTableViewsAtDesignTab.Location = New System.Drawing.Point(12, 123)
        Me.CheckBoxShowTableViewsAtDesignTab.Name = "CheckBoxShowTableViewsAtDesignTab"
        Me.CheckBoxShowTableViewsAtDesignTab.Size = New System.Drawing.Size(246, 17)
        Me.CheckBoxShowTableViewsAtDesignTab.TabIndex = 53
        Me.CheckBoxShowTableViewsAtDesignTab.Text = "Show the Table Views group at the Design tab"
        Me.CheckBoxShowTableViewsAtDesignTab.UseVisualStyleBackColor = True
        '
        'CheckBoxShowTableViewsAtViewTab
        '
        Me.CheckBoxShowTableViewsAtViewTab.AutoSize = True
        Me.CheckBoxShowTableViewsAtViewTab.Location = New System.Drawing.Point(12, 100)
        Me.CheckBoxShowTableViewsAtViewTab.Name = "CheckBoxShowTableViewsAtViewTab"
        Me.CheckBoxShowTableViewsAtViewTab.Size = New System.Drawing.Size(236, 17)
        Me.CheckBoxShowTableViewsAtViewTab.TabIndex = 52
        Me.CheckBoxShowTableViewsAtViewTab.Text = "Show the Table Views group at the View tab"
        Me.CheckBoxShowTableViewsAtViewTab.UseVisualStyleBackColor = True
        '
        'CheckBoxShowTableViewsAtDataTab
        '
        Me.CheckBoxShowTableViewsAtDataTab.AutoSize = True
        Me.CheckBoxShowTableViewsAtDataTab.Location = New System.Drawing.Point(12, 77)
        Me.CheckBoxShowTableViewsAtDataTab.Name = "CheckBoxShowTableViewsAtDataTab"
        Me.CheckBoxShowTableViewsAtDataTab.Size = New System.Drawing.Size(236, 17)
        Me.CheckBoxShowTableViewsAtDataTab.TabIndex = 51
        Me.CheckBoxShowTableViewsAtDataTab.Text = "Show the Table Views group at the Data tab"
        Me.CheckBoxShowTableViewsAtDataTab.UseVisualStyleBackColor = True
        '
        'CheckBoxShowInfoGroup
        '
        Me.CheckBoxShowInfoGroup.AutoSize = True
        Me.CheckBoxShowInfoGroup.Location = New System.Drawing.Point(12, 146)
        Me.CheckBoxShowInfoGroup.Name = "CheckBoxShowInfoGroup"
        Me.CheckBoxShowInfoGroup.Size = New System.Drawing.Size(218, 17)
        Me.CheckBoxShowInfoGroup.TabIndex = 47
        Me.CheckBoxShowInfoGroup.Text = "Show the Information group at the ribbon"
        Me.CheckBoxShowInfoGroup.UseVisualStyleBackColor = True
        '
        'LabelGroupRibbonOptions
        '
        Me.LabelGroupRibbonOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelGroupRibbonOptions.BackColor = System.Drawing.Color.AliceBlue
        Me.LabelGroupRibbonOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelGroupRibbonOptions.ForeColor = System.Drawing.Color.DimGray
        Me.LabelGroupRibbonOptions.Location = New System.Drawing.Point(10, 16)
        Me.LabelGroupRibbonOptions.Name = "LabelGroupRibbonOptions"
        Me.LabelGroupRibbonOptions.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.LabelGroupRibbonOptions.Size = New System.Drawing.Size(368, 23)
        Me.LabelGroupRibbonOptions.TabIndex = 50
        Me.LabelGroupRibbonOptions.Text = "Ribbon Options"
        Me.LabelGroupRibbonOptions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxParameterHistoryLimit
        '
        Me.TextBoxParameterHistoryLimit.AutoCompleteCustomSource.AddRange(New String() {"30", "60"})
        Me.TextBoxParameterHistoryLimit.Location = New System.Drawing.Point(290, 181)
        Me.TextBoxParameterHistoryLimit.Name = "TextBoxParameterHistoryLimit"
        Me.TextBoxParameterHistoryLimit.Size = New System.Drawing.Size(75, 20)
        Me.TextBoxParameterHistoryLimit.TabIndex = 48
        Me.TextBoxParameterHistoryLimit.TextAlign = System.Windows.Forms.HorizontalAlignment.Right
        '
        'LabelParameterHistoryLimit
        '
        Me.LabelParameterHistoryLimit.AutoSize = True
        Me.LabelParameterHistoryLimit.Location = New System.Drawing.Point(9, 181)
        Me.LabelParameterHistoryLimit.Name = "LabelParameterHistoryLimit"
        Me.LabelParameterHistoryLimit.Size = New System.Drawing.Size(124, 13)
        Me.LabelParameterHistoryLimit.TabIndex = 49
        Me.LabelParameterHistoryLimit.Text = "Limit of parameter values"
        Me.LabelParameterHistoryLimit.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabPageDeveloperOptions
        '
        Me.TabPageDeveloperOptions.Controls.Add(Me.ButtonCleanImageCache)
        Me.TabPageDeveloperOptions.Controls.Add(Me.ButtonOpenHomeDirectory)
        Me.TabPageDeveloperOptions.Controls.Add(Me.LabelGroupOtherOptions)
        Me.TabPageDeveloperOptions.Controls.Add(Me.ButtonDisableSqlDebug)
        Me.TabPageDeveloperOptions.Controls.Add(Me.ButtonCleanSheets)
        Me.TabPageDeveloperOptions.Controls.Add(Me.ButtonEnableSqlDebug)
        Me.TabPageDeveloperOptions.Controls.Add(Me.LabelGroupSqlDebugMode)
        Me.TabPageDeveloperOptions.Controls.Add(Me.ButtonHideSheets)
        Me.TabPageDeveloperOptions.Controls.Add(Me.LabelGroupDataSheets)
        Me.TabPageDeveloperOptions.Controls.Add(Me.ButtonShowSheets)
        Me.TabPageDeveloperOptions.Controls.Add(Me.ButtonRemoveSheets)
        Me.TabPageDeveloperOptions.Controls.Add(Me.ButtonAddSheets)
        Me.TabPageDeveloperOptions.Location = New System.Drawing.Point(4, 22)
        Me.TabPageDeveloperOptions.Name = "TabPageDeveloperOptions"
        Me.TabPageDeveloperOptions.Padding = New System.Windows.Forms.Padding(7)
        Me.TabPageDeveloperOptions.Size = New System.Drawing.Size(388, 388)
        Me.TabPageDeveloperOptions.TabIndex = 1
        Me.TabPageDeveloperOptions.Text = "Developer Options"
        Me.TabPageDeveloperOptions.UseVisualStyleBackColor = True
        '
        'ButtonCleanImageCache
        '
        Me.ButtonCleanImageCache.Location = New System.Drawing.Point(13, 350)
        Me.ButtonCleanImageCache.Name = "ButtonCleanImageCache"
        Me.ButtonCleanImageCache.Size = New System.Drawing.Size(266, 23)
        Me.ButtonCleanImageCache.TabIndex = 50
        Me.ButtonCleanImageCache.Text = "Clean Image Cache Folder"
        Me.ButtonCleanImageCache.UseVisualStyleBackColor = True
        '
        'ButtonOpenHomeDirectory
        '
        Me.ButtonOpenHomeDirectory.Location = New System.Drawing.Point(13, 312)
        Me.ButtonOpenHomeDirectory.Name = "ButtonOpenHomeDirectory"
        Me.ButtonOpenHomeDirectory.Size = New System.Drawing.Size(266, 23)
        Me.ButtonOpenHomeDirectory.TabIndex = 49
        Me.ButtonOpenHomeDirectory.Text = "Open Installation Folder"
        Me.ButtonOpenHomeDirectory.UseVisualStyleBackColor = True
        '
        'LabelGroupOtherOptions
        '
        Me.LabelGroupOtherOptions.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelGroupOtherOptions.BackColor = System.Drawing.Color.AliceBlue
        Me.LabelGroupOtherOptions.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelGroupOtherOptions.ForeColor = System.Drawing.Color.DimGray
        Me.LabelGroupOtherOptions.Location = New System.Drawing.Point(10, 272)
        Me.LabelGroupOtherOptions.Name = "LabelGroupOtherOptions"
        Me.LabelGroupOtherOptions.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.LabelGroupOtherOptions.Size = New System.Drawing.Size(368, 23)
        Me.LabelGroupOtherOptions.TabIndex = 48
        Me.LabelGroupOtherOptions.Text = "Other Options"
        Me.LabelGroupOtherOptions.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonDisableSqlDebug
        '
        Me.ButtonDisableSqlDebug.Location = New System.Drawing.Point(159, 223)
        Me.ButtonDisableSqlDebug.Name = "ButtonDisableSqlDebug"
        Me.ButtonDisableSqlDebug.Size = New System.Drawing.Size(120, 23)
        Me.ButtonDisableSqlDebug.TabIndex = 2
        Me.ButtonDisableSqlDebug.Text = "Disable"
        Me.ButtonDisableSqlDebug.UseVisualStyleBackColor = True
        '
        'ButtonCleanSheets
        '
        Me.ButtonCleanSheets.Location = New System.Drawing.Point(13, 134)
        Me.ButtonCleanSheets.Name = "ButtonCleanSheets"
        Me.ButtonCleanSheets.Size = New System.Drawing.Size(120, 23)
        Me.ButtonCleanSheets.TabIndex = 4
        Me.ButtonCleanSheets.Text = "Clean"
        Me.ButtonCleanSheets.UseVisualStyleBackColor = True
        '
        'ButtonEnableSqlDebug
        '
        Me.ButtonEnableSqlDebug.Location = New System.Drawing.Point(13, 223)
        Me.ButtonEnableSqlDebug.Name = "ButtonEnableSqlDebug"
        Me.ButtonEnableSqlDebug.Size = New System.Drawing.Size(120, 23)
        Me.ButtonEnableSqlDebug.TabIndex = 1
        Me.ButtonEnableSqlDebug.Text = "Enable"
        Me.ButtonEnableSqlDebug.UseVisualStyleBackColor = True
        '
        'LabelGroupSqlDebugMode
        '
        Me.LabelGroupSqlDebugMode.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelGroupSqlDebugMode.BackColor = System.Drawing.Color.AliceBlue
        Me.LabelGroupSqlDebugMode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelGroupSqlDebugMode.ForeColor = System.Drawing.Color.DimGray
        Me.LabelGroupSqlDebugMode.Location = New System.Drawing.Point(10, 183)
        Me.LabelGroupSqlDebugMode.Name = "LabelGroupSqlDebugMode"
        Me.LabelGroupSqlDebugMode.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.LabelGroupSqlDebugMode.Size = New System.Drawing.Size(368, 23)
        Me.LabelGroupSqlDebugMode.TabIndex = 47
        Me.LabelGroupSqlDebugMode.Text = "SQL Debug Mode"
        Me.LabelGroupSqlDebugMode.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonHideSheets
        '
        Me.ButtonHideSheets.Location = New System.Drawing.Point(159, 93)
        Me.ButtonHideSheets.Name = "ButtonHideSheets"
        Me.ButtonHideSheets.Size = New System.Drawing.Size(120, 23)
        Me.ButtonHideSheets.TabIndex = 3
        Me.ButtonHideSheets.Text = "Hide"
        Me.ButtonHideSheets.UseVisualStyleBackColor = True
        '
        'LabelGroupDataSheets
        '
        Me.LabelGroupDataSheets.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelGroupDataSheets.BackColor = System.Drawing.Color.AliceBlue
        Me.LabelGroupDataSheets.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelGroupDataSheets.ForeColor = System.Drawing.Color.DimGray
        Me.LabelGroupDataSheets.Location = New System.Drawing.Point(10, 16)
        Me.LabelGroupDataSheets.Name = "LabelGroupDataSheets"
        Me.LabelGroupDataSheets.Padding = New System.Windows.Forms.Padding(3, 0, 0, 0)
        Me.LabelGroupDataSheets.Size = New System.Drawing.Size(368, 23)
        Me.LabelGroupDataSheets.TabIndex = 46
        Me.LabelGroupDataSheets.Text = "SaveToDB Data Sheets"
        Me.LabelGroupDataSheets.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'ButtonShowSheets
        '
        Me.ButtonShowSheets.Location = New System.Drawing.Point(13, 93)
        Me.ButtonShowSheets.Name = "ButtonShowSheets"
        Me.ButtonShowSheets.Size = New System.Drawing.Size(120, 23)
        Me.ButtonShowSheets.TabIndex = 2
        Me.ButtonShowSheets.Text = "Show"
        Me.ButtonShowSheets.UseVisualStyleBackColor = True
        '
        'ButtonRemoveSheets
        '
        Me.ButtonRemoveSheets.Location = New System.Drawing.Point(159, 53)
        Me.ButtonRemoveSheets.Name = "ButtonRemoveSheets"
        Me.ButtonRemoveSheets.Size = New System.Drawing.Size(120, 23)
        Me.ButtonRemoveSheets.TabIndex = 1
        Me.ButtonRemoveSheets.Text = "Remove"
        Me.ButtonRemoveSheets.UseVisualStyleBackColor = True
        '
        'ButtonAddSheets
        '
        Me.ButtonAddSheets.Location = New System.Drawing.Point(13, 53)
        Me.ButtonAddSheets.Name = "ButtonAddSheets"
        Me.ButtonAddSheets.Size = New System.Drawing.Size(120, 23)
        Me.ButtonAddSheets.TabIndex = 0
        Me.ButtonAddSheets.Text = "Add"
        Me.ButtonAddSheets.UseVisualStyleBackColor = True
        '
        'CheckBoxHideAdvancedMenuItems
        '
        Me.CheckBoxHideAdvancedMenuItems.AutoSize = True
        Me.CheckBoxHideAdvancedMenuItems.Location = New System.Drawing.Point(12, 54)
        Me.CheckBoxHideAdvancedMenuItems.Name = "CheckBoxHideAdvancedMenuItems"
        Me.CheckBoxHideAdvancedMenuItems.Size = New System.Drawing.Size(158, 17)
        Me.CheckBoxHideAdvancedMenuItems.TabIndex = 54
        Me.CheckBoxHideAdvancedMenuItems.Text = "Hide Advanced Menu Items"
        Me.CheckBoxHideAdvancedMenuItems.UseVisualStyleBackColor = True
        '
        'FormOptions
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(410, 462)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.PanelBottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedDialog
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormOptions"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.Text = "SaveToDB Options"
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.TabControl.ResumeLayout(False)
        Me.TabPageCommonOptions.ResumeLayout(False)
        Me.TabPageCommonOptions.PerformLayout()
        Me.TabPageFeatureOptions.ResumeLayout(False)
        Me.TabPageFeatureOptions.PerformLayout()
        Me.TabPageTabPageRibbonOptions.ResumeLayout(False)
        Me.TabPageTabPageRibbonOptions.PerformLayout()
        Me.TabPageDeveloperOptions.ResumeLayout(False)
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPageCommonOptions As System.Windows.Forms.TabPage
    Friend WithEvents TabPageDeveloperOptions As System.Windows.Forms.TabPage
    Friend WithEvents ComboBoxWorkbookDataLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents ComboBoxDisplayLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents LabelWorkbookDataLanguage As System.Windows.Forms.Label
    Friend WithEvents LabelDisplayLanguage As System.Windows.Forms.Label
    Friend WithEvents ButtonHideSheets As System.Windows.Forms.Button
    Friend WithEvents ButtonShowSheets As System.Windows.Forms.Button
    Friend WithEvents ButtonRemoveSheets As System.Windows.Forms.Button
    Friend WithEvents ButtonAddSheets As System.Windows.Forms.Button
    Friend WithEvents ButtonDisableSqlDebug As System.Windows.Forms.Button
    Friend WithEvents ButtonEnableSqlDebug As System.Windows.Forms.Button
    Friend WithEvents TextBoxConnectionTimeout As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxCommandTimeout As System.Windows.Forms.TextBox
    Friend WithEvents LabelConnectionTimeout As System.Windows.Forms.Label
    Friend WithEvents LabelCommandTimeout As System.Windows.Forms.Label
    Friend WithEvents ButtonCleanSheets As System.Windows.Forms.Button
    Friend WithEvents ComboBoxDefaultDataLanguage As System.Windows.Forms.ComboBox
    Friend WithEvents LabelDefaultDataLanguage As System.Windows.Forms.Label
    Friend WithEvents LabelGroupConnectionOptions As System.Windows.Forms.Label
    Friend WithEvents LabelGroupLanguages As System.Windows.Forms.Label
    Friend WithEvents LabelGroupSqlDebugMode As System.Windows.Forms.Label
    Friend WithEvents LabelGroupDataSheets As System.Windows.Forms.Label
    Friend WithEvents ButtonOpenHomeDirectory As System.Windows.Forms.Button
    Friend WithEvents LabelGroupOtherOptions As System.Windows.Forms.Label
    Friend WithEvents TabPageFeatureOptions As System.Windows.Forms.TabPage
    Friend WithEvents CheckBoxAutoOpenLastFile As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAutoFilterRow As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxDoubleClickCalendar As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAutoHideTaskbarMdiWindows As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAutoArrangeWindows As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxAutoActivateTableRelatedWindows As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShowTableViewsContextMenu As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShowTableViewsUrlMenu As System.Windows.Forms.CheckBox
    Friend WithEvents LabelGroupWindows As System.Windows.Forms.Label
    Friend WithEvents LabelGroupTableViewsRibbon As System.Windows.Forms.Label
    Friend WithEvents LabelGroupAdvancedFeatures As System.Windows.Forms.Label
    Friend WithEvents CheckBoxGenerateSingleLineSQL As System.Windows.Forms.CheckBox
    Friend WithEvents ButtonCleanImageCache As System.Windows.Forms.Button
    Friend WithEvents CheckBoxPivotTableDoubleClick As System.Windows.Forms.CheckBox
    Friend WithEvents TabPageTabPageRibbonOptions As System.Windows.Forms.TabPage
    Friend WithEvents CheckBoxShowTableViewsAtDesignTab As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShowTableViewsAtViewTab As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShowTableViewsAtDataTab As System.Windows.Forms.CheckBox
    Friend WithEvents CheckBoxShowInfoGroup As System.Windows.Forms.CheckBox
    Friend WithEvents LabelGroupRibbonOptions As System.Windows.Forms.Label
    Friend WithEvents TextBoxParameterHistoryLimit As System.Windows.Forms.TextBox
    Friend WithEvents LabelParameterHistoryLimit As System.Windows.Forms.Label
    Friend WithEvents CheckBoxHideAdvancedMenuItems As System.Windows.Forms.CheckBox
End Class
End Namespace
