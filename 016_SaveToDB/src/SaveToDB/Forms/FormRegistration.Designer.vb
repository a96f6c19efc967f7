Namespace SaveToDB.Forms
<Global.Microsoft.VisualBasic.CompilerServices.DesignerGenerated()> _
Partial Class FormRegistration
    Inherits System.Windows.Forms.Form

    'Form overrides dispose to clean up the component list.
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

    'Required by the Windows Form Designer
    Private components As System.ComponentModel.IContainer

    'NOTE: The following procedure is required by the Windows Form Designer
    'It can be modified using the Windows Form Designer.  
    'Do not modify it using the code editor.
    <System.Diagnostics.DebuggerStepThrough()> _
    Private Sub InitializeComponent()
        Dim resources As System.ComponentModel.ComponentResourceManager = New System.ComponentModel.ComponentResourceManager(GetType(FormRegistration))
        Me.PanelBottom = New System.Windows.Forms.Panel()
        Me.ButtonCancel = New System.Windows.Forms.Button()
        Me.ButtonBack = New System.Windows.Forms.Button()
        Me.ButtonNext = New System.Windows.Forms.Button()
        Me.ButtonFinish = New System.Windows.Forms.Button()
        Me.LinkLabelPrivacy = New System.Windows.Forms.LinkLabel()
        Me.TabControl1 = New System.Windows.Forms.TabControl()
        Me.TabPageProductCode = New System.Windows.Forms.TabPage()
        Me.ButtonPurchase = New System.Windows.Forms.Button()
        Me.LabelCopyrightCheckProductCode = New System.Windows.Forms.Label()
        Me.MaskedTextBoxCode = New System.Windows.Forms.MaskedTextBox()
        Me.RadioButtonExpressEdition = New System.Windows.Forms.RadioButton()
        Me.RadioButtonCopyrightEE = New System.Windows.Forms.RadioButton()
        Me.TabPageUserData = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanelUserData = New System.Windows.Forms.TableLayoutPanel()
        Me.RadioButtonRegisterOnline = New System.Windows.Forms.RadioButton()
        Me.RadioButtonRegisterByEmail = New System.Windows.Forms.RadioButton()
        Me.LabelFirstName = New System.Windows.Forms.Label()
        Me.LabelLastName = New System.Windows.Forms.Label()
        Me.LabelEmail = New System.Windows.Forms.Label()
        Me.LabelCompany = New System.Windows.Forms.Label()
        Me.LabelRole = New System.Windows.Forms.Label()
        Me.TextBoxFirstName = New System.Windows.Forms.TextBox()
        Me.TextBoxLastName = New System.Windows.Forms.TextBox()
        Me.TextBoxEmail = New System.Windows.Forms.TextBox()
        Me.TextBoxCompany = New System.Windows.Forms.TextBox()
        Me.ListBoxRole = New System.Windows.Forms.ListBox()
        Me.LabelState = New System.Windows.Forms.Label()
        Me.LabelCountry = New System.Windows.Forms.Label()
        Me.TextBoxState = New System.Windows.Forms.TextBox()
        Me.TextBoxCountry = New System.Windows.Forms.TextBox()
        Me.LabelCopyrightFirstNameSign = New System.Windows.Forms.Label()
        Me.LabelCopyrightLastNameSign = New System.Windows.Forms.Label()
        Me.LabelCopyrightEmalSign = New System.Windows.Forms.Label()
        Me.LabelCopyrightCompanySign = New System.Windows.Forms.Label()
        Me.LabelCopyrightCountrySign = New System.Windows.Forms.Label()
        Me.CheckBoxAgreement = New System.Windows.Forms.CheckBox()
        Me.PanelPage1Top = New System.Windows.Forms.Panel()
        Me.LabelPage1Icon = New System.Windows.Forms.Label()
        Me.LabelPage1Important = New System.Windows.Forms.Label()
        Me.TabPageVerifyData = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanelRegMail = New System.Windows.Forms.TableLayoutPanel()
        Me.TextBoxRegMailSubject = New System.Windows.Forms.TextBox()
        Me.LabelRegMailSubject = New System.Windows.Forms.Label()
        Me.LabelRegMailFrom = New System.Windows.Forms.Label()
        Me.TextBoxRegMailFrom = New System.Windows.Forms.TextBox()
        Me.TextBoxRegMailTo = New System.Windows.Forms.TextBox()
        Me.LabelRegMailTo = New System.Windows.Forms.Label()
        Me.TextBoxRegMailMessage = New System.Windows.Forms.TextBox()
        Me.LabelRegMailMessage = New System.Windows.Forms.Label()
        Me.PanelPage2Top = New System.Windows.Forms.Panel()
        Me.LabelPage2Icon = New System.Windows.Forms.Label()
        Me.LabelPage2Important = New System.Windows.Forms.Label()
        Me.TabPageActivationCode = New System.Windows.Forms.TabPage()
        Me.TableLayoutPanel2 = New System.Windows.Forms.TableLayoutPanel()
        Me.LabelRegistrationCode = New System.Windows.Forms.Label()
        Me.TextBoxActivationCode = New System.Windows.Forms.TextBox()
        Me.TextBoxRegistrationCode = New System.Windows.Forms.TextBox()
        Me.LabelActivationCode = New System.Windows.Forms.Label()
        Me.PanelPage3Top = New System.Windows.Forms.Panel()
        Me.LabelPage3Icon = New System.Windows.Forms.Label()
        Me.LabelPage3Important = New System.Windows.Forms.Label()
        Me.TabPageFinish = New System.Windows.Forms.TabPage()
        Me.LabelSuccessfulRegistration = New System.Windows.Forms.Label()
        Me.LabelCopyrightAbout = New System.Windows.Forms.Label()
        Me.LabelCopyrightExpire = New System.Windows.Forms.Label()
        Me.PanelBottom.SuspendLayout()
        Me.TabControl1.SuspendLayout()
        Me.TabPageProductCode.SuspendLayout()
        Me.TabPageUserData.SuspendLayout()
        Me.TableLayoutPanelUserData.SuspendLayout()
        Me.PanelPage1Top.SuspendLayout()
        Me.TabPageVerifyData.SuspendLayout()
        Me.TableLayoutPanelRegMail.SuspendLayout()
        Me.PanelPage2Top.SuspendLayout()
        Me.TabPageActivationCode.SuspendLayout()
        Me.TableLayoutPanel2.SuspendLayout()
        Me.PanelPage3Top.SuspendLayout()
        Me.TabPageFinish.SuspendLayout()
        Me.SuspendLayout()
        '
        'PanelBottom
        '
        Me.PanelBottom.BackColor = System.Drawing.Color.Transparent
        Me.PanelBottom.Controls.Add(Me.ButtonCancel)
        Me.PanelBottom.Controls.Add(Me.ButtonBack)
        Me.PanelBottom.Controls.Add(Me.ButtonNext)
        Me.PanelBottom.Controls.Add(Me.ButtonFinish)
        Me.PanelBottom.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.PanelBottom.Location = New System.Drawing.Point(0, 298)
        Me.PanelBottom.Name = "PanelBottom"
        Me.PanelBottom.Size = New System.Drawing.Size(494, 34)
        Me.PanelBottom.TabIndex = 0
        '
        'ButtonCancel
        '
        Me.ButtonCancel.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonCancel.DialogResult = System.Windows.Forms.DialogResult.Cancel
        Me.ButtonCancel.Location = New System.Drawing.Point(146, 5)
        Me.ButtonCancel.Name = "ButtonCancel"
        Me.ButtonCancel.Size = New System.Drawing.Size(75, 23)
        Me.ButtonCancel.TabIndex = 24
        Me.ButtonCancel.Text = "Cancel"
        Me.ButtonCancel.UseVisualStyleBackColor = True
        '
        'ButtonBack
        '
        Me.ButtonBack.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonBack.Location = New System.Drawing.Point(233, 5)
        Me.ButtonBack.Name = "ButtonBack"
        Me.ButtonBack.Size = New System.Drawing.Size(75, 23)
        Me.ButtonBack.TabIndex = 23
        Me.ButtonBack.Text = "&Back"
        Me.ButtonBack.UseVisualStyleBackColor = True
        '
        'ButtonNext
        '
        Me.ButtonNext.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonNext.Location = New System.Drawing.Point(320, 5)
        Me.ButtonNext.Name = "ButtonNext"
        Me.ButtonNext.Size = New System.Drawing.Size(75, 23)
        Me.ButtonNext.TabIndex = 21
        Me.ButtonNext.Text = "&Next"
        Me.ButtonNext.UseVisualStyleBackColor = True
        '
        'ButtonFinish
        '
        Me.ButtonFinish.Anchor = CType((System.Windows.Forms.AnchorStyles.Bottom Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.ButtonFinish.Location = New System.Drawing.Point(407, 5)
        Me.ButtonFinish.Name = "ButtonFinish"
        Me.ButtonFinish.Size = New System.Drawing.Size(75, 23)
        Me.ButtonFinish.TabIndex = 22
        Me.ButtonFinish.Text = "&Finish"
        Me.ButtonFinish.UseVisualStyleBackColor = True
        '
        'LinkLabelPrivacy
        '
        Me.LinkLabelPrivacy.AutoSize = True
        Me.TableLayoutPanelUserData.SetColumnSpan(Me.LinkLabelPrivacy, 4)
        Me.LinkLabelPrivacy.Dock = System.Windows.Forms.DockStyle.Left
        Me.LinkLabelPrivacy.Location = New System.Drawing.Point(3, 203)
        Me.LinkLabelPrivacy.Name = "LinkLabelPrivacy"
        Me.LinkLabelPrivacy.Padding = New System.Windows.Forms.Padding(17, 0, 0, 0)
        Me.LinkLabelPrivacy.Size = New System.Drawing.Size(166, 21)
        Me.LinkLabelPrivacy.TabIndex = 10
        Me.LinkLabelPrivacy.TabStop = True
        Me.LinkLabelPrivacy.Text = "Read online our privacy policy"
        Me.LinkLabelPrivacy.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TabControl1
        '
        Me.TabControl1.Controls.Add(Me.TabPageProductCode)
        Me.TabControl1.Controls.Add(Me.TabPageUserData)
        Me.TabControl1.Controls.Add(Me.TabPageVerifyData)
        Me.TabControl1.Controls.Add(Me.TabPageActivationCode)
        Me.TabControl1.Controls.Add(Me.TabPageFinish)
        Me.TabControl1.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TabControl1.ItemSize = New System.Drawing.Size(62, 10)
        Me.TabControl1.Location = New System.Drawing.Point(0, 0)
        Me.TabControl1.Name = "TabControl1"
        Me.TabControl1.SelectedIndex = 0
        Me.TabControl1.Size = New System.Drawing.Size(494, 298)
        Me.TabControl1.TabIndex = 1
        '
        'TabPageProductCode
        '
        Me.TabPageProductCode.Controls.Add(Me.ButtonPurchase)
        Me.TabPageProductCode.Controls.Add(Me.LabelCopyrightCheckProductCode)
        Me.TabPageProductCode.Controls.Add(Me.MaskedTextBoxCode)
        Me.TabPageProductCode.Controls.Add(Me.RadioButtonExpressEdition)
        Me.TabPageProductCode.Controls.Add(Me.RadioButtonCopyrightEE)
        Me.TabPageProductCode.Location = New System.Drawing.Point(4, 14)
        Me.TabPageProductCode.Name = "TabPageProductCode"
        Me.TabPageProductCode.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageProductCode.Size = New System.Drawing.Size(486, 280)
        Me.TabPageProductCode.TabIndex = 3
        Me.TabPageProductCode.Text = "Product Code"
        Me.TabPageProductCode.UseVisualStyleBackColor = True
        '
        'ButtonPurchase
        '
        Me.ButtonPurchase.Location = New System.Drawing.Point(122, 168)
        Me.ButtonPurchase.Name = "ButtonPurchase"
        Me.ButtonPurchase.Size = New System.Drawing.Size(216, 23)
        Me.ButtonPurchase.TabIndex = 8
        Me.ButtonPurchase.Text = "Purchase SaveToDB Enterprise"
        Me.ButtonPurchase.UseVisualStyleBackColor = True
        '
        'LabelCopyrightCheckProductCode
        '
        Me.LabelCopyrightCheckProductCode.AutoSize = True
        Me.LabelCopyrightCheckProductCode.Font = New System.Drawing.Font("Microsoft Sans Serif", 8.25!, System.Drawing.FontStyle.Bold, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelCopyrightCheckProductCode.ForeColor = System.Drawing.Color.Green
        Me.LabelCopyrightCheckProductCode.Location = New System.Drawing.Point(344, 129)
        Me.LabelCopyrightCheckProductCode.Name = "LabelCopyrightCheckProductCode"
        Me.LabelCopyrightCheckProductCode.Size = New System.Drawing.Size(14, 13)
        Me.LabelCopyrightCheckProductCode.TabIndex = 7
        Me.LabelCopyrightCheckProductCode.Text = "√"
        '
        'MaskedTextBoxCode
        '
        Me.MaskedTextBoxCode.AsciiOnly = True
        Me.MaskedTextBoxCode.Culture = New System.Globalization.CultureInfo("")
        Me.MaskedTextBoxCode.Location = New System.Drawing.Point(122, 126)
        Me.MaskedTextBoxCode.Mask = ">AAAAA-AAAAA-AAAAA-AAA"
        Me.MaskedTextBoxCode.Name = "MaskedTextBoxCode"
        Me.MaskedTextBoxCode.PromptChar = Global.Microsoft.VisualBasic.ChrW(32)
        Me.MaskedTextBoxCode.Size = New System.Drawing.Size(216, 20)
        Me.MaskedTextBoxCode.TabIndex = 5
        '
        'RadioButtonExpressEdition
        '
        Me.RadioButtonExpressEdition.AutoSize = True
        Me.RadioButtonExpressEdition.Location = New System.Drawing.Point(104, 65)
        Me.RadioButtonExpressEdition.Name = "RadioButtonExpressEdition"
        Me.RadioButtonExpressEdition.Size = New System.Drawing.Size(154, 17)
        Me.RadioButtonExpressEdition.TabIndex = 3
        Me.RadioButtonExpressEdition.Text = "SaveToDB Express for free"
        Me.RadioButtonExpressEdition.UseVisualStyleBackColor = True
        '
        'RadioButtonCopyrightEE
        '
        Me.RadioButtonCopyrightEE.AutoSize = True
        Me.RadioButtonCopyrightEE.Location = New System.Drawing.Point(104, 100)
        Me.RadioButtonCopyrightEE.Name = "RadioButtonCopyrightEE"
        Me.RadioButtonCopyrightEE.Size = New System.Drawing.Size(128, 17)
        Me.RadioButtonCopyrightEE.TabIndex = 4
        Me.RadioButtonCopyrightEE.Text = "SaveToDB Enterprise"
        Me.RadioButtonCopyrightEE.UseVisualStyleBackColor = True
        '
        'TabPageUserData
        '
        Me.TabPageUserData.Controls.Add(Me.TableLayoutPanelUserData)
        Me.TabPageUserData.Controls.Add(Me.PanelPage1Top)
        Me.TabPageUserData.Location = New System.Drawing.Point(4, 14)
        Me.TabPageUserData.Name = "TabPageUserData"
        Me.TabPageUserData.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageUserData.Size = New System.Drawing.Size(486, 280)
        Me.TabPageUserData.TabIndex = 0
        Me.TabPageUserData.Text = "User Data"
        Me.TabPageUserData.UseVisualStyleBackColor = True
        '
        'TableLayoutPanelUserData
        '
        Me.TableLayoutPanelUserData.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TableLayoutPanelUserData.ColumnCount = 4
        Me.TableLayoutPanelUserData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 110.0!))
        Me.TableLayoutPanelUserData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 55.0!))
        Me.TableLayoutPanelUserData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Absolute, 30.0!))
        Me.TableLayoutPanelUserData.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 45.0!))
        Me.TableLayoutPanelUserData.Controls.Add(Me.RadioButtonRegisterOnline, 3, 5)
        Me.TableLayoutPanelUserData.Controls.Add(Me.RadioButtonRegisterByEmail, 3, 4)
        Me.TableLayoutPanelUserData.Controls.Add(Me.LabelFirstName, 0, 0)
        Me.TableLayoutPanelUserData.Controls.Add(Me.LabelLastName, 0, 1)
        Me.TableLayoutPanelUserData.Controls.Add(Me.LabelEmail, 0, 2)
        Me.TableLayoutPanelUserData.Controls.Add(Me.LabelCompany, 0, 3)
        Me.TableLayoutPanelUserData.Controls.Add(Me.LabelRole, 3, 0)
        Me.TableLayoutPanelUserData.Controls.Add(Me.TextBoxFirstName, 1, 0)
        Me.TableLayoutPanelUserData.Controls.Add(Me.TextBoxLastName, 1, 1)
        Me.TableLayoutPanelUserData.Controls.Add(Me.TextBoxEmail, 1, 2)
        Me.TableLayoutPanelUserData.Controls.Add(Me.TextBoxCompany, 1, 3)
        Me.TableLayoutPanelUserData.Controls.Add(Me.ListBoxRole, 3, 1)
        Me.TableLayoutPanelUserData.Controls.Add(Me.LabelState, 0, 5)
        Me.TableLayoutPanelUserData.Controls.Add(Me.LabelCountry, 0, 4)
        Me.TableLayoutPanelUserData.Controls.Add(Me.TextBoxState, 1, 5)
        Me.TableLayoutPanelUserData.Controls.Add(Me.TextBoxCountry, 1, 4)
        Me.TableLayoutPanelUserData.Controls.Add(Me.LabelCopyrightFirstNameSign, 2, 0)
        Me.TableLayoutPanelUserData.Controls.Add(Me.LabelCopyrightLastNameSign, 2, 1)
        Me.TableLayoutPanelUserData.Controls.Add(Me.LabelCopyrightEmalSign, 2, 2)
        Me.TableLayoutPanelUserData.Controls.Add(Me.LabelCopyrightCompanySign, 2, 3)
        Me.TableLayoutPanelUserData.Controls.Add(Me.LabelCopyrightCountrySign, 2, 4)
        Me.TableLayoutPanelUserData.Controls.Add(Me.LinkLabelPrivacy, 0, 7)
        Me.TableLayoutPanelUserData.Controls.Add(Me.CheckBoxAgreement, 0, 6)
        Me.TableLayoutPanelUserData.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelUserData.Location = New System.Drawing.Point(3, 53)
        Me.TableLayoutPanelUserData.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TableLayoutPanelUserData.Name = "TableLayoutPanelUserData"
        Me.TableLayoutPanelUserData.RowCount = 8
        Me.TableLayoutPanelUserData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelUserData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelUserData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelUserData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelUserData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelUserData.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelUserData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelUserData.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 21.0!))
        Me.TableLayoutPanelUserData.Size = New System.Drawing.Size(480, 224)
        Me.TableLayoutPanelUserData.TabIndex = 1
        '
        'RadioButtonRegisterOnline
        '
        Me.RadioButtonRegisterOnline.Checked = True
        Me.RadioButtonRegisterOnline.Dock = System.Windows.Forms.DockStyle.Left
        Me.RadioButtonRegisterOnline.Location = New System.Drawing.Point(330, 122)
        Me.RadioButtonRegisterOnline.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.RadioButtonRegisterOnline.Name = "RadioButtonRegisterOnline"
        Me.RadioButtonRegisterOnline.Size = New System.Drawing.Size(138, 20)
        Me.RadioButtonRegisterOnline.TabIndex = 8
        Me.RadioButtonRegisterOnline.TabStop = True
        Me.RadioButtonRegisterOnline.Text = "Register online"
        Me.RadioButtonRegisterOnline.UseVisualStyleBackColor = True
        '
        'RadioButtonRegisterByEmail
        '
        Me.RadioButtonRegisterByEmail.AutoSize = True
        Me.RadioButtonRegisterByEmail.Dock = System.Windows.Forms.DockStyle.Left
        Me.RadioButtonRegisterByEmail.Location = New System.Drawing.Point(330, 98)
        Me.RadioButtonRegisterByEmail.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.RadioButtonRegisterByEmail.Name = "RadioButtonRegisterByEmail"
        Me.RadioButtonRegisterByEmail.Size = New System.Drawing.Size(105, 20)
        Me.RadioButtonRegisterByEmail.TabIndex = 7
        Me.RadioButtonRegisterByEmail.Text = "Register by email"
        Me.RadioButtonRegisterByEmail.UseVisualStyleBackColor = True
        '
        'LabelFirstName
        '
        Me.LabelFirstName.AutoSize = True
        Me.LabelFirstName.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelFirstName.Location = New System.Drawing.Point(3, 0)
        Me.LabelFirstName.Name = "LabelFirstName"
        Me.LabelFirstName.Size = New System.Drawing.Size(58, 24)
        Me.LabelFirstName.TabIndex = 4
        Me.LabelFirstName.Text = "First name:"
        Me.LabelFirstName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelLastName
        '
        Me.LabelLastName.AutoSize = True
        Me.LabelLastName.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelLastName.Location = New System.Drawing.Point(3, 24)
        Me.LabelLastName.Name = "LabelLastName"
        Me.LabelLastName.Size = New System.Drawing.Size(59, 24)
        Me.LabelLastName.TabIndex = 5
        Me.LabelLastName.Text = "Last name:"
        Me.LabelLastName.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelEmail
        '
        Me.LabelEmail.AutoSize = True
        Me.LabelEmail.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelEmail.Location = New System.Drawing.Point(3, 48)
        Me.LabelEmail.Name = "LabelEmail"
        Me.LabelEmail.Size = New System.Drawing.Size(75, 24)
        Me.LabelEmail.TabIndex = 6
        Me.LabelEmail.Text = "Email address:"
        Me.LabelEmail.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelCompany
        '
        Me.LabelCompany.AutoSize = True
        Me.LabelCompany.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelCompany.Location = New System.Drawing.Point(3, 72)
        Me.LabelCompany.Name = "LabelCompany"
        Me.LabelCompany.Size = New System.Drawing.Size(54, 24)
        Me.LabelCompany.TabIndex = 8
        Me.LabelCompany.Text = "Company:"
        Me.LabelCompany.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelRole
        '
        Me.LabelRole.AutoSize = True
        Me.LabelRole.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelRole.Location = New System.Drawing.Point(330, 0)
        Me.LabelRole.Name = "LabelRole"
        Me.LabelRole.Size = New System.Drawing.Size(81, 24)
        Me.LabelRole.TabIndex = 9
        Me.LabelRole.Text = "Primary job role:"
        Me.LabelRole.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxFirstName
        '
        Me.TextBoxFirstName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxFirstName.Location = New System.Drawing.Point(113, 2)
        Me.TextBoxFirstName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextBoxFirstName.MaxLength = 50
        Me.TextBoxFirstName.Name = "TextBoxFirstName"
        Me.TextBoxFirstName.Size = New System.Drawing.Size(181, 20)
        Me.TextBoxFirstName.TabIndex = 0
        '
        'TextBoxLastName
        '
        Me.TextBoxLastName.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxLastName.Location = New System.Drawing.Point(113, 26)
        Me.TextBoxLastName.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextBoxLastName.MaxLength = 50
        Me.TextBoxLastName.Name = "TextBoxLastName"
        Me.TextBoxLastName.Size = New System.Drawing.Size(181, 20)
        Me.TextBoxLastName.TabIndex = 1
        '
        'TextBoxEmail
        '
        Me.TextBoxEmail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxEmail.Location = New System.Drawing.Point(113, 50)
        Me.TextBoxEmail.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextBoxEmail.MaxLength = 50
        Me.TextBoxEmail.Name = "TextBoxEmail"
        Me.TextBoxEmail.Size = New System.Drawing.Size(181, 20)
        Me.TextBoxEmail.TabIndex = 2
        '
        'TextBoxCompany
        '
        Me.TextBoxCompany.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxCompany.Location = New System.Drawing.Point(113, 74)
        Me.TextBoxCompany.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextBoxCompany.MaxLength = 100
        Me.TextBoxCompany.Name = "TextBoxCompany"
        Me.TextBoxCompany.Size = New System.Drawing.Size(181, 20)
        Me.TextBoxCompany.TabIndex = 3
        '
        'ListBoxRole
        '
        Me.ListBoxRole.Dock = System.Windows.Forms.DockStyle.Top
        Me.ListBoxRole.FormattingEnabled = True
        Me.ListBoxRole.Location = New System.Drawing.Point(330, 26)
        Me.ListBoxRole.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.ListBoxRole.Name = "ListBoxRole"
        Me.TableLayoutPanelUserData.SetRowSpan(Me.ListBoxRole, 3)
        Me.ListBoxRole.Size = New System.Drawing.Size(147, 56)
        Me.ListBoxRole.TabIndex = 6
        '
        'LabelState
        '
        Me.LabelState.AutoSize = True
        Me.LabelState.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelState.Location = New System.Drawing.Point(3, 120)
        Me.LabelState.Name = "LabelState"
        Me.LabelState.Size = New System.Drawing.Size(35, 24)
        Me.LabelState.TabIndex = 13
        Me.LabelState.Text = "State:"
        Me.LabelState.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelCountry
        '
        Me.LabelCountry.AutoSize = True
        Me.LabelCountry.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelCountry.Location = New System.Drawing.Point(3, 96)
        Me.LabelCountry.Name = "LabelCountry"
        Me.LabelCountry.Size = New System.Drawing.Size(46, 24)
        Me.LabelCountry.TabIndex = 15
        Me.LabelCountry.Text = "C&ountry:"
        Me.LabelCountry.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxState
        '
        Me.TextBoxState.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxState.Location = New System.Drawing.Point(113, 122)
        Me.TextBoxState.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextBoxState.MaxLength = 100
        Me.TextBoxState.Name = "TextBoxState"
        Me.TextBoxState.Size = New System.Drawing.Size(181, 20)
        Me.TextBoxState.TabIndex = 5
        '
        'TextBoxCountry
        '
        Me.TextBoxCountry.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxCountry.Location = New System.Drawing.Point(113, 98)
        Me.TextBoxCountry.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextBoxCountry.MaxLength = 100
        Me.TextBoxCountry.Name = "TextBoxCountry"
        Me.TextBoxCountry.Size = New System.Drawing.Size(181, 20)
        Me.TextBoxCountry.TabIndex = 4
        '
        'LabelCopyrightFirstNameSign
        '
        Me.LabelCopyrightFirstNameSign.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelCopyrightFirstNameSign.AutoSize = True
        Me.LabelCopyrightFirstNameSign.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelCopyrightFirstNameSign.ForeColor = System.Drawing.Color.Red
        Me.LabelCopyrightFirstNameSign.Location = New System.Drawing.Point(298, 0)
        Me.LabelCopyrightFirstNameSign.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.LabelCopyrightFirstNameSign.Name = "LabelCopyrightFirstNameSign"
        Me.LabelCopyrightFirstNameSign.Size = New System.Drawing.Size(13, 24)
        Me.LabelCopyrightFirstNameSign.TabIndex = 31
        Me.LabelCopyrightFirstNameSign.Text = "*"
        Me.LabelCopyrightFirstNameSign.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelCopyrightLastNameSign
        '
        Me.LabelCopyrightLastNameSign.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelCopyrightLastNameSign.AutoSize = True
        Me.LabelCopyrightLastNameSign.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelCopyrightLastNameSign.ForeColor = System.Drawing.Color.Red
        Me.LabelCopyrightLastNameSign.Location = New System.Drawing.Point(298, 24)
        Me.LabelCopyrightLastNameSign.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.LabelCopyrightLastNameSign.Name = "LabelCopyrightLastNameSign"
        Me.LabelCopyrightLastNameSign.Size = New System.Drawing.Size(13, 24)
        Me.LabelCopyrightLastNameSign.TabIndex = 32
        Me.LabelCopyrightLastNameSign.Text = "*"
        Me.LabelCopyrightLastNameSign.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelCopyrightEmalSign
        '
        Me.LabelCopyrightEmalSign.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelCopyrightEmalSign.AutoSize = True
        Me.LabelCopyrightEmalSign.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelCopyrightEmalSign.ForeColor = System.Drawing.Color.Red
        Me.LabelCopyrightEmalSign.Location = New System.Drawing.Point(298, 48)
        Me.LabelCopyrightEmalSign.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.LabelCopyrightEmalSign.Name = "LabelCopyrightEmalSign"
        Me.LabelCopyrightEmalSign.Size = New System.Drawing.Size(13, 24)
        Me.LabelCopyrightEmalSign.TabIndex = 33
        Me.LabelCopyrightEmalSign.Text = "*"
        Me.LabelCopyrightEmalSign.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelCopyrightCompanySign
        '
        Me.LabelCopyrightCompanySign.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelCopyrightCompanySign.AutoSize = True
        Me.LabelCopyrightCompanySign.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelCopyrightCompanySign.ForeColor = System.Drawing.Color.Red
        Me.LabelCopyrightCompanySign.Location = New System.Drawing.Point(298, 72)
        Me.LabelCopyrightCompanySign.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.LabelCopyrightCompanySign.Name = "LabelCopyrightCompanySign"
        Me.LabelCopyrightCompanySign.Size = New System.Drawing.Size(13, 24)
        Me.LabelCopyrightCompanySign.TabIndex = 35
        Me.LabelCopyrightCompanySign.Text = "*"
        Me.LabelCopyrightCompanySign.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelCopyrightCountrySign
        '
        Me.LabelCopyrightCountrySign.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Bottom) _
            Or System.Windows.Forms.AnchorStyles.Left), System.Windows.Forms.AnchorStyles)
        Me.LabelCopyrightCountrySign.AutoSize = True
        Me.LabelCopyrightCountrySign.Font = New System.Drawing.Font("Microsoft Sans Serif", 9.75!, System.Drawing.FontStyle.Regular, System.Drawing.GraphicsUnit.Point, CType(204, Byte))
        Me.LabelCopyrightCountrySign.ForeColor = System.Drawing.Color.Red
        Me.LabelCopyrightCountrySign.Location = New System.Drawing.Point(298, 96)
        Me.LabelCopyrightCountrySign.Margin = New System.Windows.Forms.Padding(1, 0, 1, 0)
        Me.LabelCopyrightCountrySign.Name = "LabelCopyrightCountrySign"
        Me.LabelCopyrightCountrySign.Size = New System.Drawing.Size(13, 24)
        Me.LabelCopyrightCountrySign.TabIndex = 41
        Me.LabelCopyrightCountrySign.Text = "*"
        Me.LabelCopyrightCountrySign.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'CheckBoxAgreement
        '
        Me.CheckBoxAgreement.AutoSize = True
        Me.TableLayoutPanelUserData.SetColumnSpan(Me.CheckBoxAgreement, 4)
        Me.CheckBoxAgreement.Dock = System.Windows.Forms.DockStyle.Bottom
        Me.CheckBoxAgreement.Location = New System.Drawing.Point(5, 183)
        Me.CheckBoxAgreement.Margin = New System.Windows.Forms.Padding(5, 3, 3, 3)
        Me.CheckBoxAgreement.Name = "CheckBoxAgreement"
        Me.CheckBoxAgreement.Size = New System.Drawing.Size(472, 17)
        Me.CheckBoxAgreement.TabIndex = 9
        Me.CheckBoxAgreement.Text = "I agree to my personal data being stored and processed electronically"
        Me.CheckBoxAgreement.UseVisualStyleBackColor = True
        '
        'PanelPage1Top
        '
        Me.PanelPage1Top.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.PanelPage1Top.Controls.Add(Me.LabelPage1Icon)
        Me.PanelPage1Top.Controls.Add(Me.LabelPage1Important)
        Me.PanelPage1Top.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelPage1Top.Location = New System.Drawing.Point(3, 3)
        Me.PanelPage1Top.Name = "PanelPage1Top"
        Me.PanelPage1Top.Size = New System.Drawing.Size(480, 50)
        Me.PanelPage1Top.TabIndex = 0
        '
        'LabelPage1Icon
        '
        Me.LabelPage1Icon.Image = CType(resources.GetObject("LabelPage1Icon.Image"), System.Drawing.Image)
        Me.LabelPage1Icon.Location = New System.Drawing.Point(3, -3)
        Me.LabelPage1Icon.Name = "LabelPage1Icon"
        Me.LabelPage1Icon.Size = New System.Drawing.Size(28, 27)
        Me.LabelPage1Icon.TabIndex = 0
        '
        'LabelPage1Important
        '
        Me.LabelPage1Important.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelPage1Important.Location = New System.Drawing.Point(30, 3)
        Me.LabelPage1Important.Name = "LabelPage1Important"
        Me.LabelPage1Important.Size = New System.Drawing.Size(447, 41)
        Me.LabelPage1Important.TabIndex = 0
        Me.LabelPage1Important.Text = "A valid email address is required as it is used to send the activation code to yo" & _
            "u."
        '
        'TabPageVerifyData
        '
        Me.TabPageVerifyData.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TabPageVerifyData.Controls.Add(Me.TableLayoutPanelRegMail)
        Me.TabPageVerifyData.Controls.Add(Me.PanelPage2Top)
        Me.TabPageVerifyData.Location = New System.Drawing.Point(4, 14)
        Me.TabPageVerifyData.Name = "TabPageVerifyData"
        Me.TabPageVerifyData.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageVerifyData.Size = New System.Drawing.Size(486, 280)
        Me.TabPageVerifyData.TabIndex = 1
        Me.TabPageVerifyData.Text = "Verify Data"
        '
        'TableLayoutPanelRegMail
        '
        Me.TableLayoutPanelRegMail.ColumnCount = 2
        Me.TableLayoutPanelRegMail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle())
        Me.TableLayoutPanelRegMail.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelRegMail.Controls.Add(Me.TextBoxRegMailSubject, 1, 2)
        Me.TableLayoutPanelRegMail.Controls.Add(Me.LabelRegMailSubject, 0, 2)
        Me.TableLayoutPanelRegMail.Controls.Add(Me.LabelRegMailFrom, 0, 0)
        Me.TableLayoutPanelRegMail.Controls.Add(Me.TextBoxRegMailFrom, 1, 0)
        Me.TableLayoutPanelRegMail.Controls.Add(Me.TextBoxRegMailTo, 1, 1)
        Me.TableLayoutPanelRegMail.Controls.Add(Me.LabelRegMailTo, 0, 1)
        Me.TableLayoutPanelRegMail.Controls.Add(Me.TextBoxRegMailMessage, 1, 3)
        Me.TableLayoutPanelRegMail.Controls.Add(Me.LabelRegMailMessage, 0, 3)
        Me.TableLayoutPanelRegMail.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanelRegMail.Location = New System.Drawing.Point(3, 93)
        Me.TableLayoutPanelRegMail.Name = "TableLayoutPanelRegMail"
        Me.TableLayoutPanelRegMail.RowCount = 5
        Me.TableLayoutPanelRegMail.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelRegMail.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelRegMail.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelRegMail.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanelRegMail.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Percent, 100.0!))
        Me.TableLayoutPanelRegMail.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanelRegMail.Size = New System.Drawing.Size(480, 184)
        Me.TableLayoutPanelRegMail.TabIndex = 10
        '
        'TextBoxRegMailSubject
        '
        Me.TextBoxRegMailSubject.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxRegMailSubject.Location = New System.Drawing.Point(62, 50)
        Me.TextBoxRegMailSubject.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextBoxRegMailSubject.Name = "TextBoxRegMailSubject"
        Me.TextBoxRegMailSubject.ReadOnly = True
        Me.TextBoxRegMailSubject.Size = New System.Drawing.Size(415, 20)
        Me.TextBoxRegMailSubject.TabIndex = 13
        Me.TextBoxRegMailSubject.Text = "SaveToDB Registration"
        '
        'LabelRegMailSubject
        '
        Me.LabelRegMailSubject.AutoSize = True
        Me.LabelRegMailSubject.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelRegMailSubject.Location = New System.Drawing.Point(3, 51)
        Me.LabelRegMailSubject.Margin = New System.Windows.Forms.Padding(3)
        Me.LabelRegMailSubject.Name = "LabelRegMailSubject"
        Me.LabelRegMailSubject.Size = New System.Drawing.Size(46, 18)
        Me.LabelRegMailSubject.TabIndex = 12
        Me.LabelRegMailSubject.Text = "Subject:"
        Me.LabelRegMailSubject.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'LabelRegMailFrom
        '
        Me.LabelRegMailFrom.AutoSize = True
        Me.LabelRegMailFrom.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelRegMailFrom.Location = New System.Drawing.Point(3, 3)
        Me.LabelRegMailFrom.Margin = New System.Windows.Forms.Padding(3)
        Me.LabelRegMailFrom.Name = "LabelRegMailFrom"
        Me.LabelRegMailFrom.Size = New System.Drawing.Size(33, 18)
        Me.LabelRegMailFrom.TabIndex = 11
        Me.LabelRegMailFrom.Text = "From:"
        Me.LabelRegMailFrom.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxRegMailFrom
        '
        Me.TextBoxRegMailFrom.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxRegMailFrom.Location = New System.Drawing.Point(62, 2)
        Me.TextBoxRegMailFrom.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextBoxRegMailFrom.Name = "TextBoxRegMailFrom"
        Me.TextBoxRegMailFrom.ReadOnly = True
        Me.TextBoxRegMailFrom.Size = New System.Drawing.Size(415, 20)
        Me.TextBoxRegMailFrom.TabIndex = 10
        '
        'TextBoxRegMailTo
        '
        Me.TextBoxRegMailTo.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxRegMailTo.Location = New System.Drawing.Point(62, 26)
        Me.TextBoxRegMailTo.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextBoxRegMailTo.Name = "TextBoxRegMailTo"
        Me.TextBoxRegMailTo.ReadOnly = True
        Me.TextBoxRegMailTo.Size = New System.Drawing.Size(415, 20)
        Me.TextBoxRegMailTo.TabIndex = 9
        Me.TextBoxRegMailTo.Text = "reg@register.example"
        '
        'LabelRegMailTo
        '
        Me.LabelRegMailTo.AutoSize = True
        Me.LabelRegMailTo.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelRegMailTo.Location = New System.Drawing.Point(3, 27)
        Me.LabelRegMailTo.Margin = New System.Windows.Forms.Padding(3)
        Me.LabelRegMailTo.Name = "LabelRegMailTo"
        Me.LabelRegMailTo.Size = New System.Drawing.Size(23, 18)
        Me.LabelRegMailTo.TabIndex = 5
        Me.LabelRegMailTo.Text = "To:"
        Me.LabelRegMailTo.TextAlign = System.Drawing.ContentAlignment.MiddleLeft
        '
        'TextBoxRegMailMessage
        '
        Me.TextBoxRegMailMessage.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxRegMailMessage.Location = New System.Drawing.Point(62, 74)
        Me.TextBoxRegMailMessage.Margin = New System.Windows.Forms.Padding(3, 2, 3, 2)
        Me.TextBoxRegMailMessage.Multiline = True
        Me.TextBoxRegMailMessage.Name = "TextBoxRegMailMessage"
        Me.TextBoxRegMailMessage.ReadOnly = True
        Me.TableLayoutPanelRegMail.SetRowSpan(Me.TextBoxRegMailMessage, 2)
        Me.TextBoxRegMailMessage.ScrollBars = System.Windows.Forms.ScrollBars.Vertical
        Me.TextBoxRegMailMessage.Size = New System.Drawing.Size(415, 108)
        Me.TextBoxRegMailMessage.TabIndex = 8
        '
        'LabelRegMailMessage
        '
        Me.LabelRegMailMessage.AutoSize = True
        Me.LabelRegMailMessage.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelRegMailMessage.Location = New System.Drawing.Point(3, 79)
        Me.LabelRegMailMessage.Margin = New System.Windows.Forms.Padding(3, 7, 3, 3)
        Me.LabelRegMailMessage.Name = "LabelRegMailMessage"
        Me.LabelRegMailMessage.Size = New System.Drawing.Size(53, 13)
        Me.LabelRegMailMessage.TabIndex = 7
        Me.LabelRegMailMessage.Text = "Message:"
        Me.LabelRegMailMessage.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'PanelPage2Top
        '
        Me.PanelPage2Top.Controls.Add(Me.LabelPage2Icon)
        Me.PanelPage2Top.Controls.Add(Me.LabelPage2Important)
        Me.PanelPage2Top.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelPage2Top.Location = New System.Drawing.Point(3, 3)
        Me.PanelPage2Top.Name = "PanelPage2Top"
        Me.PanelPage2Top.Size = New System.Drawing.Size(480, 90)
        Me.PanelPage2Top.TabIndex = 1
        '
        'LabelPage2Icon
        '
        Me.LabelPage2Icon.Image = CType(resources.GetObject("LabelPage2Icon.Image"), System.Drawing.Image)
        Me.LabelPage2Icon.Location = New System.Drawing.Point(3, -3)
        Me.LabelPage2Icon.Name = "LabelPage2Icon"
        Me.LabelPage2Icon.Size = New System.Drawing.Size(28, 27)
        Me.LabelPage2Icon.TabIndex = 2
        '
        'LabelPage2Important
        '
        Me.LabelPage2Important.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelPage2Important.Location = New System.Drawing.Point(30, 3)
        Me.LabelPage2Important.Name = "LabelPage2Important"
        Me.LabelPage2Important.Size = New System.Drawing.Size(445, 82)
        Me.LabelPage2Important.TabIndex = 1
        Me.LabelPage2Important.Text = resources.GetString("LabelPage2Important.Text")
        '
        'TabPageActivationCode
        '
        Me.TabPageActivationCode.BackColor = System.Drawing.SystemColors.ControlLightLight
        Me.TabPageActivationCode.Controls.Add(Me.TableLayoutPanel2)
        Me.TabPageActivationCode.Controls.Add(Me.PanelPage3Top)
        Me.TabPageActivationCode.Location = New System.Drawing.Point(4, 14)
        Me.TabPageActivationCode.Name = "TabPageActivationCode"
        Me.TabPageActivationCode.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageActivationCode.Size = New System.Drawing.Size(486, 280)
        Me.TabPageActivationCode.TabIndex = 2
        Me.TabPageActivationCode.Text = "Activation Code"
        '
        'TableLayoutPanel2
        '
        Me.TableLayoutPanel2.ColumnCount = 1
        Me.TableLayoutPanel2.ColumnStyles.Add(New System.Windows.Forms.ColumnStyle(System.Windows.Forms.SizeType.Percent, 50.0!))
        Me.TableLayoutPanel2.Controls.Add(Me.LabelRegistrationCode, 0, 0)
        Me.TableLayoutPanel2.Controls.Add(Me.TextBoxActivationCode, 0, 3)
        Me.TableLayoutPanel2.Controls.Add(Me.TextBoxRegistrationCode, 0, 1)
        Me.TableLayoutPanel2.Controls.Add(Me.LabelActivationCode, 0, 2)
        Me.TableLayoutPanel2.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TableLayoutPanel2.Location = New System.Drawing.Point(3, 60)
        Me.TableLayoutPanel2.Name = "TableLayoutPanel2"
        Me.TableLayoutPanel2.RowCount = 4
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle())
        Me.TableLayoutPanel2.RowStyles.Add(New System.Windows.Forms.RowStyle(System.Windows.Forms.SizeType.Absolute, 20.0!))
        Me.TableLayoutPanel2.Size = New System.Drawing.Size(480, 217)
        Me.TableLayoutPanel2.TabIndex = 7
        '
        'LabelRegistrationCode
        '
        Me.LabelRegistrationCode.AutoSize = True
        Me.LabelRegistrationCode.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelRegistrationCode.Location = New System.Drawing.Point(6, 12)
        Me.LabelRegistrationCode.Margin = New System.Windows.Forms.Padding(6, 12, 6, 3)
        Me.LabelRegistrationCode.Name = "LabelRegistrationCode"
        Me.LabelRegistrationCode.Size = New System.Drawing.Size(93, 13)
        Me.LabelRegistrationCode.TabIndex = 4
        Me.LabelRegistrationCode.Text = "Registration code:"
        Me.LabelRegistrationCode.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'TextBoxActivationCode
        '
        Me.TextBoxActivationCode.Dock = System.Windows.Forms.DockStyle.Fill
        Me.TextBoxActivationCode.Location = New System.Drawing.Point(3, 85)
        Me.TextBoxActivationCode.Multiline = True
        Me.TextBoxActivationCode.Name = "TextBoxActivationCode"
        Me.TextBoxActivationCode.Size = New System.Drawing.Size(474, 129)
        Me.TextBoxActivationCode.TabIndex = 6
        '
        'TextBoxRegistrationCode
        '
        Me.TextBoxRegistrationCode.Dock = System.Windows.Forms.DockStyle.Top
        Me.TextBoxRegistrationCode.Location = New System.Drawing.Point(3, 31)
        Me.TextBoxRegistrationCode.Name = "TextBoxRegistrationCode"
        Me.TextBoxRegistrationCode.ReadOnly = True
        Me.TextBoxRegistrationCode.Size = New System.Drawing.Size(474, 20)
        Me.TextBoxRegistrationCode.TabIndex = 3
        '
        'LabelActivationCode
        '
        Me.LabelActivationCode.AutoSize = True
        Me.LabelActivationCode.Dock = System.Windows.Forms.DockStyle.Left
        Me.LabelActivationCode.Location = New System.Drawing.Point(6, 66)
        Me.LabelActivationCode.Margin = New System.Windows.Forms.Padding(6, 12, 6, 3)
        Me.LabelActivationCode.Name = "LabelActivationCode"
        Me.LabelActivationCode.Size = New System.Drawing.Size(84, 13)
        Me.LabelActivationCode.TabIndex = 5
        Me.LabelActivationCode.Text = "Activation code:"
        Me.LabelActivationCode.TextAlign = System.Drawing.ContentAlignment.BottomLeft
        '
        'PanelPage3Top
        '
        Me.PanelPage3Top.Controls.Add(Me.LabelPage3Icon)
        Me.PanelPage3Top.Controls.Add(Me.LabelPage3Important)
        Me.PanelPage3Top.Dock = System.Windows.Forms.DockStyle.Top
        Me.PanelPage3Top.Location = New System.Drawing.Point(3, 3)
        Me.PanelPage3Top.Name = "PanelPage3Top"
        Me.PanelPage3Top.Size = New System.Drawing.Size(480, 57)
        Me.PanelPage3Top.TabIndex = 2
        '
        'LabelPage3Icon
        '
        Me.LabelPage3Icon.Image = CType(resources.GetObject("LabelPage3Icon.Image"), System.Drawing.Image)
        Me.LabelPage3Icon.Location = New System.Drawing.Point(3, -3)
        Me.LabelPage3Icon.Name = "LabelPage3Icon"
        Me.LabelPage3Icon.Size = New System.Drawing.Size(28, 27)
        Me.LabelPage3Icon.TabIndex = 2
        '
        'LabelPage3Important
        '
        Me.LabelPage3Important.Anchor = CType(((System.Windows.Forms.AnchorStyles.Top Or System.Windows.Forms.AnchorStyles.Left) _
            Or System.Windows.Forms.AnchorStyles.Right), System.Windows.Forms.AnchorStyles)
        Me.LabelPage3Important.Location = New System.Drawing.Point(30, 3)
        Me.LabelPage3Important.Name = "LabelPage3Important"
        Me.LabelPage3Important.Size = New System.Drawing.Size(447, 44)
        Me.LabelPage3Important.TabIndex = 1
        Me.LabelPage3Important.Text = "Please check the registration code and then paste the pair activation code from t" & _
            "he activation email."
        '
        'TabPageFinish
        '
        Me.TabPageFinish.Controls.Add(Me.LabelSuccessfulRegistration)
        Me.TabPageFinish.Controls.Add(Me.LabelCopyrightAbout)
        Me.TabPageFinish.Controls.Add(Me.LabelCopyrightExpire)
        Me.TabPageFinish.Location = New System.Drawing.Point(4, 14)
        Me.TabPageFinish.Name = "TabPageFinish"
        Me.TabPageFinish.Padding = New System.Windows.Forms.Padding(3)
        Me.TabPageFinish.Size = New System.Drawing.Size(486, 280)
        Me.TabPageFinish.TabIndex = 4
        Me.TabPageFinish.Text = "Finish"
        Me.TabPageFinish.UseVisualStyleBackColor = True
        '
        'LabelSuccessfulRegistration
        '
        Me.LabelSuccessfulRegistration.AutoSize = True
        Me.LabelSuccessfulRegistration.Location = New System.Drawing.Point(77, 49)
        Me.LabelSuccessfulRegistration.Name = "LabelSuccessfulRegistration"
        Me.LabelSuccessfulRegistration.Size = New System.Drawing.Size(244, 13)
        Me.LabelSuccessfulRegistration.TabIndex = 20
        Me.LabelSuccessfulRegistration.Text = "Thank you! The product is successfully registered."
        '
        'LabelCopyrightAbout
        '
        Me.LabelCopyrightAbout.AutoSize = True
        Me.LabelCopyrightAbout.Location = New System.Drawing.Point(77, 96)
        Me.LabelCopyrightAbout.Name = "LabelCopyrightAbout"
        Me.LabelCopyrightAbout.Size = New System.Drawing.Size(100, 13)
        Me.LabelCopyrightAbout.TabIndex = 19
        Me.LabelCopyrightAbout.Text = "SaveToDB X.X.X.X"
        '
        'LabelCopyrightExpire
        '
        Me.LabelCopyrightExpire.Location = New System.Drawing.Point(77, 137)
        Me.LabelCopyrightExpire.Name = "LabelCopyrightExpire"
        Me.LabelCopyrightExpire.Size = New System.Drawing.Size(294, 73)
        Me.LabelCopyrightExpire.TabIndex = 18
        Me.LabelCopyrightExpire.Text = "This product is licensed to:"
        '
        'FormRegistration
        '
        Me.AutoScaleMode = System.Windows.Forms.AutoScaleMode.Inherit
        Me.BackColor = System.Drawing.Color.White
        Me.ClientSize = New System.Drawing.Size(494, 332)
        Me.Controls.Add(Me.TabControl1)
        Me.Controls.Add(Me.PanelBottom)
        Me.FormBorderStyle = System.Windows.Forms.FormBorderStyle.FixedSingle
        Me.HelpButton = True
        Me.MaximizeBox = False
        Me.MinimizeBox = False
        Me.Name = "FormRegistration"
        Me.ShowIcon = False
        Me.ShowInTaskbar = False
        Me.StartPosition = System.Windows.Forms.FormStartPosition.CenterParent
        Me.Text = "Register SaveToDB"
        Me.PanelBottom.ResumeLayout(False)
        Me.TabControl1.ResumeLayout(False)
        Me.TabPageProductCode.ResumeLayout(False)
        Me.TabPageProductCode.PerformLayout()
        Me.TabPageUserData.ResumeLayout(False)
        Me.TableLayoutPanelUserData.ResumeLayout(False)
        Me.TableLayoutPanelUserData.PerformLayout()
        Me.PanelPage1Top.ResumeLayout(False)
        Me.TabPageVerifyData.ResumeLayout(False)
        Me.TableLayoutPanelRegMail.ResumeLayout(False)
        Me.TableLayoutPanelRegMail.PerformLayout()
        Me.PanelPage2Top.ResumeLayout(False)
        Me.TabPageActivationCode.ResumeLayout(False)
        Me.TableLayoutPanel2.ResumeLayout(False)
        Me.TableLayoutPanel2.PerformLayout()
        Me.PanelPage3Top.ResumeLayout(False)
        Me.TabPageFinish.ResumeLayout(False)
        Me.TabPageFinish.PerformLayout()
        Me.ResumeLayout(False)

    End Sub
    Friend WithEvents PanelBottom As System.Windows.Forms.Panel
    Friend WithEvents ButtonCancel As System.Windows.Forms.Button
    Friend WithEvents ButtonBack As System.Windows.Forms.Button
    Friend WithEvents ButtonNext As System.Windows.Forms.Button
    Friend WithEvents ButtonFinish As System.Windows.Forms.Button
    Friend WithEvents TabControl1 As System.Windows.Forms.TabControl
    Friend WithEvents TabPageUserData As System.Windows.Forms.TabPage
    Friend WithEvents TableLayoutPanelUserData As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents LabelFirstName As System.Windows.Forms.Label
    Friend WithEvents TextBoxFirstName As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxLastName As System.Windows.Forms.TextBox
    Friend WithEvents LabelLastName As System.Windows.Forms.Label
    Friend WithEvents LabelEmail As System.Windows.Forms.Label
    Friend WithEvents LabelCompany As System.Windows.Forms.Label
    Friend WithEvents LabelRole As System.Windows.Forms.Label
    Friend WithEvents TextBoxEmail As System.Windows.Forms.TextBox
    Friend WithEvents ListBoxRole As System.Windows.Forms.ListBox
    Friend WithEvents PanelPage1Top As System.Windows.Forms.Panel
    Friend WithEvents TabPageVerifyData As System.Windows.Forms.TabPage
    Friend WithEvents LabelState As System.Windows.Forms.Label
    Friend WithEvents LabelCountry As System.Windows.Forms.Label
    Friend WithEvents TextBoxState As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxCountry As System.Windows.Forms.TextBox
    Friend WithEvents LabelPage1Icon As System.Windows.Forms.Label
    Friend WithEvents LabelPage1Important As System.Windows.Forms.Label
    Friend WithEvents LabelCopyrightFirstNameSign As System.Windows.Forms.Label
    Friend WithEvents LabelCopyrightLastNameSign As System.Windows.Forms.Label
    Friend WithEvents LabelCopyrightEmalSign As System.Windows.Forms.Label
    Friend WithEvents LabelCopyrightCompanySign As System.Windows.Forms.Label
    Friend WithEvents LabelCopyrightCountrySign As System.Windows.Forms.Label
    Friend WithEvents PanelPage2Top As System.Windows.Forms.Panel
    Friend WithEvents LabelPage2Icon As System.Windows.Forms.Label
    Friend WithEvents LabelPage2Important As System.Windows.Forms.Label
    Friend WithEvents LinkLabelPrivacy As System.Windows.Forms.LinkLabel
    Friend WithEvents TabPageActivationCode As System.Windows.Forms.TabPage
    Friend WithEvents PanelPage3Top As System.Windows.Forms.Panel
    Friend WithEvents LabelPage3Icon As System.Windows.Forms.Label
    Friend WithEvents LabelPage3Important As System.Windows.Forms.Label
    Friend WithEvents TextBoxActivationCode As System.Windows.Forms.TextBox
    Friend WithEvents LabelActivationCode As System.Windows.Forms.Label
    Friend WithEvents LabelRegistrationCode As System.Windows.Forms.Label
    Friend WithEvents TextBoxRegistrationCode As System.Windows.Forms.TextBox
    Friend WithEvents CheckBoxAgreement As System.Windows.Forms.CheckBox
    Friend WithEvents TableLayoutPanel2 As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TableLayoutPanelRegMail As System.Windows.Forms.TableLayoutPanel
    Friend WithEvents TextBoxRegMailSubject As System.Windows.Forms.TextBox
    Friend WithEvents LabelRegMailSubject As System.Windows.Forms.Label
    Friend WithEvents LabelRegMailFrom As System.Windows.Forms.Label
    Friend WithEvents TextBoxRegMailFrom As System.Windows.Forms.TextBox
    Friend WithEvents TextBoxRegMailTo As System.Windows.Forms.TextBox
    Friend WithEvents LabelRegMailTo As System.Windows.Forms.Label
    Friend WithEvents TextBoxRegMailMessage As System.Windows.Forms.TextBox
    Friend WithEvents LabelRegMailMessage As System.Windows.Forms.Label
    Friend WithEvents TabPageProductCode As System.Windows.Forms.TabPage
    Friend WithEvents MaskedTextBoxCode As System.Windows.Forms.MaskedTextBox
    Friend WithEvents RadioButtonExpressEdition As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonCopyrightEE As System.Windows.Forms.RadioButton
    Friend WithEvents TextBoxCompany As System.Windows.Forms.TextBox
    Friend WithEvents LabelCopyrightCheckProductCode As System.Windows.Forms.Label
    Friend WithEvents TabPageFinish As System.Windows.Forms.TabPage
    Friend WithEvents ButtonPurchase As System.Windows.Forms.Button
    Friend WithEvents RadioButtonRegisterOnline As System.Windows.Forms.RadioButton
    Friend WithEvents RadioButtonRegisterByEmail As System.Windows.Forms.RadioButton
    Friend WithEvents LabelCopyrightExpire As System.Windows.Forms.Label
    Friend WithEvents LabelCopyrightAbout As System.Windows.Forms.Label
    Friend WithEvents LabelSuccessfulRegistration As System.Windows.Forms.Label
End Class
End Namespace
