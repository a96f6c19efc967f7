Namespace SaveToDB.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()>
Partial Class FormWorkbookInfo
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
    <System.Diagnostics.DebuggerNonUserCode()>
    Protected Overrides Sub Dispose(ByVal disposing As Boolean)
        Try
            If disposing AndAlso components IsNot Nothing Then
                components.Dispose()
            End If
        Finally
            MyBase.Dispose(disposing)
        End Try
    End Sub

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()>
    Private Sub InitializeComponent()
        Me.components = New System.ComponentModel.Container()
        Dim DataGridViewCellStyle1 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle7 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle8 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle2 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle9 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle10 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle3 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle11 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle12 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle4 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle13 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim DataGridViewCellStyle6 As System.Windows.Forms.DataGridViewCellStyle = New System.Windows.Forms.DataGridViewCellStyle()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormWorkbookInfo))
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.ButtonHelp = New System.Windows.Forms.Button()
        Me.ButtonOK = New System.Windows.Forms.Button()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.PanelTop = New System.Windows.Forms.Panel()
        Me.TabControl = New System.Windows.Forms.TabControl()
        Me.TabPageConfigurations = New System.Windows.Forms.TabPage()
        Me.TableConfigurations = New System.Windows.Forms.DataGridView()
        Me.ColumnConfigurationServer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnConfigurationDatabase = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnConfigurationUserName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnConfigurationConfiguration = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnConfigurationObject = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPageDataTables = New System.Windows.Forms.TabPage()
        Me.TableDataTables = New System.Windows.Forms.DataGridView()
        Me.ColumnDataTableSheet = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDataTableObjectName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDataTableObjectType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDataTableIsEditable = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDataTableQueryList = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDataTableUserName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDataTableServer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDataTableDatabase = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDataTableProvider = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.TabPageDatabaseObjects = New System.Windows.Forms.TabPage()
        Me.TableDatabaseObjects = New System.Windows.Forms.DataGridView()
        Me.TabPageEventHandlers = New System.Windows.Forms.TabPage()
        Me.TableHandlers = New System.Windows.Forms.DataGridView()
        Me.ColumnHandlerSheet = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnHandlerObjectName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnHandlerColumnName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnHandlerEventName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnHandlerEventHandlerSchema = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnHandlerEventHandlerName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnHandlerEventHandlerType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnHandlerTargetSheet = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnHandlerMenuOrder = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnHandlerEditParameters = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnHandlerServer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnHandlerDatabase = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.BindingSourceConfigurations = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSourceDbListObjectGridInfo = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSourceDbObjectGridInfo = New System.Windows.Forms.BindingSource(Me.components)
        Me.BindingSourceDbHandlerGridInfo = New System.Windows.Forms.BindingSource(Me.components)
        Me.ColumnDatabaseObjectQueryList = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDatabaseObjectObjectName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDatabaseObjectObjectType = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDatabaseObjectIsEditable = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDatabaseObjectInsertProcedure = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDatabaseObjectUpdateProcedure = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDatabaseObjectDeleteProcedure = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDatabaseObjectTranslatedName = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDatabaseObjectTranslatedDesc = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDatabaseObjectServer = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.ColumnDatabaseObjectDatabase = New System.Windows.Forms.DataGridViewTextBoxColumn()
        Me.PanelBottom.SuspendLayout()
        Me.PanelTop.SuspendLayout()
        Me.TabControl.SuspendLayout()
        Me.TabPageConfigurations.SuspendLayout()
        CType(Me.TableConfigurations, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageDataTables.SuspendLayout()
        CType(Me.TableDataTables, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageDatabaseObjects.SuspendLayout()
        CType(Me.TableDatabaseObjects, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.TabPageEventHandlers.SuspendLayout()
        CType(Me.TableHandlers, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSourceConfigurations, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSourceDbListObjectGridInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSourceDbObjectGridInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        CType(Me.BindingSourceDbHandlerGridInfo, System.ComponentModel.ISupportInitialize).BeginInit()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.Controls.Add(Me.ButtonHelp)
        Me.PanelBottom.Controls.Add(Me.ButtonOK)
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 378)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(584, 34)
        Me.PanelBottom.TabIndex = 0
        '
        'ButtonHelp
        '
        Me.ButtonHelp.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.ButtonHelp.Location = New System.Drawing.Point(12, 5)
        Me.ButtonHelp.Name = "ButtonHelp"
        Me.ButtonHelp.Size = New System.Drawing.Size(75, 23)
        Me.ButtonHelp.TabIndex = 2
        Me.ButtonHelp.Text = "Help"
        Me.ButtonHelp.UseVisualStyleBackColor = True
        '
        'ButtonOK
        '
        Me.ButtonOK.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonOK.DialogResult = System.Windows.Forms.DialogResult.OK
        Me.ButtonOK.Location = New System.Drawing.Point(416, 5)
        Me.ButtonOK.Name = "ButtonOK"
        Me.ButtonOK.Size = New System.Drawing.Size(75, 23)
        Me.ButtonOK.TabIndex = 0
        Me.ButtonOK.Text = "OK"
        Me.ButtonOK.UseVisualStyleBackColor = True
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(497, 5)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 1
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
        Me.PanelTop.Size = New System.Drawing.Size(584, 378)
        Me.PanelTop.TabIndex = 4
        '
        'TabControl
        '
        Me.TabControl.Controls.Add(Me.TabPageConfigurations)
        Me.TabControl.Controls.Add(Me.TabPageDataTables)
        Me.TabControl.Controls.Add(Me.TabPageDatabaseObjects)
        Me.TabControl.Controls.Add(Me.TabPageEventHandlers)
        Me.TabControl.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl.ItemSize = New System.Drawing.Size(62, 18)
        Me.TabControl.Location = New System.Drawing.Point(7, 7)
        Me.TabControl.Margin = New System.Windows.Forms.Padding(1)
        Me.TabControl.Name = "TabControl"
        Me.TabControl.SelectedIndex = 0
        Me.TabControl.Size = New System.Drawing.Size(570, 364)
        Me.TabControl.TabIndex = 1
        Me.TabControl.TabStop = False
        '
        'TabPageConfigurations
        '
        Me.TabPageConfigurations.Controls.Add(Me.TableConfigurations)
        Me.TabPageConfigurations.Location = New System.Drawing.Point(4, 22)
        Me.TabPageConfigurations.Name = "TabPageConfigurations"
        Me.TabPageConfigurations.Padding = New System.Windows.Forms.Padding(5)
        Me.TabPageConfigurations.Size = New System.Drawing.Size(562, 338)
        Me.TabPageConfigurations.TabIndex = 6
        Me.TabPageConfigurations.Text = "Loaded Configurations"
        Me.TabPageConfigurations.UseVisualStyleBackColor = True
        '
        'TableConfigurations
        '
        Me.TableConfigurations.AllowUserToAddRows = False
        Me.TableConfigurations.AllowUserToDeleteRows = False
        Me.TableConfigurations.AllowUserToOrderColumns = True
        Me.TableConfigurations.AllowUserToResizeRows = False
        Me.TableConfigurations.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.TableConfigurations.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle1.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle1.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle1.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle1.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle1.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle1.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle1.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableConfigurations.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle1
        Me.TableConfigurations.ColumnHeadersHeight = 21
        Me.TableConfigurations.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.TableConfigurations.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnConfigurationServer, Me.ColumnConfigurationDatabase, Me.ColumnConfigurationUserName, Me.ColumnConfigurationConfiguration, Me.ColumnConfigurationObject})
        DataGridViewCellStyle7.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle7.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle7.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle7.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle7.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle7.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle7.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableConfigurations.DefaultCellStyle = DataGridViewCellStyle7
        Me.TableConfigurations.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableConfigurations.GridColor = System.Drawing.SystemColors.Control
        Me.TableConfigurations.Location = New System.Drawing.Point(5, 5)
        Me.TableConfigurations.Name = "TableConfigurations"
        Me.TableConfigurations.ReadOnly = True
        Me.TableConfigurations.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single
        DataGridViewCellStyle8.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle8.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle8.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle8.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle8.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle8.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle8.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableConfigurations.RowHeadersDefaultCellStyle = DataGridViewCellStyle8
        Me.TableConfigurations.RowHeadersVisible = False
        Me.TableConfigurations.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableConfigurations.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.TableConfigurations.Size = New System.Drawing.Size(552, 328)
        Me.TableConfigurations.StandardTab = True
        Me.TableConfigurations.TabIndex = 15
        '
        'ColumnConfigurationServer
        '
        Me.ColumnConfigurationServer.DataPropertyName = "Server"
        Me.ColumnConfigurationServer.HeaderText = "Server"
        Me.ColumnConfigurationServer.MinimumWidth = 3
        Me.ColumnConfigurationServer.Name = "ColumnConfigurationServer"
        Me.ColumnConfigurationServer.ReadOnly = True
        Me.ColumnConfigurationServer.Width = 80
        '
        'ColumnConfigurationDatabase
        '
        Me.ColumnConfigurationDatabase.DataPropertyName = "Database"
        Me.ColumnConfigurationDatabase.HeaderText = "Database"
        Me.ColumnConfigurationDatabase.MinimumWidth = 3
        Me.ColumnConfigurationDatabase.Name = "ColumnConfigurationDatabase"
        Me.ColumnConfigurationDatabase.ReadOnly = True
        Me.ColumnConfigurationDatabase.Width = 78
        '
        'ColumnConfigurationUserName
        '
        Me.ColumnConfigurationUserName.DataPropertyName = "UserName"
        Me.ColumnConfigurationUserName.HeaderText = "UserName"
        Me.ColumnConfigurationUserName.Name = "ColumnConfigurationUserName"
        Me.ColumnConfigurationUserName.ReadOnly = True
        Me.ColumnConfigurationUserName.Width = 80
        '
        'ColumnConfigurationConfiguration
        '
        Me.ColumnConfigurationConfiguration.DataPropertyName = "Configuration"
        Me.ColumnConfigurationConfiguration.HeaderText = "Configuration"
        Me.ColumnConfigurationConfiguration.Name = "ColumnConfigurationConfiguration"
        Me.ColumnConfigurationConfiguration.ReadOnly = True
        Me.ColumnConfigurationConfiguration.Width = 94
        '
        'ColumnConfigurationObject
        '
        Me.ColumnConfigurationObject.DataPropertyName = "QueryObject"
        Me.ColumnConfigurationObject.HeaderText = "Query Object"
        Me.ColumnConfigurationObject.Name = "ColumnConfigurationObject"
        Me.ColumnConfigurationObject.ReadOnly = True
        Me.ColumnConfigurationObject.Width = 94
        '
        'TabPageDataTables
        '
        Me.TabPageDataTables.AutoScroll = True
        Me.TabPageDataTables.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TabPageDataTables.Controls.Add(Me.TableDataTables)
        Me.TabPageDataTables.Location = New System.Drawing.Point(4, 22)
        Me.TabPageDataTables.Name = "TabPageDataTables"
        Me.TabPageDataTables.Padding = New System.Windows.Forms.Padding(5)
        Me.TabPageDataTables.Size = New System.Drawing.Size(562, 338)
        Me.TabPageDataTables.TabIndex = 3
        Me.TabPageDataTables.Text = "Data Tables"
        '
        'TableDataTables
        '
        Me.TableDataTables.AllowUserToAddRows = False
        Me.TableDataTables.AllowUserToDeleteRows = False
        Me.TableDataTables.AllowUserToOrderColumns = True
        Me.TableDataTables.AllowUserToResizeRows = False
        Me.TableDataTables.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.TableDataTables.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle9.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle9.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle9.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle9.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle9.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle9.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle9.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableDataTables.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle9
        Me.TableDataTables.ColumnHeadersHeight = 21
        Me.TableDataTables.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.TableDataTables.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnDataTableSheet, Me.ColumnDataTableObjectName, Me.ColumnDataTableObjectType, Me.ColumnDataTableIsEditable, Me.ColumnDataTableQueryList, Me.ColumnDataTableUserName, Me.ColumnDataTableServer, Me.ColumnDataTableDatabase, Me.ColumnDataTableProvider})
        DataGridViewCellStyle10.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle10.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle10.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle10.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle10.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle10.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle10.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableDataTables.DefaultCellStyle = DataGridViewCellStyle10
        Me.TableDataTables.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableDataTables.GridColor = System.Drawing.SystemColors.Control
        Me.TableDataTables.Location = New System.Drawing.Point(5, 5)
        Me.TableDataTables.Name = "TableDataTables"
        Me.TableDataTables.ReadOnly = True
        Me.TableDataTables.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single
        DataGridViewCellStyle11.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle11.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle11.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle11.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle11.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle11.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle11.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableDataTables.RowHeadersDefaultCellStyle = DataGridViewCellStyle11
        Me.TableDataTables.RowHeadersVisible = False
        Me.TableDataTables.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableDataTables.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.TableDataTables.Size = New System.Drawing.Size(552, 328)
        Me.TableDataTables.StandardTab = True
        Me.TableDataTables.TabIndex = 14
        '
        'ColumnDataTableSheet
        '
        Me.ColumnDataTableSheet.DataPropertyName = "SheetName"
        Me.ColumnDataTableSheet.Frozen = True
        Me.ColumnDataTableSheet.HeaderText = "Sheet"
        Me.ColumnDataTableSheet.MinimumWidth = 3
        Me.ColumnDataTableSheet.Name = "ColumnDataTableSheet"
        Me.ColumnDataTableSheet.ReadOnly = True
        Me.ColumnDataTableSheet.Width = 60
        '
        'ColumnDataTableObjectName
        '
        Me.ColumnDataTableObjectName.DataPropertyName = "QueryObject"
        Me.ColumnDataTableObjectName.Frozen = True
        Me.ColumnDataTableObjectName.HeaderText = "Object"
        Me.ColumnDataTableObjectName.MinimumWidth = 3
        Me.ColumnDataTableObjectName.Name = "ColumnDataTableObjectName"
        Me.ColumnDataTableObjectName.ReadOnly = True
        Me.ColumnDataTableObjectName.Width = 63
        '
        'ColumnDataTableObjectType
        '
        Me.ColumnDataTableObjectType.DataPropertyName = "TranslatedType"
        Me.ColumnDataTableObjectType.HeaderText = "Type"
        Me.ColumnDataTableObjectType.MinimumWidth = 3
        Me.ColumnDataTableObjectType.Name = "ColumnDataTableObjectType"
        Me.ColumnDataTableObjectType.ReadOnly = True
        Me.ColumnDataTableObjectType.Width = 56
        '
        'ColumnDataTableIsEditable
        '
        Me.ColumnDataTableIsEditable.DataPropertyName = "DisplayIsEditable"
        Me.ColumnDataTableIsEditable.HeaderText = "Editable"
        Me.ColumnDataTableIsEditable.MinimumWidth = 3
        Me.ColumnDataTableIsEditable.Name = "ColumnDataTableIsEditable"
        Me.ColumnDataTableIsEditable.ReadOnly = True
        Me.ColumnDataTableIsEditable.Width = 70
        '
        'ColumnDataTableQueryList
        '
        Me.ColumnDataTableQueryList.DataPropertyName = "QueryList"
        Me.ColumnDataTableQueryList.HeaderText = "Query List"
        Me.ColumnDataTableQueryList.MinimumWidth = 3
        Me.ColumnDataTableQueryList.Name = "ColumnDataTableQueryList"
        Me.ColumnDataTableQueryList.ReadOnly = True
        Me.ColumnDataTableQueryList.Width = 79
        '
        'ColumnDataTableUserName
        '
        Me.ColumnDataTableUserName.DataPropertyName = "UserName"
        Me.ColumnDataTableUserName.HeaderText = "UserName"
        Me.ColumnDataTableUserName.Name = "ColumnDataTableUserName"
        Me.ColumnDataTableUserName.ReadOnly = True
        Me.ColumnDataTableUserName.Width = 70
        '
        'ColumnDataTableServer
        '
        Me.ColumnDataTableServer.DataPropertyName = "Server"
        Me.ColumnDataTableServer.HeaderText = "Server"
        Me.ColumnDataTableServer.MinimumWidth = 3
        Me.ColumnDataTableServer.Name = "ColumnDataTableServer"
        Me.ColumnDataTableServer.ReadOnly = True
        Me.ColumnDataTableServer.Width = 63
        '
        'ColumnDataTableDatabase
        '
        Me.ColumnDataTableDatabase.DataPropertyName = "Database"
        Me.ColumnDataTableDatabase.HeaderText = "Database"
        Me.ColumnDataTableDatabase.MinimumWidth = 3
        Me.ColumnDataTableDatabase.Name = "ColumnDataTableDatabase"
        Me.ColumnDataTableDatabase.ReadOnly = True
        Me.ColumnDataTableDatabase.Width = 78
        '
        'ColumnDataTableProvider
        '
        Me.ColumnDataTableProvider.DataPropertyName = "Provider"
        Me.ColumnDataTableProvider.HeaderText = "Provider"
        Me.ColumnDataTableProvider.Name = "ColumnDataTableProvider"
        Me.ColumnDataTableProvider.ReadOnly = True
        '
        'TabPageDatabaseObjects
        '
        Me.TabPageDatabaseObjects.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TabPageDatabaseObjects.Controls.Add(Me.TableDatabaseObjects)
        Me.TabPageDatabaseObjects.Location = New System.Drawing.Point(4, 22)
        Me.TabPageDatabaseObjects.Name = "TabPageDatabaseObjects"
        Me.TabPageDatabaseObjects.Padding = New System.Windows.Forms.Padding(5)
        Me.TabPageDatabaseObjects.Size = New System.Drawing.Size(562, 338)
        Me.TabPageDatabaseObjects.TabIndex = 5
        Me.TabPageDatabaseObjects.Text = "Database Objects"
        '
        'TableDatabaseObjects
        '
        Me.TableDatabaseObjects.AllowUserToAddRows = False
        Me.TableDatabaseObjects.AllowUserToDeleteRows = False
        Me.TableDatabaseObjects.AllowUserToOrderColumns = True
        Me.TableDatabaseObjects.AllowUserToResizeRows = False
        Me.TableDatabaseObjects.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.TableDatabaseObjects.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle2.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle2.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle2.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle2.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle2.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle2.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle2.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableDatabaseObjects.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle2
        Me.TableDatabaseObjects.ColumnHeadersHeight = 21
        Me.TableDatabaseObjects.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.TableDatabaseObjects.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnDatabaseObjectQueryList, Me.ColumnDatabaseObjectObjectName, Me.ColumnDatabaseObjectObjectType, Me.ColumnDatabaseObjectIsEditable, Me.ColumnDatabaseObjectInsertProcedure, Me.ColumnDatabaseObjectUpdateProcedure, Me.ColumnDatabaseObjectDeleteProcedure, Me.ColumnDatabaseObjectTranslatedName, Me.ColumnDatabaseObjectTranslatedDesc, Me.ColumnDatabaseObjectServer, Me.ColumnDatabaseObjectDatabase})
        DataGridViewCellStyle3.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle3.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle3.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle3.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle3.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle3.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle3.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableDatabaseObjects.DefaultCellStyle = DataGridViewCellStyle3
        Me.TableDatabaseObjects.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableDatabaseObjects.GridColor = System.Drawing.SystemColors.Control
        Me.TableDatabaseObjects.Location = New System.Drawing.Point(5, 5)
        Me.TableDatabaseObjects.Name = "TableDatabaseObjects"
        Me.TableDatabaseObjects.ReadOnly = True
        Me.TableDatabaseObjects.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single
        DataGridViewCellStyle13.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle13.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle13.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle13.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle13.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle13.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle13.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableDatabaseObjects.RowHeadersDefaultCellStyle = DataGridViewCellStyle13
        Me.TableDatabaseObjects.RowHeadersVisible = False
        Me.TableDatabaseObjects.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableDatabaseObjects.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.TableDatabaseObjects.Size = New System.Drawing.Size(552, 328)
        Me.TableDatabaseObjects.StandardTab = True
        Me.TableDatabaseObjects.TabIndex = 9
        '
        'TabPageEventHandlers
        '
        Me.TabPageEventHandlers.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TabPageEventHandlers.Controls.Add(Me.TableHandlers)
        Me.TabPageEventHandlers.Location = New System.Drawing.Point(4, 22)
        Me.TabPageEventHandlers.Name = "TabPageEventHandlers"
        Me.TabPageEventHandlers.Padding = New System.Windows.Forms.Padding(5)
        Me.TabPageEventHandlers.Size = New System.Drawing.Size(562, 338)
        Me.TabPageEventHandlers.TabIndex = 4
        Me.TabPageEventHandlers.Text = "Event Handlers"
        '
        'TableHandlers
        '
        Me.TableHandlers.AllowUserToAddRows = False
        Me.TableHandlers.AllowUserToDeleteRows = False
        Me.TableHandlers.AllowUserToOrderColumns = True
        Me.TableHandlers.AllowUserToResizeRows = False
        Me.TableHandlers.BackgroundColor = System.Drawing.SystemColors.ControlLightLight
        Me.TableHandlers.ColumnHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.None
        DataGridViewCellStyle4.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle4.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle4.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle4.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle4.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle4.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle4.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableHandlers.ColumnHeadersDefaultCellStyle = DataGridViewCellStyle4
        Me.TableHandlers.ColumnHeadersHeight = 21
        Me.TableHandlers.ColumnHeadersHeightSizeMode = System.Windows.Forms.DataGridViewColumnHeadersHeightSizeMode.DisableResizing
        Me.TableHandlers.Columns.AddRange(New System.Windows.Forms.DataGridViewColumn() {Me.ColumnHandlerSheet, Me.ColumnHandlerObjectName, Me.ColumnHandlerColumnName, Me.ColumnHandlerEventName, Me.ColumnHandlerEventHandlerSchema, Me.ColumnHandlerEventHandlerName, Me.ColumnHandlerEventHandlerType, Me.ColumnHandlerTargetSheet, Me.ColumnHandlerMenuOrder, Me.ColumnHandlerEditParameters, Me.ColumnHandlerServer, Me.ColumnHandlerDatabase})
        DataGridViewCellStyle12.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle12.BackColor = System.Drawing.SystemColors.Window
        DataGridViewCellStyle12.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle12.ForeColor = System.Drawing.SystemColors.ControlText
        DataGridViewCellStyle12.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle12.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle12.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableHandlers.DefaultCellStyle = DataGridViewCellStyle12
        Me.TableHandlers.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableHandlers.GridColor = System.Drawing.SystemColors.Control
        Me.TableHandlers.Location = New System.Drawing.Point(5, 5)
        Me.TableHandlers.Name = "TableHandlers"
        Me.TableHandlers.ReadOnly = True
        Me.TableHandlers.RowHeadersBorderStyle = System.Windows.Forms.DataGridViewHeaderBorderStyle.Single
        DataGridViewCellStyle6.Alignment = System.Windows.Forms.DataGridViewContentAlignment.MiddleLeft
        DataGridViewCellStyle6.BackColor = System.Drawing.SystemColors.Control
        DataGridViewCellStyle6.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        DataGridViewCellStyle6.ForeColor = System.Drawing.SystemColors.WindowText
        DataGridViewCellStyle6.SelectionBackColor = System.Drawing.SystemColors.Highlight
        DataGridViewCellStyle6.SelectionForeColor = System.Drawing.SystemColors.HighlightText
        DataGridViewCellStyle6.WrapMode = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableHandlers.RowHeadersDefaultCellStyle = DataGridViewCellStyle6
        Me.TableHandlers.RowHeadersVisible = False
        Me.TableHandlers.RowTemplate.Resizable = System.Windows.Forms.DataGridViewTriState.[False]
        Me.TableHandlers.SelectionMode = System.Windows.Forms.DataGridViewSelectionMode.CellSelect
        Me.TableHandlers.Size = New System.Drawing.Size(552, 328)
        Me.TableHandlers.StandardTab = True
        Me.TableHandlers.TabIndex = 7
        '
        'ColumnHandlerSheet
        '
        Me.ColumnHandlerSheet.DataPropertyName = "SheetName"
        Me.ColumnHandlerSheet.Frozen = True
        Me.ColumnHandlerSheet.HeaderText = "Sheet"
        Me.ColumnHandlerSheet.MinimumWidth = 3
        Me.ColumnHandlerSheet.Name = "ColumnHandlerSheet"
        Me.ColumnHandlerSheet.ReadOnly = True
        Me.ColumnHandlerSheet.Width = 60
        '
        'ColumnHandlerObjectName
        '
        Me.ColumnHandlerObjectName.DataPropertyName = "QueryObject"
        Me.ColumnHandlerObjectName.Frozen = True
        Me.ColumnHandlerObjectName.HeaderText = "Object"
        Me.ColumnHandlerObjectName.MinimumWidth = 3
        Me.ColumnHandlerObjectName.Name = "ColumnHandlerObjectName"
        Me.ColumnHandlerObjectName.ReadOnly = True
        Me.ColumnHandlerObjectName.Width = 63
        '
        'ColumnHandlerColumnName
        '
        Me.ColumnHandlerColumnName.DataPropertyName = "ColumnName"
        Me.ColumnHandlerColumnName.HeaderText = "Column"
        Me.ColumnHandlerColumnName.MinimumWidth = 3
        Me.ColumnHandlerColumnName.Name = "ColumnHandlerColumnName"
        Me.ColumnHandlerColumnName.ReadOnly = True
        Me.ColumnHandlerColumnName.Width = 67
        '
        'ColumnHandlerEventName
        '
        Me.ColumnHandlerEventName.DataPropertyName = "EventName"
        Me.ColumnHandlerEventName.HeaderText = "Event"
        Me.ColumnHandlerEventName.MinimumWidth = 3
        Me.ColumnHandlerEventName.Name = "ColumnHandlerEventName"
        Me.ColumnHandlerEventName.ReadOnly = True
        Me.ColumnHandlerEventName.Width = 60
        '
        'ColumnHandlerEventHandlerSchema
        '
        Me.ColumnHandlerEventHandlerSchema.DataPropertyName = "HandlerSchema"
        Me.ColumnHandlerEventHandlerSchema.HeaderText = "Handler Schema"
        Me.ColumnHandlerEventHandlerSchema.Name = "ColumnHandlerEventHandlerSchema"
        Me.ColumnHandlerEventHandlerSchema.ReadOnly = True
        '
        'ColumnHandlerEventHandlerName
        '
        Me.ColumnHandlerEventHandlerName.DataPropertyName = "HandlerName"
        Me.ColumnHandlerEventHandlerName.HeaderText = "Handler Name"
        Me.ColumnHandlerEventHandlerName.MinimumWidth = 3
        Me.ColumnHandlerEventHandlerName.Name = "ColumnHandlerEventHandlerName"
        Me.ColumnHandlerEventHandlerName.ReadOnly = True
        '
        'ColumnHandlerEventHandlerType
        '
        Me.ColumnHandlerEventHandlerType.DataPropertyName = "HandlerType"
        Me.ColumnHandlerEventHandlerType.HeaderText = "Handler Type"
        Me.ColumnHandlerEventHandlerType.Name = "ColumnHandlerEventHandlerType"
        Me.ColumnHandlerEventHandlerType.ReadOnly = True
        '
        'ColumnHandlerTargetSheet
        '
        Me.ColumnHandlerTargetSheet.DataPropertyName = "TargetSheet"
        Me.ColumnHandlerTargetSheet.HeaderText = "Target Sheet"
        Me.ColumnHandlerTargetSheet.MinimumWidth = 3
        Me.ColumnHandlerTargetSheet.Name = "ColumnHandlerTargetSheet"
        Me.ColumnHandlerTargetSheet.ReadOnly = True
        Me.ColumnHandlerTargetSheet.Width = 94
        '
        'ColumnHandlerMenuOrder
        '
        Me.ColumnHandlerMenuOrder.DataPropertyName = "MenuOrder"
        Me.ColumnHandlerMenuOrder.HeaderText = "Menu Order"
        Me.ColumnHandlerMenuOrder.Name = "ColumnHandlerMenuOrder"
        Me.ColumnHandlerMenuOrder.ReadOnly = True
        Me.ColumnHandlerMenuOrder.Width = 88
        '
        'ColumnHandlerEditParameters
        '
        Me.ColumnHandlerEditParameters.DataPropertyName = "EditParameters"
        Me.ColumnHandlerEditParameters.HeaderText = "Edit Parameters"
        Me.ColumnHandlerEditParameters.Name = "ColumnHandlerEditParameters"
        Me.ColumnHandlerEditParameters.ReadOnly = True
        Me.ColumnHandlerEditParameters.Width = 106
        '
        'ColumnHandlerServer
        '
        Me.ColumnHandlerServer.DataPropertyName = "Server"
        Me.ColumnHandlerServer.HeaderText = "Server"
        Me.ColumnHandlerServer.MinimumWidth = 3
        Me.ColumnHandlerServer.Name = "ColumnHandlerServer"
        Me.ColumnHandlerServer.ReadOnly = True
        Me.ColumnHandlerServer.Width = 63
        '
        'ColumnHandlerDatabase
        '
        Me.ColumnHandlerDatabase.DataPropertyName = "Database"
        Me.ColumnHandlerDatabase.HeaderText = "Database"
        Me.ColumnHandlerDatabase.MinimumWidth = 3
        Me.ColumnHandlerDatabase.Name = "ColumnHandlerDatabase"
        Me.ColumnHandlerDatabase.ReadOnly = True
        Me.ColumnHandlerDatabase.Width = 78
        '
        'BindingSourceConfigurations
        '
        Me.BindingSourceConfigurations.DataSource = GetType(Global.DbConfigurationInfo)
        '
        'BindingSourceDbListObjectGridInfo
        '
        Me.BindingSourceDbListObjectGridInfo.DataSource = GetType(Object)
        '
        'BindingSourceDbObjectGridInfo
        '
        Me.BindingSourceDbObjectGridInfo.DataSource = GetType(Global.SaveToDB.DbObjectGridInfo)
        '
        'BindingSourceDbHandlerGridInfo
        '
        Me.BindingSourceDbHandlerGridInfo.DataSource = GetType(Global.SaveToDB.DbHandlerGridInfo)
        '
        'ColumnDatabaseObjectQueryList
        '
        Me.ColumnDatabaseObjectQueryList.DataPropertyName = "QueryList"
        Me.ColumnDatabaseObjectQueryList.Frozen = True
        Me.ColumnDatabaseObjectQueryList.HeaderText = "Query List"
        Me.ColumnDatabaseObjectQueryList.MinimumWidth = 3
        Me.ColumnDatabaseObjectQueryList.Name = "ColumnDatabaseObjectQueryList"
        Me.ColumnDatabaseObjectQueryList.ReadOnly = True
        Me.ColumnDatabaseObjectQueryList.Width = 79
        '
        'ColumnDatabaseObjectObjectName
        '
        Me.ColumnDatabaseObjectObjectName.DataPropertyName = "QueryObject"
        Me.ColumnDatabaseObjectObjectName.Frozen = True
        Me.ColumnDatabaseObjectObjectName.HeaderText = "Object"
        Me.ColumnDatabaseObjectObjectName.MinimumWidth = 3
        Me.ColumnDatabaseObjectObjectName.Name = "ColumnDatabaseObjectObjectName"
        Me.ColumnDatabaseObjectObjectName.ReadOnly = True
        Me.ColumnDatabaseObjectObjectName.Width = 63
        '
        'ColumnDatabaseObjectObjectType
        '
        Me.ColumnDatabaseObjectObjectType.DataPropertyName = "TranslatedType"
        Me.ColumnDatabaseObjectObjectType.HeaderText = "Type"
        Me.ColumnDatabaseObjectObjectType.MinimumWidth = 3
        Me.ColumnDatabaseObjectObjectType.Name = "ColumnDatabaseObjectObjectType"
        Me.ColumnDatabaseObjectObjectType.ReadOnly = True
        Me.ColumnDatabaseObjectObjectType.Width = 56
        '
        'ColumnDatabaseObjectIsEditable
        '
        Me.ColumnDatabaseObjectIsEditable.DataPropertyName = "DisplayIsEditable"
        Me.ColumnDatabaseObjectIsEditable.HeaderText = "Editable"
        Me.ColumnDatabaseObjectIsEditable.MinimumWidth = 3
        Me.ColumnDatabaseObjectIsEditable.Name = "ColumnDatabaseObjectIsEditable"
        Me.ColumnDatabaseObjectIsEditable.ReadOnly = True
        Me.ColumnDatabaseObjectIsEditable.Visible = False
        Me.ColumnDatabaseObjectIsEditable.Width = 70
        '
        'ColumnDatabaseObjectInsertProcedure
        '
        Me.ColumnDatabaseObjectInsertProcedure.DataPropertyName = "InsertProcedure"
        Me.ColumnDatabaseObjectInsertProcedure.HeaderText = "Insert Procedure"
        Me.ColumnDatabaseObjectInsertProcedure.MinimumWidth = 3
        Me.ColumnDatabaseObjectInsertProcedure.Name = "ColumnDatabaseObjectInsertProcedure"
        Me.ColumnDatabaseObjectInsertProcedure.ReadOnly = True
        Me.ColumnDatabaseObjectInsertProcedure.Width = 110
        '
        'ColumnDatabaseObjectUpdateProcedure
        '
        Me.ColumnDatabaseObjectUpdateProcedure.DataPropertyName = "UpdateProcedure"
        Me.ColumnDatabaseObjectUpdateProcedure.HeaderText = "Update Procedure"
        Me.ColumnDatabaseObjectUpdateProcedure.MinimumWidth = 3
        Me.ColumnDatabaseObjectUpdateProcedure.Name = "ColumnDatabaseObjectUpdateProcedure"
        Me.ColumnDatabaseObjectUpdateProcedure.ReadOnly = True
        Me.ColumnDatabaseObjectUpdateProcedure.Width = 119
        '
        'ColumnDatabaseObjectDeleteProcedure
        '
        Me.ColumnDatabaseObjectDeleteProcedure.DataPropertyName = "DeleteProcedure"
        Me.ColumnDatabaseObjectDeleteProcedure.HeaderText = "Delete Procedure"
        Me.ColumnDatabaseObjectDeleteProcedure.MinimumWidth = 3
        Me.ColumnDatabaseObjectDeleteProcedure.Name = "ColumnDatabaseObjectDeleteProcedure"
        Me.ColumnDatabaseObjectDeleteProcedure.ReadOnly = True
        Me.ColumnDatabaseObjectDeleteProcedure.Width = 115
        '
        'ColumnDatabaseObjectTranslatedName
        '
        Me.ColumnDatabaseObjectTranslatedName.DataPropertyName = "TranslatedName"
        Me.ColumnDatabaseObjectTranslatedName.HeaderText = "Translated Name"
        Me.ColumnDatabaseObjectTranslatedName.MinimumWidth = 3
        Me.ColumnDatabaseObjectTranslatedName.Name = "ColumnDatabaseObjectTranslatedName"
        Me.ColumnDatabaseObjectTranslatedName.ReadOnly = True
        Me.ColumnDatabaseObjectTranslatedName.Width = 113
        '
        'ColumnDatabaseObjectTranslatedDesc
        '
        Me.ColumnDatabaseObjectTranslatedDesc.DataPropertyName = "TranslatedDesc"
        Me.ColumnDatabaseObjectTranslatedDesc.HeaderText = "Translated Description"
        Me.ColumnDatabaseObjectTranslatedDesc.MinimumWidth = 3
        Me.ColumnDatabaseObjectTranslatedDesc.Name = "ColumnDatabaseObjectTranslatedDesc"
        Me.ColumnDatabaseObjectTranslatedDesc.ReadOnly = True
        Me.ColumnDatabaseObjectTranslatedDesc.Width = 138
        '
        'ColumnDatabaseObjectServer
        '
        Me.ColumnDatabaseObjectServer.DataPropertyName = "Server"
        Me.ColumnDatabaseObjectServer.HeaderText = "Server"
        Me.ColumnDatabaseObjectServer.MinimumWidth = 3
        Me.ColumnDatabaseObjectServer.Name = "ColumnDatabaseObjectServer"
        Me.ColumnDatabaseObjectServer.ReadOnly = True
        Me.ColumnDatabaseObjectServer.Width = 63
        '
        'ColumnDatabaseObjectDatabase
        '
        Me.ColumnDatabaseObjectDatabase.DataPropertyName = "Database"
        Me.ColumnDatabaseObjectDatabase.HeaderText = "Database"
        Me.ColumnDatabaseObjectDatabase.MinimumWidth = 3
        Me.ColumnDatabaseObjectDatabase.Name = "ColumnDatabaseObjectDatabase"
        Me.ColumnDatabaseObjectDatabase.ReadOnly = True
        Me.ColumnDatabaseObjectDatabase.Width = 78
        '
        'FormWorkbookInfo
        '
        Me.AcceptButton = Me.ButtonOK
        Me.AutoScaleDimensions = New System.Drawing.SizeF(6.0!, 13.0!)
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Font
        Me.CancelButton = Me.ButtonCancel
        Me.ClientSize = New System.Drawing.Size(584, 412)
        Me.Controls.Add(Me.PanelTop)
        Me.Controls.Add(Me.PanelBottom)
        Me.HelpButton = True
        Me.Icon = CType(resources.GetObject("$this.Icon"), System.Drawing.Icon)
        Me.MinimumSize = New System.Drawing.Size(300, 200)
        Me.Name = "FormWorkbookInfo"
        Me.SizeGripStyle = System.Windows.Forms.SizeGripStyle.Show
        Me.Text = "Workbook Information"
        Me.PanelBottom.ResumeLayout(False)
        Me.PanelTop.ResumeLayout(False)
        Me.TabControl.ResumeLayout(False)
        Me.TabPageConfigurations.ResumeLayout(False)
        CType(Me.TableConfigurations, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageDataTables.ResumeLayout(False)
        CType(Me.TableDataTables, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageDatabaseObjects.ResumeLayout(False)
        CType(Me.TableDatabaseObjects, System.ComponentModel.ISupportInitialize).EndInit()
        Me.TabPageEventHandlers.ResumeLayout(False)
        CType(Me.TableHandlers, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSourceConfigurations, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSourceDbListObjectGridInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSourceDbObjectGridInfo, System.ComponentModel.ISupportInitialize).EndInit()
        CType(Me.BindingSourceDbHandlerGridInfo, System.ComponentModel.ISupportInitialize).EndInit()
        Me.ResumeLayout(False)

    End Sub

    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonOK As System.Windows.Forms.Button
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents PanelTop As System.Windows.Forms.Panel
    Friend WithEvents ButtonHelp As System.Windows.Forms.Button
    Friend WithEvents BindingSourceDbListObjectGridInfo As System.Windows.Forms.BindingSource
    Friend WithEvents BindingSourceDbObjectGridInfo As System.Windows.Forms.BindingSource
    Friend WithEvents BindingSourceDbHandlerGridInfo As System.Windows.Forms.BindingSource
    Friend WithEvents TabControl As System.Windows.Forms.TabControl
    Friend WithEvents TabPageDataTables As System.Windows.Forms.TabPage
    Friend WithEvents TableDataTables As System.Windows.Forms.DataGridView
    Friend WithEvents TabPageDatabaseObjects As System.Windows.Forms.TabPage
    Friend WithEvents TableDatabaseObjects As System.Windows.Forms.DataGridView
    Friend WithEvents TabPageEventHandlers As System.Windows.Forms.TabPage
    Friend WithEvents TableHandlers As System.Windows.Forms.DataGridView
    Friend WithEvents TabPageConfigurations As System.Windows.Forms.TabPage
    Friend WithEvents TableConfigurations As System.Windows.Forms.DataGridView
    Friend WithEvents BindingSourceConfigurations As System.Windows.Forms.BindingSource
    Friend WithEvents ColumnConfigurationServer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnConfigurationDatabase As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnConfigurationUserName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnConfigurationConfiguration As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnConfigurationObject As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDataTableSheet As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDataTableObjectName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDataTableObjectType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDataTableIsEditable As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDataTableQueryList As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDataTableUserName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDataTableServer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDataTableDatabase As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDataTableProvider As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnHandlerSheet As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnHandlerObjectName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnHandlerColumnName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnHandlerEventName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnHandlerEventHandlerSchema As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnHandlerEventHandlerName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnHandlerEventHandlerType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnHandlerTargetSheet As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnHandlerMenuOrder As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnHandlerEditParameters As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnHandlerServer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnHandlerDatabase As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDatabaseObjectQueryList As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDatabaseObjectObjectName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDatabaseObjectObjectType As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDatabaseObjectIsEditable As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDatabaseObjectInsertProcedure As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDatabaseObjectUpdateProcedure As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDatabaseObjectDeleteProcedure As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDatabaseObjectTranslatedName As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDatabaseObjectTranslatedDesc As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDatabaseObjectServer As System.Windows.Forms.DataGridViewTextBoxColumn
    Friend WithEvents ColumnDatabaseObjectDatabase As System.Windows.Forms.DataGridViewTextBoxColumn
End Class
End Namespace
