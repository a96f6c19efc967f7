' A multi-page registration wizard that collects an edition choice, an optional Enterprise product
' code, user details and an activation code, and stores them through DbRegistry. Form_Load
' restores saved values and opens the first page the user still has to complete. CheckProductCode
' and CheckActivationCode set two flags, and UpdateButtons reads them to enable Next, Back and
' Finish on each tab. The registration code is rebuilt from the product code and the licensee
' text, so editing the name or company changes it and drops any typed activation code.
' Registration goes out either as a generated .eml file or as an online request with a retry
' prompt, and SaveRegData decides which codes are written back.
Imports System.IO
Imports System.Globalization
Imports System.Net
Imports System.Reflection
Imports System.Text
Imports System.Text.RegularExpressions
Imports System.Windows.Forms.VisualStyles
Imports Galtario.Globalization
Imports SaveToDB.AppReg

Namespace SaveToDB.Forms
''' <summary>
''' The wizard's state lives in its controls and the fields below; the two flags are recomputed from
''' the controls rather than stored.
''' </summary>
Friend Class FormRegistration
    ''' <summary>
    ''' Holds the label text captured before Form_Load formats it, so ButtonNext_Click can format it
    ''' again from the {0} placeholder after the email has changed.
    ''' </summary>
    Dim SourcePage2ImportantText As String
    ''' <summary>
    ''' Returned by GetProductCode whenever the Express radio button is checked, so it becomes the
    ''' product part of the registration code for that edition.
    ''' </summary>
    Dim CEcode As String = "77MBB-G3XMV-KG734-F22"
    ''' <summary>
    ''' Set only by CheckProductCode and read by UpdateButtons, FieldsFilled and SaveRegData.
    ''' </summary>
    Dim IsProductCodeOK As Boolean = False
    ''' <summary>
    ''' Set only by CheckActivationCode; it is true when ACode.Verify accepts the typed code against
    ''' the registration code computed from the current fields.
    ''' </summary>
    Dim IsActivationCodeOK As Boolean = False

    Public Sub New()
        InitializeComponent()
    End Sub

#Region "Control Events"

    Private Sub TabControl1_Layout(sender As Object, e As System.Windows.Forms.LayoutEventArgs) Handles TabControl1.Layout
        'Deletes borders around the TabPage area in TabControl
        If TabControl1.SelectedTab IsNot Nothing Then
            ' Clipping the control to the selected page's rectangle hides the tab strip, so the
            ' user can change pages only with the Back and Next buttons.
            TabControl1.Region = New Region(New RectangleF(TabControl1.SelectedTab.Left, TabControl1.SelectedTab.Top, TabControl1.SelectedTab.Width, TabControl1.SelectedTab.Height))
        End If
    End Sub

#End Region

#Region "Form Events"

    Private Sub Form_Load(sender As System.Object, e As System.EventArgs) Handles MyBase.Load
        ' Must be launched very first time for correct localization
        LocalizationManager.Load(Me)

        'Update registration info in DbRegistry
        DbRegistry.CopyRegInfo2x()

        ' This must be captured before the label is formatted below, because the formatted text no
        ' longer holds the {0} slot.
        SourcePage2ImportantText = LabelPage2Important.Text

        Dim activationCode As String

        ' Stored values are read once here; the controls filled below trigger handlers that may
        ' change DbRegistry later.
        Dim productCode As String = DbRegistry.ProductCode
        Dim registrationCode As String = DbRegistry.RegistrationCode
        activationCode = DbRegistry.ActivationCode

        ' Page 1 is selected by default; set restore to this selection
        RadioButtonExpressEdition.Checked = True
        'Check for Enterprise Edition
        If String.IsNullOrEmpty(productCode) = False Then
            Try
                ' PCode throws ArgumentException on a malformed string, which leaves Express
                ' selected; only a code whose Product is EE restores the Enterprise choice and its
                ' text.
                Dim CE As New PCode(productCode)
                If (CE.Product = PCode.ProductCodeAll.EE) Then
                    MaskedTextBoxCode.Text = productCode
                    ' Checking this raises RadioButtonCopyrightEE_CheckedChanged, which validates
                    ' the restored text.
                    RadioButtonCopyrightEE.Checked = True
                End If
            Catch ex As ArgumentException
                ' if string has other than product code format
            End Try
        End If
        ' Called directly because CheckedChanged fires only when the value actually changes, so
        ' the flag would otherwise be left unset.
        CheckProductCode()

        ' Fill in user data controls
        TextBoxFirstName.Text = DbRegistry.FirstName
        TextBoxLastName.Text = DbRegistry.LastName
        TextBoxCompany.Text = DbRegistry.Company
        TextBoxEmail.Text = DbRegistry.email
        TextBoxCountry.Text = DbRegistry.Country
        TextBoxState.Text = DbRegistry.State

        ' State is left out because FieldsFilled does not require it; Email gets its first mark
        ' here and later ones through TextBoxEmail_Validating.
        For Each textBox As TextBox In New TextBox() {TextBoxFirstName, TextBoxLastName, TextBoxCompany, TextBoxEmail, TextBoxCountry}
            ChangeCheckMark(textBox)
        Next

        ' parse role code
        Dim role As Integer = DbRegistry.Role

        ' Fill in RoleListBox and set role in the listbox
        ListBoxRole.Items.Add(LocalizationManager.GetString("IT Manager"))
        ListBoxRole.Items.Add(LocalizationManager.GetString("Database Developer"))
        ListBoxRole.Items.Add(LocalizationManager.GetString("Excel User"))
        ListBoxRole.Items.Add(LocalizationManager.GetString("Other"))
        ' A stored role outside 0..3 falls back to the first item; for example, 5 or -1 selects
        ' index 0.
        If role < 0 OrElse role > 3 Then
            ListBoxRole.SelectedIndex = 0
        Else
            ListBoxRole.SelectedIndex = role
        End If

        ' Parse registration code and restore agreement form the presence of the code.
        If String.IsNullOrEmpty(registrationCode) = False Then
            ' A stored registration code means the agreement was accepted earlier, because the
            ' email branch of SaveRegData stores one only when FieldsFilled, which requires this
            ' box.
            CheckBoxAgreement.Checked = True
        End If


        ' Fill email into pages
        LabelPage2Important.Text = String.Format(CultureInfo.InvariantCulture, LabelPage2Important.Text, TextBoxEmail.Text)
        TextBoxRegMailFrom.Text = TextBoxEmail.Text

        ' Fill mail body
        TextBoxRegMailMessage.Text = GetMailBody()

        ' Restore registration code and activation code together
        If (registrationCode = GetRegistrationCode()) Then
            ' The saved pair is shown only when the saved registration code equals the one
            ' recomputed from the restored edition, names and company, so a pair belonging to
            ' other details stays hidden.
            TextBoxRegistrationCode.Text = registrationCode
            TextBoxActivationCode.Text = activationCode
        End If

        ' Final step of initization. Split here to have access to controls.
        CheckActivationCode()
        ' Clearing the box raises TextBoxActivationCode_TextChanged, which rechecks the empty text
        ' and shows no message because the text is empty.
        If Not IsActivationCodeOK Then
            ' Do not restore activation code. Actually activation code pair to registration code from DbRegistry by Load_DbRegistration.
            TextBoxActivationCode.Text = Nothing
        End If

        ' Show finish info if code is verified OK. Do it for consistency.
        ShowFinishInfo()

        ' Select first available tab 
        If IsActivationCodeOK Then
            ' The start page is Finish if the code is verified, the Activation Code page if only a
            ' registration code was saved, and the Product Code page otherwise.
            TabControl1.SelectedTab = TabPageFinish
        ElseIf String.IsNullOrEmpty(registrationCode) = False Then
            TabControl1.SelectedTab = TabPageActivationCode
            TextBoxActivationCode.Select()
        Else
            TabControl1.SelectedTab = TabPageProductCode
            RadioButtonExpressEdition.Select()
        End If

        ' Initial state of the buttons
        UpdateButtons()

        ' Without visual styles, the form and the user data page get a lighter background, and
        ' ApplyControl adjusts the buttons to match.
        If Not VisualStyleInformation.IsEnabledByUser Then
            BackColor = SystemColors.ControlLightLight
            TabPageUserData.BackColor = SystemColors.ControlLightLight
            ApplyControl(Me)
        End If
    End Sub

    ''' <summary>
    ''' Walks the control tree depth first. Only controls whose exact runtime type name is Button,
    ''' with Standard flat style, get the Control background, so they stay distinct from the
    ''' lightened form.
    ''' </summary>
    Private Sub ApplyControl(ByVal control As Control)
        Dim currentType As String = control.[GetType]().ToString()
        If currentType = "System.Windows.Forms.Button" Then
            Dim button As Button = DirectCast(control, Button)
            If button.FlatStyle = FlatStyle.Standard Then
                button.BackColor = SystemColors.Control
            End If
            button = Nothing
        End If

        For Each child As Control In control.Controls
            ApplyControl(child)
        Next
    End Sub

    ''' <summary>
    ''' isFinish is False when called from Cancel and True once an activation code has been
    ''' obtained. On Cancel, an already stored activation code stops the method here, so a completed
    ''' registration is not overwritten by interim edits.
    ''' </summary>
    Private Sub SaveRegData(ByVal isFinish As Boolean)
        ' not saving activation code on interim steps till activation code is present
        ' i.e. before email is sent on the deactiveted state
        If isFinish = False AndAlso String.IsNullOrEmpty(DbRegistry.ActivationCode) = False Then
            Return
        End If

        ' fill in the user data
        DbRegistry.ProductCode = GetProductCode()
        ' Values are trimmed the same way as in GetLicensee, so the code recomputed after a reload
        ' matches the one saved here.
        DbRegistry.FirstName = Trim(TextBoxFirstName.Text)
        DbRegistry.LastName = Trim(TextBoxLastName.Text)
        DbRegistry.email = Trim(TextBoxEmail.Text)
        DbRegistry.Company = Trim(TextBoxCompany.Text)
        DbRegistry.Country = Trim(TextBoxCountry.Text)
        DbRegistry.State = Trim(TextBoxState.Text)
        DbRegistry.Role = ListBoxRole.SelectedIndex

        ' A verified pair takes priority and ends the method before the weaker cases below.
        If IsActivationCodeOK Then
            ' Save both registration and activation codes
            DbRegistry.RegistrationCode = GetRegistrationCode()
            DbRegistry.ActivationCode = Trim(TextBoxActivationCode.Text)
            Return
        End If

        ' For email registration with complete data, only the registration code is kept, so the
        ' next Form_Load opens the Activation Code page; the online path or incomplete data stores
        ' neither code.
        If IsProductCodeOK AndAlso RadioButtonRegisterByEmail.Checked AndAlso FieldsFilled() Then
            'Save registration code only for the subsequent input activation code
            DbRegistry.RegistrationCode = GetRegistrationCode()
            DbRegistry.ActivationCode = Nothing
        Else
            ' Not store any code in the DbRegistry in any other case 
            ' I.e. if some data are not correct
            ' How to get registration or activation code if data are wrong?
            DbRegistry.RegistrationCode = Nothing
            DbRegistry.ActivationCode = Nothing
        End If
    End Sub

    ''' <summary>
    ''' Pages are told apart by name; a page not listed here leaves the buttons as they were.
    ''' </summary>
    Private Sub UpdateButtons()
        ' Update Next, Back and OK buttons based on current TabPage selection
        Dim currentPage As String = TabControl1.SelectedTab.Name
        If currentPage = TabPageProductCode.Name Then
            ButtonFinish.Enabled = False
            ButtonNext.Enabled = IsProductCodeOK
            ButtonBack.Enabled = False
        ElseIf currentPage = TabPageUserData.Name Then
            ButtonFinish.Enabled = False
            ' FieldsFilled also requires IsProductCodeOK and the agreement checkbox, not just the
            ' text fields.
            ButtonNext.Enabled = FieldsFilled()
            ButtonBack.Enabled = True
        ElseIf currentPage = TabPageVerifyData.Name Then
            ButtonFinish.Enabled = False
            ButtonNext.Enabled = True
            ButtonBack.Enabled = True
        ElseIf currentPage = TabPageActivationCode.Name Then
            ButtonFinish.Enabled = False
            ' Next is enabled here only for a verified code, which lets ButtonNext_Click save
            ' without checking again.
            ButtonNext.Enabled = IsActivationCodeOK
            ButtonBack.Enabled = True
        ElseIf currentPage = TabPageFinish.Name Then
            ButtonFinish.Enabled = True
            ButtonNext.Enabled = False
            ButtonBack.Enabled = True
        End If

    End Sub

    Private Sub ButtonCancel_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonCancel.Click
        ' Interim data is saved with isFinish False before the form closes.
        SaveRegData(False)
        Me.Close()
    End Sub

    Private Sub ButtonFinish_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonFinish.Click
        ' Finish does not save; the activation branches of ButtonNext_Click call SaveRegData(True)
        ' before they move forward.
        Me.Close()
    End Sub

    Private Sub ButtonBack_Click(ByVal sender As Object, ByVal e As System.EventArgs) Handles ButtonBack.Click
        Dim currentPage As String = TabControl1.SelectedTab.Name
        If currentPage = TabPageProductCode.Name Then
            ' Do nothing - block operation
        ElseIf (currentPage = TabPageUserData.Name) Then
            ' Moving back by index relies on the tab order of the pages; from Finish, the code
            ' below jumps straight to the user data page and skips the verify and activation
            ' pages.
            TabControl1.SelectedIndex = TabControl1.SelectedIndex - 1
        ElseIf currentPage = TabPageVerifyData.Name Then
            TabControl1.SelectedIndex = TabControl1.SelectedIndex - 1
        ElseIf currentPage = TabPageActivationCode.Name Then
            TabControl1.SelectedIndex = TabControl1.SelectedIndex - 1
        ElseIf currentPage = TabPageFinish.Name Then
            ' Return to user data page
            TabControl1.SelectedTab = TabPageUserData
        End If

        UpdateButtons()
    End Sub

    Private Sub ButtonNext_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonNext.Click
        Dim currentPage As String = TabControl1.SelectedTab.Name
        If currentPage = TabPageProductCode.Name Then
            ' From the product code page, Next goes to the user data page.
            TabControl1.SelectedIndex = TabControl1.SelectedIndex + 1
        ElseIf currentPage = TabPageUserData.Name Then
            'Fill out email tab. TO: and Subject: lines are already filled.
            TextBoxRegMailFrom.Text = TextBoxEmail.Text
            ' The mail body is rebuilt because names, company or role may have changed since
            ' Form_Load.
            TextBoxRegMailMessage.Text = GetMailBody()
            ' Modify text of information note, remove email sending note if register via internet is checked
            If RadioButtonRegisterByEmail.Checked Then
                TableLayoutPanelRegMail.Visible = True
                ' The label is formatted from SourcePage2ImportantText because its current text
                ' already has an email filled in.
                LabelPage2Important.Text = String.Format(CultureInfo.InvariantCulture, SourcePage2ImportantText, TextBoxEmail.Text)
            Else
                TableLayoutPanelRegMail.Visible = False
                ' AddString is given a key and a text with a {0} slot, which GetString then fills
                ' with the email.
                LocalizationManager.AddString("RegisterOnlineBeforeSubmit", "The registration will be processed online.\r\n\r\nYour activation code will be also emailed back to {0}. Please make sure that the email address is valid.")
                LabelPage2Important.Text = LocalizationManager.GetString("RegisterOnlineBeforeSubmit", TextBoxEmail.Text)
            End If


            ' If the stored product and registration codes match the current entries and
            ' DbRegFunctions.IsCodeOK returns true, the wizard jumps to Finish with the stored
            ' codes instead of registering again.
            If (DbRegistry.ProductCode = GetProductCode()) AndAlso (DbRegistry.RegistrationCode = GetRegistrationCode()) AndAlso DbRegFunctions.IsCodeOK() Then
                TabControl1.SelectedTab = TabPageFinish
                TextBoxRegistrationCode.Text = DbRegistry.RegistrationCode
                TextBoxActivationCode.Text = DbRegistry.ActivationCode
            Else
                TabControl1.SelectedIndex = TabControl1.SelectedIndex + 1
                ' The activation box is cleared only when the derived code changed. For example,
                ' changing the company from A to B turns the licensee "Ann Lee A" into "Ann Lee
                ' B", which gives a new registration code.
                If TextBoxRegistrationCode.Text <> GetRegistrationCode() Then
                    'Assign new registration code in registration code text box
                    TextBoxRegistrationCode.Text = GetRegistrationCode()
                    'Clear old activation code from the text box if registration code is changed
                    TextBoxActivationCode.Text = Nothing
                End If
            End If
        ElseIf currentPage = TabPageVerifyData.Name Then
            ' Submission happens only while no activation code is typed; otherwise the wizard just
            ' moves on. If the online request returns nothing, the line below still advances to
            ' the activation page.
            If (String.IsNullOrEmpty(TextBoxActivationCode.Text)) Then
                If RadioButtonRegisterByEmail.Checked Then
                    SendMail()
                Else
                    Dim activationCode As String = RegisterOnline()
                    If (String.IsNullOrEmpty(activationCode) = False) Then
                        ' Setting the text raises TextChanged, which runs CheckActivationCode
                        ' before SaveRegData reads the flag; if the returned code fails,
                        ' SaveRegData clears both stored codes.
                        TextBoxActivationCode.Text = activationCode
                        SaveRegData(True)
                        ShowFinishInfo()
                        TabControl1.SelectedIndex = TabControl1.SelectedIndex + 1
                    End If
                End If
            End If
            TabControl1.SelectedIndex = TabControl1.SelectedIndex + 1
        ElseIf currentPage = TabPageActivationCode.Name Then
            ' Save activation code into registry. It alreays verified till the Next button is enabled!
            SaveRegData(True)
            ' The code was saved on the line above; Next is enabled on this page only after it has
            ' been verified.
            ShowFinishInfo()
            TabControl1.SelectedIndex = TabControl1.SelectedIndex + 1
        End If
        UpdateButtons()
    End Sub

    ''' <summary>
    ''' This handler is attached to the Express radio button. Partial text in the mask is cleared
    ''' and a full code is kept, then the box is disabled and revalidated.
    ''' </summary>
    Private Sub RadioButtonCopyrightCE_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonExpressEdition.CheckedChanged
        ' Branch for SaveToDB Use Express selection
        If CType(sender, RadioButton).Checked Then
            If Not MaskedTextBoxCode.MaskFull Then
                ' Reset the mask to empty for the correct error message position
                MaskedTextBoxCode.Text = ""
            End If
            MaskedTextBoxCode.Enabled = False
            CheckProductCode()
            UpdateButtons()
        End If
    End Sub

    ''' <summary>
    ''' For Enterprise, the box is enabled with the caret at its start and the current text is
    ''' validated at once.
    ''' </summary>
    Private Sub RadioButtonCopyrightEE_CheckedChanged(ByVal sender As Object, ByVal e As System.EventArgs) Handles RadioButtonCopyrightEE.CheckedChanged
        ' Branch for Copyright SaveToDB Enterprise Edition code selection
        If CType(sender, RadioButton).Checked Then
            MaskedTextBoxCode.Enabled = True
            MaskedTextBoxCode.SelectionStart = 0
            MaskedTextBoxCode.Select()
            CheckProductCode()
            UpdateButtons()
        End If
    End Sub

    ''' <summary>
    ''' Express is always accepted. Enterprise needs a full mask that PCode parses with Product EE,
    ''' and a parse failure leaves the flag False. The result appears as a green tick, a red "Not
    ''' valid" label, or nothing while the mask is incomplete.
    ''' </summary>
    Private Sub CheckProductCode()
        ' Check code for verification only under EE Copyright code selected
        If RadioButtonExpressEdition.Checked Then
            IsProductCodeOK = True
            ' Clear check mark
            LabelCopyrightCheckProductCode.Text = ""
        Else
            IsProductCodeOK = False
            ' RadioButtonCopyrightEE.Checked 
            If MaskedTextBoxCode.MaskFull Then
                Try
                    Dim CE As New PCode(MaskedTextBoxCode.Text)
                    IsProductCodeOK = (CE.Product = PCode.ProductCodeAll.EE)
                Catch ex As ArgumentException
                    ' if string has other than product code format
                End Try
                If IsProductCodeOK Then
                    ' Set check mark
                    LabelCopyrightCheckProductCode.Text = "√"
                    LabelCopyrightCheckProductCode.ForeColor = Color.Green
                Else
                    'this sleep is for Globalizer only
                    System.Threading.Thread.Sleep(1000)
                    LabelCopyrightCheckProductCode.Text = LocalizationManager.GetString("Not valid")
                    LabelCopyrightCheckProductCode.ForeColor = Color.Red
                End If
            Else
                ' Clear check mark
                LabelCopyrightCheckProductCode.Text = ""
            End If
        End If
    End Sub

    Private Sub MaskedTextBoxCode_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles MaskedTextBoxCode.TextChanged
        ' The code is revalidated on every edit, so Next follows the text as it is typed.
        CheckProductCode()
        UpdateButtons()
    End Sub

    Private Sub ButtonPurchase_Click(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles ButtonPurchase.Click
        ' DbWebPages.OpenWebPage is given a page key rather than a full address.
        DbWebPages.OpenWebPage("savetodb_purchase")
    End Sub

#End Region

#Region "Registration tab page"

    ''' <summary>
    ''' For Enterprise, the masked text is returned as typed, whether or not it has been validated.
    ''' </summary>
    Private Function GetProductCode() As String
        If RadioButtonExpressEdition.Checked Then
            Return CEcode
        Else
            Return MaskedTextBoxCode.Text
        End If
    End Function

    ''' <summary>
    ''' State is optional. Every other text field must be non-empty, and the product code flag and
    ''' agreement must also be set.
    ''' </summary>
    Private Function FieldsFilled() As Boolean
        ' Check necessary values for the tabbar1
        If (IsProductCodeOK = True) And Not String.IsNullOrEmpty(TextBoxFirstName.Text) And Not String.IsNullOrEmpty(TextBoxLastName.Text) And _
            Not String.IsNullOrEmpty(TextBoxEmail.Text) And Not String.IsNullOrEmpty(TextBoxCompany.Text) And _
            Not String.IsNullOrEmpty(TextBoxCountry.Text) And (CheckBoxAgreement.Checked = True) Then
            Return True
        End If
        Return False
    End Function

    ''' <summary>
    ''' Email is not in this list; its mark is updated in TextBoxEmail_Validating.
    ''' </summary>
    Private Sub TextBoxPage1_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxLastName.TextChanged, TextBoxFirstName.TextChanged, _
    TextBoxCompany.TextChanged, TextBoxCountry.TextChanged
        UpdateButtons()
        ChangeCheckMark(DirectCast(sender, TextBox))
    End Sub

    Private Sub ChangeCheckMark(ByVal textBox As TextBox)
        Dim row As Integer = Me.TableLayoutPanelUserData.GetRow(textBox)
        Dim column As Integer = Me.TableLayoutPanelUserData.GetColumn(textBox)
        ' The mark label must sit one column to the right of the text box in the same row;
        ' DirectCast throws if that cell holds another control type, and an empty cell is skipped.
        Dim checkMarkLabel As Label = DirectCast(Me.TableLayoutPanelUserData.GetControlFromPosition(column + 1, row), Label)
        If (checkMarkLabel IsNot Nothing) Then
            If String.IsNullOrEmpty(textBox.Text) Then
                checkMarkLabel.Text = "*"
                checkMarkLabel.ForeColor = Color.Red
            Else
                checkMarkLabel.Text = "√"
                checkMarkLabel.ForeColor = Color.Green
            End If
        End If
    End Sub

    Private Sub CheckBoxAgreement_CheckedChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles CheckBoxAgreement.CheckedChanged
        UpdateButtons()
    End Sub

    ''' <summary>
    ''' An empty address is allowed here, since FieldsFilled already requires one. A non-empty
    ''' address that fails the pattern sets Cancel, which keeps focus in the box. For example,
    ''' someone@example fails because at least one dot-terminated label must precede a final part of
    ''' 2 to 4 characters.
    ''' </summary>
    Private Sub TextBoxEmail_Validating(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles TextBoxEmail.Validating
        Dim textBox As TextBox
        textBox = CType(sender, TextBox)

        If String.IsNullOrEmpty(textBox.Text) = False Then
            ' Entered email should match the email pattern
            Dim LookFor As New Regex("^[\w-\.]+@([\w-]+\.)+[\w-]{2,4}$", RegexOptions.IgnoreCase Or RegexOptions.Compiled)
            If LookFor.IsMatch(textBox.Text) = False Then
                e.Cancel = True
                MsgBox(LocalizationManager.GetString("Email address must be valid email address format.\r\nFor example 'someone@example.com'"), MsgBoxStyle.Exclamation)
                Return
            End If

            ChangeCheckMark(textBox)
        Else
            ChangeCheckMark(textBox)
        End If
    End Sub

    Private Sub LinkLabelPrivacy_LinkClicked(ByVal sender As System.Object, ByVal e As System.Windows.Forms.LinkLabelLinkClickedEventArgs) Handles LinkLabelPrivacy.LinkClicked
        DbWebPages.OpenWebPage("privacy.htm")
    End Sub

#End Region

#Region "Activation Code Tab Page"

    Private Function GetRegistrationCode() As String
        ' The code is recomputed from the current controls on every call, so any edit to the
        ' edition, code, names or company changes its input.
        Return RCode.Code(GetProductCode(), GetLicensee())
    End Function

    Private Function GetLicensee() As String
        ' Each part is trimmed and joined by single spaces; for example, " Ann ", "Lee" and an
        ' empty company give "Ann Lee " with a trailing space.
        Return Trim(TextBoxFirstName.Text) & " " & Trim(TextBoxLastName.Text) & " " & Trim(TextBoxCompany.Text)
    End Function

    Private Sub TextBoxActivationCode_TextChanged(ByVal sender As System.Object, ByVal e As System.EventArgs) Handles TextBoxActivationCode.TextChanged
        CheckActivationCode()
        ' The message appears on any change that leaves a non-empty, unverified code.
        If String.IsNullOrEmpty(CType(sender, TextBox).Text) = False AndAlso IsActivationCodeOK = False Then
            MsgBox(LocalizationManager.GetString("The activation code is wrong. Please check both codes."), MsgBoxStyle.Exclamation)
        End If
        UpdateButtons()
    End Sub

    Private Sub CheckActivationCode()
        ' An empty box sets the flag False without calling Verify, and an ArgumentException from
        ' Verify also gives False.
        If (String.IsNullOrEmpty(TextBoxActivationCode.Text) = False) Then
            Try
                IsActivationCodeOK = ACode.Verify(GetRegistrationCode(), TextBoxActivationCode.Text)
            Catch ex As ArgumentException
                'if TextBoxActivationCode.Text is not valid activation code
                IsActivationCodeOK = False
            End Try
        Else
            IsActivationCodeOK = False
        End If
    End Sub
#End Region

#Region "Finish Tab Page"

    Private Sub ShowFinishInfo()
        ' The licensee here leaves out the company, which the template places on its own line: {0}
        ' is the name, {1} the company and {2} a line break.
        Dim licensee As String = Trim(TextBoxFirstName.Text) & " " & Trim(TextBoxLastName.Text)
        Dim company As String = Trim(TextBoxCompany.Text)

        If RadioButtonCopyrightEE.Checked Then
            LabelCopyrightAbout.Text = "SaveToDB Enterprise"
        Else
            LabelCopyrightAbout.Text = "SaveToDB Express"
        End If
        LabelCopyrightExpire.Text = LocalizationManager.GetString("This copy is licensed to{2}{2}{0}{2}{2}{1}", licensee, company, ControlChars.NewLine)
    End Sub

#End Region

#Region "Mail Functions"

    Private Shared Function CodeForMail(ByVal value As String) As String
        ' the simplest native .NET 2.0 solution
        Return System.Uri.EscapeDataString(value)
    End Function

    Private Function PackRegData() As String

        'Get version example 1.0
        Dim ver As Version
        Dim version As String
        ver = Assembly.GetExecutingAssembly().GetName().Version

        version = String.Format(CultureInfo.InvariantCulture, "{0}.{1}", ver.Major, ver.Minor)
        ver = Nothing

        ' escape every string in mail body and for safe
        Dim MailBody As New StringBuilder
        MailBody.AppendFormat("version={0}&", CodeForMail(version))
        MailBody.AppendFormat("code={0}&", CodeForMail(GetRegistrationCode()))
        MailBody.AppendFormat("firstname={0}&", CodeForMail(TextBoxFirstName.Text))
        MailBody.AppendFormat("lastname={0}&", CodeForMail(TextBoxLastName.Text))
        MailBody.AppendFormat("email={0}&", CodeForMail(TextBoxEmail.Text))
        ' The role is sent as the displayed, localized item text rather than its index.
        MailBody.AppendFormat("role={0}&", CodeForMail(ListBoxRole.Text))
        MailBody.AppendFormat("company={0}&", CodeForMail(TextBoxCompany.Text))
        MailBody.AppendFormat("country={0}&", CodeForMail(TextBoxCountry.Text))
        MailBody.AppendFormat("state={0}&", CodeForMail(TextBoxState.Text))
        ' The last pair has no trailing &, which GetMailBody relies on when it appends its own
        ' &text= field.
        MailBody.AppendFormat("language={0}", CodeForMail(LocalizationManager.CultureInfo.Name))

        Return MailBody.ToString
    End Function

    Private Function GetMailBody() As String
        Dim mailBody As String

        If String.IsNullOrEmpty(GetRegistrationCode()) Then
            ' If no registration code can be derived, there is no body to send.
            Return Nothing
        End If

        ' A trailing text= field is left open so the user can add a note under the packed data.
        mailBody = PackRegData() & "&text=" & ControlChars.Lf
        Return mailBody
    End Function

    Private Sub SendMail()

        Dim content As String

        ' The headers form a plain message file; the X-Unsent header lets mail clients that honour
        ' it open the file as an unsent draft.
        content = "From: <" & TextBoxEmail.Text & ">" & ControlChars.Lf &
                    "To: <reg@register.example>" & ControlChars.Lf &
                    "Subject: SaveToDB Registration" & ControlChars.Lf &
                    "Content-Type: text/plain" & ControlChars.Lf &
                    "Content-Transfer-Encoding: 7-bit" & ControlChars.Lf &
                    "X-Priority: 3" & ControlChars.Lf &
                    "X-MSMail-Priority : Normal" & ControlChars.Lf &
                    "X-Unsent: 1" & ControlChars.Lf & ControlChars.Lf &
                    GetMailBody() & ControlChars.Lf & ControlChars.Lf

        ' The .eml extension lets the shell open the file with the registered mail handler.
        Dim filePath As String = Path.ChangeExtension(Path.GetTempFileName, ".eml")
        File.WriteAllText(filePath, content)

        Try
            ' Process.Start opens the file through its file association, and a Win32Exception,
            ' such as one raised when no handler is registered, is shown to the user. The pause
            ' gives the handler time to read the file before Finally deletes it.
            System.Diagnostics.Process.Start(filePath)
            System.Threading.Thread.Sleep(4000)
        Catch ex As System.ComponentModel.Win32Exception
            MsgBox(ex.Message, MsgBoxStyle.Exclamation, "SaveToDB SendMail")
        Catch ex As System.IO.FileNotFoundException
        Finally
            File.Delete(filePath)
        End Try

    End Sub
#End Region

#Region "Regstration Code Page"

    Private Function RegisterOnline() As String
        Dim activationCode As String
        Dim uri As Uri
        Dim status As HttpStatusCode

        ' The request parameters are the same packed fields used in the mail body.
        uri = New Uri("http://www.register.example/reg/reg.php")
        Dim reqParams As String = PackRegData()
        activationCode = String.Empty

        ' After each failed attempt the user picks Retry or Cancel, and Cancel returns Nothing. If
        ' three attempts fail and Retry was chosen each time, the loop ends with a non-OK status
        ' and the second message below is shown.
        For i As Integer = 1 To 3
            status = Galtario.Net.NetHelper.Download(uri, reqParams, activationCode)
            If status = HttpStatusCode.OK Then
                Exit For
            End If
            ' We have an error. Cancel - exit the function. Retry - send data once again.
            If MsgBox(LocalizationManager.GetString("It is an error occurred during connection.\r\nCheck your internet connection."), MsgBoxStyle.RetryCancel Or MsgBoxStyle.Exclamation) <> MsgBoxResult.Retry Then
                Return Nothing
            End If
        Next

        If status <> HttpStatusCode.OK Then
            MsgBox(LocalizationManager.GetString("It is an error occurred during connection.\r\nTry later, please."), MsgBoxStyle.Exclamation)
            Return Nothing
        End If

        ' The value returned is whatever Download wrote into activationCode on the successful
        ' attempt.
        Return activationCode
    End Function

#End Region

    Private Sub Form_HelpButtonClicked(ByVal sender As System.Object, ByVal e As System.ComponentModel.CancelEventArgs) Handles Me.HelpButtonClicked
        ' Calls for context help
        Galtario.Help.AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, "1003")
        ' Setting Cancel stops the form from switching to help-cursor mode after the help topic is
        ' shown.
        e.Cancel = True
    End Sub

    Private Sub Form_HelpRequested(ByVal sender As System.Object, ByVal hlpevent As System.Windows.Forms.HelpEventArgs) Handles Me.HelpRequested
        ' Calls for context help
        Galtario.Help.AppHelp.ShowHelp(Nothing, HelpNavigator.TopicId, "1003")
        ' Handled stops the help request from passing on to parent controls.
        hlpevent.Handled = True
    End Sub


End Class
End Namespace
